Imports System.Threading

''' <summary>
''' One line of the request log: the command code, who sent it and when. ID numbers the
''' requests in the order they were read, so a later line of the same date and time ranks
''' higher.
''' </summary>
Public MustInherit Class CvRequest
    Private Shared lastId As Integer = 0

    Protected Sub New()
        ID = Interlocked.Increment(lastId)
    End Sub

    Public ReadOnly Property ID As Integer
    Public Property Command As Integer
    Public Property ClientDetails As CvClientDetails
    Public Property RequestDate As DateTime
    Public Property RequestTime As DateTime
End Class

''' <summary>
''' A details request (video, audio, image collection, learning object or lesson) for one record.
''' </summary>
Public Class CvDetailRequest
    Inherits CvRequest

    Public Property RecordID As Integer
End Class

''' <summary>
''' A file download; BinaryFile is Nothing when the file name is not "&lt;ID&gt;.&lt;ext&gt;".
''' </summary>
Public Class CvBinaryRequest
    Inherits CvRequest

    Public Property BinaryFile As CvBinaryFileInfo
End Class

''' <summary>
''' A normal or advanced library search and the words searched for.
''' </summary>
Public Class CvSearchRequest
    Inherits CvRequest

    Public Property KeyWords As String
End Class

''' <summary>
''' The client part of a log line, "domain\user@machine".
''' </summary>
Public Class CvClientDetails
    Public Property Domain As String
    Public Property User As String
    Public Property Machine As String
End Class

''' <summary>
''' A requested file named by the ID of its library item, e.g. "17.wmv".
''' </summary>
Public Class CvBinaryFileInfo
    Public Property ID As Integer
    Public Property Extension As String
End Class

''' <summary>
''' The report filter: requests from DateFrom to DateTo by UserName and Domain ("ALL USERS" and
''' "ALL DOMAINS" leave that filter off). A new criteria covers every date, user and domain.
''' </summary>
Public Class CvReportCriteria
    Public Property UserName As String = CvConstants.FILTER_ALL_USERS
    Public Property Domain As String = CvConstants.FILTER_ALL_DOMAINS
    Public Property DateFrom As DateTime = DateTime.MinValue
    Public Property DateTo As DateTime = DateTime.MaxValue
End Class
