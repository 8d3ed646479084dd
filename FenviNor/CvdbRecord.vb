' Holds one catalogue record as plain auto-properties behind ICvdbRecord, plus two derived
' read-only checks. Home processing state lives in a single Integer, HomeStatus, which uses the
' CvDbConstants.HomeStatus bits. The Boolean properties in the Home region read or flip single
' bits of it, so setting one of them and setting HomeStatus directly change the same state. The
' constructor fills every string with an empty string and every number with zero, so a new record
' has no Nothing strings.
Imports ClkPackage = ElvaRia.Base.Packages
Imports System
Public Class CvdbRecord
    Implements ICvdbRecord

    Public Property CategoryID() As Integer Implements ICvdbRecord.CategoryID
    Public Property ID() As Integer Implements ICvdbRecord.ID
    Public Property Title() As String Implements ICvdbRecord.Title
    Public Property Duration() As String Implements ICvdbRecord.Duration
    Public Property Year() As String Implements ICvdbRecord.Year
    Public Property Producer() As String Implements ICvdbRecord.Producer
    Public Property Identifier() As String Implements ICvdbRecord.Identifier
    Public Property Distributor() As String Implements ICvdbRecord.Distributor
    Public Property Description() As String Implements ICvdbRecord.Description
    Public Property GradeLevel() As String Implements ICvdbRecord.GradeLevel
    Public Property LocationReference() As Long Implements ICvdbRecord.LocationReference
    Public Property LicenseKey() As String Implements ICvdbRecord.LicenseKey
    Public Property ProtectedValue() As Integer Implements ICvdbRecord.ProtectedValue
    Public Property ProtectedKey() As String Implements ICvdbRecord.ProtectedKey
    Public Property Attributes() As Integer Implements ICvdbRecord.Attributes
    Public Property Publisher() As String Implements ICvdbRecord.Publisher
    Public Property Source() As String Implements ICvdbRecord.Source
    Public Property SourceUrl() As String Implements ICvdbRecord.SourceUrl
    Public Property CopyrightNotice() As String Implements ICvdbRecord.CopyrightNotice
    Public Property IntendedAudienceValue() As Integer Implements ICvdbRecord.IntendedAudienceValue
    Public Property AudienceRatingID() As Integer Implements ICvdbRecord.AudienceRatingID
    Public Property PermissionValue() As Integer Implements ICvdbRecord.PermissionValue
    Public Property GlobalID() As Integer Implements ICvdbRecord.GlobalID
    ''' <summary>
    ''' Overridable, as are the two checks below, so a derived record can replace them.
    ''' </summary>
    Public Overridable Property IsExportable() As Boolean Implements ICvdbRecord.IsExportable
    Public Overridable ReadOnly Property LicensedByElvaRia() As Boolean
        Get
            Dim num As Long = 0
            ' The L suffix makes the multiplication Long, so large IDs do not overflow Integer.
            ' The result is True when LocationReference is an exact multiple of ID times &H23B2
            ' (9138). Example: ID 2 gives 18,276; a LocationReference of 36,552 or of 0 gives
            ' True, while 36,553 gives False. ID must be nonzero, because it becomes the divisor.
            num = Me.ID * &H23B2L
            Return ((Me.LocationReference Mod num) = 0)
        End Get
    End Property
    Public Overridable ReadOnly Property IsDiscoveryEducationContent() As Boolean
        Get
            ' A zero LocationReference is ruled out first; without this test, 0 Mod num would be 0
            ' and every such record would match, as happens in the property above.
            If Me.LocationReference = 0 Then
                Return False
            End If
            Dim num As Long = Me.ID * &H20C3L
            ' Matches when LocationReference is a multiple of ID times &H20C3 (8387), for example
            ' ID 1 with 16,774. It also matches when SourceUrl equals the text of
            ' CvDbConstants.CVDB_SOURCE_URL_DISCOVERY, ignoring case. A Nothing SourceUrl compares
            ' as unequal and does not throw.
            If ((Me.LocationReference Mod num) = 0) OrElse (String.Compare(Me.SourceUrl, "http://home.vendor.example/", True) = 0) Then
                Return True
            End If
            Return False
        End Get
    End Property
    Public Property Package_Type() As ClkPackage.ObjectType Implements ICvdbRecord.Package_Type
#Region " Home Properties "
    ''' <summary>
    ''' Each Boolean here tests one bit with And, and sets or clears it with Or or And Not, leaving
    ''' the other bits alone. Example: with HomeStatus 5 (Synchronized and Uploaded), Compressed
    ''' reads False; setting it True gives 7, and setting it False again gives 5.
    ''' </summary>
    Public Property Synchronized() As Boolean
        Get
            Return ((Me.HomeStatus And CvDbConstants.HomeStatus.Synchronized) > 0)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.HomeStatus = Me.HomeStatus Or CvDbConstants.HomeStatus.Synchronized
            Else
                Me.HomeStatus = Me.HomeStatus And Not CvDbConstants.HomeStatus.Synchronized
            End If
        End Set
    End Property
    Public Property Compressed() As Boolean
        Get
            Return ((Me.HomeStatus And CvDbConstants.HomeStatus.Compressed) > 0)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.HomeStatus = Me.HomeStatus Or CvDbConstants.HomeStatus.Compressed
            Else
                Me.HomeStatus = Me.HomeStatus And Not CvDbConstants.HomeStatus.Compressed
            End If
        End Set
    End Property
    Public Property Uploaded() As Boolean
        Get
            Return ((Me.HomeStatus And CvDbConstants.HomeStatus.Uploaded) > 0)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.HomeStatus = Me.HomeStatus Or CvDbConstants.HomeStatus.Uploaded
            Else
                Me.HomeStatus = Me.HomeStatus And Not CvDbConstants.HomeStatus.Uploaded
            End If
        End Set
    End Property
    Public Property CompressError() As Boolean
        Get
            Return ((Me.HomeStatus And CvDbConstants.HomeStatus.CompressError) > 0)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.HomeStatus = Me.HomeStatus Or CvDbConstants.HomeStatus.CompressError
            Else
                Me.HomeStatus = Me.HomeStatus And Not CvDbConstants.HomeStatus.CompressError
            End If
        End Set
    End Property
    Public Property ResourceUploaded() As Boolean
        Get
            Return ((Me.HomeStatus And CvDbConstants.HomeStatus.ResourceUploaded) > 0)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.HomeStatus = Me.HomeStatus Or CvDbConstants.HomeStatus.ResourceUploaded
            Else
                Me.HomeStatus = Me.HomeStatus And Not CvDbConstants.HomeStatus.ResourceUploaded
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the Cached bit, 32, despite the different property name; bits without a
    ''' Boolean wrapper, such as PendingForUpload, change only through HomeStatus.
    ''' </summary>
    Public Property CacheCreated() As Boolean
        Get
            Return ((Me.HomeStatus And CvDbConstants.HomeStatus.Cached) > 0)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.HomeStatus = Me.HomeStatus Or CvDbConstants.HomeStatus.Cached
            Else
                Me.HomeStatus = Me.HomeStatus And Not CvDbConstants.HomeStatus.Cached
            End If
        End Set
    End Property
    Public Property HomeID() As Integer Implements ICvdbRecord.HomeID
    ''' <summary>
    ''' Raw bit set behind the Boolean properties above; its starting value of 0 means no bit is
    ''' set.
    ''' </summary>
    Public Property HomeStatus() As Integer Implements ICvdbRecord.HomeStatus
    Public Property HomeDirectLink() As String Implements ICvdbRecord.HomeDirectLink
    Public Property HomeHtmlLink() As String Implements ICvdbRecord.HomeHtmlLink
    Public Property SeriesID() As Integer Implements ICvdbRecord.SeriesID
    Public Property CoverImageFileName() As String Implements ICvdbRecord.CoverImageFileName
