Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms.Themes

''' <summary>
''' OzProgressBar, a multi-purpose progress bar for Visual Basic.
''' </summary>
Public Class OzProgressBar
    Inherits System.Windows.Forms.UserControl

#Region "Enumerations"

    Public Enum PositionConstants
        Left                    'Left
        Center                  'Center
        Right                   'Right
    End Enum

    Public Enum BorderTypeConstants
        None                    'None
        Flat                    'Flat
        Sunken                  'Sunken
        Raised                  'Raised
        DeepSunken              'DeepSunken
        DeepRaised              'DeepRaised
        Bump                    'Bump
        Etched                  'Etched
    End Enum

    Public Enum BarTypeConstants
        WindowsStandard         'Standard look
        RoundedSolid            'Colour is solid but fades to the center in both directions with rounded edges
        Solid                   'Uniform colour throughout
        Segmented               'Segmented with BarColor
        Segmented3D             'Segmented LIKE 3D with BarColor
        Gradient                'Gradient from BackColor to BarColor
        Bar                     'Bar type progress bar
        Bar3D                   'Bar type progress bar like 3D
        Wave                    'Like Wave
        LED                     'Bar filled with LED
        MovablePoint            'Coloured line with movable shape reversing color at movable shape's position
        BlinkingMovablePoint    'Like MovablePoint but movable shape blinks when reversing its color
        MovablePoint3D          'Like MovablePoint but both bar and movable shape like 3D
    End Enum

#End Region

#Region "Private Members"
    ''' <summary>
    ''' WithEvents lets _StatusBar_Resize follow whichever status bar is assigned. Reassigning
    ''' the field in RepositionProgressBar moves the handler to the new bar.
    ''' </summary>
    Private WithEvents _StatusBar As StatusBar

    Private _Minimum As Integer = 0
    Private _Maximum As Integer = 100
    Private _Value As Integer = 0
    Private _ShowValue As Boolean = False
    Private _PromptText As String
    Private _ShowText As Boolean = True
    Private _ShowPercentage As Boolean = False
    Private _BarType As BarTypeConstants = BarTypeConstants.Solid
    Private _TextPosition As PositionConstants = PositionConstants.Center
    ''' <summary>
    ''' Only the literal "{0}" is replaced when drawing, because String.Replace is used rather
    ''' than String.Format. Other braces are drawn as typed, and specifiers such as "{0:N0}" are
    ''' not expanded.
    ''' </summary>
    Private _ValueDisplay As String = "Value: {0}"
    ''' <summary>
    ''' The percentage is formatted with "0", so it is rounded to a whole number. For example, a
    ''' fraction of 0.2525 becomes "25%".
    ''' </summary>
    Private _PercentageDisplay As String = "{0}%"
    Private _PercentagePosition As PositionConstants = PositionConstants.Right
    Private _ValuePosition As PositionConstants = PositionConstants.Left
    Private _BlinkText As Boolean = False
    ''' <summary>
    ''' This copies the ForeColor at construction, normally SystemColors.ControlText, which is
    ''' what ShouldSerializePromptTextColor compares against. Later ForeColor changes do not
    ''' alter the prompt colour.
    ''' </summary>
    Private _PromptTextColor As Color = Me.ForeColor
    Private _BarColor As Color = SystemColors.Highlight
    ''' <summary>
    ''' This holds a fraction from 0 to 1, not a percentage. It is written by Paint and by the
    ''' Value setter.
    ''' </summary>
    Private _ActualPercentage As Double = 0
    ''' <summary>
    ''' This is used only by the Bar and Bar3D types.
    ''' </summary>
    Private _BarWidth As Integer = 5
    Private _BorderType As BorderTypeConstants = BorderTypeConstants.None
    Private _StatusBarPanel As StatusBarPanel

#End Region

#Region "Private variable"
    Private _ThemeInfo As New Themes.ThemeInfo
    ''' <summary>
    ''' The prompt text is drawn only while both this flag and ShowText are True. Reaching
    ''' Maximum sets it True.
    ''' </summary>
    Private _TextIsVisible As Boolean = True

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Properties"

#Region "Design Properties"

#Region "Added Properties"

    'Added property
    Private Function ShouldSerializeStatusBarPanel() As Boolean
        ' The designer finds each ShouldSerialize function by its name and writes the property
        ' only when it returns True. Renaming a property therefore requires renaming its
        ' function.
        Return Not IsNothing(_StatusBarPanel)
    End Function

    <Category("Design"), Description("Target StatusbarPanel for the ProgressBar")> _
    Public Property StatusBarPanel() As StatusBarPanel
        Get
            Return _StatusBarPanel
        End Get

        Set(ByVal Value As StatusBarPanel)
            ' The panel must already belong to a status bar, because its Parent is read at
            ' once. Setting Nothing leaves the control where it is, and later status bar
            ' resizes then do nothing.
            Me._StatusBarPanel = Value
            RepositionProgressBar()
        End Set
    End Property

#End Region

