Namespace CvReader

    ''' <summary>
    ''' Defines methods to query or write partial data from a data stream.
    ''' </summary>
    Public Interface ICvReader
        Sub Dispose()
        ReadOnly Property DataSize As Long
        Function Seek(offset As Long, origin As System.IO.SeekOrigin) As Long
        ''' <summary>
        ''' The count is a Long; CvFileCopier requests at most 65,536 bytes per call.
        ''' </summary>
        Function ReadBytes(desiredReadCount As Long) As Byte()
    End Interface

End Namespace
