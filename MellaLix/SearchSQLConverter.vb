Public Class SearchSQLConverter

    'Constant
    Private Const VIDEO_TITLE_FIELD As String = "CV_Videos.VideoTitle"
    Private Const AUDIO_TITLE_FIELD As String = "CV_AudioChapters.ChapterTitle"
    Private Const IMAGE_TITLE_FIELD As String = "CV_ImageFiles.ImageTitle"
    Private Const PODCAST_EPISODE_TITLE_FIELD As String = "CV_PodcastEpisodes.Title"
    Private Const VIDEO_CHAPTER_TITLE_FIELD As String = "CV_VideoChapters.ChapterTitle"
    Private Const RESOURCE_TITLE_FIELD As String = "CV_Resources.ResourceTitle"
    Private Const VIDEO_DESCRIPTION_FIELD As String = "CV_Videos.Description"
    Private Const SERIES_TITLE_FIELD As String = "CV_Series.SeriesTitle"

    'Primary key constant
    Private Const AUDIO_PK_MATCH As String = "CV_Videos.ID = CV_AudioChapters.AudioID"
    Private Const IMAGE_PK_MATCH As String = "CV_Videos.ID = CV_ImageFiles.ImageID"
    Private Const PODCAST_EPISODE_PK_MATCH As String = "CV_Videos.ID = CV_PodcastEpisodes.VideoID"
    Private Const VIDEO_CHAPTER_PK_MATCH As String = "CV_Videos.ID = CV_VideoChapters.VideoID"
    Private Const RESOURCE_PK_MATCH As String = "CV_Videos.ID = CV_Resources.VideoID"
    Private Const SERIES_PK_MATCH As String = "CV_Videos.SeriesID = CV_Series.ID"

    Private Const AUDIO_TABLE As String = "CV_AudioChapters"
    Private Const IMAGE_TABLE As String = "CV_ImageFiles"
    Private Const PODCAST_EPISODE_TABLE As String = "CV_PodcastEpisodes"
    Private Const VIDEO_CHAPTER_TABLE As String = "CV_VideoChapters"
    Private Const RESOURCE_TABLE As String = "CV_Resources"
    Private Const SERIES_TABLE As String = "CV_Series"

    ''' <summary>
    ''' Blank input lists the first 100 videos by ID. The search statements built below have neither
    ''' a row limit nor an ORDER BY.
    ''' </summary>
    Private Const DEFAULT_SQL As String = "SELECT top 100 CV_Videos.*, CV_Categories.CategoryTitle " _
                                        + "FROM CV_Videos, CV_Categories " _
                                        + "WHERE CV_Videos.CategoryID = CV_Categories.ID " _
                                        + "ORDER BY CV_Videos.ID"

    Public Enum CvTables
        'Only the table associated with other table has PK
        AudioChapters
        ImageFiles
        LearningObjects
        PodcastEpisodes
        Resources
        VideoChapters
        Videos
        Series
    End Enum

    Public Enum CvSearchCriteria
        'For searching for every kind of CnTables
        Title
        Description
        'For special search scriteria
        ChapterTitle
        ResourceTitle
        SeriesTitle
    End Enum

    Public Function GenerateSqlStatement(ByVal criteria As String, ByVal lstField As ArrayList, ByVal tblName As CvTables) As String
        Dim firstSearchCriteriaAdded As Boolean = False
        Dim strSQL As String = ""
        Dim pkMatch As String = ""
        Dim strTitleField As String = ""
        Dim strTable As String = ""
        Dim delFieldName As String = ""
        Dim delOrClause As String = ""
        Dim lstElement As ArrayList = Nothing
        Dim lstOrElement As ArrayList = Nothing

        'Return default sql if criteria is blank
        If criteria.Trim.Length = 0 Then
            ' criteria must not be Nothing, since Trim is called on it before any other check.
            Return DEFAULT_SQL
        End If

        'Filter out unneccessary characters
        FilterCharacters(criteria)

        'breaks criteria into elements
        delFieldName = GetDelegateFieldName(criteria, lstField)
        ' The placeholder is chosen against the already filtered criteria, which is the same text
        ' tokenized here. No word that reaches the clause can therefore contain it, and Replace
        ' below swaps only field positions.
        lstElement = GetElementList(criteria)
        'Separates the sub-criteria from the criteria
        lstOrElement = GetOrClauseElementList(lstElement)
        'Constructs the where clause SQL from criteria
        delOrClause = GetDelegateOrClause(lstOrElement, delFieldName)
        'Criteria that leaves no words after filtering is treated as blank
        If delOrClause.Length = 0 Then
            Return DEFAULT_SQL
        End If

        ' Only the joined tables get a key match, title field and table name. Videos and
        ' LearningObjects search CV_Videos alone, so their three values stay empty.
        Select Case tblName
            Case CvTables.AudioChapters
                pkMatch = AUDIO_PK_MATCH
                strTitleField = AUDIO_TITLE_FIELD
                strTable = AUDIO_TABLE
            Case CvTables.LearningObjects
                pkMatch = ""
                strTitleField = ""
                strTable = ""
            Case CvTables.ImageFiles
                pkMatch = IMAGE_PK_MATCH
                strTitleField = IMAGE_TITLE_FIELD
                strTable = IMAGE_TABLE
            Case CvTables.PodcastEpisodes
                pkMatch = PODCAST_EPISODE_PK_MATCH
                strTitleField = PODCAST_EPISODE_TITLE_FIELD
                strTable = PODCAST_EPISODE_TABLE
            Case CvTables.VideoChapters
                pkMatch = VIDEO_CHAPTER_PK_MATCH
                strTitleField = VIDEO_CHAPTER_TITLE_FIELD
                strTable = VIDEO_CHAPTER_TABLE
            Case CvTables.Resources
                pkMatch = RESOURCE_PK_MATCH
                strTitleField = RESOURCE_TITLE_FIELD
                strTable = RESOURCE_TABLE
            Case CvTables.Videos
                pkMatch = ""
                strTitleField = ""
                strTable = ""
            Case CvTables.Series
                pkMatch = SERIES_PK_MATCH
                strTitleField = SERIES_TITLE_FIELD
                strTable = SERIES_TABLE
        End Select

        ' lstField must hold CvSearchCriteria values. IndexOf compares with Equals on the boxed
        ' enum, and an Integer or String with the same value is not equal to it. A field list that
        ' fits none of these branches gets "" back.
        If tblName = CvTables.Videos And (lstField.IndexOf(CvSearchCriteria.Title) > -1 _
                                                    Or (lstField.IndexOf(CvSearchCriteria.Description) > -1)) Then
            strSQL = "SELECT DISTINCT(CV_Videos.ID) as ABC, CV_Videos.*, CV_Categories.CategoryTitle " _
                    + "FROM CV_Videos, CV_Categories WHERE CV_Videos.CategoryID = CV_Categories.ID "

        ElseIf tblName = CvTables.LearningObjects And (lstField.IndexOf(CvSearchCriteria.Title) > -1 _
                                            Or (lstField.IndexOf(CvSearchCriteria.Description) > -1)) Then
            strSQL = "SELECT DISTINCT(CV_Videos.ID) as ABC, CV_Videos.*, CV_Categories.CategoryTitle " _
                + "FROM CV_Videos, CV_Categories WHERE CV_Videos.CategoryID = CV_Categories.ID AND ObjectTypeID = 5 "

        ElseIf (tblName = CvTables.AudioChapters Or tblName = CvTables.ImageFiles _
                Or tblName = CvTables.PodcastEpisodes Or tblName = CvTables.VideoChapters) _
                And lstField.IndexOf(CvSearchCriteria.ChapterTitle) > -1 Then

            ' DISTINCT acts on the whole select list, not only on the parenthesized ID. Only
            ' CV_Videos columns and CategoryTitle are selected, so a video matched through several
            ' rows of the joined table gives identical rows that collapse into one.
            strSQL = "SELECT DISTINCT(CV_Videos.ID) as ABC, CV_Videos.*, CV_Categories.CategoryTitle " _
                + "FROM CV_Videos, " + strTable + ", CV_Categories WHERE " + pkMatch _
                + " AND CV_Videos.CategoryID = CV_Categories.ID "
            'add chapter title search criteria to where clause
            strSQL += "AND (" + delOrClause.Replace(delFieldName, strTitleField) + " "
            ' Marks the parenthesis as open, so Title and Description below join it with OR
            ' instead of opening another one.
            firstSearchCriteriaAdded = True

        ElseIf tblName = CvTables.Resources And lstField.IndexOf(CvSearchCriteria.ResourceTitle) > -1 Then
            strSQL = "SELECT DISTINCT(CV_Videos.ID) as ABC, CV_Videos.*, CV_Categories.CategoryTitle " _
                + "FROM CV_Videos, " + strTable + ", CV_Categories WHERE " + pkMatch _
                + " AND CV_Videos.CategoryID = CV_Categories.ID "
            'add resource title search criteria to where clause
            strSQL += "AND (" + delOrClause.Replace(delFieldName, strTitleField) + " "
            firstSearchCriteriaAdded = True

        ElseIf tblName = CvTables.Series And lstField.IndexOf(CvSearchCriteria.SeriesTitle) > -1 Then
            strSQL = "SELECT DISTINCT(CV_Videos.ID) as ABC, CV_Videos.*, CV_Categories.CategoryTitle " _
                + "FROM CV_Videos, " + strTable + ", CV_Categories WHERE " + pkMatch _
                + " AND CV_Videos.CategoryID = CV_Categories.ID "
            'add series title search criteria to where clause
            strSQL += "AND (" + delOrClause.Replace(delFieldName, strTitleField) + " "
            firstSearchCriteriaAdded = True

        Else

            'Unsupported search criteria: return empty string
            Return ""

        End If

        'add title search criteria to where clause
        If lstField.IndexOf(CvSearchCriteria.Title) > -1 Then

            ' Title and Description terms are ORed into the group the table branch opened. The
            ' join and key match stay in front of that group, so only videos with at least one row
            ' in the joined table can match, even through their own title or description.
            If firstSearchCriteriaAdded Then
                strSQL += "OR " + delOrClause.Replace(delFieldName, VIDEO_TITLE_FIELD) + " "
            Else
                strSQL += "AND (" + delOrClause.Replace(delFieldName, VIDEO_TITLE_FIELD) + " "
                firstSearchCriteriaAdded = True
            End If
        End If

        'add description criteria to where clause
        If lstField.IndexOf(CvSearchCriteria.Description) > -1 Then

            If firstSearchCriteriaAdded Then
                strSQL += "OR " + delOrClause.Replace(delFieldName, VIDEO_DESCRIPTION_FIELD) + " "
            Else
                strSQL += "AND (" + delOrClause.Replace(delFieldName, VIDEO_DESCRIPTION_FIELD) + " "
                firstSearchCriteriaAdded = True
            End If

        End If

        If firstSearchCriteriaAdded Then
            ' Closes the single "AND (" opened by whichever branch came first. All alternatives
            ' for every field stay inside it, so the ORs cannot escape the key match and category
            ' conditions before them. Example shape: "... CV_Videos.CategoryID = CV_Categories.ID
            ' AND ((T LIKE '%a%' ) OR (T LIKE '%b%' ) OR (D LIKE '%a%' ) ...)".
            strSQL = strSQL.Trim & ")"
        End If

        Return strSQL

    End Function

    Private Function GetDelegateFieldName(ByVal criteria As String, ByVal lstField As ArrayList) As String
        ' A delegate fieldname is a randomly generated number used for substituting field names
        ' in the search string.  The reason is that otherwise a field name can be substituted for a value
        ' when the GetOrClauseElementList function gets called.
        ' A delegate fieldname that exists in the original search string as is is invalidated by the randomizer

        Dim strDelFieldName As String = ""
        Dim rndDelField As New Random
        Dim strField As String
        'If there are no fields to search, return nothing
        If lstField.Count = 0 Then
            ' An empty lstField never lets this "" reach String.Replace. With no fields, none of
            ' the branch conditions in GenerateSqlStatement holds, so it returns "" before any
            ' Replace.
            Return strDelFieldName
        End If

        'For "AND", "OR", " " because strCriteria does not have any element type
        'The delegate field name is actually the same as element 
        'when it has no element type in the criteria
        criteria = criteria + "AND OR "
        'For "EXACTPHRASE", "ALLTHEWORD", "ANYTHEWORD" because of including element type
        'in the criteria
        For Each strField In lstField
            criteria += " " + strField
        Next

        Do
            ' Random.Next gives a non-negative Int32, so the placeholder is all digits, for
            ' example "1804289383". It is drawn again until the padded text no longer contains it.
            strDelFieldName = rndDelField.Next.ToString()
        Loop Until criteria.IndexOf(strDelFieldName) = -1
        Return strDelFieldName

    End Function

    Private Function GetDelegateOrClause(ByVal lstOrElement As ArrayList, ByVal delFieldName As String) As String
        'This is the constructor function that takes the parsed search input and constructs the where clause
        'This separates the sub-criteria from the criteria in the filter string separated by the OR keyword
        '   For example: "Los Angeles OR America" -> (Los Angeles) OR (America)
        'Then it builds a where clause for the delegate field name for each of the sub-criteria.
        ' "(Los Angeles) OR (America)" -> "(CV_Videos.VideoTitle LIKE '%Los Angeles%') OR (CV_Videos.VideoTitle LIKE '%America%')"
        Dim delOrClause As String = ""
        Dim lstWord As ArrayList
        Dim isOrdered As Boolean
        Dim isSubOrdered As Boolean
        Dim delSubClause As String
        Dim crntWord As String
        Dim cntIndex As Integer, cntIndex1 As Integer
        Dim cntWordIndex As Integer
        Dim arrTrimSub() As Char = {" "c, """"c}

        If lstOrElement.Count <= 0 Then
            Return delOrClause
        End If

        'Get the delegate element(each clause between the keyword OR and OR)
        isOrdered = False
        ' Each inner list is one OR group, and its words are ANDed. With placeholder P, [[cats,
        ' dogs], [fish]] gives "(P LIKE '%cats%' AND P LIKE '%dogs%' ) OR (P LIKE '%fish%' ) ".
        For cntIndex = 0 To lstOrElement.Count - 1

            lstWord = CType(lstOrElement(cntIndex), ArrayList)
            isSubOrdered = False
            delSubClause = ""

            'Get each word/phrase inside the delegae element to construct the where sub clause
            For cntIndex1 = 0 To lstWord.Count - 1
                'word is a string(" gmtmktime (".. =>trimmed => gmtmktime )
                crntWord = lstWord.Item(cntIndex1)
                ' Trimming first lets the keyword test see a bare "AND". The quote trim below then
                ' turns a phrase element such as " Los Angeles " into Los Angeles, one LIKE term
                ' with its inner space kept.
                crntWord = crntWord.Trim
                'Ignore words that can be mistaken with the keywords
                If crntWord.Equals("AND") Then
                    ' AND can survive as a token in a group. Words in a group are already ANDed,
                    ' so the keyword adds nothing. A lower-case "and" was upper-cased earlier and
                    ' is skipped here as well.
                    Continue For
                Else
                    'Remove the space and the double quote
                    crntWord = crntWord.Trim(arrTrimSub)
                    'Ignore empty words
                    If crntWord.Length = 0 Then
                        ' An empty pair of quotes trims to nothing and is skipped here.
                        Continue For
                    End If
                    If isSubOrdered = False Then
                        delSubClause += delFieldName & " LIKE '%" & crntWord & "%' "
                        isSubOrdered = True
                    Else
                        delSubClause += "AND " + delFieldName & " LIKE '%" & crntWord & "%' "
                    End If
                End If
            Next

            'Skip a sub-criteria whose words were all ignored
            If delSubClause.Length = 0 Then
                Continue For
            End If

            If isOrdered = False Then
                delOrClause += "(" & delSubClause & ") "
                isOrdered = True
            Else
                delOrClause += "OR (" & delSubClause & ") "
            End If

        Next

        Return delOrClause
    End Function

    Private Function GetElementList(ByVal criteria As String) As ArrayList
        'This breaks the search string into a list of strings
        'Each element that is broken apart is a word or sentence(inside double quote)
        Dim balanceQuote As Boolean = False
        Dim arrStrSub() As Char = {" "c}
        Dim lstElement As New ArrayList
        Dim cntIndex As Integer
        Dim strElement As String
        Dim arrElement As String()
        Dim subCriteria As String
        Dim nextQuoteIndex As Integer
        Dim currentElement As String

        ' After these two calls every double quote is a token of its own and quotes come in pairs.
        ' The balanceQuote tracking below relies on both.
        SeparateQuotes(criteria)
        RemoveAdditionalQuote(criteria)

        arrElement = criteria.Split(arrStrSub)
        RemoveEmptyElement(arrElement)
        For cntIndex = 0 To arrElement.Length - 1

            strElement = arrElement(cntIndex)
            currentElement = ""

            nextQuoteIndex = -1
            ' A token holding a quote is exactly one quote character. Words are appended to the
            ' last element until the closing quote, so the tokens " Los Angeles " become one
            ' element. An OR inside quotes therefore stays part of the phrase and does not split
            ' groups.
            nextQuoteIndex = strElement.IndexOf("""")

            'If strElement does not contain double quote
            If nextQuoteIndex = -1 Then

                'The strElement is inside the double quote
                If balanceQuote Then
                    'Add strElement to the current element
                    currentElement = lstElement(lstElement.Count - 1)
                    currentElement = currentElement + " " + strElement
                    lstElement.RemoveAt(lstElement.Count - 1)
                    lstElement.Add(currentElement.Trim)
                Else
                    'The strElement is just a word
                    lstElement.Add(strElement.Trim)
                End If

                'If string element contains double quote
            Else

                'Create a new element for this double quote
                If balanceQuote = False Then
                    'At the next iteration, it will search for the end double quote
                    'It will not start looking for a start double quote 
                    'This is used when a start double quote is already added to the element
                    balanceQuote = True

                    'If another double quote is found in the string element
                    'The start is double quote is balanced
                    If strElement.IndexOf("""", nextQuoteIndex + 1) <> -1 Then
                        'At the next iteration, it will start searching for a start double quote to create another element
                        balanceQuote = False
                    End If

                    lstElement.Add(strElement.Trim())

                    'Add to current element if the end double quote is found
                Else
                    currentElement = lstElement(lstElement.Count - 1)
                    currentElement = currentElement + " " + strElement
                    lstElement.RemoveAt(lstElement.Count - 1)
                    lstElement.Add(currentElement.Trim)
                    balanceQuote = False
                End If

            End If

        Next

        RemoveEmptyElement(lstElement)
        Return lstElement
    End Function

    Private Function GetOrClauseElementList(ByRef lstElement As ArrayList) As ArrayList
        Dim orStartIndex As Integer = -1
        Dim orEndIndex As Integer = -1
        Dim lstOrElement As New ArrayList
        Dim cntIndex As Integer
        Dim strElement As String
        Dim cntIndex1 As Integer, cntIndex2 As Integer
        Dim lstSubOrElement As ArrayList
        Dim currentElement As String
        Dim cntIndex3 As Integer
        Dim lstSubClause As ArrayList

        ' Keyword clean-up comes before the split. With no AND/OR at either end and no two in a
        ' row, every group between ORs holds at least one element. Upper-casing follows so that
        ' IndexOf("OR") also finds "or" and "Or".
        RemoveAdditionalKeyWord(lstElement)
        ChangeKeyWordCase(lstElement, True)

        'Get the index of the first "OR" keyword
        orStartIndex = lstElement.IndexOf("OR")

        ' Splits at each OR into groups, keeping order, so "a b OR c OR d a" gives [[a, b], [c],
        ' [d, a]]. Within a group, a repeated word is dropped by exact, case-sensitive match.
        Do

            'No OR keyword was found in the lstElement
            If orStartIndex = -1 Then
                'If there is no or clause, this is the last sub-criteria,
                'Either the OR keyword cannot be found in the search string(lstElement is not modified)
                'Or all the sub-criteria is broken and added into lstOrElement(lstElement is modified)
                'This last sub-criteria is the remaining of the lstElement
                'This last sub-criteria is just the next element after the last OR keyword

                If lstElement.Count = 0 Then
                    Exit Do
                End If

                Dim lstWithoutDuplicatedWord As New ArrayList
                For cntIndex = 0 To lstElement.Count - 1

                    strElement = lstElement(cntIndex)
                    If lstWithoutDuplicatedWord.IndexOf(strElement) = -1 Then    'First occurence of the word
                        lstWithoutDuplicatedWord.Add(strElement)                 'Add to the list
                    End If
                Next
                lstOrElement.Add(lstWithoutDuplicatedWord)
                Exit Do                                                     'This is the end of the search

            Else
                'If there is the first OR keyword,
                'The first iteration adds the first sub-criteria to the lstOrElement
                'Search for the next sub-clause between this OR keyword and the next OR keyword

                'If this is the first iteration
                If lstOrElement.Count = 0 Then
                    lstSubOrElement = New ArrayList
                    'Add the first element before the first OR keyword(the first sub-criteria) to lstOrElement
                    For cntIndex2 = 0 To orStartIndex - 1
                        currentElement = lstElement(cntIndex2)
                        If lstSubOrElement.IndexOf(currentElement) = -1 Then
                            lstSubOrElement.Add(currentElement)
                        End If
                    Next
                    lstOrElement.Add(lstSubOrElement)
                End If

                'Search for the next OR keyword(the second OR keyword) starting from orStartIndex + 1
                orEndIndex = lstElement.IndexOf("OR", orStartIndex + 1)

                '#1: when the end OR keyword is not found, it is the end tag OR indexer is at the last OR keyword before the end tag
                'Add every element between the end OR keyword and the end tag OR indexer to the lstOrElement
                If orEndIndex = -1 Then

                    lstSubOrElement = New ArrayList
                    'From the next element of the last OR keyword to the end of the lstElement
                    For cntIndex2 = orStartIndex + 1 To lstElement.Count - 1
                        currentElement = lstElement(cntIndex2)
                        If lstSubOrElement.IndexOf(currentElement) = -1 Then
                            lstSubOrElement.Add(currentElement)
                        End If
                    Next

                    lstOrElement.Add(lstSubOrElement)
                    Exit Do

                Else
                    '#2: when the end OR keyword is found, and orEndIndex is not after the end tag OR indexer,
                    'Add every element between the end OR keyword and the start OR keyword to the lstOrElement
                    'this sub-criteria is the OR element list between the start OR keywrd and the end OR keyword.
                    'The start OR keyword is orStartIndex variable and its value can change from one iteration to another 
                    lstSubOrElement = New ArrayList
                    'From the next element of the start OR keyword to the element before the end OR keyword
                    For cntIndex2 = orStartIndex + 1 To orEndIndex - 1
                        currentElement = lstElement(cntIndex2)
                        If lstSubOrElement.IndexOf(currentElement) = -1 Then
                            lstSubOrElement.Add(currentElement)
                        End If
                    Next

                    lstOrElement.Add(lstSubOrElement)
                    'Assign the end OR keyword index to the start OR keyword index to prepare for the next iteration
                    orStartIndex = orEndIndex
                End If
            End If


        Loop Until orStartIndex = -1

        'Remove any duplicated sub-critteria
        RemoveDuplicatedOrClause(lstOrElement)

        Return lstOrElement
    End Function

    ''' <summary>
    ''' Returns the index of the first group after cntIndex that holds the same words in any order,
    ''' or -1. Groups have no repeated words, so comparing the sorted lists element by element is
    ''' set equality. Comparison is case-sensitive, so [Cat] and [cat] both stay.
    ''' </summary>
    Private Function NextOrClauseIndex(ByVal lstOrClause As ArrayList, ByVal cntIndex As Integer) As Integer
        Dim nextIndex As Integer = -1
        Dim cntIndex2 As Integer
        Dim chkOrClause As ArrayList
        Dim nextOrClause As ArrayList
        Dim isEqual As Boolean

        chkOrClause = CType(lstOrClause(cntIndex), ArrayList)
        'Compare each sub-criteria to every other sub-criteria after it for duplication
        'Check if chkOrClause is equal to the next or clause
        For cntIndex2 = cntIndex + 1 To lstOrClause.Count - 1
            isEqual = False
            nextOrClause = CType(lstOrClause(cntIndex2), ArrayList)
            'The next OR clause must have the same number of element as the check OR clause to be equal
            If nextOrClause.Count = chkOrClause.Count Then

                Dim nextElement As String, chkElement As String
                Dim cntIndex3 As Integer

                ' Sorting happens in place. Any group compared here reaches the WHERE clause with
                ' its words in sorted order, which does not change the meaning of ANDed terms.
                nextOrClause.Sort()
                chkOrClause.Sort()

                'If the next OR clause has the same number of element with the chk OR clause
                'Loop and compare element by element
                For cntIndex3 = 0 To nextOrClause.Count - 1
                    nextElement = nextOrClause(cntIndex3)
                    chkElement = chkOrClause(cntIndex3)
                    'If one element is not equal
                    'Set the isEqual flag to true and exit the loop
                    If nextElement.Equals(chkElement) = False Then
                        ' isEqual turns True on the first mismatch. False after the loop means
                        ' every element matched.
                        isEqual = True
                        Exit For
                    End If
                Next

                'If the next OR clause is equal to the check OR clause
                'Set the nextIndex variable and exit the loop
                If isEqual = False Then
                    nextIndex = cntIndex2
                    Exit For
                End If

            End If
        Next

        Return nextIndex
    End Function

    Private Sub FilterCharacters(ByRef lpString As String)
        ' Replace the non-word characters(@,%,$, anything not A-Za-z0-9_) by space
        '---------------------------------------------------------------------------
        Dim cntIndex As Integer = 0
        Dim oneChar As Char

        Do While cntIndex < lpString.Length

            oneChar = lpString(cntIndex)

            ' Char.IsLetterOrDigit accepts any Unicode letter, so accented letters stay.
            ' Underscore, apostrophe and percent sign are replaced, so no word reaching a LIKE
            ' literal contains ' or %.
            If Char.IsLetterOrDigit(oneChar) = False _
            And Char.IsWhiteSpace(oneChar) = False _
            And oneChar.ToString <> """" Then

                ' Replace changes every occurrence at once. The index is not advanced because the
                ' character now at this position is a space, which passes on the next round.
                lpString = lpString.Replace(oneChar, " ")

            Else
                'increase the counter only if the character in this position
                'is allowed to be in the criteria string
                cntIndex += 1

            End If
        Loop
    End Sub

    Private Sub SeparateQuotes(ByRef criteria As String)
        'This inserts a space before and after every double quote in the string
        '   For example: a"b ->a" b; c"d -> c" d
        Dim prevQuoteIndex As Integer = -1
        Dim nextQuoteIndex As Integer = -1

        Do
            ' A space is inserted before the quote, moving it one place right, then one after it.
            ' The search resumes past the quote, so each quote is handled once: a"b becomes a " b.
            nextQuoteIndex = criteria.IndexOf("""", prevQuoteIndex + 1)
            If nextQuoteIndex <> -1 Then
                criteria = criteria.Insert(nextQuoteIndex, " ")
                nextQuoteIndex += 1
                criteria = criteria.Insert(nextQuoteIndex + 1, " ")
                prevQuoteIndex = nextQuoteIndex
            End If
        Loop Until nextQuoteIndex = -1

    End Sub

    Private Sub RemoveAdditionalQuote(ByRef criteria As String)
        'This removes any unbalanced double quotes(one quote before and one quote after each phrase)
        '   For example: a" b"ac"  -> a b "ac"
        'a" b" -> a" b 
        'If the string has 3 quotation marks -> add space before the second quote

        Dim prevQuoteIndex As Integer = -1
        Dim nextQuoteIndex As Integer = -1
        Dim curQuoteIndex As Integer = -1

        Do
            'Find the start double quote
            'The next loop iteration will find the end double quote
            curQuoteIndex = criteria.IndexOf("""", prevQuoteIndex + 1)

            If curQuoteIndex = -1 Then
                Exit Do
            Else
                criteria = criteria.Insert(curQuoteIndex, " ")
            End If

            curQuoteIndex += 1
            'Find the end quote from curQuoteIndex
            nextQuoteIndex = criteria.IndexOf("""", curQuoteIndex + 1)

            If nextQuoteIndex = -1 Then
                ' A quote with no partner after it can only be the last one, since all earlier
                ' quotes were paired. It becomes a space and the loop ends: "a b" "c keeps the
                ' pair and turns the quote before c into a space.
                criteria = criteria.Remove(curQuoteIndex, 1)
                'The quote is already inserted one space before before
                'Just to keep the next element with the preceding element consistent
                criteria = criteria.Insert(curQuoteIndex, " ")
            Else
                criteria = criteria.Insert(nextQuoteIndex + 1, " ")
            End If
            ' The search resumes after the closing quote, so quotes pair strictly left to right,
            ' first with second and third with fourth.
            prevQuoteIndex = nextQuoteIndex
        Loop Until nextQuoteIndex = -1

    End Sub

    Private Sub RemoveEmptyElement(ByRef lstElement As ArrayList)
        'This removes any empty elements(non-content but just space) from the list
        Dim cntElement As Integer = lstElement.Count
        Dim counter As Integer = 0

        Do While counter < cntElement
            If CType(lstElement.Item(counter), String).Trim.Length = 0 Then
                lstElement.RemoveAt(counter)
                cntElement -= 1
            Else
                counter += 1
            End If
        Loop


    End Sub

    Private Sub RemoveEmptyElement(ByRef arrElement() As String)
        'This removes any empty elements(non-content but just space) from the list
        Dim lstElement As New ArrayList
        Dim counter As Integer = 0

        lstElement.AddRange(arrElement)
        Do While counter < lstElement.Count
            If CType(lstElement(counter), String).Trim.Length = 0 Then
                lstElement.RemoveAt(counter)
            Else
                counter += 1
            End If
        Loop

        ' A String array cannot shrink, so a new array is built and handed back through ByRef.
        arrElement = CType(lstElement.ToArray(GetType(String)), String())

    End Sub

    Private Sub RemoveAdditionalKeyWord(ByRef lstElement As ArrayList)
        'This removes additional keywords that occur next to each other
        Dim currentElement As String
        Dim nextElement As String
        Dim cntElement As Integer = 0

        Do While cntElement < lstElement.Count
            currentElement = lstElement.Item(cntElement)
            If currentElement.ToUpper.Equals("AND") Or currentElement.ToUpper.Equals("OR") Then
                ' Keywords at either end are dropped, case-insensitively and repeatedly if needed:
                ' "OR and cats" becomes "cats".
                If cntElement = 0 Or cntElement = lstElement.Count - 1 Then
                    lstElement.RemoveAt(cntElement)
                Else
                    If cntElement < lstElement.Count - 1 Then
                        nextElement = lstElement.Item(cntElement + 1)
                        ' Of two adjacent keywords the first is kept. The index stays put so the
                        ' new neighbour is checked too: "a AND OR OR b" becomes "a AND b".
                        If nextElement.ToUpper.Equals("AND") Or nextElement.ToUpper.Equals("OR") Then
                            lstElement.RemoveAt(cntElement + 1)
                        Else
                            cntElement += 1
                        End If
                    End If
                End If

            Else
                cntElement += 1
            End If

        Loop

    End Sub

    Private Sub RemoveDuplicatedOrClause(ByRef lstOrClause As ArrayList)
        'This removes duplicated sub-clause inside a filter
        '   For example: (A) OR (B) OR (A)   -> (A) OR (B)
        Dim cntSub As Integer = 0
        Dim arrSubClause As ArrayList
        Dim cntIndex As Integer = -1

        If lstOrClause.Count = 0 Then
            Exit Sub
        End If

        ' Earlier groups win. Later copies of group cntSub are removed until none is left, then
        ' the next surviving group is checked. [a] [b] [a] [b] becomes [a] [b].
        Do While cntSub < lstOrClause.Count
            arrSubClause = CType(lstOrClause(cntSub), ArrayList)
            'Continuously find the next OR clause that is duplicated for currentSubClause
            cntIndex = NextOrClauseIndex(lstOrClause, cntSub)
            While cntIndex > -1
                lstOrClause.RemoveAt(cntIndex)
                cntIndex = NextOrClauseIndex(lstOrClause, cntSub)
            End While
            cntSub += 1
        Loop

    End Sub

    Private Sub ChangeKeyWordCase(ByRef lstElement As ArrayList, ByVal toUpperCase As Boolean)
        'This changes all keyword to upper case for comparison
        Dim cntElement As Integer = 0
        Dim currentElement As String

        If toUpperCase = True Then
            Do While cntElement < lstElement.Count
                currentElement = lstElement(cntElement)
                ' Only whole elements equal to a keyword are changed. A phrase element such as " a
                ' or b " keeps its case.
                If currentElement.Trim.ToUpper.Equals("AND") Or currentElement.Trim.ToUpper.Equals("OR") Then
                    currentElement = currentElement.ToUpper
                    lstElement.RemoveAt(cntElement)
                    lstElement.Insert(cntElement, currentElement)
                End If
                cntElement += 1
            Loop

        Else
            Do While cntElement < lstElement.Count
                currentElement = lstElement(cntElement)
                If currentElement.Trim.ToLower.Equals("and") Or currentElement.Trim.ToLower.Equals("or") Then
                    currentElement = currentElement.ToLower
                    lstElement.RemoveAt(cntElement)
                    lstElement.Insert(cntElement, currentElement)
                End If
                cntElement += 1
            Loop
        End If

    End Sub


End Class
