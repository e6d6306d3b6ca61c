Imports OzProgressBar.OzProgressBar

''' <summary>
''' Each test places the control on a shown Form, as a host program does, and reads what it
''' paints from a bitmap of the control. All tests are in one class, so xunit runs them one at
''' a time.
''' </summary>
Public Class OzProgressBarTests
    Implements IDisposable

    ''' <summary>
    ''' xunit makes a new instance of this class for each test, so every test starts from a new form
    ''' and a bar with its default property values, which the first asserts of several tests rely
    ''' on.
    ''' </summary>
    Private _Form As New Form
    Private _Bar As New Global.OzProgressBar.OzProgressBar

    Public Sub New()
        _Form.Controls.Add(_Bar)
        ' Showing the form creates its window and the bar's, so the bar is laid out and painted as
        ' it would be in a host program.
        _Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the form also disposes the controls it holds, including the bar.
        _Form.Dispose()
    End Sub

    ''' <summary>
    ''' The bitmap is the bar's full size, so pixel coordinates in the tests are relative to the
    ''' bar's top left corner.
    ''' </summary>
    Private Function PaintBar() As Bitmap
        Dim bmp As New Bitmap(_Bar.Width, _Bar.Height)
        _Bar.DrawToBitmap(bmp, New Rectangle(0, 0, _Bar.Width, _Bar.Height))
        Return bmp
    End Function

    ''' <summary>
    ''' Colours are compared as exact ARGB values, so anti-aliased pixels of a near colour are not
    ''' counted.
    ''' </summary>
    Private Shared Function CountPixels(ByVal bmp As Bitmap, ByVal color As Color) As Integer
        Dim count As Integer
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                If bmp.GetPixel(x, y).ToArgb() = color.ToArgb() Then count += 1
            Next
        Next
        Return count
    End Function

    <Fact> Public Sub RangeKeepsValueBetweenMinimumAndMaximum()
        Assert.ThrowsAny(Of Exception)(Sub() _Bar.Minimum = 20)
        Assert.ThrowsAny(Of Exception)(Sub() _Bar.Maximum = -1)
        _Bar.Maximum = 120
        _Bar.Value = 45
        ' Minimum is set last, after Maximum and Value have made room, giving the range 20 to 120
        ' with Value 45.
        _Bar.Minimum = 20
        Assert.ThrowsAny(Of Exception)(Sub() _Bar.Value = 121)
        ' A Maximum below the current Value of 45 is refused, and the next two asserts check that
        ' the refusals changed nothing.
        Assert.ThrowsAny(Of Exception)(Sub() _Bar.Maximum = 44)
        Assert.Equal(45, _Bar.Value)
        Assert.Equal(120, _Bar.Maximum)
        PaintBar()
        ' (45 - 20) / (120 - 20) is 25 percent, compared to six decimal places.
        Assert.Equal(25.0, _Bar.ActualPercentage, 6)

        _Bar.Value = 120
        Assert.Equal(100.0, _Bar.ActualPercentage)
        ' Minimum, Value and Maximum are now all 120, an empty range; the bar is expected to paint
        ' as full, checked one pixel in from the right edge.
        _Bar.Minimum = 120
        Dim bmp As Bitmap = PaintBar()
        Assert.Equal(_Bar.BarColor.ToArgb(), bmp.GetPixel(_Bar.Width - 2, _Bar.Height \ 2).ToArgb())
    End Sub

    <Fact> Public Sub SolidBarFillsOnlyTheDonePart()
        _Bar.BarColor = Color.Blue
        _Bar.Value = 25
        Dim bmp As Bitmap = PaintBar()
        ' At the default size, x 40 falls in the done part and x 200 beyond it.
        Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(40, 14).ToArgb())
        Assert.Equal(_Bar.BackColor.ToArgb(), bmp.GetPixel(200, 14).ToArgb())
        Assert.ThrowsAny(Of Exception)(Sub() _Bar.BarWidth = 0)
        Assert.ThrowsAny(Of Exception)(Sub() _Bar.BarWidth = 101)
        ' The two refused widths leave BarWidth at its default of 5.
        Assert.Equal(5, _Bar.BarWidth)

        ' Each paint must release its offscreen bitmap: 25 paints of 1000 x 1000 would
        ' otherwise keep about 100 MB.
        _Bar.Size = New Size(1000, 1000)
        ' The private memory of the whole process is measured, so the 40 MB margin leaves room for
        ' other allocations; each 1000 x 1000 bitmap at 4 bytes a pixel is about 4 MB.
        Dim before As Long = Process.GetCurrentProcess().PrivateMemorySize64
        For i As Integer = 1 To 25
            ' Refresh paints at once rather than waiting for the message loop.
            _Bar.Refresh()
        Next
        Assert.True(Process.GetCurrentProcess().PrivateMemorySize64 - before < 40 * 1048576L)
    End Sub

    <Theory>
    <InlineData(BarTypeConstants.RoundedSolid)>
    <InlineData(BarTypeConstants.Segmented)>
    <InlineData(BarTypeConstants.Segmented3D)>
    <InlineData(BarTypeConstants.Gradient)>
    <InlineData(BarTypeConstants.Bar)>
    <InlineData(BarTypeConstants.Bar3D)>
    <InlineData(BarTypeConstants.Wave)>
    <InlineData(BarTypeConstants.LED)>
    <InlineData(BarTypeConstants.MovablePoint)>
    <InlineData(BarTypeConstants.BlinkingMovablePoint)>
    <InlineData(BarTypeConstants.MovablePoint3D)>
    Public Sub EachBarTypePaintsItsBar(ByVal barType As BarTypeConstants)
        _Bar.BarType = barType
        _Bar.Value = 50
        Dim bmp As Bitmap = PaintBar()
        ' At least 50 pixels must differ from BackColor, so a bar type that paints nothing fails.
        Assert.True(CountPixels(bmp, _Bar.BackColor) < bmp.Width * bmp.Height - 50)
    End Sub

    <Fact> Public Sub WindowsStandardPaintsTheThemedTrackAndChunk()
        Application.EnableVisualStyles()
        _Bar.BarType = BarTypeConstants.WindowsStandard
        _Bar.Value = 50
        Dim bmp As Bitmap = PaintBar()
        ' At Value 50, x 40 lies in the themed chunk and x 250 in the empty track; all three
        ' colours must differ.
        Dim chunk As Color = bmp.GetPixel(40, 14)
        Dim track As Color = bmp.GetPixel(250, 14)
        Assert.NotEqual(_Bar.BackColor.ToArgb(), chunk.ToArgb())
        Assert.NotEqual(_Bar.BackColor.ToArgb(), track.ToArgb())
        Assert.NotEqual(track.ToArgb(), chunk.ToArgb())
    End Sub

    <Fact> Public Sub WindowsStandardIsRefusedWithoutVisualStyles()
        Application.VisualStyleState = VisualStyles.VisualStyleState.NoneEnabled
        Try
            ' Assert.Throws needs the exact type Exception, unlike ThrowsAny, which also accepts
            ' subclasses.
            Assert.Throws(Of Exception)(Sub() _Bar.BarType = BarTypeConstants.WindowsStandard)
            Assert.Equal(BarTypeConstants.Solid, _Bar.BarType)
        Finally
            ' VisualStyleState is shared by the whole application, so it is restored for the tests
            ' that run after this one.
            Application.VisualStyleState = VisualStyles.VisualStyleState.ClientAndNonClientAreasEnabled
        End Try
    End Sub

    <Fact> Public Sub PromptTextPaintsInItsColourOnlyWhenShown()
        ' A large bold font and wide letters give well over 20 red pixels.
        _Bar.Font = New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold)
        _Bar.PromptText = "WWWW"
        _Bar.PromptTextColor = Color.Red
        Assert.True(CountPixels(PaintBar(), Color.Red) > 20)
        _Bar.ShowText = False
        Assert.Equal(0, CountPixels(PaintBar(), Color.Red))
    End Sub

    <Fact> Public Sub BarFollowsItsStatusBarPanel()
        Dim status As New StatusBar
        status.ShowPanels = True
        For Each width As Integer In New Integer() {100, 150, 200}
            ' With AutoSize None the widths stay fixed, so the third panel starts at 100 + 150 =
            ' 250.
            status.Panels.Add(New StatusBarPanel With {.AutoSize = StatusBarPanelAutoSize.None, .Width = width})
        Next
        _Form.Controls.Add(status)
        _Bar.StatusBarPanel = status.Panels(2)
        ' The bar is inset 3 pixels at the top and bottom and 2 at each side, so 200 - 4 gives a
        ' width of 196.
        Assert.Equal(New Rectangle(250, status.Top + 3, 196, status.Height - 6), _Bar.Bounds)

        Dim oldTop As Integer = status.Top
        ' Growing the form moves the status bar at its bottom down, and the bar is expected to
        ' move with it.
        _Form.Size = New Size(_Form.Width + 100, _Form.Height + 100)
        Assert.True(status.Top > oldTop)
        Assert.Equal(status.Top + 3, _Bar.Top)
    End Sub

    <Fact> Public Sub DesignerWritesOnlyChangedProperties()
        Dim properties As System.ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(_Bar)
        Assert.False(properties("BarColor").ShouldSerializeValue(_Bar))
        Assert.False(properties("BorderType").ShouldSerializeValue(_Bar))
        _Bar.BarColor = Color.Green
        _Bar.BorderType = BorderTypeConstants.Etched
        Assert.True(properties("BarColor").ShouldSerializeValue(_Bar))
        Assert.True(properties("BorderType").ShouldSerializeValue(_Bar))
    End Sub
End Class
