''' <summary>
''' The 24-7 look of panels, text boxes and tabs (the button is OBLETRA.CV247Button): a border of
''' BorderColor drawn round the control.
''' </summary>
Public Class CV247Panel
    Inherits Panel

    Public Property BorderColor As Color = Color.Empty
    Public Property BorderStyle2 As ButtonBorderStyle = ButtonBorderStyle.None

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If BorderStyle2 <> ButtonBorderStyle.None AndAlso Not BorderColor.IsEmpty Then ControlPaint.DrawBorder(e.Graphics, ClientRectangle, BorderColor, BorderStyle2)
    End Sub
End Class

Public Class CV247TextBox
    Inherits TextBox

    Public Property BorderColor As Color = Color.Empty
    Public Property DefaultBorderColor As Color = Color.Empty
    Public Property FocusedBorderColor As Color = Color.Empty
End Class

Public Class CV247TabControl
    Inherits TabControl

    Public Property BorderColor As Color = Color.Empty
    Public Property BorderStyle As BorderStyle = BorderStyle.None
End Class

''' <summary>A channel's label in the channel list: its logo as the background image.</summary>
Public Class ImageLabel
    Inherits Label

    Public Property ChannelImage As Image
        Get
            Return BackgroundImage
        End Get
        Set(value As Image)
            BackgroundImage = value
        End Set
    End Property
End Class

''' <summary>The dialogs of the 24-7 Manager.</summary>
Public Class CV247ManagerFormBase
    Inherits Form
End Class

''' <summary>Where a channel's converted shows go: the library, exported files, or both.</summary>
Public Enum CV247ManagerOutputModes
    ImportOnly
    ExportOnly
    ImportExportSeperately
End Enum
