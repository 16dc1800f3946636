' Rewrites a Visual Basic WinForms project so that it can show its forms from a generated main
' form, builds it with an external compiler, and checks the resulting log files.
' GetFormFileNameList reads the project XML. It fills memList, gDir, gprojectName and grootName,
' and grootName is needed later by UpdateProjectFile. ConvertFormSourceFile2 or
' ConvertFormSourceFile splices resource templates into each form source file. They use
' CheckDesignFileConstructor, scanFormClass and analyzeStatement to find the class and any Sub
' New(). GenerateMainForm writes the main form and sets gcheckListLogfile, which checkLogFile
' reads. CompileProject sets gcompileLogfile, which checkCompileLogfile reads.
Imports System.IO
Imports System.Xml

''' <summary>
''' State passes between steps through these module-level fields. gMessageList collects messages
''' across calls, and gmessageStyle is raised to Critical whenever an exception is reported.
''' </summary>
Module mdlCommon
    ''' <summary>
    ''' Holds the Include paths, relative to the project, of Compile items whose SubType is Form.
    ''' The list is sorted, and ConvertFormSourceFile2 addresses entries by index.
    ''' </summary>
    Public memList As New List(Of String)                           '処理対象フォームファイルリスト
    Public gDir As String = String.Empty                            'フォームファイル格納フォルダ
    Public gprojectName As String = String.Empty                    'プロジェクト名
    Public grootName As String = String.Empty                       'プロジェクトのルートネームスペース
    Public gMessageList As New List(Of String)                      'メッセージリスト
    Public gmessageStyle As MsgBoxStyle = MsgBoxStyle.Exclamation   'メッセージのスタイル
    Public gcheckListLogfile As String = String.Empty               'チェックリストログファイル名
    Public gcompileLogfile As String = String.Empty                 'コンパイルログファイル名
    ''' <summary>
    ''' Whole text of the compile log, read by checkCompileLogfile with the shift-jis encoding.
    ''' </summary>
    Public gcompileList As String = String.Empty                    'コンパイルログファイルの中身を入れとく
    Public gtempdir As String = String.Empty                        '一時フォルダー
    Public gdocFile As String = String.Empty                        'ワークシート名
    Public gdocFolder As String = String.Empty                      'イメージファイル格納フォルダ
    Public gchecklist As New List(Of String)                        'チェックリスト取得用プロジェクト内ソースファイルパスリスト
    Public gchecklistText As New List(Of String)                    'チェックリストログファイルの各行を記録
    ''' <summary>
    ''' Read in parallel with the checklist passed to GenerateMainForm, so it needs at least as many
    ''' entries as that list.
    ''' </summary>
    Public gchecklistClass As New List(Of String)                   '処理対象フォームクラス名
    ''' <summary>
    ''' Set by UpdateProjectFile, either from the text after the first dot of StartupObject or from
    ''' MainForm in Application.myapp.
    ''' </summary>
    Public gStartupForm As String = String.Empty                    'プロジェクトの起動フォーム
    '---------------------------------------------------------------------
    'プロジェクトの内容からフォームファイルリストを取り出す
    '---------------------------------------------------------------------
    Public Function GetFormFileNameList(ByVal projName As String) As Boolean
        ' Returns False with a message when OutputType does not equal the supportExe setting, when
        ' no form is found, or on any exception. memList is cleared first, so a repeated call does
        ' not pile up entries.
        Dim nodelist As XmlNodeList
        Try
            Dim xdoc As New XmlDocument
            memList.Clear()
            gDir = IO.Path.GetDirectoryName(projName)
            gprojectName = IO.Path.GetFileNameWithoutExtension(projName)
            'プロジェクトファイルを読込み処理対象のフォームファイル一覧を取得する
            xdoc.XmlResolver = Nothing
            xdoc.Load(projName)
            ' Exact, case-sensitive string comparison. A missing OutputType yields an empty
            ' string, which fails unless the setting is empty.
            If GetxmlInnerText("OutputType", xdoc) <> My.Settings.supportExe Then
                gMessageList.Add("指定したプロジェクトは" + My.Settings.supportExe + "タイプではありません。")
                Return False
            End If
            grootName = GetxmlInnerText("RootNamespace", xdoc)
            nodelist = xdoc.GetElementsByTagName("Compile")
            Dim i As Integer
            For i = 0 To nodelist.Count - 1
                ' Only a Compile item whose first child element is SubType with text Form counts.
                ' An item whose first child is something else, such as DependentUpon, is skipped
                ' even if it has a SubType later.
                If nodelist(i).HasChildNodes Then
                    If nodelist(i).FirstChild.Name.ToUpper = "SUBTYPE" Then
                        If nodelist(i).FirstChild.InnerText.ToUpper = "FORM" Then
                            ' A Compile item without an Include attribute gives Nothing here. The
                            ' resulting exception is reported through the Catch block as Critical.
                            Dim includeAttr As XmlNode = nodelist(i).Attributes.GetNamedItem("Include")
                            memList.Add(includeAttr.InnerXml)
                        End If
                    End If
                End If
            Next
            If memList.Count < 1 Then
                gMessageList.Add("フォームが1件も見つかりませんでした。")
                Return False
            End If
            ' Default string sort, so the indexes used later follow alphabetical path order, e.g.
            ' "Forms\B.vb" after "A.vb".
            memList.Sort()
        Catch ex As Exception
            gMessageList.Add("フォームファイルの一覧取得時に例外が発生しました。")
            gMessageList.Add(ex.Message.ToString)
            gmessageStyle = MsgBoxStyle.Critical
            Return False
        End Try
        Return True
    End Function
    '---------------------------------------------------------------------
    '指定した名前のタグのinnerTextを返す
    '---------------------------------------------------------------------
    Public Function GetxmlInnerText(ByVal name As String, ByVal xdoc As XmlDocument) As String
        ' Returns the InnerText of the first element with that tag name anywhere in the document,
        ' or String.Empty when there is none.
        Dim nodelist As XmlNodeList
        Dim str As String
        nodelist = xdoc.GetElementsByTagName(name)
        str = String.Empty
        If nodelist.Count > 0 Then
            str = nodelist(0).InnerText
        End If
        Return str
    End Function
    '---------------------------------------------------------------------
    'プロジェクトをコンパイルする
    '---------------------------------------------------------------------
    Public Function CompileProject(ByVal pfile As String, ByVal compilerExe As String) As Boolean
        ' The log path is the compileLogFile setting inside the project's directory. For example,
        ' C:\w\a.vbproj with the setting build.log gives C:\w\build.log. A nonzero exit code only
        ' adds a message; False is returned only when starting or waiting on the process throws.
        Try
            gcompileLogfile = My.Computer.FileSystem.CombinePath(System.IO.Path.GetDirectoryName(pfile), My.Settings.compileLogFile)
            ' Builds the argument string: the quoted project path, the compileOption setting, then
            ' /Out with the quoted log path.
            Dim option1 As String = """" + pfile + """ " + My.Settings.compileOption + " /Out """ + gcompileLogfile + """"
            Dim proc As Process = Process.Start(compilerExe, option1)
            proc.WaitForExit()
            ' Stays -1 if the process is not reported as exited, which is then logged like a
            ' failing return code.
            Dim ECODE As Integer = -1
            If proc.HasExited Then
                ECODE = proc.ExitCode
            End If
            If ECODE <> 0 Then
                gMessageList.Add("コンパイラ起動に失敗しました。リターンコード=" & ECODE)
            End If
            proc.Close()
            proc.Dispose()
        Catch ex As Exception
            gMessageList.Add("コンパイラ起動時に次の例外が発生しました。")
            gMessageList.Add(ex.Message.ToString)
            gmessageStyle = MsgBoxStyle.Critical
            Return False
        End Try
        Return True
    End Function
    '---------------------------------------------------------------------
    '生成したチェックリストログファイルの内容を検証する
    '---------------------------------------------------------------------
    Public Function checkLogFile(ByVal checklist As List(Of String)) As Integer
        ' Each nonblank line of the checklist log that exactly matches a checklist entry marks
        ' that entry as seen. Every entry never seen gets its own message and makes the result 1.
        ' A missing log file returns 2 before any reading.
        Dim retcode As Integer = 0 '0=正常 1=レイアウト生成できないフォーム有り 2＝処理できるフォームが１件もない 3=処理中に例外発生
        Try
            If Not My.Computer.FileSystem.FileExists(gcheckListLogfile) Then
                gMessageList.Add("フォームのレイアウトを１件も取得することができませんでした。")
                Return 2
            End If
            Dim flgs() As Boolean
            ' VB ReDim takes the upper bound, so this gives Count + 1 flags; the extra one is
            ' never read.
            ReDim flgs(checklist.Count)
            Dim line As String
            Dim reader As New StreamReader(gcheckListLogfile, System.Text.Encoding.UTF8)
            Dim index As Integer
            Do
                line = reader.ReadLine
                ' Comparing with vbNullString treats Nothing and "" alike, so blank lines and the
                ' end-of-file Nothing are both skipped here.
                If line <> vbNullString Then
                    ' IndexOf finds only the first match. If the checklist holds the same text
                    ' twice, only the first copy is marked and the second is reported as missing.
                    index = checklist.IndexOf(line)
                    If index >= 0 And index < checklist.Count Then
                        flgs(index) = True
                    End If
                End If
            Loop Until line Is Nothing
            reader.Close()
            Dim i As Integer
            For i = 0 To checklist.Count - 1
                If Not flgs(i) Then
                    gMessageList.Add("'" + checklist(i) + "'フォームのレイアウトを取得できませんでした。")
                    retcode = 1
                End If
            Next
        Catch ex As Exception
            gMessageList.Add("フォームのレイアウト生成の確認処理で次の例外が発生しました。")
            gMessageList.Add(ex.Message.ToString)
            gmessageStyle = MsgBoxStyle.Critical
            Return 3
        End Try
        Return retcode
    End Function
    '---------------------------------------------------------------------
    '生成したコンパイルログファイルの内容を検証する
    '---------------------------------------------------------------------
    Public Function checkCompileLogfile(ByVal code As Integer) As Boolean
        ' Critical is set before any check, so every message from this method, including the
        ' exception path, is shown as Critical. False is returned only when the log is missing or
        ' reading it throws; both branches below return True.
        Try
            gmessageStyle = MsgBoxStyle.Critical
            If Not My.Computer.FileSystem.FileExists(gcompileLogfile) Then
                gMessageList.Add("生成したソースをコンパイルすることができませんでした。")
                gMessageList.Add("VisualStudio実行ファイルが正しいか確認してください。")
                Return False
            End If
            ' The compile log is read as shift-jis, unlike the checklist log, which is read as
            ' UTF-8.
            Dim reader As New StreamReader(gcompileLogfile, System.Text.Encoding.GetEncoding("shift-jis"))
            gcompileList = reader.ReadToEnd
            reader.Close()
            'ソースコードとレイアウトコードとの開始行位置が突き合せのため、エラーが発生した時のエラー行も書き込んでいる。
            'DesignerファイルとVBファイルの解析の不確実性もある。
            'ここではとりあえず正常終了コードが含まれていることを確認するのにとどめておく
            If gcompileList.IndexOf(My.Settings.compileNormalEnd) >= 0 Then
                ' The normal-end text appears in the log, so the build itself succeeded, and the
                ' messages point at the later run and at folder access rights.
                gMessageList.Add("画面レイアウト確認用のプログラムの実行に失敗しました。")
                gMessageList.Add("ドキュメント生成フォルダにアクセス権があるか確認してみてください。")
            Else
                ' Uses the default instance of FrmMain to enable btnErr, so this module depends on
                ' that form being the one on screen.
                FrmMain.btnErr.Enabled = True
                gMessageList.Add("大変申し訳ありませんが、本ツールでサポートしていないソース構成のようです。")
                gMessageList.Add("念のため、指定したプロジェクトファイルにコンパイルエラーがないことを確認してください。")
                gMessageList.Add("VisualStudio実行ファイルのバージョンが指定したソースと不一致の場合もこの問題は発生します。")
            End If
        Catch ex As Exception
            gMessageList.Add("コンパイルログの確認中に次の例外が発生しました。")
            gMessageList.Add(ex.Message.ToString)
            Return False
        End Try
        Return True
    End Function
    '---------------------------------------------------------------------
    '処理対象プロジェクト内のプロジェクトファイルを変更する
    '---------------------------------------------------------------------
    Public Function UpdateProjectFile(ByVal pfile As String) As Boolean
        ' Reads the project file, replaces a form StartupObject with the generated main form, and
        ' inserts Compile and EmbeddedResource entries for that form. It then writes the file
        ' back. When the startup is the My.MyApplication framework, it also overwrites
        ' Application.myapp and Application.Designer.vb from resources. Any exception returns
        ' False as Critical, but a missing StartupObject shows a MsgBox directly instead of using
        ' gMessageList.
        Try
            'プロジェクト内のソースファイルを変更する
            Dim org As String
            Dim rep As String
            Dim newdata As String
            Dim beforStartup As String
            Dim encode As String = My.Settings.projectFileEnocde
            Dim loadProject As Boolean = False  '起動フォームが不明な場合VBプロジェクトの場合 True
            Dim sr As StreamReader = Nothing
            ' "UTF-8N" selects the StreamReader and StreamWriter defaults, that is UTF-8 detection
            ' on read and UTF-8 without a BOM on write. Any other name goes through
            ' Encoding.GetEncoding and throws if it is unknown.
            If encode.ToUpper = "UTF-8N" Then
                sr = New StreamReader(pfile)
            Else
                sr = New StreamReader(pfile, System.Text.Encoding.GetEncoding(encode))
            End If
            Dim data As String
            Dim orgdata As String = String.Empty
            Do
                data = sr.ReadLine
                If data <> vbNullString Then
                    ' Every line is trimmed and blank lines are dropped, then the text is rejoined
                    ' with CRLF. This normalization lets the literal "<ItemGroup>" + CRLF +
                    ' "<Compile Include=" searches below match whatever the original indentation
                    ' was.
                    orgdata += data.Trim + vbCrLf
                End If
            Loop Until data Is Nothing
            sr.Close()
            'スタートアップオブジェクト取得
            Dim distI As Integer = orgdata.IndexOf("<StartupObject>")
            Dim distC As Integer = orgdata.IndexOf("</StartupObject>")
            If distI < 0 Or distC < 0 Then
                MsgBox("プロジェクトファイルにStartupObjectが見つかりません。")
                Return False
            End If
            ' Mid is 1-based, hence the +1. For "<StartupObject>A.F1</StartupObject>", distI = 0
            ' and distC = 19, so this takes Mid(s, 16, 4) = "A.F1" and org becomes the whole
            ' element.
            Dim startupname As String = Mid(orgdata, distI + 1 + "<StartupObject>".Length, distC - distI - "<StartupObject>".Length)
            org = Mid(orgdata, distI + 1, distC - distI + "</StartupObject>".Length)
            beforStartup = "<StartupObject>" + grootName + ".My.MyApplication</StartupObject>"
            ' The test is > 0 rather than >= 0, so a match at the very start of org does not
            ' count. Since org begins with "<StartupObject>", any real match lies past index 0.
            If org.IndexOf(".My.MyApplication") > 0 Then
                loadProject = True
            Else
                ' With "A.F1", scI = 1 and Mid from position 3 gives "F1". With no dot, scI = -1
                ' and the whole name is kept.
                Dim scI As Integer = startupname.IndexOf(".")
                gStartupForm = Mid(startupname, scI + 2)
                beforStartup = "<StartupObject>" + grootName + "." + My.Settings.mainFormName + "</StartupObject>"
                ' Only a form startup is redirected here. The application-framework case keeps its
                ' StartupObject and is handled through the My Project files further down.
                orgdata = orgdata.Replace(org, beforStartup)
            End If

            '生成する仲介プログラムの情報をプロジェクト情報に追加する
            org = "<ItemGroup>" + vbCrLf + "<Compile Include="
            ' String.Replace changes every occurrence. Each ItemGroup whose first item is a
            ' Compile receives the main form's entries, and if no ItemGroup opens that way,
            ' nothing is inserted.
            rep = "<ItemGroup>" + vbCrLf + "<Compile Include=""" + My.Settings.mainFormName + ".Designer.vb"">" + vbCrLf +
             "<DependentUpon>" + My.Settings.mainFormName + ".vb</DependentUpon>" + vbCrLf +
            "</Compile>" + vbCrLf + "<Compile Include=""" + My.Settings.mainFormName + ".vb"">" + vbCrLf +
            "<SubType>Form</SubType>" + vbCrLf + "</Compile>" + vbCrLf + "<Compile Include="
            newdata = orgdata.Replace(org, rep)

            '生成する仲介プログラムの情報をプロジェクト情報に追加する
            org = "<ItemGroup>" + vbCrLf + "<EmbeddedResource Include="
            ' Same insertion for the main form's .resx. It needs an ItemGroup that starts with an
            ' EmbeddedResource item.
            rep = "<ItemGroup>" + vbCrLf + "<EmbeddedResource Include=""" + My.Settings.mainFormName + ".resx"">" + vbCrLf +
            "<DependentUpon>" + My.Settings.mainFormName + ".vb</DependentUpon>" + vbCrLf +
            "<SubType>Designer</SubType>" + vbCrLf + "</EmbeddedResource>" + vbCrLf + "<EmbeddedResource Include="
            newdata = newdata.Replace(org, rep)
            ' Clears attributes such as ReadOnly so that the StreamWriter below can overwrite the
            ' file.
            File.SetAttributes(pfile, FileAttributes.Normal)

            Dim sw As StreamWriter = Nothing
            If encode.ToUpper = "UTF-8N" Then
                sw = New StreamWriter(pfile)
            Else
                sw = New StreamWriter(pfile, False, System.Text.Encoding.GetEncoding(encode))
            End If
            sw.Write(newdata)
            sw.Close()

            'VBプロジェクトの場合、ユーザー情報を明示的に指定
            If loadProject Then

                'スタートアップフォームを無理矢理読み込む
                Dim stpath As String = My.Computer.FileSystem.CombinePath(Path.GetDirectoryName(pfile), "My Project\Application.myapp")
                ' MainForm is read before Application.myapp is overwritten with the resource, so
                ' the original startup form is captured. Load errors are ignored and leave
                ' gStartupForm unchanged.
                If My.Computer.FileSystem.FileExists(stpath) Then
                    File.SetAttributes(stpath, FileAttributes.Normal)
                    Try
                        Dim xdoc = New XmlDocument()
                        xdoc.XmlResolver = Nothing
                        xdoc.Load(stpath)
                        gStartupForm = GetxmlInnerText("MainForm", xdoc)
                    Catch ex As Exception
                    End Try
                End If


                ' StreamWriter creates the file if it did not exist, so Application.myapp is
                ' written even when the check above found nothing.
                sw = Nothing
                If encode.ToUpper = "UTF-8N" Then
                    sw = New StreamWriter(stpath)
                Else
                    sw = New StreamWriter(stpath, False, System.Text.Encoding.GetEncoding(encode))
                End If
                newdata = My.Resources.myApp
                sw.Write(newdata)
                sw.Close()

                '仲介プログラムに必要なRootNameを先頭にセットする
                Dim appdesign As String = My.Computer.FileSystem.CombinePath(Path.GetDirectoryName(pfile), "My Project\Application.Designer.vb")
                If My.Computer.FileSystem.FileExists(appdesign) Then
                    File.SetAttributes(appdesign, FileAttributes.Normal)
                End If
                sw = Nothing
                If encode.ToUpper = "UTF-8N" Then
                    sw = New StreamWriter(appdesign)
                Else
                    sw = New StreamWriter(appdesign, False, System.Text.Encoding.GetEncoding(encode))
                End If
                ' The ?rootName placeholder takes grootName, which GetFormFileNameList must
                ' already have set.
                newdata = My.Resources.application_designer.Replace("?rootName", grootName)
                sw.Write(newdata)
                sw.Close()
            End If
        Catch ex As Exception
            gMessageList.Add("レイアウト生成プロジェクトの生成時に次の例外が発生しました。")
            gMessageList.Add(ex.Message.ToString)
            gmessageStyle = MsgBoxStyle.Critical
            Return False
        End Try
        Return True
    End Function
    '---------------------------------------------------------------------
    'ソースファイルを解析してウィンドウ生成クラス、ファイルを作成する
    'idx --- 処理対象リストのインデックス番号
    'encode---ソースのエンコード
    '---------------------------------------------------------------------
    Public Function ConvertFormSourceFile2(ByVal idx As Integer, ByVal encode As String,
                                           ByVal bmpfolder As String, ByVal bmptype As String, ByRef classname As String) As String
        ' Works on the copy under gtempdir and returns the form's relative path without .vb, or
        ' String.Empty on any failure. For memList "Forms\Form1.vb": scpos = 5, tempFolder =
        ' "Forms\", and the result is "Forms\Form1".
        Dim filename As String = My.Computer.FileSystem.CombinePath(gtempdir, memList(idx))
        Dim newfilename As String
        Try
            '出力一時ファイルはもとと同じ場所に生成する
            Dim tempFolder As String = String.Empty
            Dim scpos As Integer = memList(idx).LastIndexOf("\")
            ' Requires scpos > 0, so a backslash at position 0 is not treated as a folder prefix.
            If scpos > 0 Then
                tempFolder = Strings.Left(memList(idx), scpos + 1)
            End If
            newfilename = tempFolder + My.Computer.FileSystem.GetName(filename)
            If Strings.Right(newfilename, 3).ToUpper = ".VB" Then
                newfilename = Strings.Left(newfilename, newfilename.Length - 3)
                Dim dzFileName As String = Strings.Left(filename, filename.Length - 3) + ".Designer.vb"
                ' This call also overwrites classname with the designer's Partial Class name, or
                ' empty if none is found. scanFormClass then uses that value to choose which class
                ' to split.
                Dim dzconstructor As Boolean = CheckDesignFileConstructor(dzFileName, encode, classname)
                Dim endLine As Integer = 0
                Dim foundConstructor As Boolean = False
                Dim posCode As String = String.Empty
                Dim append2 As String = String.Empty
                ' posCode receives the source lines before the class's closing line and append2
                ' receives the rest. Blank lines are dropped from both.
                If Not scanFormClass(filename, encode, classname, endLine, foundConstructor, posCode, append2) Then
                    Return String.Empty
                End If
                File.SetAttributes(filename, FileAttributes.Normal)
                Dim constructor As String = " Public Sub New()" + vbCrLf +
                 "   InitializeComponent()" + vbCrLf +
                 " End Sub" + vbCrLf
                ' captureMethod 1 selects the frmActivate template; any other value keeps
                ' frmActivate2.
                Dim method As String = My.Resources.frmActivate2
                If My.Settings.captureMethod = 1 Then
                    method = My.Resources.frmActivate
                End If

                '静的イメージを取得できるようにモード設定を入れる
                Dim addData2 As String = String.Empty
                ' bmptype is lowercased here; ConvertFormSourceFile passes it unchanged.
                addData2 = method.Replace("?bmptype", bmptype.ToLower)
                ' A default constructor calling InitializeComponent is added only when neither the
                ' form file nor its designer file contains Sub New().
                If Not foundConstructor And Not dzconstructor Then
                    addData2 = constructor + addData2
                End If
                ' The output name keeps the relative folder. For example, bmpfolder C:\img with
                ' "Forms\Form1" gives C:\img\Forms\Form1.
                Dim bmpfile As String = My.Computer.FileSystem.CombinePath(bmpfolder, newfilename)
                addData2 = addData2.Replace("?formname", bmpfile)
                addData2 = addData2.Replace("?fname", newfilename)
                ' Commenting out Handles on EventArgs handlers detaches those events. It only
                ' matches single-spaced "EventArgs) Handles " and only in the part before the
                ' class end.
                posCode = posCode.Replace("EventArgs) Handles ", "EventArgs) 'Handles ")
                ' append2 begins at the line that closes the class, so the injected code always lands
                ' just before that End Class.
                Dim astr = posCode + vbCrLf + addData2 + vbCrLf + append2
                Dim sw As StreamWriter = Nothing
                ' Overwrites the source file in place with the spliced text.
                If encode.ToUpper = "UTF-8N" Then
                    sw = New StreamWriter(filename)
                Else
                    sw = New StreamWriter(filename, False, System.Text.Encoding.GetEncoding(encode))
                End If
                sw.Write(astr)
                sw.Close()
                Return newfilename
            End If
            gMessageList.Add("・解析できないフォームクラスファイルがありました。")
            gMessageList.Add("　ファイル拡張子がVBではありません。")
            gMessageList.Add("　" & filename)
            Return String.Empty
        Catch ex As Exception
            gMessageList.Add("フォームクラスファイルの解析で次の例外が発生しました。")
            gMessageList.Add(ex.Message.ToString)
            gMessageList.Add(filename)
            gmessageStyle = MsgBoxStyle.Critical
            Return String.Empty
        End Try
    End Function


    '---------------------------------------------------------------------
    'ソースファイルを解析してウィンドウ生成クラス、ファイルを作成する
    'filename --- 処理対象ソースファイル（フルパス）
    '---------------------------------------------------------------------
    Public Function ConvertFormSourceFile(ByVal filename As String, ByVal encode As String, ByVal bmpfolder As String, ByVal bmptype As String, ByRef classname As String) As String
        ' Variant that splits at the first CRLF followed by "End Class", not at the class found by
        ' scanFormClass. It always uses the frmActivate template, whatever captureMethod holds. It
        ' returns the file name without .vb, or String.Empty.
        Try
            '出力一時ファイルはもとと同じ場所に生成する
            Dim sr As StreamReader = Nothing
            If encode.ToUpper = "UTF-8N" Then
                sr = New StreamReader(filename)
            Else
                sr = New StreamReader(filename, System.Text.Encoding.GetEncoding(encode))
            End If
            Dim data As String = sr.ReadToEnd
            sr.Close()
            '最後の行を取出してメソッドを追加する
            Dim lastlinestart = data.IndexOf(vbNewLine + "End Class")
            ' A result below 1 covers both "not found" (-1) and a match at index 0, which cannot
            ' occur after real content.
            If lastlinestart < 1 Then
                gMessageList.Add("・解析できないフォームクラスファイルがありました。")
                gMessageList.Add("　End Classが見つかりません。")
                gMessageList.Add("　" & filename)
                Return String.Empty
            End If
            Dim blobk1 = Strings.Left(data, lastlinestart)
            ' Mid is 1-based, so lastlinestart + 1 starts at the CR. append2 therefore begins with
            ' the line break before End Class, and blobk1 ends just before it.
            Dim append2 = Strings.Mid(data, lastlinestart + 1)
            Dim method As String = My.Resources.frmActivate 'コンストラクタがある場合はコールなし
            Dim baseConstructor As String = " Public Sub New()" + vbCrLf +
                 "   InitializeComponent()" + vbCrLf +
                 " End Sub" + vbCrLf
            Dim addData As String = String.Empty
            Dim newfilename = My.Computer.FileSystem.GetName(filename)
            If Strings.Right(newfilename, 3).ToUpper = ".VB" Then
                newfilename = Strings.Left(newfilename, newfilename.Length - 3)
                Dim dzFilename As String = Strings.Left(filename, filename.Length - 3) + ".Designer.vb"
                File.SetAttributes(filename, FileAttributes.Normal)
                addData = method.Replace("?bmptype", bmptype)
                ' VB And does not short-circuit. CheckDesignFileConstructor runs, and resets
                ' classname, even when blobk1 already contains " Sub New()".
                If blobk1.IndexOf(" Sub New()") < 0 And Not CheckDesignFileConstructor(dzFilename, encode, classname) Then
                    addData = baseConstructor + addData
                End If
                Dim bmpfile As String = My.Computer.FileSystem.CombinePath(bmpfolder, newfilename)
                addData = addData.Replace("?formname", bmpfile)
                addData = addData.Replace("?fname", newfilename)
                blobk1 = blobk1.Replace("EventArgs) Handles ", "EventArgs) 'Handles ")
                ' No line break is added after addData because append2 already starts with one.
                data = blobk1 + vbCrLf + addData + append2
                Dim sw As StreamWriter = Nothing
                If encode.ToUpper = "UTF-8N" Then
                    sw = New StreamWriter(filename)
                Else
                    sw = New StreamWriter(filename, False, System.Text.Encoding.GetEncoding(encode))
                End If
                sw.Write(data)
                sw.Close()
                Return newfilename
            End If
            gMessageList.Add("・解析できないフォームクラスファイルがありました。")
            gMessageList.Add("　ファイル拡張子がVBではありません。")
            gMessageList.Add("　" & filename)
            Return String.Empty
        Catch ex As Exception
            gMessageList.Add("フォームクラスファイルの解析で次の例外が発生しました。")
            gMessageList.Add(ex.Message.ToString)
            gMessageList.Add(filename)
            gmessageStyle = MsgBoxStyle.Critical
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Reads the file line by line and tags each line with analyzeStatement. Class nesting is
    ''' tracked with Levels, which goes up on each class header and down on each End Class. When
    ''' classname is empty, the first top-level class is adopted. endline is the count of nonblank
    ''' lines up to and including the End Class that closes the chosen class. rec1 and rec2 receive
    ''' the text before and from that line. Returns False with a Critical message if no closing line
    ''' is found.
    ''' </summary>
    Public Function scanFormClass(ByVal filename As String, ByVal encode As String, ByRef classname As String, ByRef endline As Integer,
                            ByRef findconstructor As Boolean, ByRef rec1 As String, ByRef rec2 As String) As Boolean
        Try
            Dim sr As StreamReader = Nothing
            If encode.ToUpper = "UTF-8N" Then
                sr = New StreamReader(filename)
            Else
                sr = New StreamReader(filename, System.Text.Encoding.GetEncoding(encode))
            End If
            Dim data As String
            Dim astr As String = String.Empty
            Dim lines As Integer = 0
            rec1 = String.Empty
            rec2 = String.Empty
            Dim Levels As Integer = 0
            Dim startCls As Boolean = False
            endline = 0
            findconstructor = False
            Do
                data = sr.ReadLine
                If data <> vbNullString Then
                    ' Once endline is set, tagging stops and the remaining lines are simply copied
                    ' to rec2.
                    If endline = 0 Then
                        lines += 1
                        astr = analyzeStatement(data)
                        Select Case Strings.Left(astr, 3)
                            Case "New"
                                ' A constructor counts only at level 1 after the chosen class has
                                ' started, that is, directly inside it and not inside a nested
                                ' class.
                                If Levels = 1 And startCls Then
                                    findconstructor = True
                                End If
                            Case "End"
                                Levels -= 1
                                ' The End Class line sets endline before the append below, so that
                                ' line goes to rec2.
                                If Levels = 0 And startCls Then
                                    endline = lines
                                End If
                            Case "Cls"
                                Levels += 1
                                ' Exact, case-sensitive name comparison. The name is the token
                                ' right after Class, e.g. "Public Class Form1" gives "ClsForm1"
                                ' and so "Form1".
                                If Mid(astr, 4) = classname Then
                                    startCls = True
                                Else
                                    If Levels = 1 And classname = String.Empty Then
                                        classname = Mid(astr, 4)
                                        startCls = True
                                    End If
                                End If
                        End Select
                    End If
                    If endline = 0 Then
                        rec1 += data + vbCrLf
                    Else
                        rec2 += data + vbCrLf
                    End If
                End If
            Loop Until data Is Nothing
            sr.Close()
            If endline = 0 Then
                gMessageList.Add("'" + filename + "'フォームクラスの解析で'" + classname + "'クラスを見つけられませんでした。")
                gmessageStyle = MsgBoxStyle.Critical
                Return False
            End If
        Catch ex As Exception
            gMessageList.Add("'" + filename + "'フォームクラスの解析で例外が発生しました。")
            gMessageList.Add(ex.Message.ToString)
            gmessageStyle = MsgBoxStyle.Critical
            Return False
        End Try
        Return True
    End Function
    Public Function analyzeStatement(ByVal src As String) As String
        ' Reduces a line to "New", "End", "Cls" plus a name, or String.Empty. Whole-line comments
        ' are ignored, and text from the first apostrophe on is cut away. Lines with "=" or a
        ' quote after position 0 are ignored, so assignments and string literals never count as
        ' declarations. For example, "Public Class Form1 ' main" becomes "ClsForm1".
        src = src.Trim
        If Strings.Left(src, 1) = "'" Then Return String.Empty
        Dim commentPos As Integer = src.IndexOf("'")
        If commentPos >= 0 Then
            src = Strings.Left(src, commentPos).Trim
        End If
        If src.IndexOf("=") >= 0 Or src.IndexOf(ControlChars.Quote) > 0 Then
            Return String.Empty
        End If
        ' Splits on single spaces. Doubled spaces create empty tokens, so "Sub  New()" would not
        ' match the constructor test.
        Dim srcs = src.Split(" "c)
        If isContructor(srcs) Then
            Return "New"
        End If
        If isendclass(srcs) Then
            Return "End"
        End If
        Dim indx As Integer = indexOfClassName(srcs)
        If indx >= 0 Then
            Return "Cls" + srcs(indx)
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' True when the token pair Sub then New() appears anywhere, compared case-insensitively. "Sub
    ''' New(ByVal x)" does not match because the token must be exactly New().
    ''' </summary>
    Public Function isContructor(ByVal key As String()) As Boolean
        Dim idx As Integer
        For idx = 0 To key.Length - 2
            If key(idx).ToUpper = "SUB" Then
                If key(idx + 1).ToUpper = "NEW()" Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Only the first two tokens are checked, so "End Class" must start the trimmed line. Other End
    ''' forms are ignored.
    ''' </summary>
    Public Function isendclass(ByVal key As String()) As Boolean
        If (key.Length >= 2) Then
            If key(0).ToUpper = "END" And key(1).ToUpper = "CLASS" Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the index of the token after the first Class. The last token is never tested, so
    ''' "End Class" gives -1. "Class Foo(Of T)" yields the token "Foo(Of".
    ''' </summary>
    Public Function indexOfClassName(ByVal key As String()) As Integer
        Dim idx As Integer
        For idx = 0 To key.Length - 2
            If key(idx).ToUpper = "CLASS" Then
                Return idx + 1
            End If
        Next
        Return -1
    End Function
    Public Function CheckDesignFileConstructor(ByVal filename As String, ByVal encode As String, ByRef classname As String) As Boolean
        ' classname is cleared first, so a missing file or any exception leaves it empty and
        ' returns False silently. The name runs from after the first "Partial Class " to the next
        ' CRLF. For "Partial Class Form1" + CRLF, that is "Form1". True means " Sub New()" appears
        ' anywhere in the designer text.
        Try
            classname = String.Empty
            Dim sr As StreamReader = Nothing
            If encode.ToUpper = "UTF-8N" Then
                sr = New StreamReader(filename)
            Else
                sr = New StreamReader(filename, System.Text.Encoding.GetEncoding(encode))
            End If
            Dim orgdata = sr.ReadToEnd
            sr.Close()
            Dim clsStartPos = orgdata.IndexOf("Partial Class ")
            If clsStartPos >= 0 Then
                Dim clsEndPos = orgdata.IndexOf(vbCrLf, clsStartPos + 1)
                classname = Mid(orgdata, clsStartPos + "Partial Class ".Length + 1, clsEndPos - clsStartPos - "Partial Class ".Length)
            End If
            If orgdata.IndexOf(" Sub New()") >= 0 Then
                Return True
            End If

        Catch ex As Exception
        End Try
        Return False
    End Function
    '---------------------------------------------------------------------
    'フォームファイルを呼び出す仲介プログラムを生成する
    '---------------------------------------------------------------------
    Public Function GenerateMainForm(ByVal folder As String, ByVal checklist As List(Of String), ByVal encode As String) As Boolean
        ' Builds two lines per entry: for class Form1, " Dim Fentelor_Form1 As New Form1()" and "
        ' Fentelor_Form1.ShowDialog()". These go into the ?formShow slot of the main form
        ' template, and the log path goes into ?logfile. The designer, resx and code files are
        ' written under folder. UpdateProjectFile refers to them by bare names relative to the
        ' project file, so folder must be that project's directory.
        Try
            Dim mainDesign As String = String.Empty
            Dim mainResource As String = String.Empty
            Dim mainForm As String = String.Empty
            Dim mainRecord As String
            Dim startupfmrecord As String = String.Empty
            Dim startupRecord As String = " Dim Fentelor_?fname As New ?fname()" + vbCrLf +
                " Fentelor_?fname.ShowDialog()" + vbCrLf
            Dim idx As Integer
            ' Iterates by checklist.Count but reads gchecklistClass, so a shorter gchecklistClass
            ' throws and is reported as Critical.
            For idx = 0 To checklist.Count - 1
                startupfmrecord += startupRecord.Replace("?fname", gchecklistClass(idx))
            Next
            ' This is the path that checkLogFile later reads, so GenerateMainForm must run before
            ' that check.
            gcheckListLogfile = My.Computer.FileSystem.CombinePath(folder, My.Settings.checklistlogfile)
            mainDesign = My.Resources.frmMainDesign
            mainResource = My.Resources.frmMainResource
            mainForm = My.Resources.frmMainForm
            mainForm = mainForm.Replace("?formShow", startupfmrecord)
            mainForm = mainForm.Replace("?logfile", gcheckListLogfile)
            mainRecord = My.Computer.FileSystem.CombinePath(folder, My.Settings.mainFormName + ".Designer.vb")
            Dim sw As StreamWriter = Nothing
            If encode.ToUpper = "UTF-8N" Then
                sw = New StreamWriter(mainRecord)
            Else
                sw = New StreamWriter(mainRecord, False, System.Text.Encoding.GetEncoding(encode))
            End If
            sw.Write(mainDesign)
            sw.Close()
            mainRecord = My.Computer.FileSystem.CombinePath(folder, My.Settings.mainFormName + ".resx")
            If encode.ToUpper = "UTF-8N" Then
                sw = New StreamWriter(mainRecord)
            Else
                sw = New StreamWriter(mainRecord, False, System.Text.Encoding.GetEncoding(encode))
            End If
            sw.Write(mainResource)
            sw.Close()
            mainRecord = My.Computer.FileSystem.CombinePath(folder, My.Settings.mainFormName + ".vb")
            If encode.ToUpper = "UTF-8N" Then
                sw = New StreamWriter(mainRecord)
            Else
                sw = New StreamWriter(mainRecord, False, System.Text.Encoding.GetEncoding(encode))
            End If
            sw.Write(mainForm)
            sw.Close()
        Catch ex As Exception
            gMessageList.Add("フォームレイアウト生成プログラム生成時に次の例外が発生しました。")
            gMessageList.Add(ex.Message.ToString)
            gmessageStyle = MsgBoxStyle.Critical
            Return False
        End Try
        Return True
    End Function
    '---------------------------------------------------------------------
    '一時ディレクトリーを削除する
    '---------------------------------------------------------------------
    Public Sub DeleteDirectory(ByVal dir As String)
        ' A blank or missing path returns quietly. Read-only flags are cleared recursively first
        ' so that the recursive Delete can remove every file. Any failure is swallowed.
        Try
            If dir.Trim = String.Empty Then Return
            If Not My.Computer.FileSystem.DirectoryExists(dir) Then Return
            Dim info As New IO.DirectoryInfo(dir)
            RemoveReadonlyAttribute(info)
            info.Delete(True)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Recurses depth-first through subdirectories. Setting Normal replaces all attributes, so
    ''' hidden or system flags are cleared as well, but only on entries that were read-only.
    ''' </summary>
    Public Sub RemoveReadonlyAttribute(ByVal dirInfo As System.IO.DirectoryInfo)
        ''属性を読み取り専用から通常に戻す
        If (dirInfo.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
            dirInfo.Attributes = FileAttributes.Normal
        End If
        ''ディレクトリ内のすべてのファイルとサブディレクトリに対して処理実行
        ''属性を考慮する場合
        For Each f As IO.FileInfo In dirInfo.GetFiles
            If (f.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                f.Attributes = FileAttributes.Normal
            End If
        Next
        'サブディレクトリに対して再帰的に呼び出す
        For Each d As IO.DirectoryInfo In dirInfo.GetDirectories
            RemoveReadonlyAttribute(d)
        Next
    End Sub
    '-----------------------------------------------------------------------------------
    'ユーザー入力選択
    '-----------------------------------------------------------------------------------
    Public Sub loadUserProfile(ByVal frm As FrmMain)
        ' Copies saved settings into the form's controls and swallows any error. An empty
        ' generation folder falls back to the Personal (My Documents) folder. captureMethod 1
        ' checks chkBitmap1, and any other value checks chkBitmap2.
        Try
            frm.txtProjectFile.Text = My.Settings.projectFileName
            frm.cmbCode.Text = My.Settings.sourceCode
            frm.cmbBmpType.Text = My.Settings.bitmapType
            frm.txtCompiler.Text = My.Settings.vsExeName
            frm.chkProcAll.Checked = My.Settings.procAll
            frm.chkImgOnly.Checked = My.Settings.procImgOnly
            frm.txtGenFolder.Text = My.Settings.genFoler
            If frm.txtGenFolder.Text.Trim = String.Empty Then
                frm.txtGenFolder.Text = Environment.GetFolderPath(Environment.SpecialFolder.Personal) '無ければマイドキュメント
            End If
            If My.Settings.captureMethod = 1 Then
                frm.chkBitmap2.Checked = False
                frm.chkBitmap1.Checked = True
            Else
                frm.chkBitmap2.Checked = True
                frm.chkBitmap1.Checked = False
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Inverse of loadUserProfile: chkBitmap1 stores captureMethod 1, otherwise 2, and Save
    ''' persists the settings. Errors are swallowed.
    ''' </summary>
    Public Sub saveuserProfile(ByVal frm As FrmMain)
        Try
            My.Settings.projectFileName = frm.txtProjectFile.Text
            My.Settings.sourceCode = frm.cmbCode.Text
            My.Settings.bitmapType = frm.cmbBmpType.Text
            My.Settings.vsExeName = frm.txtCompiler.Text
            My.Settings.procAll = frm.chkProcAll.Checked
            My.Settings.procImgOnly = frm.chkImgOnly.Checked
            My.Settings.genFoler = frm.txtGenFolder.Text
            If frm.chkBitmap1.Checked Then
                My.Settings.captureMethod = 1
            Else
                My.Settings.captureMethod = 2
            End If
            My.Settings.Save()
        Catch ex As Exception
        End Try
    End Sub

End Module
