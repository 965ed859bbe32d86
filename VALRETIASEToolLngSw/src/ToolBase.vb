Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports System.Runtime.InteropServices
Imports System.Drawing

''' <summary>
''' Constants and small helpers shared by the whole tool.
''' </summary>
Module ToolBase

#Region "Mini-Helper-Functions"
    ''' <summary>
    ''' Gives a COM object identifier like Solid Edge itself (iBuffer.Type can do it too)
    ''' </summary>
    ''' <param name="SEObject">The object to be identified</param>
    ''' <returns>The COM object identifier or 0 on errors. Refer to associated Solid Edge documentation for values.</returns>
    ''' <remarks></remarks>
    Friend Function GetSEObjectCOMType(ByRef SEObject As Object) As Integer
        ' Late-bound read of the COM "Type" property. Any failure, including objects without that
        ' property, gives 0.
        Try
            Return SEObject.GetType.InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, SEObject, Nothing)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Friend Sub ReleaseCOM(ByVal this As Object)
        If Not (this Is Nothing) AndAlso Marshal.IsComObject(this) Then
            Marshal.ReleaseComObject(this)
            this = Nothing
        End If
    End Sub

#End Region

#Region "Constants and Enumerated Types"

    Public Const MY_SE_VERSION As Integer = 0       ' Solid Edge version this tool is using for 

    Public Const MY_TOOL_INDEX As Integer = 0       ' Tool identifier
    Public Const MY_SHORT_NAME As String = "LngSw"
    Public Const MY_NAME As String = "Language Switch"
    Public Const MY_DESC As String = "Switches layer for different languages"
    Public Const MY_TOOL_UID As String = "{3D9C09B3-D326-4CE2-9C27-347159DF5CDB}"
    Friend Const GLOBAL_PREF_CLASS_CAT As String = "VALRETIAToolGlobalPreferences"
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"

    ''' <summary>
    ''' Resolves to "LngSw.log".
    ''' </summary>
    Public Const LOG_FILE_NAME As String = MY_SHORT_NAME & ".log"

    Public Const MY_TOOL_NEEDS_GLOBAL_PREFS As Boolean = False


    Public Const MY_TOOL_COMMAND_COUNT As Integer = 1

    ' initial form position (changes will be made in the user option settings)
    Public Const FORM_DEF_X As Integer = 10
    ''' <summary>
    ''' Used as initial dialog placement until user options hold a position.
    ''' </summary>
    Public Const FORM_DEF_Y As Integer = 120

    'Command Enumeration - used to identify command in tool entry function
    Public Enum CommandId
        CmdSwitchLayer

    End Enum

#End Region

#Region "Status Bar"
    Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)
        ' Errors from the status bar are ignored so a failing prompt never stops a command.
        Try
            SEAppl.StatusBar = text
        Catch ex As Exception

        End Try
    End Sub
    Friend Function GetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application) As String
        Dim status As String = ""
        Try
            status = SEAppl.StatusBar
        Catch ex As Exception

        End Try
        Return status
    End Function
#End Region

    ''' <summary>
    ''' A start folder named "tools" (any case) is replaced by its parent. Either way "\Languages"
    ''' is appended to the folder.
    ''' </summary>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String

        Dim SourceString As String = ""
        Dim tempDirInf As New System.IO.DirectoryInfo(Startpath)
        Dim TempPath As String
        If tempDirInf.Name.ToLower = "tools" Then
            TempPath = tempDirInf.Parent.FullName
        Else
            TempPath = tempDirInf.FullName
        End If
        TempPath &= "\Languages"
        SourceString = TempPath
        tempDirInf = Nothing
        Return SourceString
    End Function


    ''' <summary>
    ''' Every method is empty, so calls through g_logging produce no output.
    ''' </summary>
    Friend Class DummyLogging
        Friend LoggingModule As String
        Friend Sub IndentLog()

        End Sub
        Friend Sub UnindentLog()

        End Sub
        Friend Sub WriteLog(ByVal msg As String)

        End Sub
        Friend Sub WriteLog(ByVal m As String, ByVal l As Integer, ByVal msg As String)

        End Sub

        Friend Sub WriteLog(ByVal l As Integer, ByVal msg As String)

        End Sub

    End Class


    Friend g_logging As New DummyLogging


End Module