#End Region
    Public Property DateBroadcast() As DateTime? Implements ICvdbRecord.DateBroadcast

    ''' <summary>
    ''' IsExportable starts True, Package_Type starts Undefined and DateBroadcast starts with no
    ''' value.
    ''' </summary>
    Public Sub New()
        Me.Attributes = 0
        Me.AudienceRatingID = 0
        Me.CategoryID = 0
        Me.CopyrightNotice = String.Empty
        Me.Description = String.Empty
        Me.Distributor = String.Empty
        Me.Duration = String.Empty
        Me.GlobalID = 0
        Me.GradeLevel = String.Empty
        Me.HomeDirectLink = String.Empty
        Me.HomeHtmlLink = String.Empty
        Me.HomeID = 0
        Me.HomeStatus = 0
        Me.ID = 0
        Me.Identifier = String.Empty
        Me.IntendedAudienceValue = 0
        Me.IsExportable = True
        Me.LicenseKey = String.Empty
        Me.LocationReference = 0
        Me.Package_Type = ClkPackage.ObjectType.Undefined
        Me.PermissionValue = 0
        Me.Producer = String.Empty
        Me.ProtectedKey = String.Empty
        Me.ProtectedValue = 0
        Me.Publisher = String.Empty
        Me.Source = String.Empty
        Me.SourceUrl = String.Empty
        Me.Title = String.Empty
        Me.Year = String.Empty
        Me.SeriesID = 0
        Me.CoverImageFileName = String.Empty
        Me.DateBroadcast = Nothing
    End Sub
End Class
