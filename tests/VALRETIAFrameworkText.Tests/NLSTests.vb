''' <summary>
''' Exercises NLS lookups against two language files written into a fresh temp folder per test,
''' named AppName_lan_culture.txt, with bracketed sections, key=value lines, ";" comment lines and
''' blank lines. A lookup takes "Section.Key", and the tests expect section and key to match
''' regardless of case, "\n" to become a line break and {0}, {1} to be filled from the arguments.
''' Result codes come back through the ByRef argument or LastErrorCode: 0 found, 1 missing section
''' or key (the key itself is returned), 2 placeholder without argument, 3 value not an integer.
''' Setting Language to a culture without a file leaves LastError non-empty and later lookups give
''' code 1.
''' </summary>
Public Class NLSTests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "nls_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' BadWidth and Broken exist only to produce codes 3 and 2; the de-DE file holds just two
        ' Main keys.
        File.WriteAllLines(Path.Combine(Folder, "App_lan_en-US.txt"), {
            "; test file", "[Main]", "Title=Hello", "Count={0} of {1} files", "Lines=one\ntwo",
            "Width=120", "BadWidth=wide", "Broken=Value {1}", "", "[Other]", "Title=Other hello"})
        File.WriteAllLines(Path.Combine(Folder, "App_lan_de-DE.txt"), {"[Main]", "Title=Hallo", "Count={0} von {1} Dateien"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Language is set last; the tests expect it to find App_lan_en-US.txt from the AppName and
    ''' folder set before it.
    ''' </summary>
    Private Function MakeNls(lang As String) As NLS
        Dim n As New NLS
        n.AppName = "App"
        n.LangFilePath = Folder
        n.Language = lang
        Return n
    End Function

    <Fact>
    Public Sub Lookup_BySectionAndKey()
        Dim n = MakeNls("en-US")
        Dim rc As Integer = -1
        Assert.Equal("", n.LastError)
        Assert.Equal("Hello", n.GetNLString("Main.Title", rc))
        Assert.Equal(0, rc)
        Assert.Equal("Other hello", n.GetNLString("Other.Title", rc))
        Assert.Equal("Other hello", n.NLTranslate("other", "TITLE"))
        Assert.Equal(0, n.LastErrorCode)
        Assert.Equal("one" & vbCrLf & "two", n.GetNLString("Main.Lines", rc))
        Assert.Equal(120, n.GetNLInt("Main.Width", rc))
        Assert.Equal(0, rc)
    End Sub

    <Fact>
    Public Sub ErrorCodes()
        Dim n = MakeNls("en-US")
        Dim rc As Integer
        Assert.Equal("Main.Missing", n.GetNLString("Main.Missing", rc))
        Assert.Equal(1, rc)
        n.GetNLString("Nowhere.Title", rc)
        Assert.Equal(1, rc)
        n.NLTranslate("Main", "Missing")
        Assert.Equal(1, n.LastErrorCode)
        ' Broken uses {1} while only one argument is given, so the text comes back unfilled with
        ' code 2.
        Assert.Equal("Value {1}", n.GetNLString("Main.Broken", rc, "x"))
        Assert.Equal(2, rc)
        Assert.Equal(0, n.GetNLInt("Main.BadWidth", rc))
        Assert.Equal(3, rc)
        n.GetNLInt("Main.Nope", rc)
        Assert.Equal(1, rc)
    End Sub

    <Fact>
    Public Sub Substitution()
        Dim n = MakeNls("en-US")
        Dim rc As Integer
        Assert.Equal("3 of 7 files", n.GetNLString("Main.Count", rc, "3", "7"))
        Assert.Equal("3 of 7 files", n.GetNLString("Main.Count", rc, New String() {"3", "7"}))
        Assert.Equal("3 of 7 files", n.NLTranslate("Main", "Count", 3, 7))
        Assert.Equal(0, rc)
    End Sub

    <Fact>
    Public Sub SwitchLanguage()
        Dim n As New NLS("App", "en-US", Folder)
        Dim rc As Integer
        Assert.Equal("Hello", n.GetNLString("Main.Title", rc))
        n.Language = "de-DE"
        Assert.Equal("", n.LastError)
        Assert.Equal("App_lan_de-DE.txt", n.LangFileName)
        Assert.Equal("2 von 5 Dateien", n.GetNLString("Main.Count", rc, "2", "5"))
        n.Language = "fr-FR"
        Assert.NotEqual("", n.LastError)
        n.GetNLString("Main.Title", rc)
        Assert.Equal(1, rc)
    End Sub

End Class
