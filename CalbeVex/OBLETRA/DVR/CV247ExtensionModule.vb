Imports System.Runtime.CompilerServices
Imports CaptureAndConvert

Namespace OBLETRA
    Public Module CV247ExtensionModule

        ''' <summary>
        ''' The enum member named by the text (case-insensitive), e.g. "DVBT".Parse(Of TunerInput)().
        ''' </summary>
        <Extension()> _
        Public Function Parse(Of T As Structure)(ByVal text As String) As T
            Return DirectCast([Enum].Parse(GetType(T), text.Trim(), True), T)
        End Function

        <Extension()> _
        Public Function IsComposite(ByVal input As TunerInput) As Boolean
            Return input = TunerInput.Composite
        End Function

        <Extension()> _
        Public Function IsDABT(ByVal input As TunerInput) As Boolean
            Return input = TunerInput.DABT
        End Function

        <Extension()> _
        Public Function IsDVBT(ByVal input As TunerInput) As Boolean
            Return input = TunerInput.DVBT
        End Function

        <Extension()> _
        Public Function IsDVBS(ByVal input As TunerInput) As Boolean
            Return input = TunerInput.DVBS
        End Function

        <Extension()> _
        Public Function IsDVBTOrDVBS(ByVal input As TunerInput) As Boolean
            Return input.IsDVBT() OrElse input.IsDVBS()
        End Function

    End Module

    ''' <summary>
    ''' Sorts files by last write time, oldest first.
    ''' </summary>
    Public Class CV247FileLastTimeComparer
        Implements IComparer(Of IO.FileInfo)

        Public Function Compare(ByVal x As IO.FileInfo, ByVal y As IO.FileInfo) As Integer Implements IComparer(Of IO.FileInfo).Compare
            Return DateTime.Compare(x.LastWriteTime, y.LastWriteTime)
        End Function
    End Class

    ''' <summary>
    ''' The container formats a tuner records into.
    ''' </summary>
    Public Class SupportedCaptureFormat
        Private Shared ReadOnly _instance As New SupportedCaptureFormat()

        Private Sub New()
        End Sub

        Public Shared Function Instance() As SupportedCaptureFormat
            Return _instance
        End Function

        ''' <summary>
        ''' The file extensions of DTTRecordFormat's containers, with their dot.
        ''' </summary>
        Public Function GetCaptureContainerFileExtensionList() As List(Of String)
            Return New List(Of String) From {".wtv", ".ts", ".dvr-ms", ".mp3"}
        End Function
    End Class
End Namespace
