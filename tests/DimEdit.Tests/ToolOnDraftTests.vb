Imports VALRETIATool.VALRETIAToolInterfaces1

''' <summary>
''' Set-up of the tool tests on the hand-written draft (DimEdit.Tests, GeneralTol.Tests): a folder of
''' the test's own that also takes the user's private preferences (XDG_CONFIG_HOME), the stand-in
''' application with a copy of Drafts/Dimensions.dft active, and the tool initialized as the add-in
''' does (InitializeToolEx with the stand-in and a global preferences folder) and terminated at the end.
''' </summary>
Public MustInherit Class ToolOnDraftTests
    Implements IDisposable

    Protected ReadOnly _Dir As String
    Protected ReadOnly _App As SEStandIn.Application
    Protected ReadOnly _Doc As SEStandIn.Document
    Protected ReadOnly _Tool As IPBUTool

    Protected Sub New(tool As IPBUTool)
        _Dir = Path.Combine(Path.GetTempPath(), Me.GetType().Name & "-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(_Dir)
        ' the user's private preferences go into this test's own folder
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _Dir)
        Dim Here As String = Path.GetDirectoryName(GetType(ToolOnDraftTests).Assembly.Location)
        File.Copy(Path.Combine(Here, "Drafts", "Dimensions.dft"), Path.Combine(_Dir, "Dimensions.dft"))
        _App = New SEStandIn.Application
        _Doc = _App.DocumentsList.OpenDocument(Path.Combine(_Dir, "Dimensions.dft"))
        _Doc.Activate()
        SolidEdgeHostInfo.UseToolAssemblyAsApplication(tool.GetType())
        _Tool = tool
        Assert.True(_Tool.InitializeToolEx("en-US", CObj(_App), Path.Combine(Here, "Preferences")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Tool.TerminateTool()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
        Try
            Directory.Delete(_Dir, True)
        Catch
        End Try
    End Sub

    Protected Function Dimension(name As String) As SEStandIn.Dimension
        Return CType(SEStandIn.XmlObject.For(_Doc, _Doc.Xml.Descendants("Dimension").First(Function(e) CStr(e.Attribute("Name")) = name)), SEStandIn.Dimension)
    End Function

    ''' <summary>Starts the tool's command on the draft; returns the window it opened.</summary>
    Protected Function OpenWindow(Of TForm As System.Windows.Forms.Form)() As TForm
        _Tool.StartCommand(0, CObj(_Doc))
        System.Windows.Forms.Application.DoEvents()
        Return System.Windows.Forms.Application.OpenForms.OfType(Of TForm)().Single()
    End Function
End Class
