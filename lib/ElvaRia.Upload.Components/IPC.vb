Imports System.IO
Imports System.Xml.Serialization

Namespace ElvaRia.Upload.Components.IPC.ServiceIPC

    ''' <summary>
    ''' A state the service broadcasts to its clients over IPC. Serializable, as remoting
    ''' copies it to the client.
    ''' </summary>
    <Serializable()>
    Public Class ServiceState
        Public Property Message As String
        Public Property UpdateTime As Date
    End Class

    <Serializable()>
    Public Class RecordState
        Inherits ServiceState
        Public Property ID As Integer
        Public Property DirectLink As String
    End Class

    <Serializable()>
    Public Class ProcessState
        Inherits ServiceState
        Public Property ID As Integer
        Public Property Progress As Double
    End Class

    <Serializable()>
    Public Class ProcessStates
        Inherits ServiceState
        <XmlIgnore()>
        Public Property ProcessStateList As Dictionary(Of Integer, ProcessState)
    End Class

    <Serializable()>
    Public Class QueueState
        Inherits ServiceState
        Public Property QueuedItems As List(Of Integer)
    End Class

    <Serializable()>
    Public Class ProcessError
        Inherits ProcessState

        Public Enum ErrorObject As Integer
            Chapter = 0
            Audio = 1
        End Enum

        Public Property [Object] As ErrorObject
        Public Property Identifier As String
        Public Property LogFilePath As String
        Public Property StackTrace As String
    End Class

    ''' <summary>
    ''' Keeps states as XML files under CommonAppData\ElvaRia\ElvaRia Online\Service\States,
    ''' one file per state.
    ''' </summary>
    Public Class StateSerializer(Of T As ServiceState)

        Public Shared ReadOnly Property StorageDirPath As String
            Get
                Return Path.Combine(Controller.Database.PersistedStore.StorageDirPath, "States", GetType(T).Name)
            End Get
        End Property

        Protected Overridable Function GetFileName(ByVal state As T) As String
            Return state.UpdateTime.Ticks & ".xml"
        End Function

        Public Sub SerializeState(ByVal state As T)
            Directory.CreateDirectory(StorageDirPath)
            Using stream = File.Create(Path.Combine(StorageDirPath, GetFileName(state)))
                Call New XmlSerializer(GetType(T)).Serialize(stream, state)
            End Using
        End Sub

        Public Function DeserializeState(ByVal filePath As String) As T
            Using stream = File.OpenRead(filePath)
                Return CType(New XmlSerializer(GetType(T)).Deserialize(stream), T)
            End Using
        End Function
    End Class

    Public Class RecordStateSerializer
        Inherits StateSerializer(Of RecordState)

        Protected Overrides Function GetFileName(ByVal state As RecordState) As String
            Return state.ID & ".xml"
        End Function
    End Class

    Public Class ProcessErrorStateSerializer
        Inherits StateSerializer(Of ProcessError)
    End Class

End Namespace
