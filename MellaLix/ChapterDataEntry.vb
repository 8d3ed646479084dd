' Base chapter entry that tracks readiness; PrepareFile here only sets the flag, and subclasses
' create the file at DataPath before calling it.
Imports ElvaRia.PlayerComponent.Model

Friend Class ChapterDataEntry
    Inherits DataEntry

    Protected isFileReady As Boolean = False

    Public ReadOnly Property FileReady As Boolean
        Get
            Return Me.isFileReady
        End Get
    End Property

    Public Overridable Sub PrepareFile()

        ' 不用再準備了
        Me.isFileReady = True

    End Sub

End Class
