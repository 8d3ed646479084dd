' Defines the exception for a media conversion that ran too long, carrying a TimeoutTime value.
' Each of the four constructors calls InitializeAttributes after the base constructor, so the
' value always starts at DefaultTimeout.
Namespace Controller.Conversion
    Class CvConversionTimeoutException
        Inherits Exception
        Property TimeoutTime() As Long
        Public Sub New()
            MyBase.New()
            InitializeAttributes()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
            InitializeAttributes()
        End Sub

        Public Sub New(ByVal message As String, _
                       ByVal innerException As Exception)
            MyBase.New(message, innerException)
            InitializeAttributes()
        End Sub

        Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                       ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            InitializeAttributes()
        End Sub

        ''' <summary>
        ''' Also runs from the serialization constructor, so a deserialized instance gets the
        ''' default instead of a value read from info.
        ''' </summary>
        Private Sub InitializeAttributes()
            TimeoutTime = CvConversionTimeoutException.DefaultTimeout
        End Sub

        ''' <summary>
        ''' 30000 times 20 gives 600000.
        ''' </summary>
        Const DefaultTimeout As Long = 30000 * 20
    End Class
End Namespace
