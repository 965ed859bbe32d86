''' <summary>
''' The user's settings of the General Tolerance tool (private preferences, kept by ProgramOptions
''' in the user's GenTol.xml): the chosen tolerance class and the window placement.
''' </summary>
Public Class GenTolData
    ''' <summary>
    ''' The tolerance classes in the column order of the grid (column = class + 1, frmMain).
    ''' </summary>
    Public Enum FunctionType
        Fine = 0
        Middle = 1
        Rough = 2
        VeryRough = 3
    End Enum

    Public Sub New()
        LastFunction = FunctionType.Middle
        FormFloating = True
        FormLeft = 0
        FormTop = 0
    End Sub

    <ComponentModel.Category("Form1"), ComponentModel.Description("Last chosen tolerance class")>
    Public Property LastFunction As FunctionType
    <ComponentModel.Category("Form1"), ComponentModel.Description("Form floating or bound")>
    Public Property FormFloating As Boolean
    <ComponentModel.Category("Form1"), ComponentModel.Description("Form left position")>
    Public Property FormLeft As Integer
    <ComponentModel.Category("Form1"), ComponentModel.Description("Form top position")>
    Public Property FormTop As Integer
End Class

''' <summary>
''' Holds no settings of its own. MyProgramOptions registers an instance of it as the global option.
''' </summary>
Public Class ToolGlobalPreferences
End Class
