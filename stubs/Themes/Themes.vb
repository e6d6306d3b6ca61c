' Stand-in for System.Windows.Forms.Themes, an outside library that wrapped Windows' uxtheme.dll,
' which cannot be had here. It holds only what OzProgressBar calls, and hands the drawing on to
' the framework's System.Windows.Forms.VisualStyles (under Mono, GTK with MONO_VISUAL_STYLES=gtkplus).

''' <summary>
''' The themes of the application, looked up by theme class name, such as "PROGRESS".
''' </summary>
Public Class ThemeInfo
    Default Public ReadOnly Property Item(ByVal className As String) As ThemeClass
        Get
            Return New ThemeClass(className)
        End Get
    End Property
End Class

''' <summary>
''' One theme class and its parts, looked up by part name.
''' </summary>
Public Class ThemeClass
    Private _ClassName As String

    Public Sub New(ByVal className As String)
        _ClassName = className
    End Sub

    Public ReadOnly Property Parts(ByVal partName As String) As ThemePart
        Get
            Select Case _ClassName & "." & partName
                Case "PROGRESS.BAR"
                    Return New ThemePart(VisualStyleElement.ProgressBar.Bar.Normal)
                Case "PROGRESS.CHUNK"
                    Return New ThemePart(VisualStyleElement.ProgressBar.Chunk.Normal)
            End Select
            Throw New ArgumentException("Unknown theme part " & _ClassName & "." & partName)
        End Get
    End Property
End Class

Public Class ThemePart
    Private _Element As VisualStyleElement

    Public Sub New(ByVal element As VisualStyleElement)
        _Element = element
    End Sub

    Public Sub DrawBackground(ByVal g As Graphics, ByVal r As Rectangle)
        Dim renderer As New VisualStyleRenderer(_Element)
        renderer.DrawBackground(g, r)
    End Sub
End Class

''' <summary>
''' Whether the application and the user's desktop have visual styles turned on.
''' </summary>
Public Class UxTheme
    Public Shared ReadOnly Property IsAppThemed() As Boolean
        Get
            Return Application.RenderWithVisualStyles
        End Get
    End Property

    Public Shared ReadOnly Property IsThemeActive() As Boolean
        Get
            Return VisualStyleInformation.IsEnabledByUser
        End Get
    End Property
End Class
