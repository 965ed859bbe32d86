''' <summary>
''' Small helpers shared by the whole tool (used by VALRETIATool,
''' ToolCommands, SECommand, ToolComand_ExportERP and the assembly model classes).
''' </summary>
Friend Module ToolBase

    ''' <summary>
    ''' A start folder named "tools" (any case) is replaced by its parent; "\Languages" is appended.
    ''' </summary>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        Return Global.VALRETIA.ToolsBase.ToolBaseFunctions.GetLanguageSource(Startpath)
    End Function

    ''' <summary>
    ''' Releases a COM object; managed objects (the Solid Edge stand-in) are left alone.
    ''' </summary>
    Friend Sub ReleaseCOM(ByVal this As Object)
        Global.VALRETIA.ToolsBase.ToolBaseFunctions.ReleaseCOM(this)
    End Sub

    ''' <summary>
    ''' Errors from the status bar are ignored, so a failing prompt never stops a command.
    ''' </summary>
    Friend Sub SetStatusBar(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)
        Global.VALRETIA.ToolsBase.ToolBaseFunctions.SetStatusBar(SEAppl, text)
    End Sub

    ''' <summary>
    ''' Maintenance pack as Major * 10000 + Update * 100 + Detail from the version "Major.Update.Detail";
    ''' -1 when there is no application or the version cannot be read.
    ''' </summary>
    Friend Function GetSEMPVersion(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer
        Try
            Dim parts() As String = SEAppl.Version.Split("."c)
            Dim result As Integer = 0
            For i As Integer = 0 To 2
                result = result * 100 + If(i < parts.Length, CInt(parts(i)), 0)
            Next
            Return result
        Catch ex As Exception
            Return -1
        End Try
    End Function

End Module
