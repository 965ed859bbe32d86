Imports System.ComponentModel

''' <summary>
''' Options of the tool: the private options under AppData\TeldaVio\SE_Tools and the global
''' preferences file DftMgr.xml in the folder given by the add-in, on ToolsBase's ToolOptions.
''' </summary>
Friend Class MyProgramOptions
    Inherits VALRETIA.ToolsBase.ToolOptions

    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "TeldaVio\SE_Tools"

    Private _PrivateOptions As ToolPrivateOptions
    Private _GlobalOptions As ToolGlobalOptions

    Public Sub New(ByVal globalPath As String)
        MyBase.New(PRIVATE_CONFIG_FILE_SUB_PATH, globalPath, "DftMgr")
        _PrivateOptions = New ToolPrivateOptions
        _Options.AddPrivateOption(_PrivateOptions)
        _Options.InitializePrivate()
        _GlobalOptions = New ToolGlobalOptions
        If OptionsFilename <> "" And globalPath <> "" Then
            _Options.AddGlobalOption(_GlobalOptions)
            _GlobalPrefError = Not _Options.InitializeGlobal(False)
        End If
    End Sub

    Friend ReadOnly Property PrivateConfig() As ToolPrivateOptions
        Get
            Return _PrivateOptions
        End Get
    End Property

    Friend ReadOnly Property GlobalConfig() As ToolGlobalOptions
        Get
            Return _GlobalOptions
        End Get
    End Property

End Class

''' <summary>
''' Global preferences: the folders whose models get an element type (class) name.
''' </summary>
Public Class ToolGlobalOptions

    <Category("VALRETIAToolGlobalPreferences"), Description("Folders and the element type of the models below them (first match wins)")>
    Public Property FilterDirectories As New List(Of ClassifiedDirectory)

End Class

''' <summary>
''' A folder and the element type name of the models stored below it.
''' </summary>
Public Class ClassifiedDirectory
    Public Property DirectoryPath As String = ""
    Public Property ClassName As String = ""
End Class

''' <summary>
''' Private options: the layout of the drawing list (widths and visibility per column, in the
''' order of ObjectListViewHelper's columns).
''' </summary>
Public Class ToolPrivateOptions

    <Category("List"), Description("Column widths of the drawing list")>
    Public Property ListColWidth As New List(Of Integer)

    <Category("List"), Description("Column visibility of the drawing list")>
    Public Property ListColVisible As New List(Of Boolean)

End Class
