Namespace EvviVel
''' <summary>Shows the two trim settings; OK stores and saves them, Cancel changes nothing.</summary>
Public Class TrimWindowSettingsForm
    Inherits Form
    Friend ReadOnly CheckBoxCopyToClipboard As New CheckBox With {.Text = "Copy to clipboard", .Location = New Point(12, 12), .AutoSize = True}
    Friend ReadOnly CheckBoxCreateBlock As New CheckBox With {.Text = "Create block", .Location = New Point(12, 40), .AutoSize = True}
    ''' <summary>
    ''' WithEvents wires up ButtonOK_Click, and the button's DialogResult closes the dialog with OK
    ''' once that handler has run.
    ''' </summary>
    Friend WithEvents ButtonOK As New Button With {.Text = "OK", .Location = New Point(12, 72), .DialogResult = DialogResult.OK}
    ''' <summary>
    ''' Cancel has no handler, so closing with it or with Esc leaves My.Settings untouched.
    ''' </summary>
    Friend ReadOnly ButtonCancel As New Button With {.Text = "Cancel", .Location = New Point(96, 72), .DialogResult = DialogResult.Cancel}
    Public Sub New()
        Text = "TrimWindow Settings"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Size(184, 108)
        Controls.AddRange({CheckBoxCopyToClipboard, CheckBoxCreateBlock, ButtonOK, ButtonCancel})
        AcceptButton = ButtonOK
        CancelButton = ButtonCancel
        ' The boxes are filled from the stored settings each time the form is built, so a
        ' cancelled edit shows the saved values the next time the form opens.
        CheckBoxCopyToClipboard.Checked = My.Settings.CopyToClipboard
        CheckBoxCreateBlock.Checked = My.Settings.CreateBlock
    End Sub
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        My.Settings.CopyToClipboard = CheckBoxCopyToClipboard.Checked
        My.Settings.CreateBlock = CheckBoxCreateBlock.Checked
        ' Save keeps the values beyond this session.
        My.Settings.Save()
    End Sub
End Class
End Namespace
