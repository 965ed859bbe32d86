Option Compare Text

''' <summary>
''' Helpers the General Tolerance tool calls (frmMain, VALRETIATool), on 010's ToolBase pattern.
''' </summary>
Module ToolBase
    Public Const MY_SE_VERSION As Integer = 226
    Public Const MY_TOOL_INDEX As Integer = 22
    Public Const MY_SHORT_NAME As String = "GenTol"
    Public Const MY_NAME As String = "General Tolerances"
    Public Const MY_DESC As String = "Gives dimensions the general tolerance of their size range and class"
    Public Const MY_TOOL_UID As String = "{6A0F4C2E-8B1D-4E57-9C3A-2D7E5B9F1A46}"

    ''' <summary>
    ''' "...\App\Tools" gives "...\App\Languages"; any other folder gets "\Languages" appended.
    ''' </summary>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        Dim DirInfo = New System.IO.DirectoryInfo(Startpath)
        Dim path As String
        If DirInfo.Name.ToLower = "tools" Then
            path = DirInfo.Parent.FullName
        Else
            path = DirInfo.FullName
        End If
        Return path & "\Languages"
    End Function

    ''' <summary>Floating or docked window at the stored position (016 WindowsFormHelper).</summary>
    Friend Sub SetFormMode(ThisForm As Form, SEAppl As SolidEdgeFramework_VALRETIA.Application, Change As Boolean, Floating As Boolean, ByRef FormLeft As Integer, ByRef FormTop As Integer)
        VALRETIA.ToolsBase.WindowsFormHelper.SetFormMode(ThisForm, SEAppl, Change, Floating, FormLeft, FormTop)
    End Sub

    ''' <summary>The window's current position, relative to the application when docked.</summary>
    Friend Sub GetCurrentLocation(ThisForm As Form, Floating As Boolean, ByRef FormLeft As Integer, ByRef FormTop As Integer)
        VALRETIA.ToolsBase.WindowsFormHelper.GetCurrentLocation(ThisForm, VALRETIATool.SEApplication, Floating, FormLeft, FormTop)
    End Sub

    ''' <summary>Releases a COM object; managed objects and Nothing are left alone.</summary>
    Friend Sub ReleaseCOM(ByVal this As Object)
        If this IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(this) Then
            Runtime.InteropServices.Marshal.ReleaseComObject(this)
        End If
    End Sub
End Module
