' Stand-in for Visual Studio's devenv.exe, which can't be had here. It takes the command line that
' FENTELOR gives it, devenv "<project>" /runexit /Out "<log>": it rebuilds the project with the real
' compiler (dotnet msbuild -t:Rebuild, against the .NET Framework 4.8 reference assemblies of the NuGet
' package Microsoft.NETFramework.ReferenceAssemblies.net48), writes the build's output and Visual
' Studio's summary line to the log in Shift-JIS and, with /runexit after a good build, starts the built
' program and waits until it ends. Exit code 0, or 1 when the build failed.

Module Program
    Function Main(ByVal args As String()) As Integer
        Dim project As String = args(0)
        Dim logFile As String = args(Array.FindIndex(args, Function(a) a.ToLower = "/out") + 1)
        Dim frameworkRoot As String = GetType(Program).Assembly.GetCustomAttribute(Of AssemblyMetadataAttribute)().Value
        Dim properties As String = " -nologo -p:TargetFrameworkRootPath=""" + frameworkRoot + """"
        Dim output As New StringBuilder
        Dim built As Boolean = RunDotnet("msbuild """ + project + """ -t:Rebuild" + properties, output) = 0
        output.AppendLine("========== リビルド: " + If(built, "1 正常終了、0 失敗", "0 正常終了、1 失敗") + "、0 スキップ ==========")
        File.WriteAllText(logFile, output.ToString, Encoding.GetEncoding("shift_jis"))
        If Not built Then Return 1
        If Array.Exists(args, Function(a) a.ToLower = "/runexit") Then
            Dim targetPath As New StringBuilder
            RunDotnet("msbuild """ + project + """ -getProperty:TargetPath" + properties, targetPath)
            Process.Start(targetPath.ToString.Trim).WaitForExit()
        End If
        Return 0
    End Function

    Private Function RunDotnet(ByVal arguments As String, ByVal output As StringBuilder) As Integer
        Dim info As New ProcessStartInfo("dotnet", arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.StandardOutputEncoding = Encoding.UTF8
        Using proc As Process = Process.Start(info)
            output.Append(proc.StandardOutput.ReadToEnd)
            proc.WaitForExit()
            Return proc.ExitCode
        End Using
    End Function
End Module