#Region "Added Properties"

    'Added property
    Private Function ShouldSerializeBorderType() As Boolean
        'Only persist if the property has been set to something other than the default value
        Return (Me._BorderType <> BorderTypeConstants.None)
    End Function

    <Category("Design"), Description("Determines the border type for the ProgressBar")> _
    Public Property BorderType() As BorderTypeConstants
        Get
            Return _BorderType
        End Get
        Set(ByVal Value As BorderTypeConstants)
            _BorderType = Value
            Invalidate()
        End Set
    End Property

    'Added property
    Private Function ShouldSerializeBarWidth() As Boolean
        'Only persist if the property has been set to something other than the default value
        Return (Me._BarWidth <> 5)
    End Function

    <Category("Design"), Description("Determines the width of the bar when BarType is BarFlat or Bar3D")> _
    Public Property BarWidth() As Integer
        Get
            Return _BarWidth
        End Get
        Set(ByVal Value As Integer)
            ' The width is limited to 1..100 inclusive. Outside that range the setter throws
            ' and the old width is kept.
            If Value < 1 Or Value > 100 Then
                Throw New Exception("Bar width must be between 1 and 100")
            End If

            _BarWidth = Value
            Invalidate()
        End Set
    End Property

    'Added property
    <Browsable(False)> Public ReadOnly Property ActualPercentage() As Double
        Get
            ' This is the fraction from the last paint scaled to 0..100. It changes only when
            ' Paint runs, except that reaching Maximum in the Value setter sets it to 100 at
            ' once.
            Return (_ActualPercentage * 100)
        End Get
    End Property

    'Added property
    Private Function ShouldSerializeBarColor() As Boolean
        'Only persist if the property has been set to something other than the default value
        Return Not Me._BarColor.Equals(SystemColors.Highlight)
    End Function

    <Category("Design"), Description("Determines the color of the bar when BarType is not WindowsStandard")> _
    Public Property BarColor() As Color
        Get
            Return _BarColor
        End Get
        Set(ByVal Value As Color)
            _BarColor = Value
            Invalidate()
        End Set
    End Property

    'Added property
    Private Function ShouldSerializePromptTextColor() As Boolean
        'Only persist if the property has been set to something other than the default value
        Return Not Me._PromptTextColor.Equals(SystemColors.ControlText)
    End Function

    <Category("Design"), Description("Color of the prompt text")> _
    Public Property PromptTextColor() As Color
        Get
            Return _PromptTextColor
        End Get
        Set(ByVal Value As Color)
            _PromptTextColor = Value
            Invalidate()
        End Set
    End Property

#End Region

#Region "Existing Properties"

    'Existing property
    Private Function ShouldSerializeValuePosition() As Boolean
        'Only persist if the property has been set to something other than the default value
        Return (Me._ValuePosition <> PositionConstants.Left)
    End Function

    <Category("Design"), Description("Determines the position of the value in the ProgressBar")> _
    Public Property ValuePosition() As PositionConstants
        Get
            Return _ValuePosition
        End Get
        Set(ByVal Value As PositionConstants)
            _ValuePosition = Value
            Invalidate()
        End Set
    End Property

    'Existing property
    Private Function ShouldSerializePercentagePosition() As Boolean
        'Only persist if the property has been set to something other than the default value
        Return (Me._PercentagePosition <> PositionConstants.Right)
    End Function

    <Category("Design"), Description("Determines the position of the percentage complete in the ProgressBar")> _
    Public Property PercentagePosition() As PositionConstants
        Get
            Return _PercentagePosition
        End Get
        Set(ByVal Value As PositionConstants)
            _PercentagePosition = Value
            Invalidate()
        End Set
    End Property

    'Existing property
    Private Function ShouldSerializePercentageDisplay() As Boolean
        'Only persist if the property has been set to something other than the default value
        Return Not Me._PercentageDisplay.Equals("{0}%")
    End Function

    <Category("Design"), Description("Determines the display format for the percentage complete")> _
    Public Property PercentageDisplay() As String
        Get
            Return _PercentageDisplay
        End Get
        Set(ByVal Value As String)
            _PercentageDisplay = Value
            Invalidate()
        End Set
    End Property

    'Existing property
    Private Function ShouldSerializeValueDisplay() As Boolean
        'Only persist if the property has been set to something other than the default value
        Return Not Me._ValueDisplay.Equals("Value: {0}")
    End Function

    <Category("Design"), Description("Determines the display format of the value property")> _
    Public Property ValueDisplay() As String
        Get
            Return _ValueDisplay
        End Get
        Set(ByVal Value As String)
            _ValueDisplay = Value
            Invalidate()
        End Set
    End Property

    'Existing property
    Private Function ShouldSerializeTextPosition() As Boolean
        'Only persist if the property has been set to something other than the default value
        Return (Me._TextPosition <> PositionConstants.Center)
    End Function

    <Category("Design"), Description("Determines the position of the text in the ProgressBar")> _
    Public Property TextPosition() As PositionConstants
        Get
            Return _TextPosition
        End Get
        Set(ByVal Value As PositionConstants)
            _TextPosition = Value
            Invalidate()
        End Set
    End Property


    'Existing property
    Private Function ShouldSerializeBarType() As Boolean
        'Only persist if the property has been set to something other than the default value
        Return (Me._BarType <> BarTypeConstants.Solid)
    End Function

    <Category("Design"), Description("Determines the type of bar to be displayed on the ProgressBar")> _
    Public Property BarType() As BarTypeConstants
        Get
            Return _BarType
        End Get
        Set(ByVal Value As BarTypeConstants)
            'If the user select BarTypeConstants.WindowsStandard, check if the theme is enabled for the current application
            If (Value = BarTypeConstants.WindowsStandard And _
                Not (UxTheme.IsAppThemed And UxTheme.IsThemeActive)) Then
                'themes not enabled for this application; throw an exception
                'Note we could simply ignore it and let the ProgressBar control draw the bars 
                'itself. This is up to you. Just replace the Throw statement line to your own 
                'code.
                Throw New Exception("Themes are not enabled for this application")
            End If
            _BarType = Value
            Invalidate()
        End Set
    End Property

    'Existing property
    Private Function ShouldSerializeShowPercentage() As Boolean
        Return _ShowPercentage
    End Function

    <Category("Design"), Description("Determines if percentage complete is shown on the ProgressBar")> _
    Public Property ShowPercentage() As Boolean
        Get
            Return _ShowPercentage
        End Get
        Set(ByVal Value As Boolean)
            _ShowPercentage = Value
            Invalidate()
        End Set
    End Property

    'Existing property
    Private Function ShouldSerializeMinimum() As Boolean
        Return (Me._Minimum <> 0)
    End Function

    <Category("Design"), Description("Minimum value for the ProgressBar")> _
    Public Property Minimum() As Integer
        Get
            Return _Minimum
        End Get
        Set(ByVal Value As Integer)
            ' Minimum <= Value <= Maximum is kept by all three setters, so the order of
            ' assignment matters. To move 0..100 to 200..300, set Maximum, then Value, then
            ' Minimum. To move a range down, set Minimum, then Value, then Maximum.
            If Value > _Maximum Then
                Throw New Exception("ProgressBar Minimum cannot be greater " & _
                                    "than the Maximum : Value is " & Value)
            End If
            If Value > _Value Then
                Throw New Exception("ProgressBar Minimum cannot be greater " & _
                                    "than the Value : Value is " & Value)
            End If
            _Minimum = Value
            Invalidate()
        End Set
    End Property


    'Existing property
    Private Function ShouldSerializeMaximum() As Boolean
        Return (Me._Maximum <> 100)
    End Function

    <Category("Design"), Description("Maximum value for the ProgressBar")> _
    Public Property Maximum() As Integer
        Get
            Return _Maximum
        End Get
        Set(ByVal Value As Integer)
            If Value < _Minimum Then
                Throw New Exception("ProgressBar Maximum cannot be less " & _
                                    "than the Minimum : Value is " & Value)
            End If
            If Value < _Value Then
                Throw New Exception("ProgressBar Maximum cannot be less " & _
                                    "than the Value : Value is " & Value)
            End If
            _Maximum = Value
            Invalidate()
        End Set
    End Property

    'Existing property
    Private Function ShouldSerializeValue() As Boolean
        Return (Me._Value <> 0)
    End Function

    <Category("Design"), Description("Value for the ProgressBar")> _
    Public Property Value() As Integer
        Get
            Return _Value
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range values throw and leave the old value in place. Values within the
            ' range are never clamped.
            If Value < _Minimum Or Value > _Maximum Then
                Throw New Exception("ProgressBar value must be between " & _
                                    _Minimum & " and " & _
                                    _Maximum & _
                                    " : Value is " & Value)
            Else
                _Value = Value
                ' Only at Maximum is the fraction set here, so ActualPercentage reads 100
                ' before the repaint. Any other value is reflected only after the next paint.
                If _Value = _Maximum Then
                    _TextIsVisible = True
                    _ActualPercentage = 1
                End If
                Invalidate()
            End If
        End Set
    End Property

    'Existing property
    Private Function ShouldSerializeShowValue() As Boolean
        Return _ShowValue
    End Function

    <Category("Design"), Description("Determines if the value is shown on the ProgressBar")> _
    Public Property ShowValue() As Boolean
        Get
            Return _ShowValue
        End Get
        Set(ByVal Value As Boolean)
            _ShowValue = Value
            Invalidate()
        End Set
    End Property

    'Existing property
    Private Function ShouldSerializePromptText() As Boolean
        ' Any non-Nothing prompt is persisted, including an empty string.
        Return Not IsNothing(_PromptText)
    End Function

    'Existing property
    <Browsable(True), Category("Design"), Description("Text for the ProgressBar")> _
    Public Property PromptText() As String
        Get
            Return _PromptText
        End Get
        Set(ByVal Value As String)
            _PromptText = Value
            Invalidate()
        End Set
    End Property


    'Existing property
    Private Function ShouldSerializeShowText() As Boolean
        ' ShowText defaults to True, so it is written only when turned off.
        Return Not _ShowText
    End Function

    <Category("Design"), Description("Determines if the text is shown on the ProgressBar")> _
    Public Property ShowText() As Boolean
        Get
            Return _ShowText
        End Get
        Set(ByVal Value As Boolean)
            _ShowText = Value
            Invalidate()
        End Set
    End Property

