Imports System.Text
Imports System.IO
Imports System.Net
Imports Microsoft.Win32
''' <summary>
''' Holds a license name and key and loads them on construction from the registry or a remote
''' server. It checks them against a web service and derives a numeric key and an expiry date from
''' the key's digits.
''' </summary>
Public Class CvLicense
    Implements IDisposable

    ''' <summary>
    ''' Digit count of each key half read by GenerateFactor, and also the length the uppercased name
    ''' is padded to before its bytes are sampled.
    ''' </summary>
    Protected Const CVDB_LICENSE_KEY_PART_1_SIZE As Integer = 10
    Protected Const CVDB_LICENSE_KEY_PART_1 As Int64 = 1764
    Protected Const CVDB_LICENSE_KEY_PART_2 As Int64 = 1432

    Protected blDisposed As Boolean = False
    Protected strLicenseName As String = String.Empty
    ''' <summary>
    ''' Stored trimmed and without dashes. GenerateFactor and GetLicenseExpiryDate index into this
    ''' form, so they need at least 20 digits.
    ''' </summary>
    Protected strLicenseKey As String = String.Empty
    ''' <summary>
    ''' Both validation requests use this proxy. It starts as a new WebProxy and may be set to
    ''' Nothing through Proxy.
    ''' </summary>
    Protected hdlProxy As IWebProxy = New WebProxy

    Public ReadOnly Property Disposed As Boolean
        Get
            Return blDisposed
        End Get
    End Property

    Public Property Name As String
        Get
            Return strLicenseName
        End Get
        Set(ByVal value As String)
            ' Nothing becomes an empty string, so later ToUpper and PadRight calls on the name do
            ' not fail.
            If value Is Nothing Then
                strLicenseName = String.Empty
            Else
                strLicenseName = value.Trim()
            End If
        End Set
    End Property

    Public Property Key As String
        Get
            Return strLicenseKey
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                strLicenseKey = String.Empty
            Else
                strLicenseKey = value.Trim()
                ' Dashes are dropped, so a key entered as 1234-5678 is stored as 12345678, and
                ' digit positions count from that form.
                strLicenseKey = strLicenseKey.Replace("-", "")
            End If
        End Set
    End Property

    Public Property Proxy As IWebProxy
        Get
            Return hdlProxy
        End Get
        Set(ByVal value As IWebProxy)
            hdlProxy = value
        End Set
    End Property

    Public ReadOnly Property ExpiryDate As Date
        Get
            ' Recomputed on each read. It throws when the key is shorter than 20 characters, is
            ' not numeric, or encodes an impossible date.
            Return Me.GetLicenseExpiryDate()
        End Get
    End Property

    Public Sub New()
        ' LoadLicenseInfo logs and swallows loading errors other than thread aborts, so
        ' construction succeeds even when name and key could not be loaded.
        Me.LoadLicenseInfo()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposing flag is not consulted. The first call clears name, key and proxy, and later
    ''' calls do nothing.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)

        If Not Disposed Then
            strLicenseName = Nothing
            strLicenseKey = Nothing
            hdlProxy = Nothing
            blDisposed = True
        End If
    End Sub

    ''' <summary>
    ''' Sends name and key as query parameters. It returns True only when the whole response text
    ''' equals the expected token exactly, compared case-sensitively.
    ''' </summary>
    Public Function IsValidLicense() As Boolean

        Dim blReturnVal As Boolean = True
        Dim strValid As String = String.Empty
        Dim strResult As String = String.Empty
        Dim ixhdlRequest As HttpWebRequest = Nothing
        Dim ixhdlResponse As HttpWebResponse = Nothing

        Try
            ixhdlRequest = WebRequest.Create("http://licensing.example/videolicence/validatevideolicence.php?ln=" & _
                strLicenseName & "&lk=" & strLicenseKey)
            ixhdlRequest.Proxy = hdlProxy

            Try
                ixhdlResponse = ixhdlRequest.GetResponse
                strResult = GetStreamText(ixhdlResponse.GetResponseStream())
            Catch ex As Exception
                ixhdlResponse = Nothing
                blReturnVal = False
                Throw New WebException("Error: Could not connect to web resource.", ex)
            Finally
                If ixhdlResponse IsNot Nothing Then
                    ixhdlResponse.Close()
                End If
            End Try

            ' A body that could not be read comes back from GetStreamText as an empty string and
            ' so counts as invalid.
            If String.Compare(strResult, "elvaria") = 0 Then
                blReturnVal = True
            Else
                blReturnVal = False
            End If
            Return blReturnVal

        Catch ix As WebException
            Throw New WebException("Error: Could not connect to web resource.", ix)
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while validating the license info.", "{227549C7-A222-4eca-AEFB-7CA6F8D219EF}")
            Return False
        Finally
            ' Runs on every exit path: it closes the response again if one is still held and
            ' aborts the request.
            If ixhdlResponse IsNot Nothing Then ixhdlResponse.Close()
            If ixhdlRequest IsNot Nothing Then ixhdlRequest.Abort()
        End Try
    End Function

    ''' <summary>
    ''' Same flow and error handling as IsValidLicense, against a separate validation endpoint.
    ''' </summary>
    Public Function IsValidLicenseForMediaStore() As Boolean

        Dim blReturnVal As Boolean = True
        Dim strValid As String = String.Empty
        Dim strResult As String = String.Empty
        Dim ixhdlRequest As HttpWebRequest = Nothing
        Dim ixhdlResponse As HttpWebResponse = Nothing

        Try
            ixhdlRequest = WebRequest.Create("http://licensing.example/videolicence/validatevideolicence_mediastore.php?ln=" & _
                strLicenseName & "&lk=" & strLicenseKey)
            ixhdlRequest.Proxy = hdlProxy

            Try
                ixhdlResponse = ixhdlRequest.GetResponse
                strResult = GetStreamText(ixhdlResponse.GetResponseStream())
            Catch ex As Exception
                ixhdlResponse = Nothing
                blReturnVal = False
                Throw New WebException("Error: Could not connect to web resource.", ex)
            Finally
                If ixhdlResponse IsNot Nothing Then
                    ixhdlResponse.Close()
                End If
            End Try

            If String.Compare(strResult, "elvaria") = 0 Then
                blReturnVal = True
            Else
                blReturnVal = False
            End If
            Return blReturnVal

        Catch ix As WebException
            Throw New WebException("Error: Could not connect to web resource.", ix)
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while validating the license info.", "{5936DCF1-595A-4855-8608-C01BDD41270C}")
            Return False
        Finally
            If ixhdlResponse IsNot Nothing Then ixhdlResponse.Close()
            If ixhdlRequest IsNot Nothing Then ixhdlRequest.Abort()
        End Try
    End Function

    ''' <summary>
    ''' Determine the CVDB license key for the given record ID.
    ''' </summary>
    ''' <param name="intRecordID">A record ID stored in "ElvaRia_Key.ElvaRia_Info".</param>
    ''' <returns>A CVDB license key.</returns>
    Public Function GenerateCvdbLicenseKey(ByVal intRecordID As Integer) As Int64

        Try
            ' Multiplication binds tighter than Mod, so this is (factor for PART_1 times record
            ' ID) Mod PART_2, then multiplied by the factor for the record ID. A record ID of 0
            ' makes GenerateFactor reduce modulo zero, and the conversion of the result throws.
            Return (Me.GenerateFactor(CVDB_LICENSE_KEY_PART_1) * intRecordID Mod CVDB_LICENSE_KEY_PART_2) * Me.GenerateFactor(intRecordID)
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while generating cvdb license key.", "{C71ACB60-BF2D-4770-8939-583DA7023F14}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Load license info.
    ''' </summary>
    Public Sub LoadLicenseInfo()

        Dim hdlNetEx As CvNetEx = Nothing
        Try
            hdlNetEx = New CvNetEx
            ' Reads from the registry when CvNetEx reports a local library server; otherwise asks
            ' the remote server.
            If hdlNetEx.IsLocalLibraryServer() Then
                Me.LoadLocalLicenseInfo()
            Else
                Me.LoadRemoteLicenseInfo()
            End If
        Catch ex1 As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while getting the lincese info.", "{BE2B2CEB-68FA-4a75-ACC5-27DD5F2F14A3}")
        Finally
            If hdlNetEx IsNot Nothing Then hdlNetEx.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Load local license info.
    ''' </summary>
    Public Sub LoadLocalLicenseInfo()

        Dim hdlKey As RegistryKey = Nothing

        Try
            ' Opened read-only. A missing key leaves Name and Key unchanged. Values go through the
            ' setters, so they are trimmed and the key loses its dashes.
            hdlKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library", False)
            If Not hdlKey Is Nothing Then
                Me.Name = CType(hdlKey.GetValue("School Name", String.Empty), String)
                Me.Key = CType(hdlKey.GetValue("License Key", String.Empty), String)
            End If
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while getting the local license info.", "{912C9FBE-615F-4e2f-9E17-F88F6AEC20EE}")
            Throw
        Finally
            If Not hdlKey Is Nothing Then
                hdlKey.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Load remote license info.
    ''' </summary>
    Public Sub LoadRemoteLicenseInfo()

        Dim strServerAddress As String = Nothing
        Using myNetEx = New CvNetEx
            ' An empty address from CvNetEx makes the overload below throw, and LoadLicenseInfo
            ' then logs that error.
            strServerAddress = myNetEx.GetRemoteServerIP()
        End Using
        Me.LoadRemoteLicenseInfo(strServerAddress)
    End Sub

    ''' <summary>
    ''' Load the remote license info.
    ''' </summary>
    Public Sub LoadRemoteLicenseInfo(ByVal remoteServerAddress As String)

        Dim aryDelimiter() As Char = {CType("|", Char)}
        Dim llLiecenseNumber As Long = 0
        Dim w() As Byte = Nothing
        Dim strOtherInfo As String = String.Empty
        Dim intKey As Integer = 0
        Dim aryLicenseName As Array = Nothing
        Dim strAccessInfo As String = String.Empty
        Dim strOwner As String = String.Empty
        Dim strAccessValidPeriod As String = String.Empty
        Dim strAccessValidExpired As String = String.Empty
        Dim aryLicenseInfo() As String = Nothing

        Try
            If remoteServerAddress Is Nothing OrElse remoteServerAddress.Length = 0 Then
                Throw New Exception("Cannot find remote server address.")
            End If
            Using mySyncSocket As SyncSocket = New SyncSocket(remoteServerAddress)
                ' The reply is split on the pipe character. The first field carries the access
                ' data, and the remaining fields are rejoined below as the name.
                aryLicenseInfo = CType(mySyncSocket.StartConnection13.TrimEnd(CType("", Char)) + "", String).Split(aryDelimiter)
            End Using

            'Get other information.
            strOtherInfo = aryLicenseInfo(0)
            ' An empty first field clears both values. Otherwise the field must hold at least
            ' three slash-separated parts, or indexing throws.
            If strOtherInfo.Length = 0 Then
                Me.Name = String.Empty
                Me.Key = String.Empty
            Else
                strAccessInfo = strOtherInfo.Split("/"c)(0)
                strOwner = strOtherInfo.Split("/"c)(1)
                strAccessValidPeriod = strOtherInfo.Split("/"c)(2)

                'Get the name of library
                Dim r As String = String.Empty
                Dim d() As Char
                Dim a As StringBuilder

                ' Rejoins the remaining fields without their pipe separators, then keeps only the
                ' text before the first NUL character.
                For itmX As Integer = 1 To aryLicenseInfo.Length - 1
                    r += aryLicenseInfo(itmX)
                Next
                d = r.ToCharArray()
                a = New StringBuilder
                For itmXX As Integer = 0 To d.Length - 1
                    If d(itmXX) = ChrW(0) Then
                        Exit For
                    Else
                        a.Append(d(itmXX))
                    End If
                Next
                r = a.ToString()
                If String.IsNullOrEmpty(r) Then
                    ' Written to the field directly, bypassing the Name setter, so the trimming is
                    ' done here instead.
                    Me.strLicenseName = String.Empty
                Else
                    Me.strLicenseName = r.Trim
                End If

                ' Padding with M to ten characters guarantees that indices 0, 3, 6 and 9 exist: AB
                ' becomes ABMMMMMMMM. Characters outside ASCII are encoded as question marks.
                Dim m As String = Me.strLicenseName.ToUpper().PadRight(CVDB_LICENSE_KEY_PART_1_SIZE, "M"c)
                w = Encoding.ASCII.GetBytes(m.ToCharArray)
                ' Each sampled byte mod 100 becomes decimal text: A (65) gives 65 and M (77) gives
                ' 77, so ABMMMMMMMM yields 65777777. The access info and owner follow, each
                ' left-padded to two digits, then the valid period.
                aryLicenseName = String.Concat(CType(CType(w(0), Integer) Mod 100, String) + CType(CType(w(3), Integer) Mod 100, String) + CType(CType(w(6), Integer) Mod 100, String) + CType(CType(w(9), Integer) Mod 100, String), strAccessInfo.PadLeft(2, "0"c), strOwner.PadLeft(2, "0"c), strAccessValidPeriod).ToCharArray

                ' Sixteen characters are picked in a fixed order and parsed as a Long. The
                ' combined text needs at least 16 characters, all digits, or this throws.
                llLiecenseNumber = Long.Parse(CType(aryLicenseName(10) & aryLicenseName(4) & aryLicenseName(3) & aryLicenseName(15) & aryLicenseName(12) & aryLicenseName(9) & aryLicenseName(5) & aryLicenseName(1) & aryLicenseName(7) & aryLicenseName(13) & aryLicenseName(6) & aryLicenseName(8) & aryLicenseName(0) & aryLicenseName(11) & aryLicenseName(2) & aryLicenseName(14), String))
                intKey = CType(llLiecenseNumber Mod 9482, Integer)
                ' Builds the 20-digit layout the other methods read: the number padded to 16
                ' digits, followed by the check value padded to 4. The setter stores it.
                Me.Key = llLiecenseNumber.ToString.PadLeft(16, "0"c) + intKey.ToString.PadLeft(4, "0"c)
            End If
        Catch ex1 As Threading.ThreadAbortException
            ' Thread aborts pass through unlogged; other errors are logged and rethrown to the
            ' caller.
            Throw
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while loading remote license info.", "{42101583-4DC3-41a8-BFC8-2087EDC861A6}")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Generate the factor.
    ''' </summary>
    ''' <param name="intSeed">A seed to generate a factor.</param>
    ''' <returns>A factor value.</returns>
    Protected Function GenerateFactor(ByVal intSeed As Int64) As Int64

        Dim dblFactor As Double = 0
        Dim dblLicenseKeyPart1 As Double = 0

        Try
            'NOTE: The string length of license key part 1 and part 2 are 10.
            dblLicenseKeyPart1 = Double.Parse(Me.strLicenseKey.Substring(0, CVDB_LICENSE_KEY_PART_1_SIZE)) * 10 ^ 10
            dblFactor = Double.Parse(Me.strLicenseKey.Substring(CVDB_LICENSE_KEY_PART_1_SIZE, CVDB_LICENSE_KEY_PART_1_SIZE))

            ' Each half is reduced modulo the seed, the two are summed, and the sum is reduced
            ' again. With seed 9, halves 0000000001 and 0000000010 give 1 plus 1, so the result is
            ' 2.
            Return CType((dblLicenseKeyPart1 Mod intSeed + dblFactor Mod intSeed) Mod intSeed, Int64)

        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while generating Cvdb license key.", "{79DC515B-C520-47d7-81C5-DA763BEAEAB7}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Get the text from the given stream.
    ''' </summary>
    ''' <param name="lpSrcStream">A source stream.</param>
    ''' <returns>A string for the given stream.</returns>
    Protected Function GetStreamText(ByVal lpSrcStream As Stream) As String

        Dim strBuffer As String = String.Empty
        Dim strLine As String = String.Empty
        Dim ixBudr As StringBuilder = Nothing
        Dim hdlTextEncoding As Encoding = Nothing
        Dim ixhdlReader As StreamReader = Nothing

        Try
            hdlTextEncoding = Encoding.GetEncoding("utf-8")
            ixBudr = New StringBuilder
            ixhdlReader = New StreamReader(lpSrcStream, hdlTextEncoding)

            ' Decodes as UTF-8 whatever the response declares, and joins lines without separators,
            ' so line breaks are dropped.
            strLine = ixhdlReader.ReadLine()
            Do Until strLine Is Nothing
                ixBudr.Append(strLine)
                strLine = ixhdlReader.ReadLine()
            Loop
            strBuffer = ixBudr.ToString

            Return strBuffer
        Catch ex As Exception
            ' Read errors are logged and yield an empty string, which both validators treat as an
            ' invalid license.
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading stream.", "{5AD331EF-D41B-4a9a-B383-292870A19205}")
            Return String.Empty
        End Try
    End Function

    Protected Function GetLicenseExpiryDate() As Date

        Dim aryTimeExpped(15) As Char
        Dim aryTime(7) As Char
        Dim llTime As Long = 0
        Dim dtExpiryDate As Date

        ' The key must hold at least 20 characters, and its first 16 must parse as Int64, or this
        ' throws.
        Dim strTime As String = Me.strLicenseKey.Substring(16, 4)
        Dim strTimeExpped As String = Me.strLicenseKey.Substring(0, 16)
        Dim lliTimeExpped As Int64 = CType(strTimeExpped, Int64)

        'Discombobulate
        aryTimeExpped = strTimeExpped.ToCharArray()
        ' The 16 digits are reordered by a fixed index order, and the reordered text is then split
        ' into two eight-digit halves.
        strTimeExpped = String.Concat(aryTimeExpped(12).ToString, _
                                      aryTimeExpped(7).ToString, _
                                      aryTimeExpped(14).ToString, _
                                      aryTimeExpped(2).ToString, _
                                      aryTimeExpped(1).ToString, _
                                      aryTimeExpped(6).ToString, _
                                      aryTimeExpped(10).ToString, _
                                      aryTimeExpped(8).ToString, _
                                      aryTimeExpped(11).ToString, _
                                      aryTimeExpped(5).ToString, _
                                      aryTimeExpped(0).ToString, _
                                      aryTimeExpped(13).ToString, _
                                      aryTimeExpped(4).ToString, _
                                      aryTimeExpped(9).ToString, _
                                      aryTimeExpped(15).ToString, _
                                      aryTimeExpped(3).ToString)

        llTime = CType(strTimeExpped, Int64)

        Dim strLicenseName As String = Me.strLicenseName.ToUpper().PadRight(CVDB_LICENSE_KEY_PART_1_SIZE, "M"c)
        Dim bytAsciiBuffer() As Byte = Encoding.ASCII.GetBytes(strLicenseName.ToCharArray)
        Dim strTemp As String = bytAsciiBuffer(0) Mod 100S & bytAsciiBuffer(3) Mod 100S & bytAsciiBuffer(6) Mod 100S & bytAsciiBuffer(9) Mod 100S
        Dim strTimeExpDate As String = strTimeExpped.Substring(0, 8)
        Dim strTimeCreatDate As String = strTimeExpped.Substring(8, 8)

        ' The date is built from the second half: characters 0-1 give the day, 2-3 the month and
        ' 4-7 the year. Out-of-range values throw ArgumentOutOfRangeException.
        dtExpiryDate = New Date(CType(strTimeCreatDate.Substring(4, 4), Integer), CType(strTimeCreatDate.Substring(2, 2), Integer), CType(strTimeCreatDate.Substring(0, 2), Integer))
        Return dtExpiryDate
    End Function
End Class
