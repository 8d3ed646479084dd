Namespace ElvaRia.Options

    ''' <summary>
    ''' One page of the options window. The window calls LoadParameters when it shows the page and
    ''' SaveChanges when the user accepts; a page overrides both and calls the base.
    ''' </summary>
    Public Class OptionPanelTemplate
        Inherits UserControl

        Public Sub New()
            Me.Size = New Size(420, 360)
        End Sub

        ''' <summary>The parameters the window handed to the page (never Nothing once loaded).</summary>
        Public ReadOnly Property Parameters As Dictionary(Of String, String)

        ''' <summary>True once the page has been loaded and not yet saved.</summary>
        Public ReadOnly Property Loaded As Boolean

        Public Overridable Sub LoadParameters(ByVal parameters As Dictionary(Of String, String))
            _Parameters = If(parameters, New Dictionary(Of String, String))
            _Loaded = True
        End Sub

        Public Overridable Sub SaveChanges()
            _Loaded = False
        End Sub

    End Class

    ''' <summary>
    ''' Thrown by a page whose values can't be saved; the window shows the message and keeps the page open.
    ''' </summary>
    Public Class OptionOperationException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

End Namespace
