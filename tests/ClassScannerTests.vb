'The rules by which mdlCommon finds a form class, its end and its constructor.
Public Class ClassScannerTests
    ''' <summary>
    ''' Each test writes its input into this one temporary file before scanning it.
    ''' </summary>
    Private ReadOnly source As String = Path.GetTempFileName()

    <Fact>
    Public Sub AnalyzeStatementReadsOnlyClassEndClassAndSubNew()
        ' A class line yields its name with a Cls prefix, even when it has Partial and a trailing
        ' comment naming another class.
        Assert.Equal("ClsForm1", analyzeStatement("  Partial Public Class Form1 ' Class Other"))
        Assert.Equal("End", analyzeStatement("End Class"))
        Assert.Equal("New", analyzeStatement("Public Sub New()"))
        ' Only a parameterless Sub New counts. Comments, New expressions, strings, a doubled space
        ' in End Class and a nameless Class all give an empty string.
        Assert.Equal("", analyzeStatement("Public Sub New(ByVal x As Integer)"))
        Assert.Equal("", analyzeStatement("' Public Class Form1"))
        Assert.Equal("", analyzeStatement("Dim c = New Class1()"))
        Assert.Equal("", analyzeStatement("MsgBox(""Class Form1"")"))
        Assert.Equal("", analyzeStatement("End  Class"))
        Assert.Equal("", analyzeStatement("Public Class"))
    End Sub

    <Fact>
    Public Sub ScanFormClassSplitsAtTheEndOfTheNamedOrFirstClass()
        File.WriteAllText(source, String.Join(vbCrLf, {"Public Class Helper", "Sub New()", "End Sub", "End Class", "",
            "Public Class Form1", "Class Inner", "Sub New()", "End Sub", "End Class", "End Class", "' end"}))
        Dim endline As Integer
        Dim foundConstructor As Boolean
        Dim rec1 As String = Nothing
        Dim rec2 As String = Nothing
        Dim classname As String = "Form1"
        Assert.True(scanFormClass(source, "UTF-8N", classname, endline, foundConstructor, rec1, rec2))
        ' With Form1 named, endline is 10, the 1-based line of the first End Class after it
        ' (Inner's). rec2 holds the lines after that, and Inner's Sub New is not taken as Form1's
        ' constructor.
        Assert.Equal(10, endline)
        Assert.False(foundConstructor)
        Assert.Equal("End Class" + vbCrLf + "' end" + vbCrLf, rec2)
        Assert.StartsWith("Public Class Helper" + vbCrLf + "Sub New()", rec1)

        ' An empty name takes the first class in the file and writes that name back through the
        ' argument.
        classname = ""
        Assert.True(scanFormClass(source, "UTF-8N", classname, endline, foundConstructor, rec1, rec2))
        Assert.Equal("Helper", classname)
        Assert.Equal(4, endline)
        Assert.True(foundConstructor)

        gMessageList.Clear()
        classname = "Missing"
        ' A class that is never found gives False and exactly one message.
        Assert.False(scanFormClass(source, "UTF-8N", classname, endline, foundConstructor, rec1, rec2))
        Assert.Equal(1, gMessageList.Count)
    End Sub

    <Fact>
    Public Sub CheckDesignFileConstructorReadsThePartialClassName()
        Dim classname As String = "old"
        File.WriteAllText(source, "<DesignerGenerated()> _" + vbCrLf + "Partial Class Form2" + vbCrLf + "    Public Sub New()" + vbCrLf)
        ' Reading stops at the parameterless Sub New, so no End Class is needed. The name is
        ' written back whether or not a constructor is found.
        Assert.True(CheckDesignFileConstructor(source, "shift_jis", classname))
        Assert.Equal("Form2", classname)

        File.WriteAllText(source, "Partial Class Form3" + vbCrLf + "End Class" + vbCrLf)
        Assert.False(CheckDesignFileConstructor(source, "UTF-8N", classname))
        Assert.Equal("Form3", classname)

        Assert.False(CheckDesignFileConstructor(source + ".missing", "UTF-8N", classname))
        ' A missing file returns False and clears the name to an empty string.
        Assert.Equal("", classname)
    End Sub
End Class
