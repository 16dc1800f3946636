''' <summary>
''' Generates layout pictures of a project's forms and keeps this window's settings between
''' sessions. The profile is loaded on Load and saved on FormClosing and at the start of each run.
''' ExecuteLayout works through shared module state in a fixed order. It resets the message lists,
''' copies the project folder into a .work folder in the output folder and converts each form. It
''' then generates a main form, updates and compiles the copy, and reads the logs. btnExec shows the
''' collected messages or the output folder, and btnErr shows the saved compiler output.
''' </summary>
Public Class FrmMain

    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        loadUserProfile(Me)
    End Sub

    Private Sub FrmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        saveuserProfile(Me)
    End Sub

    Private Sub btnExec_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExec.Click
        ExecuteLayout()
        ' Any collected message takes priority over the success text.
        If gMessageList.Count > 0 Then
            MsgBox(String.Join(vbCrLf, gMessageList), gmessageStyle)
        Else
            MsgBox("フォームのレイアウト画像を生成しました。" + vbCrLf + gdocFolder, MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub btnErr_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnErr.Click
        MsgBox(gcompileList)
    End Sub

    '---------------------------------------------------------------------
    'プロジェクトの全フォームのレイアウト画像を生成する
    '---------------------------------------------------------------------
    Public Sub ExecuteLayout()
        saveuserProfile(Me)
        gMessageList.Clear()
        gchecklist.Clear()
        gchecklistClass.Clear()
        gmessageStyle = MsgBoxStyle.Exclamation
        btnErr.Enabled = False
        ' A false return ends the run before the work folder is made.
        If Not GetFormFileNameList(txtProjectFile.Text) Then Return
        gdocFolder = IO.Path.Combine(txtGenFolder.Text, gprojectName)
        gtempdir = IO.Path.Combine(txtGenFolder.Text, gprojectName + ".work")
        ' The work copy is rebuilt from scratch on each run.
        DeleteDirectory(gtempdir)
        My.Computer.FileSystem.CopyDirectory(gDir, gtempdir)
        For idx As Integer = 0 To memList.Count - 1
            Dim classname As String = String.Empty
            Dim formname As String = ConvertFormSourceFile2(idx, cmbCode.Text, gdocFolder, cmbBmpType.Text, classname)
            If formname <> String.Empty Then
                gchecklist.Add(formname)
                gchecklistClass.Add(classname)
            ElseIf Not chkProcAll.Checked Then
                Return
            End If
        Next
        Dim projectFile As String = IO.Path.Combine(gtempdir, IO.Path.GetFileName(txtProjectFile.Text))
        If Not GenerateMainForm(gtempdir, gchecklist, cmbCode.Text) Then Return
        If Not UpdateProjectFile(projectFile) Then Return
        If Not CompileProject(projectFile, txtCompiler.Text) Then Return
        Dim result As Integer = checkLogFile(gchecklist)
        ' Only result 2 goes on to the compile log, which tells a failed build from a failed run
        ' of the built program.
        If result = 2 Then checkCompileLogfile(result)
        If chkImgOnly.Checked Then DeleteDirectory(gtempdir)
    End Sub
End Class