#End Region

#Region "Overridden Properties"

    'Overridden property
    <Browsable(False)> Public Overrides Property BackgroundImage() As System.Drawing.Image
        Get
        End Get
        Set(ByVal Value As System.Drawing.Image)
        End Set
    End Property
    'Overridden property
    <Browsable(False)> Public Overrides Property AutoScroll() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    'Overridden property
    <Browsable(False)> Public Property AutoScrollMargin() As System.Drawing.Size
        Get
        End Get
        Set(ByVal Value As System.Drawing.Size)
        End Set
    End Property

    'Overridden property
    <Browsable(False)> Public Property AutoScrollMinSize() As System.Drawing.Size
        Get
        End Get
        Set(ByVal Value As System.Drawing.Size)
        End Set
    End Property

    'Overridden property
    <Browsable(False)> Public Overrides Property ContextMenu() As System.Windows.Forms.ContextMenu
        Get
        End Get
        Set(ByVal Value As System.Windows.Forms.ContextMenu)
        End Set
    End Property

#End Region

#End Region

#End Region

#Region "Methods"
    ''' <summary>
    ''' Left is the sum of the widths of the panels before the target and is not offset by the
    ''' status bar's own Left. The placement therefore matches only when the status bar starts
    ''' at x 0 in the same parent as this control, as when docked. For example, panels of 100
    ''' and 150 followed by a 200 px target on a bar at Top 400 and 22 high give Left 250, Top
    ''' 403, Width 196 and Height 16.
    ''' </summary>
    Private Sub RepositionProgressBar()
        'repositions and resizes progress bar control
        If Not IsNothing(_StatusBarPanel) Then
            Dim intStart As Integer
            Dim objPanel As StatusBarPanel

            'create reference to status bar the
            'progress bar is contained in
            _StatusBar = _StatusBarPanel.Parent

            'calculate total width of all panels
            'which occur before target panel
            For Each objPanel In _StatusBar.Panels
                ' Panels are matched by reference, not by text or width. If the target is not
                ' in the collection, Left becomes the total width of all panels.
                If (objPanel Is _StatusBarPanel) Then Exit For
                intStart = intStart + objPanel.Width
            Next

            'set position and size of control
            'to occupy the same area as the target
            'panel of the host status bar
            With Me
                .Left = intStart
                .Top = _StatusBar.Top + 3
                .Width = _StatusBarPanel.Width - 4
                .Height = _StatusBar.Height - 6
            End With
        End If
    End Sub

    ''' <summary>
    ''' Everything is drawn into an offscreen bitmap of the control's size and copied to the
    ''' screen in one DrawImage call at the end. Any exception, such as creating a bitmap for a
    ''' zero width or height, is caught and that paint shows nothing new.
    ''' </summary>
    Private Sub OzProgressBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Try
            ' Support double buffering
            Dim ozpBMP As New Bitmap(Me.Width, Me.Height)
            Dim g As Graphics = Graphics.FromImage(ozpBMP)

            Dim intMinMaxDiff As Integer
            Dim iBarWidth As Integer
            Dim rectfText As RectangleF
            Dim rectComplete As Rectangle
            Dim rectBar As Rectangle

            'Define the background colour
            g.Clear(Me.BackColor)
            'Set the smoothing mode for the image
            g.SmoothingMode = SmoothingMode.AntiAlias

            'Get the string format for formatting the text
            Dim stFormat As StringFormat = StringFormat.GenericDefault
            ' Vertical centring is shared by all three strings. Horizontal alignment is set
            ' again before each DrawString, so each alignment Select must stay before its
            ' draw.
            stFormat.LineAlignment = StringAlignment.Center

            'Define the client rectangle
            rectComplete = New Rectangle(0, 0, ozpBMP.Width, ozpBMP.Height)

            'Calzulate the percentage complete
            intMinMaxDiff = _Maximum - _Minimum
            If intMinMaxDiff > 0 Then
                ' The VB "/" operator gives a Double here, so the fraction is exact before it
                ' is scaled. For example, Minimum 20, Maximum 120 and Value 45 give 25 / 100 =
                ' 0.25. On a 313 px wide control the bar is then 313 * 0.25 = 78.25, stored as
                ' 78 px.
                _ActualPercentage = (_Value - _Minimum) / intMinMaxDiff
            Else
                ' When Maximum equals Minimum there is no range to divide by, so the bar is
                ' shown full instead of dividing by zero.
                _ActualPercentage = 1
            End If
            'Define the width of the progress bar
            iBarWidth = ozpBMP.Width * _ActualPercentage
            'Define the bar rectangle, which depends on the bar type.
            rectBar = New Rectangle(1, 1, iBarWidth, ozpBMP.Height - 2)

            'When the actual percentage is zero, only the empty bar is drawn
            If Not _ActualPercentage > 0 Then
                ' At zero only the empty track is drawn, and only for the types listed here.
                ' Solid, Gradient, Segmented, Segmented3D, Bar, Bar3D, RoundedSolid and
                ' BlinkingMovablePoint show just background, border and text.
                Select Case _BarType
                    ' The empty themed track is drawn here without the theme check used in the
                    ' filled branch.
                    Case BarTypeConstants.WindowsStandard
                        'Themes not enabled-if the windows theme is enabled-by indicating StatusBarPanel windows
                        'them handle the operation of ProgressBar
                        _ThemeInfo("PROGRESS").Parts("BAR").DrawBackground(g, rectComplete)

                    Case BarTypeConstants.LED
                        Dim intDiameter As Integer
                        Dim Yline As Integer
                        Dim intLeds As Integer
                        Dim X As Integer

                        'Size of the diameter of each LED
                        intDiameter = ozpBMP.Height - 5

                        'Draw the background LEDs first
                        Yline = 2   'each is offset from the top
                        ' At width 313 and height 29, the diameter is 24 and 313 / 24 = 13.04
                        ' rounds to 13. The loop from 0 to 13 draws 14 bulbs.
                        intLeds = ozpBMP.Width / intDiameter
                        For X = 0 To intLeds
                            Dim gpath As New GraphicsPath
                            'Create Ellipse
                            rectBar = New Rectangle(X * intDiameter + 2, Yline + 2, _
                                                    intDiameter - 4, intDiameter - 4)
                            gpath.AddEllipse(rectBar)

                            'Create the gradient path brush and draw it
                            Dim pgbrush As New PathGradientBrush(gpath)
                            ' The gradient centre is placed one third of the way across and
                            ' down, giving a highlight toward the top left. For a 20 px bulb
                            ' at (2, 4) the centre is (8.67, 10.67).
                            pgbrush.CenterPoint = New PointF((rectBar.Right - rectBar.Left) / 3 + rectBar.Left, (rectBar.Bottom - rectBar.Top) / 3 + rectBar.Top)
                            pgbrush.CenterColor = System.Drawing.Color.White
                            pgbrush.SurroundColors = New System.Drawing.Color() {SystemColors.GrayText}
                            ' A PathGradientBrush paints only inside its path, so filling the
                            ' bounding rectangle draws just the ellipse.
                            g.FillRectangle(pgbrush, rectBar)
                            pgbrush.Dispose()
                            gpath.Dispose()
                        Next

                    Case BarTypeConstants.Wave, BarTypeConstants.MovablePoint
                        ' The empty Wave and MovablePoint show only the flat centre line.
                        g.DrawLine(New Pen(_BarColor), New PointF(2, ozpBMP.Height / 2), New PointF(ozpBMP.Width, ozpBMP.Height / 2))

                    ' The empty MovablePoint3D shows only the etched centre line without the
                    ' progress mark.
                    Case BarTypeConstants.MovablePoint3D
                        Dim rectThickLine As Rectangle

                        'Draw the thickline parallel to the center of the bar
                        'To draw thicklines, start by rectangle defininf the rectangle in which it will be drawn
                        rectThickLine = New Rectangle(1, ozpBMP.Height / 2, ozpBMP.Width, 2)
                        'Draw the first thickline
                        ControlPaint.DrawBorder3D(g, rectThickLine, Border3DStyle.Etched, Border3DSide.Top)

                End Select
            Else
                ' A tiny fraction can round to 0 px, for example 0.001 * 313 = 0.3, giving 0.
                ' In that case nothing of the bar is drawn, not even the empty shapes of the
                ' zero branch. This guard also keeps the gradient brush rectangles non-empty,
                ' which LinearGradientBrush requires.
                If iBarWidth > 0 Then
                    'Draw the bar
                    Select Case _BarType
                        ' Themes are checked again on every paint. When they are off, this
                        ' type draws nothing but the border and text.
                        Case BarTypeConstants.WindowsStandard
                            'Themes not enabled-if the windows theme is enabled-by indicating StatusBarPanel windows
                            'them handle the operation of ProgressBar
                            If (UxTheme.IsAppThemed And UxTheme.IsThemeActive) Then
                                _ThemeInfo("PROGRESS").Parts("BAR").DrawBackground(g, rectComplete)
                                rectBar = New Rectangle(1, 1, iBarWidth, ozpBMP.Height - 2)
                                _ThemeInfo("PROGRESS").Parts("CHUNK").DrawBackground(g, rectBar)
                            End If

                        Case BarTypeConstants.Solid
                            'draw solid bar
                            g.FillRectangle(New System.Drawing.SolidBrush(_BarColor), rectBar)

                        Case BarTypeConstants.Segmented
                            Dim X As Integer
                            Dim segmentheight As Integer
                            Dim intSegments As Integer

                            'Draw a segmented control
                            segmentheight = ozpBMP.Height
                            ' The segment pitch equals the control height. For example,
                            ' iBarWidth 78 and height 29 give 78 / 29 - 1 = 1.69, rounded to
                            ' 2. The loop from 0 to 2 then draws 3 segments at x 0, 29 and 58.
                            intSegments = iBarWidth / segmentheight - 1
                            For X = 0 To intSegments
                                ' Each segment is 0.7 of the pitch wide, leaving a gap of 30%.
                                ' At height 29 that is 20 px of colour per 29 px.
                                rectBar = New Rectangle(X * segmentheight, 2, 0.7 * segmentheight, ozpBMP.Height - 2)
                                g.FillRectangle(New System.Drawing.SolidBrush(_BarColor), rectBar)
                            Next X

                        Case BarTypeConstants.Gradient
                            ' The brush spans only the filled part, so the colour always runs
                            ' from BackColor at the left to full BarColor at the current end
                            ' of the bar.
                            g.FillRectangle(New System.Drawing.Drawing2D.LinearGradientBrush(rectBar, BackColor, _BarColor, System.Drawing.Drawing2D.LinearGradientMode.Horizontal), rectBar)

                        Case BarTypeConstants.Bar
                            'Draw the Bar bar
                            rectBar = New Rectangle(iBarWidth - _BarWidth, 2, _BarWidth, ozpBMP.Height - 2)
                            g.FillRectangle(New System.Drawing.SolidBrush(_BarColor), rectBar)

                        Case BarTypeConstants.Bar3D
                            'Draw the Bar bar
                            rectBar = New Rectangle(iBarWidth - _BarWidth, 2, _BarWidth, ozpBMP.Height - 2)
                            g.FillRectangle(New System.Drawing.SolidBrush(_BarColor), rectBar)
                            'Then draw the 3D effect
                            ControlPaint.DrawBorder3D(g, rectBar, Border3DStyle.RaisedOuter)

                        Case BarTypeConstants.Wave
                            'Draw the waved bar
                            If _ActualPercentage = 1 Then
                                g.DrawLine(New Pen(_BarColor), New PointF(2, _
                                           ozpBMP.Height / 2), New PointF(ozpBMP.Width, _
                                           ozpBMP.Height / 2))
                            Else
                                g.DrawLine(New Pen(_BarColor), New PointF(2, _
                                           ozpBMP.Height / 2), New PointF(iBarWidth - 5, _
                                           ozpBMP.Height / 2))
                                g.DrawLine(New Pen(_BarColor), New PointF(iBarWidth - 5, _
                                           ozpBMP.Height / 2), New PointF(iBarWidth - 2, _
                                           ozpBMP.Height - 3))
                                g.DrawLine(New Pen(_BarColor), New PointF(iBarWidth - 2, _
                                           ozpBMP.Height - 3), New PointF(iBarWidth + 2, _
                                           3))
                                g.DrawLine(New Pen(_BarColor), New PointF(iBarWidth + 2, 3), New PointF(iBarWidth + 5, ozpBMP.Height / 2))
                                g.DrawLine(New Pen(_BarColor), New PointF(iBarWidth + 5, ozpBMP.Height / 2), New PointF(ozpBMP.Width, _
                                           ozpBMP.Height / 2))
                            End If

                        Case BarTypeConstants.BlinkingMovablePoint
                            'Draw the progress bar
                            Dim iSquareSize As Integer
                            Dim iMovementUpDown As Integer
                            ' Static keeps the blink state between paints of this control. It
                            ' flips on every paint where Value is a multiple of 25, not once
                            ' per value change. A value of 50 that is repainted twice, for
                            ' example by a resize, flips twice and ends where it started.
                            Static blnBlink As Boolean

                            'Draw the rectangle in the center of the progress bar
                            g.DrawLine(New Pen(_BarColor), New PointF(2, _
                                       ozpBMP.Height / 2), New PointF(ozpBMP.Width, _
                                       ozpBMP.Height / 2))
                            ' The point is Height - 15 across with its top at 7, so at height
                            ' 29 it is 14 px wide and spans y 7 to 21, centred on iBarWidth.
                            ' The small blink state is inset 2 px on each side.
                            iSquareSize = ozpBMP.Height - 15
                            iMovementUpDown = 7
                            'Draw the Movable point
                            Dim gPath_BlinkingMovablePoint As New GraphicsPath
                            If _Value Mod 25 = 0 Then
                                blnBlink = Not blnBlink
                            End If

                            If blnBlink Then
                                'Create ellipse
                                rectBar = New Rectangle(iBarWidth - iSquareSize / 2, _
                                                      iMovementUpDown, _
                                                      iSquareSize, iSquareSize)
                            Else
                                'Create ellipse
                                rectBar = New Rectangle(iBarWidth - iSquareSize / 2 + 2, _
                                                      iMovementUpDown + 2, _
                                                      iSquareSize - 4, iSquareSize - 4)

                            End If

                            gPath_BlinkingMovablePoint.AddEllipse(rectBar)

                            'Create the gradient path brush and draw it
                            Dim PGBrush_BlinkingMovablePoint As New PathGradientBrush(gPath_BlinkingMovablePoint)
                            PGBrush_BlinkingMovablePoint.CenterPoint = New _
                                PointF((rectBar.Right - rectBar.Left) / 3 + rectBar.Left, _
                                       (rectBar.Bottom - rectBar.Top) / 3 + rectBar.Top)
                            PGBrush_BlinkingMovablePoint.CenterColor = Color.White
                            PGBrush_BlinkingMovablePoint.SurroundColors = New System.Drawing.Color() {_BarColor}
                            g.FillRectangle(PGBrush_BlinkingMovablePoint, rectBar)
                            g.DrawEllipse(New System.Drawing.Pen(_BarColor), rectBar)
                            PGBrush_BlinkingMovablePoint.Dispose()
                            gPath_BlinkingMovablePoint.Dispose()

                        Case BarTypeConstants.MovablePoint
                            Dim iSquareSize As Integer
                            Dim iMovementUpDown As Integer
                            Dim gPath_MovablePoint As GraphicsPath
                            Dim PGBrush_MovablePoint As PathGradientBrush
                            'Draw the rectangle in the center of the progress bar
                            g.DrawLine(New Pen(_BarColor), New PointF(2, _
                                       ozpBMP.Height / 2), New PointF(ozpBMP.Width, _
                                       ozpBMP.Height / 2))
                            iSquareSize = ozpBMP.Height - 15
                            iMovementUpDown = 7

                            'Draw the movable point
                            gPath_MovablePoint = New GraphicsPath

                            'Create ellipse
                            rectBar = New Rectangle(iBarWidth - iSquareSize / 2, _
                                                  iMovementUpDown, _
                                                  iSquareSize, iSquareSize)


                            gPath_MovablePoint.AddEllipse(rectBar)

                            'Create the gradient path brush and draw it
                            PGBrush_MovablePoint = New PathGradientBrush(gPath_MovablePoint)
                            PGBrush_MovablePoint.CenterPoint = New PointF((rectBar.Right - rectBar.Left) / 3 + rectBar.Left, _
                                                                          (rectBar.Bottom - rectBar.Top) / 3 + rectBar.Top)
                            PGBrush_MovablePoint.CenterColor = Color.White
                            PGBrush_MovablePoint.SurroundColors = New System.Drawing.Color() {_BarColor}
                            g.FillRectangle(PGBrush_MovablePoint, rectBar)
                            g.DrawEllipse(New System.Drawing.Pen(_BarColor), rectBar)
                            PGBrush_MovablePoint.Dispose()
                            gPath_MovablePoint.Dispose()

                        ' This type draws no point, only the etched centre line and an etched
                        ' vertical mark at the progress position.
                        Case BarTypeConstants.MovablePoint3D
                            Dim rectThickLine As Rectangle
                            Dim rectLongThickLine As Rectangle

                            'Draw the ticklines, the one parallel to the center of the bar and this small one
                            'used to seperate progress and regress
                            'To draw thicklines, start by rectangle defininf the rectangle in which it will be drawn
                            rectThickLine = New Rectangle(1, ozpBMP.Height / 2, ozpBMP.Width, 2)
                            'The thickline on the left side of the movable point
                            rectLongThickLine = New Rectangle(iBarWidth, 1, 2, ozpBMP.Height - 2)
                            'Draw the first thickline
                            ControlPaint.DrawBorder3D(g, rectThickLine, Border3DStyle.Etched, Border3DSide.Top)
                            'Left border
                            ControlPaint.DrawBorder3D(g, rectLongThickLine, Border3DStyle.Etched, Border3DSide.Left)

                        Case BarTypeConstants.RoundedSolid
                            Dim factor As Double = 0.7      'used to darken a colour
                            Dim ctop As Color               'top part of the round
                            Dim cbottom As Color            'bottom part of the round
                            Dim rect1 As Rectangle
                            Dim rect2 As Rectangle

                            'Define colours for rounding effect
                            ctop = _BarColor
                            ' FromArgb with three components returns an opaque colour, so any
                            ' alpha in BarColor is dropped from the dark shade. For example,
                            ' BarColor (200, 100, 50) gives (140, 70, 35).
                            cbottom = System.Drawing.Color.FromArgb(CInt(_BarColor.R * factor), CInt(_BarColor.G * factor), CInt(_BarColor.B * factor))

                            ' The top half shades from BarColor down to the dark colour, and
                            ' the lower part shades back, so the darkest band runs across the
                            ' middle.
                            rect1 = New Rectangle(1, 1, iBarWidth, ozpBMP.Height / 2)
                            rect2 = New Rectangle(1, ozpBMP.Height / 2, iBarWidth, ozpBMP.Height - 2)
                            g.FillRectangle(New LinearGradientBrush(rect1, ctop, cbottom, LinearGradientMode.Vertical), rect1)
                            g.FillRectangle(New LinearGradientBrush(rect2, cbottom, ctop, LinearGradientMode.Vertical), rect2)

                        ' The off and on bulbs are each rendered once into small bitmaps and
                        ' stamped along the bar. At height 29 each bulb is 20 px on a 24 px
                        ' pitch, at y 4. iBarWidth 78 gives 78 / 24 - 1 = 2.25, rounded to 2,
                        ' so 3 lit bulbs.
                        Case BarTypeConstants.LED
                            Dim diameter As Integer
                            Dim rMapOff As Bitmap       'This is the ellipse which represents a background bulb (LED)
                            Dim rMapOn As Bitmap        'This is the ellipse which represents a foreground bulb (LED)
                            Dim g1 As Graphics
                            Dim g2 As Graphics

                            'Size of the diameter of each LED
                            diameter = ozpBMP.Height - 5
                            ' Both bitmaps match the drawn bulb size, so DrawImage stamps them
                            ' unscaled.
                            rMapOff = New Bitmap(diameter - 4, diameter - 4)
                            rMapOn = New Bitmap(diameter - 4, diameter - 4)
                            g1 = System.Drawing.Graphics.FromImage(rMapOff)
                            g2 = System.Drawing.Graphics.FromImage(rMapOn)

                            'Draw the off LED (background)
                            Dim gPath_off As New GraphicsPath
                            Dim rect_off As Rectangle
                            'Create Ellipse
                            rect_off = New Rectangle(0, 0, rMapOff.Width, _
                                                  rMapOn.Height)
                            gPath_off.AddEllipse(rect_off)
                            'Create the gradient path brush and draw it
                            Dim pgbrush_off As New PathGradientBrush(gPath_off)
                            pgbrush_off.CenterPoint = New PointF((rect_off.Right - rect_off.Left) / 3 + rect_off.Left, (rect_off.Bottom - rect_off.Top) / 3 + rect_off.Top)
                            pgbrush_off.CenterColor = System.Drawing.Color.White
                            pgbrush_off.SurroundColors = New System.Drawing.Color() {SystemColors.GrayText}
                            g1.FillRectangle(pgbrush_off, rect_off)

                            'Draw the on LED (Foreground)
                            Dim gPath_on As New GraphicsPath
                            Dim rect_on As Rectangle
                            'Create Ellipse
                            rect_on = New Rectangle(0, 0, rMapOn.Width, _
                                                  rMapOn.Height)
                            gPath_on.AddEllipse(rect_on)
                            'Create the gradient path brush and draw it
                            Dim pgbrush_on As New PathGradientBrush(gPath_on)
                            pgbrush_on.CenterPoint = New PointF((rect_on.Right - rect_on.Left) / 3 + rect_on.Left, (rect_on.Bottom - rect_on.Top) / 3 + rect_on.Top)
                            pgbrush_on.CenterColor = System.Drawing.Color.White
                            pgbrush_on.SurroundColors = New System.Drawing.Color() {_BarColor}
                            g2.FillRectangle(pgbrush_on, rect_on)

                            'Draw the background LEDs first
                            Dim iLedsDown As Integer
                            Dim Yline As Integer
                            Dim intLeds As Integer
                            Dim X As Integer

                            Yline = 2   'each is offset from the top
                            iLedsDown = 2
                            intLeds = (iBarWidth / diameter) - 1
                            ' The off row always spans the whole width. At width 313 this is
                            ' 313 / 24 - 1 = 12.04, rounded to 12, so 13 bulbs ending at x
                            ' 310.
                            For X = 0 To ozpBMP.Width / diameter - 1
                                rectBar = New Rectangle(X * diameter + 2, Yline + iLedsDown, diameter - 4, diameter - 4)
                                g.DrawImage(rMapOff, rectBar)
                            Next

                            'Draw the foreground LEDs - use for actual percentage
                            For X = 0 To intLeds
                                rectBar = New Rectangle(X * diameter + 2, Yline + iLedsDown, diameter - 4, diameter - 4)
                                g.DrawImage(rMapOn, rectBar)
                            Next
                            pgbrush_off.Dispose()
                            pgbrush_on.Dispose()
                            gPath_off.Dispose()
                            gPath_on.Dispose()
                            g1.Dispose()
                            g2.Dispose()
                            rMapOff.Dispose()
                            rMapOn.Dispose()

                        ' Segments are Height - 3 apart and 4 px smaller than that. At height
                        ' 29 they are 22 px squares on a 26 px pitch, and 78 px of progress
                        ' gives 78 / 26 - 1 = 2, so 3 segments.
                        Case BarTypeConstants.Segmented3D
                            Dim segmentSize As Integer
                            Dim rMapSegment As Bitmap       'This is the shape which represents a segment
                            Dim g1 As Graphics

                            'Size of each segment
                            segmentSize = ozpBMP.Height - 3
                            rMapSegment = New Bitmap(segmentSize - 4, segmentSize - 4)
                            g1 = System.Drawing.Graphics.FromImage(rMapSegment)

                            'Draw the segment
                            Dim gPath_Segment As New GraphicsPath
                            Dim rect_Segment As Rectangle
                            'Create rectangle
                            rect_Segment = New Rectangle(0, 0, rMapSegment.Width, _
                                                  rMapSegment.Height)
                            gPath_Segment.AddRectangle(rect_Segment)
                            'Create the gradient path brush and draw it
                            Dim pgbrush_Segment As New PathGradientBrush(gPath_Segment)
                            pgbrush_Segment.CenterPoint = New PointF((rect_Segment.Right - rect_Segment.Left) / 3 + rect_Segment.Left, (rect_Segment.Bottom - rect_Segment.Top) / 3 + rect_Segment.Top)
                            pgbrush_Segment.CenterColor = System.Drawing.Color.White
                            pgbrush_Segment.SurroundColors = New System.Drawing.Color() {_BarColor}
                            g1.FillRectangle(pgbrush_Segment, rect_Segment)
                            g1.DrawRectangle(New System.Drawing.Pen(_BarColor), rect_Segment)

                            Dim iSegmentsDown As Integer
                            Dim intSegments As Integer
                            Dim X As Integer

                            iSegmentsDown = 1
                            intSegments = iBarWidth / segmentSize - 1

                            'Draw the segments - use for actual percentage
                            For X = 0 To intSegments
                                rectBar = New Rectangle(X * segmentSize + 2, iSegmentsDown + 2, _
                                                        segmentSize - 4, segmentSize - 4)
                                g.DrawImage(rMapSegment, rectBar)
                            Next
                            pgbrush_Segment.Dispose()
                            gPath_Segment.Dispose()
                            g1.Dispose()
                            rMapSegment.Dispose()

                    End Select
                End If
            End If

            'Draw the border - depends on the border type
            Select Case _BorderType
                Case BorderTypeConstants.None
                Case BorderTypeConstants.Flat
                    ' The border is drawn after the bar and before the text, so it covers the
                    ' bar edges but not the text. Sunken and Raised use the Outer styles, and
                    ' DeepSunken and DeepRaised use the full styles.
                    ControlPaint.DrawBorder3D(g, rectComplete, (Border3DStyle.Flat))
                Case BorderTypeConstants.Sunken
                    ControlPaint.DrawBorder3D(g, rectComplete, (Border3DStyle.SunkenOuter))
                Case BorderTypeConstants.Raised
                    ControlPaint.DrawBorder3D(g, rectComplete, (Border3DStyle.RaisedOuter))
                Case BorderTypeConstants.DeepSunken
                    ControlPaint.DrawBorder3D(g, rectComplete, (Border3DStyle.Sunken))
                Case BorderTypeConstants.DeepRaised
                    ControlPaint.DrawBorder3D(g, rectComplete, (Border3DStyle.Raised))
                Case BorderTypeConstants.Bump
                    ControlPaint.DrawBorder3D(g, rectComplete, (Border3DStyle.Bump))
                Case BorderTypeConstants.Etched
                    ControlPaint.DrawBorder3D(g, rectComplete, (Border3DStyle.Etched))
            End Select

            'Draw text, depends on the ones which are visible
            'Define the rectangle the text is drawn in
            rectfText = New RectangleF(10, 1, ozpBMP.Width - 22, ozpBMP.Height - 2)

            'This displays the percentage complete.
            If _ShowPercentage Then
                'Set text alignment for displaying the percentage complete on the progress bar
                Select Case _PercentagePosition
                    ' All three strings share one rectangle, inset 10 px on the left and 12 px
                    ' on the right, which is x 10..301 at width 313. Strings given the same
                    ' position overlap. They are drawn in the order percentage, value, prompt,
                    ' so the prompt ends on top.
                    Case PositionConstants.Left
                        stFormat.Alignment = StringAlignment.Near
                    Case PositionConstants.Center
                        stFormat.Alignment = StringAlignment.Center
                    Case PositionConstants.Right
                        stFormat.Alignment = StringAlignment.Far
                End Select
                'Draw the percentage complet string
                g.DrawString(_PercentageDisplay.Replace("{0}", (_ActualPercentage * 100).ToString("0")), Me.Font, _
                        New System.Drawing.SolidBrush(Me.ForeColor), rectfText, stFormat)
            End If

            'This displays the current progress bar value.
            'Paint the value on the progress bar
            If _ShowValue Then
                'Set text alignment for displaying the current progress bar value
                Select Case _ValuePosition
                    Case PositionConstants.Left
                        stFormat.Alignment = StringAlignment.Near
                    Case PositionConstants.Center
                        stFormat.Alignment = StringAlignment.Center
                    Case PositionConstants.Right
                        stFormat.Alignment = StringAlignment.Far
                End Select
                'Draw the value string
                g.DrawString(_ValueDisplay.Replace("{0}", _Value), Me.Font, _
                        New System.Drawing.SolidBrush(Me.ForeColor), rectfText, stFormat)
            End If

            'Draw the prompt text i.e. the string that can be displayed in any color of the programmer
            'choice.
            'This will be displayed only if the user wants to show it(ShowText) and the
            'flag(_TextIsVisible) which states    the text should be visible at the time is true
            If (_ShowText And (_TextIsVisible = True)) Then
                'Set text alignment for displaying the prompt text.
                Select Case _TextPosition
                    Case PositionConstants.Left
                        stFormat.Alignment = StringAlignment.Near
                    Case PositionConstants.Center
                        stFormat.Alignment = StringAlignment.Center
                    Case PositionConstants.Right
                        stFormat.Alignment = StringAlignment.Far
                End Select
                'Draw the prompt text string
                g.DrawString(_PromptText, Me.Font, _
                        New System.Drawing.SolidBrush(_PromptTextColor), rectfText, stFormat)
            End If
            'Display everything
            e.Graphics.DrawImage(ozpBMP, 0, 0)
            stFormat.Dispose()
            g.Dispose()
            ozpBMP.Dispose()
        Catch x As Exception
        End Try
    End Sub

    Private Sub OzProgressBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Every drawn size depends on the control size, so a resize must repaint the whole
        ' bar.
        Invalidate()
    End Sub

    Private Sub OzProgressBar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These styles take effect when the control first loads and are applied by
        ' UpdateStyles. With AllPaintingInWmPaint and UserPaint the background erase is
        ' skipped and Paint draws everything.
        SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        UpdateStyles()
    End Sub

    ''' <summary>
    ''' The text size depends on the font, so a font change needs a full repaint.
    ''' </summary>
    Private Sub OzProgressBar_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
        Invalidate()
    End Sub

    ''' <summary>
    ''' This keeps the control over its panel when the status bar resizes and panel widths
    ''' change. A panel width change alone does not trigger it.
    ''' </summary>
    Private Sub _StatusBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles _StatusBar.Resize
        RepositionProgressBar()
    End Sub

#End Region

End Class
