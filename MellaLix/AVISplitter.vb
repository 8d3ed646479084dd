' Cuts an AVI file into chapter files by copying raw RIFF bytes; nothing is re-encoded. SplitMovie
' walks consecutive pairs of chapter boundaries and calls SplitMovieAt for each chapter the owner
' form has checked. SplitMovieAt finds the movi list and the idx1 index by byte search, builds a
' KeyFrameInfo list from the index and snaps the boundaries to key frames. It then passes the
' header, the leading audio chunks, the selected movi bytes and a rebased index to CreateAVI.
' Every reader reopens the source path in aviFileTextBox, and firstStream, idx1IndexPosition,
' noAudio and audioInitialisation must be filled in that order before the helpers that read them
' run.
Imports System.IO

Partial  Public Class AVISplitter

    ''' <summary>
    ''' Four-character id of the first chunk inside the movi list, set by getFirstStreamFourCC; it
    ''' must be set before returnKeyFrameIDs runs, which calls EndsWith on it.
    ''' </summary>
    Private firstStream As String
    Private startInput As String
    Private endInput As String
    Private totalFrames As String
    ''' <summary>
    ''' Path of the source AVI; every reader in this class opens it afresh, so it must hold a file
    ''' path before any of them is called.
    ''' </summary>
    Private aviFileTextBox As String
    Private keyFrameLabel As String
    ''' <summary>
    ''' Path of the chapter file being written; SplitMovie sets it before each split and CreateAVI
    ''' creates the file there.
    ''' </summary>
    Private outputFileTextBox As String
    Private location As String
    Private owner As VideoEditFormForDrDivX
    ''' <summary>
    ''' Byte position of the idx1 fourCC in the source, found by searching from the end of the file;
    ''' getAudioInitialisationChunks reads this field rather than a parameter, so SplitMovieAt sets
    ''' it first.
    ''' </summary>
    Private idx1IndexPosition As Long
    ''' <summary>
    ''' True when the index bytes contain no "wb"; it selects the no-audio branches in
    ''' extractNewIndex, UpdateIndexOffsets and CreateAVI.
    ''' </summary>
    Private noAudio As Boolean = False
    ''' <summary>
    ''' Bytes of the audio chunks that come before the first non-audio index entry, written straight
    ''' after the new movi fourCC; Nothing when noAudio is set.
    ''' </summary>
    Private audioInitialisation As Byte()

    Public Sub New(ByVal loc As String, ByVal owner As VideoEditFormForDrDivX)

        location = loc
        idx1IndexPosition = 0
        Me.owner = owner

    End Sub

    ''' <summary>
    ''' Treats times as an ordered list of boundaries: chapter n runs from times(n-1) to times(n),
    ''' so N values give N-1 chapters, and the owner's list view needs one item per chapter. Each
    ''' boundary is scaled by timePerFrame / 10,000,000 before SplitMovieAt gets it. Returns the
    ''' output paths of the checked chapters in order, or Nothing after an error box if any step
    ''' throws.
    ''' </summary>
    Public Function SplitMovie(ByVal times As ArrayList, ByVal filename As String, ByVal timePerFrame As Double) As String()
        Dim ChapterCount As Integer = 1
        Dim FileCount As Integer = 0

        Dim NewVideoFiles As String()
        ' Four progress steps per chapter: three come from SplitMovieAt and one from here.
        ' Example: 3 boundaries give 2 chapters and 8 steps, so the first chapter reports 12.5,
        ' 25, 37.5 and 50 percent.
        Dim TotalSteps As Integer = (times.Count - 1) * 4

        Dim finalFiles As New ArrayList

        aviFileTextBox = filename
        ' One random number per call is shared by every chapter name, so names within a run differ
        ' only by chapter number.
        Dim rand As Integer = CType(Rnd() * 100000, Integer)
        Try


            Do While ChapterCount < times.Count

                ' For a source named clip.avi the first chapter becomes
                ' <location>\clipChapter1-<rand>.avi.
                outputFileTextBox = location & "\" & System.IO.Path.GetFileNameWithoutExtension(filename) & "Chapter" & ChapterCount & "-" & rand & ".avi"
                If owner.ListViewChapterSplitTimes.Items(ChapterCount - 1).Checked = True Then
                    SplitMovieAt(CDbl(times(ChapterCount - 1).ToString) * timePerFrame / 10000000, CDbl(times(ChapterCount).ToString) * timePerFrame / 10000000, FileCount, TotalSteps)
                End If
                owner.UpdateProgress((FileCount + 4) / TotalSteps * 100)

                If owner.ListViewChapterSplitTimes.Items(ChapterCount - 1).Checked = True Then
                    finalFiles.Add(outputFileTextBox)
                Else
                    ' An unchecked chapter is never written here, so this only clears a leftover
                    ' file of that name; File.Delete does nothing when the file is absent, and any
                    ' other error is ignored.
                    Try
                        File.Delete(outputFileTextBox)
                    Catch ex As Exception

                    End Try

                End If

                ' Runs a collection after each chapter; each split allocates byte arrays as large
                ' as the chapter's movi range and index.
                GC.Collect()
                ChapterCount += 1
                FileCount += 4
            Loop

            ' ArrayList.ToArray(Type) returns an Array, which is narrowed to String() on
            ' assignment.
            NewVideoFiles = finalFiles.ToArray(GetType(String))


        Catch ex As Exception

            If times Is Nothing Then Return Nothing

            ' Shows the exception message in a warning box and returns Nothing instead of a
            ' partial list.
            MsgBox("ElvaRia Video Splitter encountered an error while splitting the video." & vbCr & vbCr & ex.Message & vbCrLf & vbCrLf & "Please contact your system administrator" & vbCr & vbCr & "For more information please visit: http://" & ElvaRia.Resources.LocalWebSite & "/support/", MsgBoxStyle.Exclamation, "ElvaRia Video Splitter")

            Console.WriteLine(ex)

            Return Nothing

        End Try

        Return NewVideoFiles
    End Function

    ''' <summary>
    ''' Deletes &lt;location&gt;\&lt;name&gt;Chapter0.avi through Chapter&lt;numberOfFiles-1&gt;.avi
    ''' where present, clearing attributes first because File.Delete throws on read-only files. The
    ''' first exception ends the loop and is only logged; the return is always Nothing.
    ''' </summary>
    Private Function DeleteFiles(ByVal filename As String, ByVal numberOfFiles As Integer) As Object
        Try

            Dim num As Integer

            Dim fileToDelete As String

            For num = 0 To numberOfFiles - 1 Step 1

                fileToDelete = location & "\" & System.IO.Path.GetFileNameWithoutExtension(filename) & "Chapter" & num & ".avi"

                If System.IO.File.Exists(fileToDelete) Then
                    System.IO.File.SetAttributes(fileToDelete, FileAttributes.Normal)
                    System.IO.File.Delete(fileToDelete)

                End If

            Next

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Writes the part of the AVI between two positions (the caller's 100-ns times at its frame
    ''' rate, i.e. video frame numbers) to outputFileTextBox. The cut is made at
    ''' the key frames nearest to them, so the part plays from its first frame; the index, the
    ''' movi list size and the stream lengths are rewritten for the part (CreateAVI).
    ''' </summary>
    Private Sub SplitMovieAt(ByVal startFrame As Double, ByVal endFrame As Double, ByVal fileCount As Integer, ByVal totalSteps As Integer)
        ' Position of the first "movi" bytes in the file; idx1 entry offsets are added to this
        ' position.
        Dim moviPosition As Long = returnStringIndex("movi")
        firstStream = getFirstStreamFourCC(moviPosition)
        idx1IndexPosition = returnStringIndexSearchFromTail("idx1")
        ' Holds the 8-byte idx1 header followed by 16-byte entries (id, flags, offset, size).
        ' Example: 16,008 bytes give 1,000 entries.
        Dim index As Byte() = extractIndex(idx1IndexPosition)
        Dim entryCount As Long = (index.Length - 8) \ 16
        ' Audio is assumed if "wb" appears anywhere in the raw index bytes, in the ids and in the
        ' binary fields alike.
        noAudio = Not System.Text.Encoding.ASCII.GetString(index).Contains("wb")
        Dim keyFrames As ArrayList = returnKeyFrameIDs(index, entryCount)
        owner.UpdateProgress((fileCount + 1) / totalSteps * 100)

        ' startEntry is an index entry number that also counts audio entries; it is not a video
        ' frame number.
        Dim startEntry As Long = GetKeyFrameAtVideoFrame(CLng(Math.Floor(startFrame)), keyFrames)
        Dim lastKeyFrame As KeyFrameInfo = CType(keyFrames(keyFrames.Count - 1), KeyFrameInfo)
        ' An end past the last key frame takes every entry to the end of the index; otherwise the
        ' end snaps to the nearest key frame, which then starts the next part.
        Dim endEntry As Long = If(CLng(endFrame) > lastKeyFrame.VideoFrameIndex, entryCount, GetKeyFrameAtVideoFrame(CLng(Math.Floor(endFrame)), keyFrames))
        Dim startKey As KeyFrameInfo = FindKeyFrameAtAVIFrame(startEntry, keyFrames)
        ' With audio, the start moves back to just past the previous video chunk, so audio chunks
        ' interleaved before the key frame are kept; KeyFrameInfo has already rounded that offset
        ' up to an even number.
        Dim startOffset As Long = If(noAudio, startKey.FrameOffset, startKey.AudioFrameOffset)
        ' The end is the chunk before the next part's key frame, or the end of the movi list, less
        ' the 8 bytes getChunksinRange reads past it.
        Dim endOffset As Long = If(endEntry >= entryCount, idx1IndexPosition - moviPosition - 8, getFinishOfChunkOffSet(endEntry, keyFrames))

        ' Everything before the movi fourCC, ending in the movi LIST size that CreateAVI
        ' overwrites.
        Dim header As Byte() = extractHeader(moviPosition)
        ' Depends on idx1IndexPosition having been set above.
        audioInitialisation = If(noAudio, Nothing, getAudioInitialisationChunks(moviPosition, index))
        Dim chunkSelection As Byte() = getChunksinRange(moviPosition, startOffset, endOffset)
        ' The entries are copied first, and then their offsets are rebased to the new movi layout.
        Dim newIndex As Byte() = UpdateIndexOffsets(extractNewIndex(idx1IndexPosition, startEntry, endEntry), startOffset)
        owner.UpdateProgress((fileCount + 2) / totalSteps * 100)

        ' The strh chunk's fccType is followed by handler, flags, priority/language, initial
        ' frames, scale, rate, start and length: scale at +20, rate at +24, length at +32.
        Dim videoStreamPosition As Long = returnStringIndex("vids")
        Dim videoDWLengthPosition As Long = videoStreamPosition + 32
        Dim videoScale As Long = getEndianValueAtPosition(videoStreamPosition + 20)
        ' fps is rate divided by scale, so 25000/1000 gives 25; a zero scale falls back to 25.
        Dim fps As Double = If(videoScale = 0, 25.0, getEndianValueAtPosition(videoStreamPosition + 24) / videoScale)
        Dim audioDWLengthPosition As Long = 0
        Dim audioRate As Long = 0
        If Not noAudio Then
            ' returnStringIndex scans only the first 100 KB of the file for "auds".
            Dim audioStreamPosition As Long = returnStringIndex("auds")
            audioDWLengthPosition = audioStreamPosition + 32
            Dim audioScale As Long = getEndianValueAtPosition(audioStreamPosition + 20)
            ' Integer division; rate 44100 with scale 1 gives 44100 per second, and a zero scale
            ' gives 0.
            audioRate = If(audioScale = 0, 0, getEndianValueAtPosition(audioStreamPosition + 24) \ audioScale)
        End If

        Dim tail As Byte() = Nothing
        ' Header positions such as videoDWLengthPosition are taken from the source; they fit the
        ' output because CreateAVI writes the header bytes unchanged apart from the movi size.
        CreateAVI(keyFrames, CInt(startEntry), CInt(endEntry), newIndex, header, chunkSelection, tail, idx1IndexPosition, moviPosition,
                  startOffset, endOffset, audioDWLengthPosition, audioRate, fps, videoDWLengthPosition, audioInitialisation)
        owner.UpdateProgress((fileCount + 3) / totalSteps * 100)
    End Sub


    ''' <summary>
    ''' Returns the index entry number of the key frame whose 1-based video frame count equals
    ''' frameNum or, failing that, is nearest to it; a tie keeps the earlier key frame. Example: key
    ''' frames at video frames 1, 251 and 501 with frameNum 300 give differences 299, 49 and 201, so
    ''' the second one's entry number is returned.
    ''' </summary>
    Private Function GetKeyFrameAtVideoFrame(ByVal frameNum As Long, ByVal list As ArrayList) As Long

        ' Only key frames fewer than 100,000 frames away can win; with none, retFrame stays
        ' Nothing and reading FrameIndex throws.
        Dim dif As Long = 100000
        Dim retFrame As KeyFrameInfo
        For Each info As KeyFrameInfo In list.ToArray(GetType(KeyFrameInfo))
            If info.VideoFrameIndex = frameNum Then
                Return info.FrameIndex
            End If
            Dim tempDif As Long = Math.Abs(frameNum - info.VideoFrameIndex)
            If tempDif < dif Then
                dif = tempDif
                retFrame = info
            End If
        Next
        Return retFrame.FrameIndex

    End Function

    ''' <summary>
    ''' Opens the source, reads the 4 bytes at an absolute position and decodes them as a
    ''' little-endian number.
    ''' </summary>
    Private Function getEndianValueAtPosition(ByVal endianPosition As Long) As Long

        Dim aviFile As FileStream
        aviFile = New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim open As System.IO.BinaryReader
        open = New BinaryReader(aviFile)
        open.BaseStream.Seek(endianPosition, SeekOrigin.Begin)
        Dim RetVal As Long = returnLongFromLittleEndian(open.ReadBytes(4))
        open.Close()
        aviFile.Close()
        Return RetVal
    End Function


    'returns the index for a given string. Starts looking from the beggining of the stream
    Private Function returnStringIndex(ByVal searchString As String)

        ' Reads the file one byte at a time and grows result while it is a prefix of searchString,
        ' clearing it on the first byte that breaks the prefix; returns the position of the
        ' match's first byte. Example: a "movi" whose last letter is at byte 1,023 returns 1,020.
        Dim aviFile As FileStream
        Dim finishPoint As Long
        aviFile = New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim open As System.IO.BinaryReader
        open = New BinaryReader(aviFile)
        Dim result As String = ""
        Dim i As Integer 'counter
        finishPoint = aviFile.Length - 1
        ' For "auds" only the first 102,401 bytes are read.
        If searchString = "auds" Then finishPoint = 100 * 1024
        For i = 0 To finishPoint
            result += Convert.ToChar(open.ReadByte)
            If searchString.StartsWith(result, StringComparison.Ordinal) = False Then
                result = ""
            ElseIf searchString.Equals(result) Then
                open.Close()
                aviFile.Close()
                Return i - (result.Length - 1)
            End If
        Next

        ' With no match the function ends without a value and returns Nothing, which a Long caller
        ' receives as 0.
        open.Close()
        aviFile.Close()

    End Function


    'Returns the index for a given string while searching from the end of the stream
    Private Function returnStringIndexSearchFromTail(ByVal searchString As String)

        ' Works like returnStringIndex but reads backward, prepending each byte and keeping result
        ' while it is a suffix of searchString; the position returned is that of the match's first
        ' byte, which is the last byte read.
        Dim aviFile As FileStream
        aviFile = New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim open As New System.IO.BinaryReader(aviFile)
        Dim result As String = ""
        ' Scanning starts at the last byte and moves toward the start.
        Dim i As Long = aviFile.Length - 1

        open.BaseStream.Seek(-1, SeekOrigin.End)

        While (i >= 0)
            result = Convert.ToChar(open.ReadByte) + result
            If searchString.EndsWith(result, StringComparison.Ordinal) = False Then
                result = ""
            ElseIf searchString.Equals(result) Then
                open.Close()
                aviFile.Close()
                Return i
            End If
            ' ReadByte moves forward one byte, so stepping back two puts the reader on the byte
            ' before the one just read.
            open.BaseStream.Seek(-2, SeekOrigin.Current)
            i -= 1

        End While
        open.Close()
        aviFile.Close()

    End Function

    ''' <summary>
    ''' Reads the RIFF size at offset 4 and builds a big-endian hex string by prepending each byte.
    ''' It then adds each hex digit times its power of 16. Example: bytes 10 20 00 00 give
    ''' "00002010", which is 8,208.
    ''' </summary>
    Private Function returnRIFFSize() As Integer

        Dim aviFile As FileStream
        aviFile = New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim open As System.IO.BinaryReader
        open = New BinaryReader(aviFile)
        open.BaseStream.Seek(4, SeekOrigin.Begin)
        Dim completeHexCode As String = ""
        For i As Integer = 0 To 3
            completeHexCode = Hex(open.ReadByte).ToString.PadLeft(2, "0"c) + completeHexCode
        Next
        Dim result As Integer = 0
        For i As Integer = 0 To 7
            result += Val("&H" + completeHexCode.Substring(i, 1)) * (16 ^ (7 - i))
        Next

        aviFile.Close()
        Return result

    End Function


    ''' <summary>
    ''' Uses the same decoding at offset 48. In the standard layout (RIFF header, hdrl LIST header,
    ''' avih header) that offset holds the main header's total frame count, and CreateAVI writes the
    ''' new count at the same place.
    ''' </summary>
    Private Function returnTotalFrames() As Integer

        Dim aviFile As FileStream
        aviFile = New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim open As System.IO.BinaryReader
        open = New BinaryReader(aviFile)

        open.BaseStream.Seek(48, SeekOrigin.Begin)
        Dim completeHexCode As String = ""
        For i As Integer = 0 To 3
            completeHexCode = Hex(open.ReadByte).ToString.PadLeft(2, "0"c) + completeHexCode
        Next


        Dim result As Integer = 0
        For i As Integer = 0 To 7
            result += Val("&H" + completeHexCode.Substring(i, 1)) * (16 ^ (7 - i))
        Next

        aviFile.Close()

        Return result

    End Function


    ''' <summary>
    ''' Uses the same decoding at offset 32, which is the first avih field, microseconds per frame,
    ''' in that layout.
    ''' </summary>
    Private Function returnTimeBetween() As Integer

        Dim aviFile As FileStream
        aviFile = New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim open As System.IO.BinaryReader
        open = New BinaryReader(aviFile)

        open.BaseStream.Seek(32, SeekOrigin.Begin)
        Dim completeHexCode As String = ""
        For i As Integer = 0 To 3
            completeHexCode = Hex(open.ReadByte).ToString.PadLeft(2, "0"c) + completeHexCode
        Next


        Dim result As Long = 0
        For i As Integer = 0 To completeHexCode.Length - 1
            result += Val("&H" + completeHexCode.Substring(i, 1)) * (16 ^ (7 - i))
        Next

        aviFile.Close()

        Return result

    End Function


    ''' <summary>
    ''' Expects the reader at the start of a 16-byte index entry and always consumes exactly 16
    ''' bytes (2 + 2 + 1 + 11, or 2 + 2 + 12), leaving it on the next entry. Returns True only when
    ''' the id's third and fourth bytes equal the two tested values and the first flag byte is 0x10.
    ''' </summary>
    Private Function isKeyFrameAtIndexChunk(ByVal pos As Long, ByRef fs As FileStream, ByRef r As BinaryReader) As Boolean

        'Retuns true if key frame, false if not
        r.BaseStream.Seek(2, SeekOrigin.Current) 'position of the 3rd char in the stream of the current frame

        Dim chars As Byte() = {r.ReadByte, r.ReadByte}

        If chars(0) = &H77 And chars(1) = &H62 Then
            Dim num As Byte() = {r.ReadByte}
            If num(0) = &H10 Then

                r.BaseStream.Seek(11, SeekOrigin.Current)
                Return True
            End If
            r.BaseStream.Seek(11, SeekOrigin.Current)
            Return False
        Else
            r.BaseStream.Seek(12, SeekOrigin.Current)
            Return False
        End If

    End Function


    ''' <summary>
    ''' Reads the 16-byte entry at pos and prints its id and flags. Each field's bytes are prepended
    ''' as hex, so a stored flag of 0x10 prints as &amp;H00000010, and a "00dc" entry with that flag
    ''' is marked as a key frame.
    ''' </summary>
    Private Function getChunkIndexInfo(ByVal pos As Long, ByRef fs As FileStream, ByRef r As BinaryReader) As Integer

        'writes the index entry found at the given pos to the console


        r.BaseStream.Seek(pos, SeekOrigin.Begin)
        Dim ckId As String = Convert.ToChar(r.ReadByte) + Convert.ToChar(r.ReadByte) + Convert.ToChar(r.ReadByte) + Convert.ToChar(r.ReadByte)

        Dim dwFlags As String = ""
        For i As Integer = 0 To 3
            dwFlags = Hex(r.ReadByte).PadLeft(2, "0"c) + dwFlags

        Next
        dwFlags = "&H" + dwFlags

        Dim dwOffset As String = ""
        For i As Integer = 0 To 3
            dwOffset = Hex(r.ReadByte).PadLeft(2, "0"c) + dwOffset

        Next
        dwOffset = "&H" + dwOffset

        Dim dwSize As String = ""
        For i As Integer = 0 To 3
            dwSize = Hex(r.ReadByte).PadLeft(2, "0"c) + dwSize
        Next
        dwSize = "&H" + dwSize
        Console.WriteLine("CKID: " + ckId)
        Console.WriteLine("FLAG: " + dwFlags)
        If dwFlags = "&H00000010" And ckId = "00dc" Then Console.WriteLine("!! KEY FRAME !!")

    End Function


    'Gets the header chunk data. This structure is always intact which why we can simpy extract the

    Public Function extractHeader(ByVal moviPosition As Long) As Byte()

        ' Returns the first moviPosition bytes: every byte before the movi fourCC, the last 4 of
        ' which are that LIST's size.
        Dim aviFile As New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim open As New BinaryReader(aviFile)

        Dim RetVal As Byte() = open.ReadBytes(moviPosition)
        open.Close()
        aviFile.Close()

        Return RetVal
    End Function
    ''' <summary>
    ''' Reads the idx1 size stored 4 bytes after the fourCC, then returns the fourCC, the size and
    ''' that many bytes, cut short at the end of the file. Example: a size of 16,000 returns 16,008
    ''' bytes.
    ''' </summary>
    Public Function extractIndex(ByVal idx1IndexPosition As Long) As Byte()

        Dim aviFile As New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim open As New BinaryReader(aviFile)
        open.BaseStream.Seek(idx1IndexPosition + 4, SeekOrigin.Begin)
        Dim indexLen As Long = returnLongFromLittleEndian(open.ReadBytes(4))
        open.BaseStream.Seek(idx1IndexPosition, SeekOrigin.Begin)
        Dim RetVal As Byte() = open.ReadBytes(Math.Min(indexLen + 8, Math.Max(0L, aviFile.Length - idx1IndexPosition)))
        open.Close()
        aviFile.Close()
        Return RetVal

    End Function

    ''' <summary>
    ''' Counts, from the reader's current position, the bytes of consecutive 16-byte entries whose
    ''' id starts with "01wb", stopping at the first that doesn't. Example: three such entries
    ''' followed by "00dc" give 48. The reader is left past the entry that stopped the count, so
    ''' callers seek again, and any exception yields 0.
    ''' </summary>
    Private Function GetInitialAudioLength(ByRef r As BinaryReader) As Long

        Try
            Dim chunkLength As Long = 0
            Do
                Dim chunk As Byte() = r.ReadBytes(16)
                If System.Text.Encoding.ASCII.GetString(chunk).StartsWith("01wb") Then
                    chunkLength += 16
                Else
                    Return chunkLength
                End If
            Loop
        Catch ex As Exception
            Return 0
        End Try


    End Function

    'get new index
    'params: given
    Public Function extractNewIndex(ByVal idx1IndexPosition As Long, ByVal startFrame As Long, ByVal endFrame As Long) As Byte()


        ' Builds a new idx1 for entries startFrame to endFrame-1 and rewrites its size field. With
        ' audio, the leading "01wb" entries are copied first and the range is shortened by the
        ' same number of bytes, so the data stays (endFrame - startFrame) * 16 long. Example: 32
        ' bytes of leading audio, start 100 and end 200 give those two entries plus 1,568 bytes
        ' from entries 100 to 197.
        Dim aviFile As New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim open As New BinaryReader(aviFile)
        open.BaseStream.Seek(idx1IndexPosition + 4, SeekOrigin.Begin)
        Dim indexLen As Long = returnLongFromLittleEndian(open.ReadBytes(4))
        open.BaseStream.Seek(idx1IndexPosition, SeekOrigin.Begin)
        Dim head As Byte() = open.ReadBytes(8) 'read the header line
        If Not noAudio Then
            Dim audioIndexLength As Long = GetInitialAudioLength(open)

            open.BaseStream.Seek(idx1IndexPosition + 8, SeekOrigin.Begin)
            Dim audioChunks As Byte() = open.ReadBytes(audioIndexLength)
            open.BaseStream.Seek(idx1IndexPosition + 8 + startFrame * 16, SeekOrigin.Begin)

            Dim indexdat As Byte() = open.ReadBytes((endFrame - startFrame) * 16 - audioIndexLength)
            Dim newIndex As Byte() = New Byte(head.Length + audioChunks.Length + indexdat.Length - 1) {}
            head.CopyTo(newIndex, 0)
            audioChunks.CopyTo(newIndex, 8)
            indexdat.CopyTo(newIndex, audioIndexLength + 8)
            Dim currentSize As Byte() = returnLittleEndianFromLong(audioChunks.Length + indexdat.Length)
            newIndex(4) = currentSize(0)
            newIndex(5) = currentSize(1)
            newIndex(6) = currentSize(2)
            newIndex(7) = currentSize(3)

            open.Close()
            aviFile.Close()
            Return newIndex
        Else
            ' The 8-byte head has just been read, so seeking from the current position lands on
            ' entry startFrame.
            open.BaseStream.Seek(startFrame * 16, SeekOrigin.Current)
            Dim indexdat As Byte() = open.ReadBytes((endFrame - startFrame) * 16)
            Dim newIndex As Byte() = New Byte(head.Length + indexdat.Length - 1) {}
            head.CopyTo(newIndex, 0)
            indexdat.CopyTo(newIndex, 8)
            Dim currentSize As Byte() = returnLittleEndianFromLong(indexdat.Length)
            newIndex(4) = currentSize(0)
            newIndex(5) = currentSize(1)
            newIndex(6) = currentSize(2)
            newIndex(7) = currentSize(3)
            open.Close()
            aviFile.Close()
            Return newIndex


        End If

    End Function

    'Extracts the end of the file. This has been tested and is constant on a few files

    Public Function extractTail(ByVal tailPosition) As Byte()

        ' Returns every byte from tailPosition to the end of the file.
        Dim aviFile As New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim open As New BinaryReader(aviFile)
        open.BaseStream.Seek(tailPosition, SeekOrigin.Begin)
        Dim RetVal As Byte() = open.ReadBytes((aviFile.Length) - tailPosition)
        open.Close()
        aviFile.Close()

        Return RetVal
    End Function

    ' Only works for little endian numbers under 4 bytes
    Public Function returnLongFromLittleEndian(ByVal InputBytes() As Byte) As Long

        ' Prepends each byte's two hex digits, then lets the assignment convert the "&H" string to
        ' a Long. Example: 10 27 00 00 gives &H00002710, which is 10,000.
        Dim i As Integer
        Dim result As String

        For i = 0 To InputBytes.Length - 1
            result = Hex(InputBytes(i)).ToString.PadLeft(2, "0"c) + result
        Next

        returnLongFromLittleEndian = "&H" + result

    End Function


    ''' <summary>
    ''' Pads the hex form to 8 digits and takes its byte pairs in reverse, so 10,000 ("00002710")
    ''' becomes 10 27 00 00; this covers values from 0 to &amp;HFFFFFFFF.
    ''' </summary>
    Public Function returnLittleEndianFromLong(ByVal LongValue As Long) As Byte()

        Dim hexValue As String = Hex(LongValue).ToString.PadLeft(8, "0"c)
        Dim returnbytes() As Byte = {&H0, &H0, &H0, &H0}
        returnbytes(0) = CLng("&H" + hexValue.Substring(6, 2))
        returnbytes(1) = CLng("&H" + hexValue.Substring(4, 2))
        returnbytes(2) = CLng("&H" + hexValue.Substring(2, 2))
        returnbytes(3) = CLng("&H" + hexValue.Substring(0, 2))


        returnLittleEndianFromLong = returnbytes

    End Function

    ''' <summary>
    ''' Walks up to totalFrames 16-byte entries after the 8-byte idx1 header and counts video
    ''' entries (ids ending "dc" or "db") from 1. It adds a KeyFrameInfo for each video entry
    ''' carrying the key-frame flag value: its video count, its entry number, its chunk offset and,
    ''' as audio offset, the previous video chunk's offset plus size. firstStream must be set first.
    ''' </summary>
    Public Function returnKeyFrameIDs(ByRef index As Byte(), ByVal totalFrames As Long) As ArrayList
        'current page of 16 bytes in the index
        Dim currentPage As Long = 0 '0 based index
        'The CKID
        Dim previousCKID As String
        Dim currentCKID As String
        'The flags dword
        Dim previousFlags As String
        Dim currentFlags As String
        'the offset dword
        Dim previousOffset As String
        Dim currentOffset As String
        'size dword
        Dim previousSize As String
        Dim currentSize As String

        Dim videoFrameCount As Long = 0

        Dim retVal As New ArrayList 'array of KeyFrameInfo

        While currentPage < totalFrames
            ' Stops instead of reading past the buffer when the index holds fewer than totalFrames
            ' entries.
            If currentPage * 16 + 24 > index.Length Then
                Exit While
            End If

            'firstly get the CKID
            currentCKID = Convert.ToChar(index(currentPage * 16 + 8)) + Convert.ToChar(index(currentPage * 16 + 9)) + _
                            Convert.ToChar(index(currentPage * 16 + 10)) + Convert.ToChar(index(currentPage * 16 + 11))
            'secondly get flags
            currentFlags = Hex(index(currentPage * 16 + 12)).ToString.PadLeft(2, "0"c) + _
                          Hex(index(currentPage * 16 + 13)).ToString.PadLeft(2, "0"c) + _
                          Hex(index(currentPage * 16 + 14)).ToString.PadLeft(2, "0"c) + _
                          Hex(index(currentPage * 16 + 15)).ToString.PadLeft(2, "0"c)
            'thirdly get offset
            currentOffset = Hex(index(currentPage * 16 + 16)).ToString.PadLeft(2, "0"c) + _
                          Hex(index(currentPage * 16 + 17)).ToString.PadLeft(2, "0"c) + _
                          Hex(index(currentPage * 16 + 18)).ToString.PadLeft(2, "0"c) + _
                          Hex(index(currentPage * 16 + 19)).ToString.PadLeft(2, "0"c)
            currentSize = Hex(index(currentPage * 16 + 20)).ToString.PadLeft(2, "0"c) + _
                          Hex(index(currentPage * 16 + 21)).ToString.PadLeft(2, "0"c) + _
                          Hex(index(currentPage * 16 + 22)).ToString.PadLeft(2, "0"c) + _
                          Hex(index(currentPage * 16 + 23)).ToString.PadLeft(2, "0"c)
            Dim firstStreamIsVideo As Boolean = True
            If Me.firstStream.EndsWith("dc") Then
                firstStreamIsVideo = True
            Else
                firstStreamIsVideo = False
            End If


            If currentCKID.EndsWith("dc") Or currentCKID.EndsWith("db") Then
                'to get the correct audio offset we get the first audio size that is non-zero comming before the current index and former
                videoFrameCount += 1 'increment counter

                ' Flags are hex in file order, so a little-endian 0x00000010 reads "10000000"; any
                ' other flag bit means the entry doesn't count as a key frame.
                If currentFlags = "10000000" Then 'keyframe flag check (0x00000010)
                    ' For a first key frame with no earlier video entry, the previous offset is
                    ' its own and the size is 0, so its audio offset equals its own offset.
                    If previousOffset Is Nothing Or previousOffset = "" Then

                        previousCKID = currentCKID
                        previousFlags = currentFlags
                        previousOffset = currentOffset
                        previousSize = "00000000"
                    End If


                    ' Example: entries 00dc, 01wb, 00dc (offset 200, size 50) and a key-flagged
                    ' 00dc (offset 400) give the last one video frame 3, entry 3, offset 400 and
                    ' audio offset 250.
                    retVal.Add(New KeyFrameInfo(videoFrameCount, currentPage, CLng("&H" + ReverseHexNumber(currentOffset)), CLng("&H" + ReverseHexNumber(previousOffset)) + CLng("&H" + ReverseHexNumber(previousSize))))


                End If
                ' The previous values track only video entries; audio entries never change them.
                previousCKID = currentCKID
                previousFlags = currentFlags
                previousOffset = currentOffset
                previousSize = currentSize

            End If


            currentPage += 1

        End While

        Return retVal
    End Function

    ''' <summary>
    ''' Swaps the byte order of an 8-digit hex string, e.g. "10270000" to "00002710", so the
    ''' "&amp;H" conversion reads a little-endian field.
    ''' </summary>
    Private Function ReverseHexNumber(ByVal hexNum As String) As String

        Dim retnum = ""

        retnum += hexNum.Substring(6, 2)
        retnum += hexNum.Substring(4, 2)
        retnum += hexNum.Substring(2, 2)
        retnum += hexNum.Substring(0, 2)

        Return retnum

    End Function

    ''' <summary>
    ''' Writes the output as header, "movi", leading audio chunks, the selected movi bytes and the
    ''' new index, then patches sizes and lengths in place. Header positions are reused from the
    ''' source because the header is copied unchanged apart from the movi size. The method also
    ''' appends an end marker to the caller's key frame list.
    ''' </summary>
    Public Function CreateAVI(ByVal list As ArrayList, ByVal startKeyFrameID As Integer, ByVal endKeyFrameID As Integer, ByRef newindex As Byte(), _
                              ByRef header As Byte(), ByRef chunkSelection As Byte(), ByRef tail As Byte(), _
                              ByVal idx1IndexPosition As Long, ByVal moviPosition As Long, ByVal startOffSet As Long, _
                              ByVal endOffSet As Long, ByVal audioDWLengthPosition As Long, ByVal audioRate As Long, _
                              ByVal fps As Double, ByVal videoDWLengthPosition As Long, ByRef audioInitialisation As Byte()) As Object

        Dim chunkSize As Byte()
        Dim aviStream As String = outputFileTextBox
        Dim newAVIFile As New FileStream(aviStream, FileMode.Create)
        Dim newAVI As New BinaryWriter(newAVIFile)
        If noAudio Then
            ' The movi LIST size counts the fourCC, the audio bytes and the chunk bytes; 9,000
            ' selected bytes with no audio give 9,004.
            chunkSize = returnLittleEndianFromLong(chunkSelection.Length + 4)
        Else
            chunkSize = returnLittleEndianFromLong(chunkSelection.Length + 4 + audioInitialisation.Length)
        End If
        header(header.Length - 4) = chunkSize(0)
        header(header.Length - 3) = chunkSize(1)
        header(header.Length - 2) = chunkSize(2)
        header(header.Length - 1) = chunkSize(3)
        newAVI.Write(header)
        Dim pageCount As Integer = list.Count 'position to calculate the length of index before insertion
        list.Add(New KeyFrameInfo(0, idx1IndexPosition - moviPosition - 4, 0, 0)) 'Add end to calculate last page
        Dim currentPageIndex As Integer = 0
        Dim aviFile As New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim r As New BinaryReader(aviFile)
        newAVI.Write(New Byte() {&H6D, &H6F, &H76, &H69}) '"movi"
        If audioInitialisation IsNot Nothing Then
            newAVI.Write(audioInitialisation)
        End If
        newAVI.Write(chunkSelection)
        newAVI.Write(newindex)
        r.Close()
        aviFile.Close()
        newAVIFile.Seek(4, SeekOrigin.Begin)
        ' The RIFF size counts everything after its own 8-byte header.
        newAVI.Write(returnLittleEndianFromLong(newAVIFile.Length - 8))
        newAVIFile.Seek(48, SeekOrigin.Begin)
        ' Offset 48 takes the new entry count; an index of 8 + 16 × 200 bytes writes 200.
        newAVI.Write(returnLittleEndianFromLong((newindex.Length - 8) / 16))
        newAVIFile.Seek(videoDWLengthPosition, SeekOrigin.Begin)
        ' The video stream length is set to half the entry count, so 200 entries write 100.
        newAVI.Write(returnLittleEndianFromLong(((newindex.Length - 8) / 32)))
        If audioInitialisation IsNot Nothing Then
            newAVIFile.Seek(audioDWLengthPosition, SeekOrigin.Begin)
            ' The audio length is that video frame count in seconds times audioRate; 100 frames at
            ' 25 fps with 44,100 gives 176,400.
            newAVI.Write(returnLittleEndianFromLong((newindex.Length - 8) / 32 * audioRate / fps))
        End If
        newAVI.Close()
        newAVI = Nothing
        newAVIFile.Close()
        newAVIFile = Nothing
        GC.Collect()

    End Function
    ''' <summary>
    ''' Returns the four characters right after the movi fourCC, which form the id of the first
    ''' chunk in the list, such as "00dc" or "01wb".
    ''' </summary>
    Public Function getFirstStreamFourCC(ByVal moviPosition As Long) As String
        Dim streamFourCC As String
        Dim aviFile As New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim r As New BinaryReader(aviFile)
        r.BaseStream.Seek(moviPosition + 4, SeekOrigin.Begin)
        streamFourCC = Convert.ToChar(r.ReadByte) & Convert.ToChar(r.ReadByte) & Convert.ToChar(r.ReadByte) & Convert.ToChar(r.ReadByte)
        r.Close()
        aviFile.Close()
        Return streamFourCC
    End Function

    ''' <summary>
    ''' Returns the size field in bytes 4 to 7 of an idx1 buffer, which is the length of its entries
    ''' in bytes.
    ''' </summary>
    Public Function getTotalChunkLength(ByRef index As Byte()) As Object

        Return returnLongFromLittleEndian(New Byte() {index(4), index(5), index(6), index(7)})

    End Function

    ''' <summary>
    ''' Reads from moviOffSet + startOffSet through finishOffSet + 8, since idx1 offsets count from
    ''' the movi fourCC, and stops at the end of the file. Example: start 250 and finish 9,000 read
    ''' 8,758 bytes.
    ''' </summary>
    Public Function getChunksinRange(ByVal moviOffSet As Long, ByVal startOffSet As Long, ByVal finishOffSet As Long) As Byte()

        Dim aviFile As New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim r As New BinaryReader(aviFile)
        r.BaseStream.Seek(moviOffSet + startOffSet, SeekOrigin.Begin)
        Dim RetVal As Byte() = r.ReadBytes(Math.Min(finishOffSet - startOffSet + 8, Math.Max(0L, aviFile.Length - (moviOffSet + startOffSet))))
        r.Close()
        aviFile.Close()
        Return RetVal
    End Function

    ''' <summary>
    ''' Finds the last of the leading "01wb" index entries and returns the movi bytes from just
    ''' after the fourCC to the end of that chunk: offset + size + 4 bytes, which covers the chunk's
    ''' 8-byte header and its data. Example: a last offset of 1,012 with size 1,000 reads 2,016
    ''' bytes, ending at movi + 2,020; no leading audio entries give an empty array.
    ''' </summary>
    Public Function getAudioInitialisationChunks(ByVal moviOffSet As Long, ByVal index As Byte()) As Byte()

        Dim aviFile As New FileStream(aviFileTextBox, FileMode.Open, FileAccess.Read)
        Dim r As New BinaryReader(aviFile)
        ' Uses the idx1IndexPosition field, so SplitMovieAt must set it before this call.
        r.BaseStream.Seek(idx1IndexPosition + 8, SeekOrigin.Begin)
        Dim dwLengthOfAudioIndex As Long = GetInitialAudioLength(r)
        Dim audioFinishOffset As Long
        If dwLengthOfAudioIndex > 0 Then
            ' Turns the byte count into the entry number of the last leading audio entry; in the
            ' buffer, entry k starts at 8 + 16k, with its offset at +8 and its size at +12.
            dwLengthOfAudioIndex = dwLengthOfAudioIndex / 16 - 1
            audioFinishOffset = returnLongFromLittleEndian(New Byte() {index(dwLengthOfAudioIndex * 16 + 20), _
                                                                       index(dwLengthOfAudioIndex * 16 + 21), _
                                                                       index(dwLengthOfAudioIndex * 16 + 22), _
                                                                       index(dwLengthOfAudioIndex * 16 + 23)}) + _
                                returnLongFromLittleEndian(New Byte() {index(dwLengthOfAudioIndex * 16 + 16), _
                                                                       index(dwLengthOfAudioIndex * 16 + 17), _
                                                                       index(dwLengthOfAudioIndex * 16 + 18), _
                                                                       index(dwLengthOfAudioIndex * 16 + 19)}) + _
                                4
        End If

        r.BaseStream.Seek(moviOffSet + 4, SeekOrigin.Begin)
        Dim RetVal As Byte() = r.ReadBytes(Math.Min(audioFinishOffset, Math.Max(0L, aviFile.Length - (moviOffSet + 4))))
        r.Close()
        aviFile.Close()
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the offset field of entry Frame, which starts at 8 + 16 × Frame in the buffer.
    ''' </summary>
    Public Function getStartOfChunkOffSet(ByVal Frame As Long, ByRef index As Byte()) As Long

        Return returnLongFromLittleEndian(New Byte() {index(8 + 16 * Frame + 8), index(8 + 16 * Frame + 9), _
                                              index(8 + 16 * Frame + 10), index(8 + 16 * Frame + 11)})

    End Function

    ''' <summary>
    ''' Returns where the chunks before the key frame at entry Frame end, which is that key frame's
    ''' AudioFrameOffset. Frame must be a key frame's entry number; otherwise the lookup returns
    ''' Nothing and the read throws.
    ''' </summary>
    Public Function getFinishOfChunkOffSet(ByVal Frame As Long, ByRef index As ArrayList) As Long

        Return Me.FindKeyFrameAtAVIFrame(Frame, index).AudioFrameOffset

    End Function

    ''' <summary>
    ''' Searches linearly by entry number and returns Nothing when no key frame has it.
    ''' </summary>
    Private Function FindKeyFrameAtAVIFrame(ByVal Frame As Long, ByVal index As ArrayList) As KeyFrameInfo

        For Each keyFrame As KeyFrameInfo In index.ToArray(GetType(KeyFrameInfo))
            If keyFrame.FrameIndex = Frame Then Return keyFrame
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Lets the user pick an AVI and runs the same analysis as SplitMovieAt, storing the key-frame
    ''' count and the range 0 to that count in the string fields. aviFileTextBox is set first
    ''' because every reader opens that path.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim fileDialog As New OpenFileDialog()
        fileDialog.Filter = "AVI Video File (*.avi)|*.avi"
        If fileDialog.ShowDialog = DialogResult.OK Then

            aviFileTextBox = fileDialog.FileName
            totalFrames = returnTotalFrames()
            Dim moviPosition As Long = returnStringIndex("movi")
            firstStream = Me.getFirstStreamFourCC(moviPosition)
            Dim idx1IndexPosition As Long = returnStringIndexSearchFromTail("idx1")
            Dim index As Byte() = extractIndex(idx1IndexPosition)
            Dim totalFramesNum As Long = (index.Length - 8) / 16
            Dim keyFrames As ArrayList = returnKeyFrameIDs(index, totalFramesNum)
            keyFrameLabel = keyFrames.Count
            startInput = 0
            endInput = keyFrames.Count

        End If
    End Sub

    'Request: old index and adjust the index (mainly audio)
    'Params: given index, new offset

    Private Function UpdateIndexOffsets(ByRef index As Byte(), ByVal offset As Long) As Byte()

        ' Rebases each entry's offset field (bytes 8 to 11 of the entry) so that source byte
        ' startOffset lands just after the new movi fourCC and any leading audio. With audio the
        ' loop starts at 24, the second entry, leaving the first entry as read. Example with no
        ' audio: startOffset 5,004 makes offset 5,000, so a key frame at 5,004 moves to 4.
        Dim pageIndex As Long = 24 'offset +4 for movi and +4 for what...

        If noAudio Then
            pageIndex = 8
        Else
            pageIndex = 24

        End If
        'need to account for index length included in offset
        offset = offset - 4
        If Not noAudio Then
            offset = offset - audioInitialisation.Length
        End If

        While pageIndex < index.Length
            ' Example with audio: 2,016 bytes of leading audio and startOffset 9,000 subtract
            ' 6,980, so a chunk at 9,000 moves to 2,020, just after the audio.
            Dim tempInt As Long = returnLongFromLittleEndian(New Byte() {index(pageIndex + 8), index(pageIndex + 9), index(pageIndex + 10), index(pageIndex + 11)}) - offset
            Dim tempBytes As Byte() = returnLittleEndianFromLong(tempInt)
            index(pageIndex + 8) = tempBytes(0)
            index(pageIndex + 9) = tempBytes(1)
            index(pageIndex + 10) = tempBytes(2)
            index(pageIndex + 11) = tempBytes(3)
            pageIndex += 16 'Next page
        End While

        Return index

    End Function

End Class


''' <summary>
''' Holds one key frame found in idx1: its 1-based video frame count, its entry number among all
''' entries, its chunk offset and the offset where the chunks before it end.
''' </summary>
Public Class KeyFrameInfo
    'The Index of this keyframe 'n' -th
    Public VideoFrameIndex As Long
    'The Index of the frame n (for all audio and vid frames)
    Public FrameIndex As Long
    'The Offset of the vidoe frame
    Public FrameOffset As Long
    'Offset for audio frames relative to the video frame
    Public AudioFrameOffset As Long

    ''' <summary>
    ''' Arguments come as video count, entry number, offset and audio offset, which is not field
    ''' order. An odd audio offset is rounded up to even, since RIFF chunks start on even bytes, so
    ''' 251 becomes 252.
    ''' </summary>
    Public Sub New(ByVal vidfrm As Long, ByVal frm As Long, ByVal frmOffset As Long, ByVal audiofrm As Long)
        FrameIndex = frm
        VideoFrameIndex = vidfrm
        FrameOffset = frmOffset
        AudioFrameOffset = audiofrm

        If AudioFrameOffset Mod 2 = 1 Then AudioFrameOffset += 1

    End Sub

End Class
