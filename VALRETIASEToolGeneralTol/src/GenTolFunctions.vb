Option Compare Text

Imports SolidEdgeFrameworkSupport_VALRETIA

''' <summary>
''' The General Tolerance tool's work: the user's settings (Config.Data) and SetDim, which gives a
''' clicked dimension the tolerance of its size range in the chosen class.
''' </summary>
Module GenTolFunctions

    ''' <summary>
    ''' Limits of the size ranges of the table in frmMain, in mm and in its row order: row i holds
    ''' the sizes over RangeLimits(i) up to RangeLimits(i + 1) (0,5 to 3, 3 to 6, ... 2000 to 4000).
    ''' </summary>
    Friend ReadOnly RangeLimits As Double() = {0.5, 3, 6, 30, 120, 400, 1000, 2000, 4000}

    ''' <summary>The tool's options; Config.Data holds the user's settings.</summary>
    Friend ReadOnly Property Config As MyProgramOptions
        Get
            Return VALRETIATool.ToolOptions
        End Get
    End Property

    Friend Sub ReadUserSettings()
        Config.ReadMyUserChanges()
    End Sub

    Friend Sub SaveUserSettings()
        Config.SaveMyUserChanges()
    End Sub

    ''' <summary>
    ''' Row of the table whose range holds the size (mm), or -1 when no range does.
    ''' </summary>
    Friend Function GetRangeRow(sizeMM As Double) As Integer
        For Row As Integer = 0 To RangeLimits.Length - 2
            If sizeMM > RangeLimits(Row) And sizeMM <= RangeLimits(Row + 1) Then Return Row
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Gives the dimension the tolerance that the grid shows for its size range in the chosen class
    ''' (column Config.Data.LastFunction + 1), as a symmetric unit tolerance (+t / -t, mm). Angular
    ''' dimensions, sizes outside the table and classes without a value ("-") leave the dimension as
    ''' it is; the status bar says why. Returns True when the dimension was changed.
    ''' </summary>
    Friend Function SetDim(SelectedDim As Dimension, Grid As DataGridView, MainNLS As VALRETIA.Framework.Text.NLS) As Boolean
        Dim rc As Integer
        Select Case SelectedDim.DimensionType
            Case DimTypeConstants.igAngularDimension, DimTypeConstants.igAngularCoordinateDimension
                SetStatus(MainNLS.GetNLString("MessageText.NoLengthDim", rc))
                Return False
        End Select

        ' Value is in metres; rounded so that 0.003 m is 3 mm and not 3.0000000000000004
        Dim SizeMM As Double = System.Math.Round(System.Math.Abs(SelectedDim.Value) * 1000, 6)
        Dim Row As Integer = GetRangeRow(SizeMM)
        If Row < 0 Or Row >= Grid.Rows.Count Then
            SetStatus(MainNLS.GetNLString("MessageText.OutOfRange", rc, SizeMM.ToString("0.###")))
            Return False
        End If
        Dim Col As Integer = CInt(Config.Data.LastFunction) + 1
        Dim TolText As String = CStr(Grid.Rows(Row).Cells(Col).Value)
        Dim Tol As Double
        If Not Double.TryParse(TolText.Replace("±", "").Replace(",", ".").Trim, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Tol) Then
            SetStatus(MainNLS.GetNLString("MessageText.NoTolerance", rc, CStr(Grid.Rows(Row).Cells(0).Value)))
            Return False
        End If

        Dim TolString As String = Tol.ToString("0.0##", Globalization.CultureInfo.InvariantCulture)
        SelectedDim.DisplayType = DimDispTypeConstants.igBaseTolDisplay
        SelectedDim.PrimaryUpperTolerance = "+" & TolString
        SelectedDim.PrimaryLowerTolerance = "-" & TolString
        SetStatus(MainNLS.GetNLString("MessageText.ToleranceSet", rc, SizeMM.ToString("0.###"), TolText))
        Return True
    End Function

    ''' <summary>The message in Solid Edge's status bar (ToolsBase's ToolBaseFunctions; no application: nothing).</summary>
    Private Sub SetStatus(Message As String)
        VALRETIA.ToolsBase.ToolBaseFunctions.SetStatusBar(VALRETIATool.SEApplication, Message)
    End Sub
End Module
