<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ProfileTests
    <Fact>
    Public Sub ValuesOfTheWindowComeBackInANewWindow()
        ' A new path on each run keeps values left from earlier runs from passing the test.
        Dim project As String = "/tmp/" + Guid.NewGuid().ToString + "/App1.vbproj"
        Dim first As New FrmMain()
        first.Show()
        first.txtProjectFile.Text = project
        first.cmbCode.Text = "shift_jis"
        first.cmbBmpType.Text = "Gif"
        first.txtCompiler.Text = "/tmp/devenv.exe"
        ' An empty output folder does not come back. The next window falls back to the user's
        ' Personal folder.
        first.txtGenFolder.Text = ""
        first.chkBitmap1.Checked = False
        first.chkBitmap2.Checked = True
        first.chkProcAll.Checked = False
        first.chkImgOnly.Checked = False
        first.Close()
        ' Reload re-reads the stored settings, so the second window sees only what the closing
        ' save stored.
        FENTELOR.My.MySettings.Default.Reload()

        Dim second As New FrmMain()
        second.Show()
        Assert.Equal(project, second.txtProjectFile.Text)
        Assert.Equal("shift_jis", second.cmbCode.Text)
        Assert.Equal("Gif", second.cmbBmpType.Text)
        Assert.Equal("/tmp/devenv.exe", second.txtCompiler.Text)
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal), second.txtGenFolder.Text)
        Assert.True(second.chkBitmap2.Checked)
        Assert.False(second.chkBitmap1.Checked)
        Assert.False(second.chkProcAll.Checked)
        Assert.False(second.chkImgOnly.Checked)
        second.Close()
    End Sub
End Class
