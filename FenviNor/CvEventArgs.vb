''' <summary>
''' Serialization is hand-written through ISerializable. Each field must be written in GetObjectData
''' and read in the deserialization constructor under the same key.
''' </summary>
<Serializable()> _
Public Class CvEventArgs
    Inherits EventArgs
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' A shared instance with an empty message and no error. Its properties are settable, so a
    ''' change is seen by every user of it.
    ''' </summary>
    Public Shared Empty As New CvEventArgs()


#Region "Property"

    Public Property Message() As String
        Get
            Return Me._Message
        End Get
        Set(ByVal value As String)
            Me._Message = value
        End Set
    End Property
    Private _Message As String


    Public Property Exception() As Exception
        Get
            Return Me._Exception
        End Get
        Set(ByVal value As Exception)
            Me._Exception = value
        End Set
    End Property
    Private _Exception As Exception

#End Region


#Region "Constructor"

    Public Sub New()
        Me.InitializeAttributes()
    End Sub

    ''' <summary>
    ''' Nothing passed for either argument is stored unchanged.
    ''' </summary>
    Public Sub New(ByVal lpStrMsg As String, _
                       ByVal lpHdlEx As Exception)
        Me.New()
        Me.Message = lpStrMsg
        Me.Exception = lpHdlEx
    End Sub

#End Region


#Region "Serialization"
    ' The current release of .NET Framework doesn't lay down the serialization architecture
    ' for derived class. The derived class is responsible for implementing everything from
    ' scratch
    ' Refer here: 
    ' http://msdn2.microsoft.com/en-us/library/system.runtime.serialization.iserializable
    ' http://msdn2.microsoft.com/en-us/library/ms229752.aspx

    ' This constructor is used for deserialization
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                   ByVal context As System.Runtime.Serialization.StreamingContext)
        ' This constructor does not call InitializeAttributes. With a null info, Message stays
        ' Nothing rather than an empty string.
        If info IsNot Nothing Then
            Me.Message = info.GetString("Message")
            'Override the original serialization manner for the exception type
            Me.Exception = CType(info.GetValue("Exception", GetType(Exception)), Exception)
        End If
    End Sub


    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                             ByVal context As System.Runtime.Serialization.StreamingContext) _
                             Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AddValue("Message", Me.Message, GetType(String))
        'Override the original serialization manner for the exception type
        info.AddValue("Exception", Me.Exception, GetType(Exception))
    End Sub

#End Region


#Region "Private Method"

    ''' <summary>
    ''' A new instance has an empty message and no error.
    ''' </summary>
    Private Sub InitializeAttributes()
        Me.Message = String.Empty
        Me.Exception = Nothing
    End Sub

#End Region

End Class
