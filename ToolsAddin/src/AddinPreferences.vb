' Supplies add-in settings: the ribbon tab name, translated through NLS with a fixed fallback, and
' two on/off flags read from the registry under the version-specific base key from
' ToolRegistryHelper. Each flag reads as off whenever the registry read fails.
Imports Microsoft.Win32

Imports VALRETIA.Framework
Imports VALRETIA.Framework.Text
Imports ToolsAddin.My

Module AddinPreferences

    Const MENU_NAME As String = "SE Tools"
    Const REG_VAL_TEST_MODE As String = "AddinTest"
    Const REG_VAL_GLOB_FORCE_UI_UPDATE As String = "ForceUpdateUI"

    Public Function MenuTabName(ByVal myNLS As NLS) As String
        Dim readName As String

        readName = MENU_NAME
        ' With no NLS, or an empty translation, the fixed name is kept, so the tab caption is
        ' never empty.
        If myNLS IsNot Nothing Then
            readName = myNLS.NLTranslate("ToolsAddin", "RibbonTabName")
            If String.IsNullOrEmpty(readName) Then
                readName = MENU_NAME
            End If
        End If

        Return readName
    End Function

    Public Function AddinTestMode(currentSEVersion As Integer) As Boolean
        Dim readVal As String = "0"
        Dim baseKey As String = ToolRegistryHelper.GetBaseKey(True, currentSEVersion)

        Try
            ' Only the exact text "1" turns test mode on; values such as "01" or "true" read as
            ' off.
            readVal = Registry.GetValue(baseKey, REG_VAL_TEST_MODE, "0").ToString()
        Catch ex As Exception
            Return False
        End Try

        Return (readVal = "1")
    End Function

    Public Function AutoUpdateUI(currentSEVersion As Integer) As Boolean
        Dim readVal As Integer = 0
        Dim baseKey As String = ToolRegistryHelper.GetBaseKey(True, currentSEVersion)

        Try
            ' CInt accepts a number or numeric text; a value that cannot convert throws and is
            ' reported as off.
            readVal = CInt(Registry.GetValue(baseKey, REG_VAL_GLOB_FORCE_UI_UPDATE, 0))
        Catch ex As Exception
            Return False
        End Try

        Return (readVal = 1)
    End Function

End Module
