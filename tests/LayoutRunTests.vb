'The layout run as btnExec starts it, on a copy of the sample project, with the Visual Studio stand-in.
Public Class LayoutRunTests
    ''' <summary>
    ''' Each test instance gets its own random output folder, with the sample project copied into
    ''' its source subfolder.
    ''' </summary>
    Private ReadOnly genFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly sampleFolder As String = Path.Combine(genFolder, "source")
    Private ReadOnly projectFile As String = Path.Combine(sampleFolder, "App1.vbproj")

    Public Sub New()
        FileIO.FileSystem.CopyDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample", "App1"), sampleFolder)
    End Sub

    Private Sub EditSample(ByVal file As String, ByVal oldText As String, ByVal newText As String)
        Dim fullName As String = Path.Combine(sampleFolder, file)
        ' This is plain text replacement, so oldText must match exactly; if it does not, the file
        ' is left as it was.
        IO.File.WriteAllText(fullName, IO.File.ReadAllText(fullName).Replace(oldText, newText))
    End Sub

    Private Function RunLayout(ByVal method1 As Boolean, ByVal bmpType As String, ByVal procAll As Boolean, ByVal imgOnly As Boolean) As FrmMain
        ' This is the default instance, so a second call in one test reuses the same controls and
        ' settings.
        Dim form As FrmMain = FENTELOR.My.MyProject.Forms.FrmMain
        form.txtProjectFile.Text = projectFile
        form.cmbCode.Text = "UTF-8N"
        form.cmbBmpType.Text = bmpType
        ' This points at the devenv.exe built beside the test assembly, which accepts the same
        ' command line as Visual Studio's.
        form.txtCompiler.Text = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "devenv.exe")
        form.txtGenFolder.Text = genFolder
        ' The two checkboxes are always set as opposites. The tests pair chkBitmap1 with
        ' whole-window pictures and chkBitmap2 with client-area pictures.
        form.chkBitmap1.Checked = method1
        form.chkBitmap2.Checked = Not method1
        form.chkProcAll.Checked = procAll
        form.chkImgOnly.Checked = imgOnly
        form.ExecuteLayout()
        Return form
    End Function

    Private Function Picture(ByVal name As String) As Bitmap
        ' Reading the bytes first keeps the image file from staying open while the Bitmap lives.
        Return New Bitmap(New MemoryStream(IO.File.ReadAllBytes(Path.Combine(genFolder, "App1", name))))
    End Function

    <Fact>
    Public Sub MyApplicationProjectGivesAWindowPictureOfEachForm()
        RunLayout(True, "Png", True, True)
        Assert.Empty(gMessageList)
        Assert.True(Picture("Form1.png").Width >= 300)
        ' Pictures mirror the form's folder inside the project, so Form2's lands under Forms.
        Assert.True(Picture(Path.Combine("Forms", "Form2.png")).Height >= 120)
        ' chkImgOnly removes the work folder once the run reaches its end.
        Assert.False(Directory.Exists(gtempdir))
    End Sub

    <Fact>
    Public Sub FormStartedProjectGivesAClientAreaPictureOfEachForm()
        EditSample("App1.vbproj", "App1.My.MyApplication", "App1.Form1")
        RunLayout(False, "Jpeg", True, False)
        Assert.Empty(gMessageList)
        Dim form1 As Bitmap = Picture("Form1.jpeg")
        ' Client-area pictures have exactly the client size: 300 by 150 for Form1. Pixel 80,80
        ' must be strongly red, with R above 200 and G below 80.
        Assert.Equal(New Size(300, 150), form1.Size)
        Assert.True(form1.GetPixel(80, 80).R > 200 And form1.GetPixel(80, 80).G < 80)
        Assert.Equal(New Size(250, 120), Picture(Path.Combine("Forms", "Form2.jpeg")).Size)
        ' The work folder is kept because chkImgOnly is off, so the generated main form can be
        ' checked.
        Assert.True(IO.File.Exists(Path.Combine(gtempdir, "FentelorMain.vb")))
    End Sub

    <Fact>
    Public Sub FormThatCannotBeAnalysedIsSkippedOrStopsTheRun()
        ' The doubled space makes Form2's End Class unreadable, so its class cannot be found.
        EditSample(Path.Combine("Forms", "Form2.vb"), "End Class", "End  Class")
        RunLayout(True, "Png", False, False)
        Assert.Contains("'Form2'クラスを見つけられませんでした。", gMessageList(0))
        ' With chkProcAll off, the failure ends the run before the main form is written.
        Assert.False(IO.File.Exists(Path.Combine(gtempdir, "FentelorMain.vb")))

        ' With chkProcAll on, Form2 is skipped with its single message and Form1 still gets its
        ' picture.
        RunLayout(True, "Png", True, True)
        Assert.Equal(1, gMessageList.Count)
        Assert.True(IO.File.Exists(Path.Combine(genFolder, "App1", "Form1.png")))
        Assert.False(IO.File.Exists(Path.Combine(genFolder, "App1", "Forms", "Form2.png")))
    End Sub

    <Fact>
    Public Sub BuildFailureIsReportedAndBtnErrShowsTheCompilerError()
        ' The broken statement makes the build fail. The tests expect the critical style, an
        ' enabled btnErr and the compiler output in gcompileList.
        EditSample("Form1.vb", "End Sub", "End Sb")
        Dim form As FrmMain = RunLayout(True, "Png", True, True)
        Assert.Contains("大変申し訳ありませんが、本ツールでサポートしていないソース構成のようです。", gMessageList)
        Assert.Equal(MsgBoxStyle.Critical, gmessageStyle)
        Assert.True(form.btnErr.Enabled)
        Assert.Contains("error BC30026", gcompileList)
    End Sub

    <Fact>
    Public Sub ProjectThatIsNotWinExeOrHasNoFormsStopsTheRun()
        EditSample("App1.vbproj", "<OutputType>WinExe", "<OutputType>Library")
        RunLayout(True, "Png", True, True)
        Assert.Equal({"指定したプロジェクトはWinExeタイプではありません。"}, gMessageList)

        EditSample("App1.vbproj", "<OutputType>Library", "<OutputType>WinExe")
        ' Marking the form files as Code leaves no forms, and the run stops before any work folder
        ' is created.
        EditSample("App1.vbproj", "<SubType>Form</SubType>", "<SubType>Code</SubType>")
        RunLayout(True, "Png", True, True)
        Assert.Equal({"フォームが1件も見つかりませんでした。"}, gMessageList)
        Assert.False(Directory.Exists(Path.Combine(genFolder, "App1.work")))
    End Sub

    <Fact>
    Public Sub LogsTellWhichPicturesAreMissingAndWhy()
        gMessageList.Clear()
        Directory.CreateDirectory(genFolder)
        gcheckListLogfile = Path.Combine(genFolder, "checklist.log")
        IO.File.WriteAllText(gcheckListLogfile, "Form1" + vbCrLf + vbCrLf, System.Text.Encoding.UTF8)
        ' Only Form1 is listed in the checklist log, so Forms\Form2 is reported as missing and the
        ' result is 1.
        Assert.Equal(1, checkLogFile(New List(Of String) From {"Form1", "Forms\Form2"}))
        Assert.Equal({"'Forms\Form2'フォームのレイアウトを取得できませんでした。"}, gMessageList)

        gMessageList.Clear()
        gcompileLogfile = Path.Combine(genFolder, "compile.log")
        ' With no compile log written, result 2 counts as a failed compile and the call returns
        ' False.
        Assert.False(checkCompileLogfile(2))
        Assert.Equal("生成したソースをコンパイルすることができませんでした。", gMessageList(0))

        gMessageList.Clear()
        ' A Shift-JIS rebuild summary with one success turns the same result into a failed run of
        ' the built program.
        IO.File.WriteAllText(gcompileLogfile, "========== リビルド: 1 正常終了、0 失敗、0 スキップ ==========", System.Text.Encoding.GetEncoding("shift_jis"))
        Assert.True(checkCompileLogfile(2))
        Assert.Equal("画面レイアウト確認用のプログラムの実行に失敗しました。", gMessageList(0))
    End Sub
End Class
