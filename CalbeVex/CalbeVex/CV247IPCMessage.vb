' Holds the fixed texts of messages passed between processes; every value starts with "OBLETRA::",
' and the constants are grouped by their S2C and C2S name prefixes.
Namespace CalbeVex
Public Class CV247IPCMessage

    Public Const OBLETRA_S2C_STOP_AND_DISPOSE_CAPTURE_GRAPH As String = "OBLETRA::StopAndDisposeCaptureGraph"
    Public Const OBLETRA_S2C_GET_DTT_TV_RECTPTION As String = "OBLETRA::GetDTTTvReception"
    Public Const OBLETRA_S2C_DUMMY_MSG As String = "OBLETRA::Dummy"

    ''' <summary>
    ''' This has no As clause, so its type is taken from the string literal, as with the next
    ''' constant.
    ''' </summary>
    Public Const OBLETRA_C2S_START_CAPTURE_SUCCEEDED = "OBLETRA::StartCaptureSucceeded"
    Public Const OBLETRA_C2S_START_CAPTURE_FAILED = "OBLETRA::StartCaptureFailed"
    Public Const OBLETRA_C2S_CAPTURE_GRAPH_DISPOSED As String = "OBLETRA::CaptureGraphStoppedAndDisposed"

    Public Const OBLETRA_C2S_SET_DVBT_TV_RECEPTION As String = "OBLETRA::SetDTTTvReception"
    Public Const OBLETRA_C2S_EIT_EPG_FAILED As String = "OBLETRA::EITEPGFailed"
    Public Const OBLETRA_C2S_TUNER_WORK_STATE As String = "OBLETRA::TunerWorkState"

End Class
End Namespace
