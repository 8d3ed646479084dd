Namespace CalbeVex
<Serializable()> Public Class CV247Account

    Sub New()

    End Sub
    Sub New(ByVal accountid As Integer)
        CV247AccountID = accountid
    End Sub
    Public CV247AccountID As Integer

    ''' <summary>
    ''' Overrides, so calls through an Object reference also use this.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return CV247AccountID.ToString
    End Function
End Class
End Namespace
