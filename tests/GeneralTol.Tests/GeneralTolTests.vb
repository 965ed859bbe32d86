Imports FS = SolidEdgeFrameworkSupport_VALRETIA
Imports Cls = VALRETIA.SETool.GeneralTol.GenTolData.FunctionType

''' <summary>
''' General Tolerances behind the licence check: the tool is created and initialized as the add-in
''' does, its command opens the window (frmMain, under Xvfb), and GenTolFunctions.SetDim gives
''' dimensions of a hand-written draft the tolerance of the window's table for their size and class.
''' </summary>
Public Class GeneralTolTests
    Inherits ToolOnDraftTests

    Public Sub New()
        MyBase.New(New VALRETIA.SETool.GeneralTol.VALRETIATool)
    End Sub

    <Fact>
    Public Sub CommandOpensTheTableWithTheSavedClassAndKeepsTheChoice()
        GenTolFunctions.Config.Data.LastFunction = Cls.Rough
        GenTolFunctions.SaveUserSettings()
        Dim Frm As frmMain = OpenWindow(Of frmMain)()
        Assert.Equal("General Tolerances", Frm.Text)
        Assert.Equal(8, Frm.DataGridTol.Rows.Count)
        Assert.Equal("over 30 to 120", Frm.DataGridTol.Rows(3).Cells(0).Value)
        Assert.True(Frm.RadioButton3.Checked)
        ' a click on a dimension gives it the coarse tolerance of its range (stand-in pick)
        Dim L1 = Dimension("L1")                      ' 120 mm
        _App.Pick(L1, L1.X, L1.Y, 0)
        Assert.Equal("+0.8", L1.PrimaryUpperTolerance)
        ' another class, then the window closes: the class is kept for the next start
        Frm.RadioButton1.Checked = True
        Frm.Close()
        Application.DoEvents()
        Assert.Empty(Application.OpenForms.OfType(Of frmMain)())
        GenTolFunctions.Config.Data.LastFunction = Cls.VeryRough
        GenTolFunctions.ReadUserSettings()
        Assert.Equal(Cls.Fine, GenTolFunctions.Config.Data.LastFunction)
    End Sub

    <Fact>
    Public Sub SetDimTakesTheRangeOverItsLowerUpToItsUpperLimit()
        Dim Frm As frmMain = OpenWindow(Of frmMain)()
        GenTolFunctions.Config.Data.LastFunction = Cls.Rough
        Dim L3 = Dimension("L3")                      ' 3 mm: still "over 0,5 to 3"
        Assert.True(GenTolFunctions.SetDim(L3, Frm.DataGridTol, VALRETIA.SETool.GeneralTol.VALRETIATool.ToolNls))
        Assert.Equal(FS.DimDispTypeConstants.igBaseTolDisplay, L3.DisplayType)
        Assert.Equal("+0.2", L3.PrimaryUpperTolerance)
        Assert.Equal("-0.2", L3.PrimaryLowerTolerance)
        L3.Xml.SetAttributeValue("Value", "0.0030001")  ' over 3 to 6
        GenTolFunctions.SetDim(L3, Frm.DataGridTol, VALRETIA.SETool.GeneralTol.VALRETIATool.ToolNls)
        Assert.Equal("+0.3", L3.PrimaryUpperTolerance)
        Frm.Close()
    End Sub

    <Theory>
    <InlineData(0.0005, Cls.Fine, "No general tolerance for the size 0.5 mm")>       ' not over 0,5: outside the table
    <InlineData(0.002, Cls.VeryRough, "No general tolerance for over 0,5 to 3 in this class")>  ' "-"
    Public Sub SetDimLeavesSizesWithoutToleranceAsTheyAre(value As Double, cls As Cls, status As String)
        Dim Frm As frmMain = OpenWindow(Of frmMain)()
        GenTolFunctions.Config.Data.LastFunction = cls
        Dim L2 = Dimension("L2")                      ' has +0.1 / -0.05
        L2.Xml.SetAttributeValue("Value", value.ToString(Globalization.CultureInfo.InvariantCulture))
        Assert.False(GenTolFunctions.SetDim(L2, Frm.DataGridTol, VALRETIA.SETool.GeneralTol.VALRETIATool.ToolNls))
        Assert.Equal("+0.1", L2.PrimaryUpperTolerance)
        Assert.Equal(FS.DimDispTypeConstants.igDimModelValue, L2.DisplayType)
        Assert.Equal(status, _App.StatusBar)
        Frm.Close()
    End Sub

    <Fact>
    Public Sub AnglesGetNoLengthTolerance()
        Dim Frm As frmMain = OpenWindow(Of frmMain)()
        Dim A1 = Dimension("A1")
        Assert.False(GenTolFunctions.SetDim(A1, Frm.DataGridTol, VALRETIA.SETool.GeneralTol.VALRETIATool.ToolNls))
        Assert.Equal("", A1.PrimaryUpperTolerance)
        Frm.Close()
    End Sub
End Class
