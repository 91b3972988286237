''' <summary>
''' Checks that the trim-window settings dialog writes both check-box choices to the application
''' settings on OK and leaves them unchanged on Cancel, by flipping the boxes inside a shown dialog
''' and comparing the settings before and after.
''' </summary>
Public Class SettingsFormTests
    ' Shows the dialog, turns both boxes over and closes it with OK or Cancel.
    Private Shared Sub TurnOverAndClose(ok As Boolean)
        Dim form As New TrimWindowSettingsForm
        ' ShowDialog blocks until the form closes, so the flips and the button click run from the
        ' Shown handler once the dialog is up.
        AddHandler form.Shown, Sub()
                                   form.CheckBoxCopyToClipboard.Checked = Not form.CheckBoxCopyToClipboard.Checked
                                   form.CheckBoxCreateBlock.Checked = Not form.CheckBoxCreateBlock.Checked
                                   If ok Then form.ButtonOK.PerformClick() Else form.ButtonCancel.PerformClick()
                               End Sub
        form.ShowDialog()
    End Sub
    <Fact>
    Public Sub Ok_StoresChoice_Cancel_LeavesSettings()
        Dim settings = Global.My.MySettings.Default
        Dim copy = settings.CopyToClipboard, block = settings.CreateBlock
        TurnOverAndClose(False)
        Assert.Equal({copy, block}, {settings.CopyToClipboard, settings.CreateBlock})
        TurnOverAndClose(True)
        ' Reload rereads the stored values, so the check passes only if OK actually saved them.
        settings.Reload()
        Assert.Equal({Not copy, Not block}, {settings.CopyToClipboard, settings.CreateBlock})
        ' A second OK flips both values back, leaving the settings as they were before the test.
        TurnOverAndClose(True)
    End Sub
End Class
