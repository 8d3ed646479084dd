Imports System.Text
Imports System.Text.RegularExpressions
Public Class TCQTag
#Region "Member Variables"
    ''' <summary>
    ''' Both constructors remove non-printable characters before storing this value, but the ID
    ''' setter stores whatever it is given, unfiltered.
    ''' </summary>
    Private _id As String
    ''' <summary>
    ''' Set only by the constructors, after StripNoPrintable has run. No setter exists, so the title
    ''' is fixed for the life of the tag.
    ''' </summary>
    Private _videoTitle As String
    Private _productionYear As String
    Private _rating As String
    Private _description As String
    Private _source As String
    ''' <summary>
    ''' The start and stop stamps are fixed at construction and only ever read afterwards, by their
    ''' properties and by ToString.
    ''' </summary>
    Private _startTimeStamp As Long
    Private _stopTimeStamp As Long
    ''' <summary>
    ''' Ordered points kept as Long. The first constructor parses them from "-"-joined text, while
    ''' the second keeps the caller's own list. ConcatSplicePoints turns them back into text, and
    ''' OffsetSplicePointsByValueOf changes them in place.
    ''' </summary>
    Private _splicePointList As List(Of Long)
    ''' <summary>
    ''' One flag per chapter, kept in list order. Equals compares these flags together with the
    ''' splice points.
    ''' </summary>
    Private _desiredChapterList As List(Of Boolean)
    Private _customerName As String
    Private _importingVideoFileList As List(Of String)
    ''' <summary>
    ''' Both constructors copy this into _lastVideoEditStatus. After that, each status has its own
    ''' setter, and nothing in this class keeps the two in step.
    ''' </summary>
    Private _videoEditStatus As VideoEditingStatus
    Private _errorMsg As String
    Private _eqTag As EQTag
    ''' <summary>
    ''' Set only by the constructors and read only by ToString, which prints it as an integer. No
    ''' property exposes it.
    ''' </summary>
    Private _showSubmitIconStatus As Short
    Private _deleted As Boolean
    Private _lastVideoEditStatus As VideoEditingStatus
    ''' <summary>
    ''' No constructor sets this, so it stays 0 until the SeekTimeStamp setter is called.
    ''' </summary>
    Private _seekTimeStamp As Long
    ''' <summary>
    ''' These two start as String.Empty, not Nothing, and no constructor touches them. A caller
    ''' reading them before setting them gets "".
    ''' </summary>
    Private _OutputFileNamePrefix As String = String.Empty
    Private _OutputFileExtension As String = String.Empty
    ''' <summary>
    ''' These three arrays start as Nothing and are filled only through their setters. The ToString
    ''' helpers check for Nothing before looping over them.
    ''' </summary>
    Private _chapterNames As String() = Nothing
    Private _customNames As Boolean() = Nothing
    Private _virtualChapters As String() = Nothing
    Public Property OutputFileNamePrefix() As String
        Get
            Return _OutputFileNamePrefix
        End Get
        Set(ByVal value As String)
            _OutputFileNamePrefix = value
        End Set
    End Property
    Public Property OutputFileExtension() As String
        Get
            Return _OutputFileExtension
        End Get
        Set(ByVal value As String)
            _OutputFileExtension = value
        End Set
    End Property
    Public Property Deleted() As Boolean
        Get
            Return _deleted
        End Get
        Set(ByVal value As Boolean)
            _deleted = value
        End Set
    End Property
    ''' <summary>
    ''' Assigned only by the constructors. Equals reads EqTag.FileName and ToString calls
    ''' _eqTag.ToString, so both expect a tag that is not Nothing.
    ''' </summary>
    Public ReadOnly Property EqTag() As EQTag
        Get
            Return _eqTag
        End Get
    End Property
    Public Property VideoEditStatus() As VideoEditingStatus
        Get
            Return _videoEditStatus
        End Get
        Set(ByVal value As VideoEditingStatus)
            _videoEditStatus = value
        End Set
    End Property
    Public Property ID() As String
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property
    ''' <summary>
    ''' The list is held by reference in both directions, so changes the caller makes to it after
    ''' setting or getting it show up here.
    ''' </summary>
    Public Property ImportingVideoFileList() As List(Of String)
        Get
            Return _importingVideoFileList
        End Get
        Set(ByVal value As List(Of String))
            _importingVideoFileList = value
        End Set
    End Property
    Public ReadOnly Property Customer() As String
        Get
            Return _customerName
        End Get
    End Property
    Public ReadOnly Property VideoTitle() As String
        Get
            Return _videoTitle
        End Get
    End Property
    Public ReadOnly Property ProductionYear() As String
        Get
            Return _productionYear
        End Get
    End Property
    Public ReadOnly Property Rating() As String
        Get
            Return _rating
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property
    Public ReadOnly Property Source() As String
        Get
            Return _source
        End Get
    End Property
    Public ReadOnly Property StartTimeStamp() As Long
        Get
            Return _startTimeStamp
        End Get
    End Property
    Public ReadOnly Property StopTimeStamp() As Long
        Get
            Return _stopTimeStamp
        End Get
    End Property
    Public Property SeekTimeStamp() As Long
        Get
            Return _seekTimeStamp
        End Get
        Set(ByVal value As Long)
            _seekTimeStamp = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the live list, not a copy, so a caller can add, remove or change points directly.
    ''' Those changes then affect ConcatSplicePoints and Equals.
    ''' </summary>
    Public ReadOnly Property SplicePointList() As List(Of Long)
        Get
            Return _splicePointList
        End Get
    End Property
    ''' <summary>
    ''' Also the live list. The DesiredChapters method is the one that returns a separate array.
    ''' </summary>
    Public ReadOnly Property DesiredChapterList() As List(Of Boolean)
        Get
            Return _desiredChapterList
        End Get
    End Property
    Public Property ErrorMsg() As String
        Get
            Return _errorMsg
        End Get
        Set(ByVal value As String)
            _errorMsg = value
        End Set
    End Property
    Public Property LastVideoEditStatus() As VideoEditingStatus
        Get
            Return _lastVideoEditStatus
        End Get
        Set(ByVal value As VideoEditingStatus)
            _lastVideoEditStatus = value
        End Set
    End Property
    Public Property ChapterNames() As String()
        Get
            Return _chapterNames
        End Get
        Set(ByVal value As String())
            _chapterNames = value
        End Set
    End Property
    Public Property CustomNames() As Boolean()
        Get
            Return _customNames
        End Get
        Set(ByVal value As Boolean())
            _customNames = value
        End Set
    End Property
    Public Property VirtualChapters() As String()
        Get
            Return _virtualChapters
        End Get
        Set(ByVal value As String())
            _virtualChapters = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Keeps only tab, CR, LF and printable ASCII (space to tilde), so "Café" becomes "Caf". A null
    ''' input gives an empty string rather than Nothing.
    ''' </summary>
    Private Function StripNoPrintable(ByVal text As String) As String
        ' Starting from "" is what makes a Nothing input come back as an empty string.
        Dim strippedText As String = ""
        If Not IsNothing(text) Then
            ' The pattern is a negated class: any character other than tab, CR, LF or 0x20 to 0x7E
            ' is removed. That includes accented and other non-ASCII letters.
            strippedText = Global.System.Text.RegularExpressions.Regex.Replace(text, "[^\t\r\n\u0020-\u007E]", "")
        End If
        Return strippedText
    End Function
    ''' <summary>
    ''' Rebuilds a tag from its stored text form. splicePiontStr and desiredChapterStr must not be
    ''' Nothing, because both are split without a check.
    ''' </summary>
    Public Sub New(ByVal videoTitle As String, ByVal productionYear As String, _
                   ByVal rating As String, ByVal description As String, ByVal source As String, ByVal splicePiontStr As String, _
                    ByVal desiredChapterStr As String, ByVal startTimeStamp As Long, ByVal stopTimeStamp As Long, _
                    ByVal customerName As String, ByVal importingVideoFileList As List(Of String), ByVal id As String, _
                    ByVal videoEditStatus As VideoEditingStatus, ByVal eTag As EQTag, ByVal errMsg As String, _
                    ByVal showSubmitIconStatus As Short, ByVal deleted As Boolean, ByVal txMode As TCQTransCodeMode)
        ' Only the title, description and id are filtered. Year, rating, source, customer name and
        ' error text are stored exactly as passed.
        _videoTitle = StripNoPrintable(videoTitle)
        _productionYear = productionYear
        _rating = rating
        _description = StripNoPrintable(description)
        _source = source
        _customerName = customerName
        _importingVideoFileList = importingVideoFileList
        _id = StripNoPrintable(id)
        _videoEditStatus = videoEditStatus
        _eqTag = eTag
        _errorMsg = errMsg
        ' A new tag starts with its last status equal to its current status.
        _lastVideoEditStatus = _videoEditStatus
        _startTimeStamp = startTimeStamp
        _stopTimeStamp = stopTimeStamp

        'convert string back to a list
        Dim sp = splicePiontStr.Split("-"c)
        ' Split keeps empty pieces, for example from an empty input or a doubled "-". The loop
        ' skips them, so "" gives an empty list and "100-250" gives [100, 250].
        _splicePointList = New List(Of Long)
        For Each s As String In sp
            If Not s.Equals("") Then
                ' CType from String to Long throws InvalidCastException for text that is not a
                ' number, for example "abc". The constructor then fails without finishing.
                _splicePointList.Add(CType(s, Long))
            End If
        Next

        ' This list must exist before the loop below, because that loop adds through the
        ' DesiredChapterList property, which returns this field.
        _desiredChapterList = New List(Of Boolean)
        Array.Clear(sp, 0, sp.Length)
        ' Empty pieces are skipped, so an empty desiredChapterStr gives an empty list.
        ' "True" and "False", as written by ConcatDesiredChapters, parse back.
        sp = desiredChapterStr.Split("-"c)
        For Each s As String In sp
            If Not s.Equals("") Then
                ' CType from String to Boolean accepts "True" or "False" in any letter case. Text
                ' that cannot be converted throws and ends construction.
                DesiredChapterList.Add(CType(s, Boolean))
            End If
        Next

        _showSubmitIconStatus = showSubmitIconStatus
        _deleted = deleted
        ' The field is declared further down the class, but fields are set up before any
        ' constructor code runs, so the order of declaration does not matter here.
        _transCodeMode = txMode
    End Sub
    ''' <summary>
    ''' The lists are stored by reference, not copied, so later changes made by the caller or by
    ''' OffsetSplicePointsByValueOf are seen on both sides.
    ''' </summary>
    Public Sub New( _
                    ByVal videoTitle As String, ByVal productionYear As String, _
                    ByVal rating As String, ByVal description As String, _
                    ByVal source As String, ByVal splicePiontList As List(Of Long), _
                    ByVal desiredChapterList As List(Of Boolean), ByVal startTimeStamp As Long, _
                    ByVal stopTimeStamp As Long, ByVal customerName As String, _
                    ByVal importingVideoFileList As List(Of String), ByVal id As String, _
                    ByVal videoEditStatus As VideoEditingStatus, ByVal eTag As EQTag, _
                    ByVal errMsg As String, ByVal showSubmitIconStatus As Short, ByVal deleted As Boolean, ByVal txMode As TCQTransCodeMode)
        _videoTitle = StripNoPrintable(videoTitle)
        _productionYear = productionYear
        _rating = rating
        _description = StripNoPrintable(description)
        _source = source
        ' A Nothing list is accepted here without a check. Any later call that walks the list,
        ' such as ConcatSplicePoints, Equals, ToString or the offset method, would then throw.
        _splicePointList = splicePiontList
        _desiredChapterList = desiredChapterList

        _startTimeStamp = startTimeStamp
        _stopTimeStamp = stopTimeStamp
        _customerName = customerName
        _importingVideoFileList = importingVideoFileList
        _id = StripNoPrintable(id)
        _videoEditStatus = videoEditStatus
        _eqTag = eTag
        _errorMsg = errMsg
        ' This must come after the assignment of _videoEditStatus above; otherwise it would copy
        ' the default enum value.
        _lastVideoEditStatus = _videoEditStatus

        _showSubmitIconStatus = showSubmitIconStatus
        _deleted = deleted
        _transCodeMode = txMode
    End Sub
    ''' <summary>
    ''' Set by both constructors from txMode and printed by ToString as its integer value.
    ''' </summary>
    Private _transCodeMode As TCQTransCodeMode
    Public Property TransCodeMode() As TCQTransCodeMode
        Get
            Return _transCodeMode
        End Get
        Set(ByVal value As TCQTransCodeMode)
            _transCodeMode = value
        End Set
    End Property
    ''' <summary>
    ''' Shifts every point down by diff. For example, diff 100 turns [150, 300] into [50, 200].
    ''' Points smaller than diff become negative.
    ''' </summary>
    Public Sub OffsetSplicePointsByValueOf(ByVal diff As Long)
        ' Indexed assignment is used because a For Each loop variable cannot write back into a
        ' List. Each new value lands in the same list object, which the caller may share. An empty
        ' list leaves the loop at once.
        For i As Integer = 0 To _splicePointList.Count - 1
            _splicePointList(i) -= diff
        Next
    End Sub
    ''' <summary>
    ''' Produces the text read back by the first constructor. For example, [100, 250, 400] gives
    ''' "100-250-400", and an empty list gives "".
    ''' </summary>
    Public Function ConcatSplicePoints() As String
        Dim returnText As String = ""
        For i As Integer = 0 To _splicePointList.Count - 1
            Dim splicePoint As String
            splicePoint = _splicePointList(i).ToString
            ' Only elements before the last get a separator, so there is never a trailing "-". For
            ' [100, 250]: i=0 gives "100-", i=1 gives "250", and the result is "100-250".
            If i < _splicePointList.Count - 1 Then
                splicePoint &= "-"
            End If
            returnText &= splicePoint
        Next
        Return returnText
    End Function
    ''' <summary>
    ''' Flags are written as "True" or "False" joined by "-", for example "True-False-True".
    ''' </summary>
    Public Function ConcatDesiredChapters() As String
        Dim returnText As String = ""
        For i As Integer = 0 To DesiredChapterList.Count - 1
            Dim desiredChapter As String
            ' Boolean.ToString gives "True" or "False", which the first constructor's CType parses
            ' back to the same values.
            desiredChapter = DesiredChapterList.Item(i).ToString
            If i < DesiredChapterList.Count - 1 Then
                desiredChapter &= "-"
            End If
            returnText &= desiredChapter
        Next
        Return returnText
    End Function
    ''' <summary>
    ''' ToArray makes a snapshot, so changing the returned array leaves the tag untouched. Equals
    ''' compares these snapshots.
    ''' </summary>
    Public Function DesiredChapters() As Boolean()
        Return DesiredChapterList.ToArray
    End Function
    ''' <summary>
    ''' Joins any elements with "-", not only splice points. RemoveADesiredChapterFlagByIndex uses
    ''' it to rejoin Boolean flag strings.
    ''' </summary>
    Public Shared Function ConcatSplicePoints(ByVal splicePointList As ArrayList) As String
        ' A Shared overload, told apart from the instance ConcatSplicePoints by its ArrayList
        ' parameter. It walks the list by index with a While loop.
        Dim i As Integer = 0
        Dim returnText As String = ""
        While i < splicePointList.Count
            Dim splicePoint As String
            splicePoint = splicePointList(i).ToString
            If i < splicePointList.Count - 1 Then
                ' The & operator turns any element into text through late binding, so "True" & "-"
                ' gives "True-". The last element is added with no separator.
                splicePoint = splicePointList(i) & "-"
            Else
                splicePoint = splicePointList(i)
            End If
            returnText &= splicePoint
            i += 1
        End While
        Return returnText
    End Function
    ''' <summary>
    ''' Drops the flag at a zero-based index. For example, index 1 turns "True-False-True" into
    ''' "True-True". An out-of-range index returns the flags unchanged.
    ''' </summary>
    Public Shared Function RemoveADesiredChapterFlagByIndex(ByVal index As Integer, ByVal desiredChapterStr As String) As String
        ' Split keeps empty pieces, so an empty input gives one "" piece. Removing index 0 from it
        ' gives "", and any other index also gives "".
        Dim sp = desiredChapterStr.Split("-"c)
        ' The pieces stay as strings; they are never parsed. Whatever text the input holds between
        ' separators is passed through unchanged.
        Dim aList As New ArrayList
        For i As Integer = 0 To sp.Length - 1
            If index <> i Then
                aList.Add(sp(i))
            End If
        Next
        Return TCQTag.ConcatSplicePoints(aList)
    End Function
    ''' <summary>
    ''' Two tags match on EqTag file name, splice points and chapter flags only; title, times and
    ''' status are ignored. Both tags and their EqTag must be set.
    ''' </summary>
    Public Overloads Shared Function Equals(ByVal x As TCQTag, ByVal y As TCQTag) As Boolean
        ' A call with two TCQTag arguments binds here. For example, two tags on the same file with
        ' points [100, 200] but flags [True] and [False] give False, because the flag arrays
        ' differ.
        If x.EqTag.FileName = y.EqTag.FileName AndAlso ArrayElementsEquals(x.SplicePointList.ToArray, y.SplicePointList.ToArray) AndAlso ArrayElementsEquals(x.DesiredChapters(), y.DesiredChapters()) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The length is checked first, so lists of different sizes never match. Elements are compared
    ''' through late binding, so the Long and Boolean arrays both go through this one method.
    ''' </summary>
    Private Shared Function ArrayElementsEquals(ByVal x As Array, ByVal y As Array)
        ' No return type is declared, so the result is an Object holding a Boolean. Indexing an
        ' Array and comparing with <> are both late-bound. Two empty arrays return True.
        If x.Length = y.Length Then
            For i As Integer = 0 To x.Length - 1
                If x(i) <> y(i) Then
                    Return False
                End If
            Next
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Produces a multi-line dump, one labelled field per line. The list and array helpers add
    ''' their entries in between. It calls ToString on _customerName and _eqTag, so both must be
    ''' set.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' A width of 25 leaves room for the longest label, "_showSubmitIconStatus:" at 22
        ' characters, plus at least three spaces before each value.
        Dim ws As Integer = 25
        Return String.Concat("_id:".PadRight(ws), _id, vbCrLf, _
                "_videoTitle:".PadRight(ws), _videoTitle, vbCrLf, _
                "_productionYear:".PadRight(ws), _productionYear, vbCrLf, _
                "_rating:".PadRight(ws), _rating, vbCrLf, _
                "_source:".PadRight(ws), _source, vbCrLf, _
                "_startTimeStamp:".PadRight(ws), _startTimeStamp, vbCrLf, _
                "_stopTimeStamp:".PadRight(ws), _stopTimeStamp, vbCrLf, _
                "_customerName:".PadRight(ws), _customerName.ToString, vbCrLf, _
                "_errorMsg:".PadRight(ws), _errorMsg, vbCrLf, _
                "_videoEditStatus:".PadRight(ws), CType(_videoEditStatus, Integer), vbCrLf, _
                "_showSubmitIconStatus:".PadRight(ws), CType(_showSubmitIconStatus, Integer), vbCrLf, _
                "_deleted:".PadRight(ws), _deleted, vbCrLf, _
                "_lastVideoEditStatus:".PadRight(ws), CType(_lastVideoEditStatus, Integer), vbCrLf, _
                "_seekTimeStamp:".PadRight(ws), _seekTimeStamp, vbCrLf, _
                "_targetDirectory:".PadRight(ws), _targetDirectory, vbCrLf, _
                "_transCodeMode:".PadRight(ws), CType(_transCodeMode, Integer), vbCrLf, _
                 GetSplicePoints, vbCrLf, _
                 GetDesiredChapters, vbCrLf, _
                 GetVirtualChapters, vbCrLf, _
                 GetChapterNames, vbCrLf, _
                 GetCustomerNames, vbCrLf, _
                "_description:".PadRight(ws), _description, vbCrLf, _
                "_eqTag:".PadRight(ws), _eqTag.ToString, vbCrLf _
                )
    End Function
    ''' <summary>
    ''' Each point becomes its own "sp: 100" line ending in CRLF. ToString adds one more CRLF after
    ''' the block, so an empty list shows as a single blank line.
    ''' </summary>
    Private Function GetSplicePoints() As String
        Dim result As String = String.Empty
        For Each point As Long In _splicePointList
            result &= "sp: " & point.ToString & vbCrLf
        Next
        Return result
    End Function
    ''' <summary>
    ''' Writes one "dc: True" or "dc: False" line for each flag, in list order.
    ''' </summary>
    Private Function GetDesiredChapters() As String
        Dim result As String = String.Empty
        For Each point As Boolean In _desiredChapterList
            result &= "dc: " & point.ToString & vbCrLf
        Next
        Return result
    End Function
    ''' <summary>
    ''' A null array or a null entry adds nothing, so a tag without chapter data still prints.
    ''' </summary>
    Private Function GetVirtualChapters() As String
        ' Reads the array through the VirtualChapters property, which returns the same field that
        ' the setter assigns.
        Dim result As String = String.Empty
        If Not IsNothing(VirtualChapters) Then
            For Each chapter As String In VirtualChapters
                If Not IsNothing(chapter) Then
                    result &= "virtualChapter: " & chapter.ToString & vbCrLf
                End If
            Next
        End If
        Return result
    End Function
    ''' <summary>
    ''' Chapter names that are Nothing are skipped, so gaps in the array leave no empty "Chapter
    ''' name:" lines.
    ''' </summary>
    Private Function GetChapterNames() As String
        Dim result As String = String.Empty
        If Not IsNothing(_chapterNames) Then
            For Each chapterNames As String In _chapterNames
                If Not IsNothing(chapterNames) Then
                    result &= "Chapter name: " & chapterNames & vbCrLf
                End If
            Next
        End If
        Return result
    End Function
    ''' <summary>
    ''' Walks the CustomNames Boolean array. For Each converts each flag to "True" or "False", which
    ''' is printed after the label "Customer name:".
    ''' </summary>
    Private Function GetCustomerNames() As String
        Dim result As String = String.Empty
        If Not IsNothing(_customNames) Then
            For Each customerName As String In _customNames
                If Not IsNothing(customerName) Then
                    result &= "Customer name: " & customerName & vbCrLf
                End If
            Next
        End If
        Return result
    End Function
    ''' <summary>
    ''' Not set by either constructor. It starts as Nothing until the TargetDirectory setter runs,
    ''' and ToString prints it as it stands.
    ''' </summary>
    Private _targetDirectory As String
    Public Property TargetDirectory() As String
        Get
            Return _targetDirectory
        End Get
        Set(ByVal value As String)
            _targetDirectory = value
        End Set
    End Property
End Class
