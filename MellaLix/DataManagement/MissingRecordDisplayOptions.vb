' Lets the user choose which record components are included, holding the choice as a bit mask in
' IncludedComponents. The mask is expected to be set before Load runs. Load ticks the check box of
' each flag that is set and tags the box with its flag. Each later tick or untick sets or clears
' that one flag, so the mask follows the boxes while the form is open.
Namespace DataManagement
Friend Class MissingRecordDisplayOptions

    ''' <summary>
    ''' A bitwise Or of RecordComponent flags, for example CoverImage Or Resource.
    ''' </summary>
    Public Property IncludedComponents As Integer

    Private Sub MissingRecordDisplayOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting Checked here can raise CheckedChanged before the Tag is assigned on the next
        ' line. An untagged box is ignored by UpdateRecordComponent, and the value it would write
        ' matches the mask anyway.
        chkCoverImage.Checked = ((IncludedComponents And RecordComponent.CoverImage) > 0)
        chkCoverImage.Tag = RecordComponent.CoverImage

        chkChapter.Checked = ((IncludedComponents And RecordComponent.Chapter) > 0)
        chkChapter.Tag = RecordComponent.Chapter

        chkSubtitle.Checked = ((IncludedComponents And RecordComponent.Subtitle) > 0)
        chkSubtitle.Tag = RecordComponent.Subtitle

        chkResource.Checked = ((IncludedComponents And RecordComponent.Resource) > 0)
        chkResource.Tag = RecordComponent.Resource
    End Sub

    Private Sub chkCoverImage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCoverImage.CheckedChanged
        ' The cover-image box updates the mask directly, not through its Tag, so it works even
        ' before Load assigns the Tag.
        If chkCoverImage.Checked Then
            IncludedComponents = (IncludedComponents Or CInt(RecordComponent.CoverImage))
        Else
            ' And Not clears only this flag and leaves the other bits unchanged.
            IncludedComponents = (IncludedComponents And (Not CInt(RecordComponent.CoverImage)))
        End If
    End Sub

    Private Sub chkChapter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkChapter.CheckedChanged
        UpdateRecordComponent(sender)
    End Sub

    Private Sub chkSubtitle_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSubtitle.CheckedChanged
        UpdateRecordComponent(sender)
    End Sub

    Private Sub chkResource_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkResource.CheckedChanged
        UpdateRecordComponent(sender)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub UpdateRecordComponent(ByVal sender As Object)
        Dim hdlCheckBox As CheckBox = Nothing
        If (sender Is Nothing = False) AndAlso (TypeOf sender Is CheckBox) Then
            hdlCheckBox = CType(sender, CheckBox)
            ' Only a Tag holding a RecordComponent is acted on. A box with any other Tag, or none,
            ' leaves the mask unchanged.
            If (hdlCheckBox.Tag Is Nothing = False) AndAlso (TypeOf hdlCheckBox.Tag Is RecordComponent) Then
                Dim tmpComponent As RecordComponent = CType(CInt(hdlCheckBox.Tag), RecordComponent)
                If (hdlCheckBox.Checked) Then
                    IncludedComponents = (IncludedComponents Or CInt(tmpComponent))
                Else
                    IncludedComponents = (IncludedComponents And (Not CInt(tmpComponent)))
                End If
            End If
        End If
    End Sub
End Class
End Namespace
