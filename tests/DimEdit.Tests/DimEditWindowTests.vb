Imports System.Windows.Forms
Imports F = VALRETIA.SETool.DimEdit.DimEdFunctions.EDimFunctions

' the tool keeps its application, texts and options in Shared members: one test at a time
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Dimension Editor's window behind the licence check (under Xvfb): the command opens it, a
''' function button and a click on a dimension change that dimension, the "n x" count is asked for,
''' and the window's layout is kept in the private options for the next start.
''' </summary>
Public Class DimEditWindowTests
    Inherits ToolOnDraftTests

    Public Sub New()
        MyBase.New(New VALRETIA.SETool.DimEdit.VALRETIATool)
    End Sub

    Private Sub EndCommand()
        VALRETIA.SETool.DimEdit.VALRETIATool.ToolCommandHandler.ToolSECommand.Done = True
        Application.DoEvents()
    End Sub

    Private Shared Function Buttons(c As Control) As IEnumerable(Of Button)
        Return c.Controls.OfType(Of Button)().Concat(c.Controls.Cast(Of Control)().SelectMany(Function(x) Buttons(x)))
    End Function

    <Fact>
    Public Sub WindowChangesPickedDimensionsAndKeepsItsLayout()
        Dim Frm As FrmMainGroups = OpenWindow(Of FrmMainGroups)()
        Dim Groups = Frm.Controls.OfType(Of Guifreaks.Navisuite.NaviGroup)().ToList()
        Assert.Equal(8, Groups.Count)
        Assert.Contains("Dimension type", Groups.Select(Function(g) g.Caption))
        Assert.Equal(61, Frm.ImageListButtons.Images.Count)

        ' "n x": the button asks for the count (answered 4), the click on L1 (120 mm) writes it
        Dim Answer As New Timer With {.Interval = 200}
        AddHandler Answer.Tick, Sub()
                                    Dim Dlg = Application.OpenForms.OfType(Of frmDimCount)().FirstOrDefault()
                                    If Dlg Is Nothing Then Return
                                    Answer.Stop()
                                    Dlg.NumCount.Value = 4
                                    Dlg.BtnOK.PerformClick()
                                End Sub
        Answer.Start()
        Buttons(Frm).First(Function(b) CInt(b.Tag) = F.MultiplyXn).PerformClick()
        Dim L1 = Dimension("L1")
        _App.Pick(L1, L1.X, L1.Y, 0)
        Assert.Equal("4 x 30 ( =", L1.PrefixString)
        Assert.Equal(4, VALRETIA.SETool.DimEdit.VALRETIATool.ToolOptions.PrivateConfig.DimCountNumber)

        ' the value background of the radius dimension
        Buttons(Frm).First(Function(b) CInt(b.Tag) = F.ValueBackground).PerformClick()
        Dim R1 = Dimension("R1")
        _App.Pick(R1, R1.X, R1.Y, 0)
        Assert.True(R1.Style.TextAutoFillBackground)

        ' narrower (3 buttons a row), the reset group collapsed, then the command ends
        Frm.TSMSmaller.PerformClick()
        Frm.NaviGroup7.Collapse()
        Dim Width As Integer = Frm.Width
        EndCommand()
        Assert.Empty(Application.OpenForms.OfType(Of FrmMainGroups)())
        Dim Saved = XDocument.Load(Directory.GetFiles(_Dir, "DimEd.xml", SearchOption.AllDirectories).Single()).Root.Element("ToolPrivatePreferences")
        Assert.Equal("3", Saved.Element("ButtonInRow").Value)
        Assert.Equal(CInt(F.ValueBackground).ToString, Saved.Element("LastFunction").Value)

        ' next start: same width, the reset group still collapsed
        Frm = OpenWindow(Of FrmMainGroups)()
        Assert.Equal(Width, Frm.Width)
        Assert.False(Frm.NaviGroup7.Expanded)
        Assert.True(Frm.NaviGroup4.Expanded)
        EndCommand()
    End Sub
    ''' <summary>
    ''' A right click on a button opens its menu with the button as source, as Windows Forms does for a
    ''' person's right click (Mono's ContextMenuStrip.Show(control, point) leaves the source unset).
    ''' </summary>
    Private Shared Sub RightClickMenu(btn As Button, item As ToolStripMenuItem)
        btn.ContextMenuStrip.Show(btn, New Drawing.Point(5, 5))
        If btn.ContextMenuStrip.SourceControl IsNot btn Then
            GetType(ContextMenuStrip).GetMethod("SetSourceControl", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(btn.ContextMenuStrip, {btn})
        End If
        item.PerformClick()
        btn.ContextMenuStrip.Close()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub FavouritesAreAddedRemovedAndKept()
        Dim Frm As FrmMainGroups = OpenWindow(Of FrmMainGroups)()
        Dim Favourites = Function() Buttons(Frm.NaviGroup1).Select(Function(b) CInt(b.Tag)).ToList()
        Assert.Empty(Favourites())
        RightClickMenu(Buttons(Frm).First(Function(b) CInt(b.Tag) = F.PrefixTilde), Frm.AddToolStripMenuItem)
        RightClickMenu(Buttons(Frm).First(Function(b) CInt(b.Tag) = F.ResetAll), Frm.AddToolStripMenuItem)
        RightClickMenu(Buttons(Frm).First(Function(b) CInt(b.Tag) = F.ResetAll), Frm.AddToolStripMenuItem)   ' already there
        Assert.Equal({CInt(F.PrefixTilde), CInt(F.ResetAll)}, Favourites())
        ' a favourite works as its button does
        Buttons(Frm.NaviGroup1).First(Function(b) CInt(b.Tag) = F.PrefixTilde).PerformClick()
        Dim L1 = Dimension("L1")
        _App.Pick(L1, L1.X, L1.Y, 0)
        Assert.Equal("~", L1.PrefixString)
        ' removed from the favourites group, the slot is freed
        RightClickMenu(Buttons(Frm.NaviGroup1).First(Function(b) CInt(b.Tag) = F.PrefixTilde), Frm.RemoveToolStripMenuItem)
        Assert.Equal({CInt(F.ResetAll)}, Favourites())
        EndCommand()
        Frm = OpenWindow(Of FrmMainGroups)()
        Assert.Equal({CInt(F.ResetAll)}, Favourites())
        EndCommand()
    End Sub
End Class
