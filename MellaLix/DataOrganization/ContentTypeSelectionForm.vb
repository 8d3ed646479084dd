' Lets the user pick which content object types are included by editing the caller-supplied
' ObjectSelection list in place. Each check box carries its ObjectType in Tag. On load the boxes
' are checked from the list, each later toggle adds or removes that box's type, and closing sorts
' the list. ObjectSelection must be assigned before the form loads, because Load and every toggle
' read it.
Imports MellaLix.DataOrganization

Namespace DataOrganization
Friend Class ContentTypeSelectionForm

    ''' <summary>
    ''' Shared with the caller by reference. The form never replaces the list; it only adds, removes
    ''' and sorts items, so the caller reads the result from the same list after the form closes.
    ''' </summary>
    Public Property ObjectSelection As List(Of FenviNor.ClkPackage.ObjectType)

#Region "* Constructor"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "* Initialization Methods"

    Private Sub ContentTypeSelectionForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The tags must be set before the check states below. Setting Checked raises
        ' CheckedChanged, and its handler reads the Tag in UpdateSelection.
        chkAudio.Tag = FenviNor.ClkPackage.ObjectType.Audio
        chkImageCollection.Tag = FenviNor.ClkPackage.ObjectType.Images
        chkLearningObject.Tag = FenviNor.ClkPackage.ObjectType.LearningObject
        chkPodcast.Tag = FenviNor.ClkPackage.ObjectType.Podcast
        chkVideo.Tag = FenviNor.ClkPackage.ObjectType.Video

        ' CheckedChanged fires here only when a box's state actually changes. The UpdateSelection
        ' call it triggers then finds the list already in agreement, so loading leaves the list
        ' unchanged.
        UpdateCheckStatus(chkAudio)
        UpdateCheckStatus(chkImageCollection)
        UpdateCheckStatus(chkLearningObject)
        UpdateCheckStatus(chkPodcast)
        UpdateCheckStatus(chkVideo)


    End Sub

#End Region

#Region "* EventHandlres"

    ''' <summary>
    ''' Sorting uses the enum's underlying values, so the final order does not depend on the order
    ''' in which the boxes were clicked.
    ''' </summary>
    Private Sub ContentTypeSelectionForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        'first, sort the list
        ObjectSelection.Sort()

    End Sub

#Region "* CheckBox EventHandlers"

    Private Sub chkAudio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAudio.CheckedChanged

        UpdateSelection(sender)

    End Sub

    Private Sub chkImageCollection_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkImageCollection.CheckedChanged

        UpdateSelection(sender)

    End Sub

    Private Sub chkLearningObject_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLearningObject.CheckedChanged

        UpdateSelection(sender)

    End Sub

    Private Sub chkPodcast_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPodcast.CheckedChanged

        UpdateSelection(sender)

    End Sub

    Private Sub chkVideo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkVideo.CheckedChanged

        UpdateSelection(sender)

    End Sub

#End Region

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        Me.Close()

    End Sub

#End Region

#Region "* Helpers "

    ''' <summary>
    ''' The Contains guard keeps each type in the list at most once, however often a box is toggled.
    ''' </summary>
    Private Sub UpdateSelection(ByVal chkOption As CheckBox)

        Dim oType As FenviNor.ClkPackage.ObjectType = chkOption.Tag

        If chkOption.Checked Then

            'the current selection is a selected type
            If Not ObjectSelection.Contains(oType) Then

                'add it
                ObjectSelection.Add(oType)

            End If

        Else

            'the current type is a deselected type
            If ObjectSelection.Contains(oType) Then

                'remove it
                ObjectSelection.Remove(oType)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Does the reverse of UpdateSelection: it reads membership from the list and writes it to the
    ''' box, instead of the other way round.
    ''' </summary>
    Private Sub UpdateCheckStatus(ByVal chkOption As CheckBox)

        Dim oType As FenviNor.ClkPackage.ObjectType = chkOption.Tag
        chkOption.Checked = ObjectSelection.Contains(oType)


    End Sub

#End Region

End Class
End Namespace
