' Base for option sets that carry a preference version. A derived class can hold a template of its
' previous version, so templates form a chain. Upgrade walks that chain down to the version read
' from the file and then copies values back up through UpgradePropertiesFromPrevious.
Imports System.ComponentModel

Imports VALRETIA.Framework.Config

''' <summary>
''' Base class for options that carry a preference version and can be upgraded from a previous version
''' </summary>
Public MustInherit Class VersionableOptions

    <Browsable(False)>
    Protected PreferenceVersion As Integer = 0
    <Browsable(False)>
    Protected PreviousOptionsTemplate As VersionableOptions = Nothing
    Private _FilePrefsVersion As Integer = 0

    Public MustOverride Sub UpgradePropertiesFromPrevious(ByVal prevOptions As VersionableOptions)

    Protected Sub New()
    End Sub

    <Category("Class")>
    <Description("Version of these preferences = 1, do NOT change")>
    <DisplayName("FilePrefsVersion")>
    Public Property FilePrefsVersion() As Integer
        Get
            Return _FilePrefsVersion
        End Get
        Set(ByVal value As Integer)
            _FilePrefsVersion = value
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property ToolPrefsVersion() As Integer
        Get
            Return PreferenceVersion
        End Get
    End Property

    Public Overridable Sub Upgrade(ByVal fileVersion As Integer, ByVal progOption As ProgramOptions)
        ' Trace with file version 1, this at 3 and a template at 2 that has a template at 1. The 2
        ' template recurses to the 1 template, which takes the equal branch. Properties then flow
        ' from 1 to 2 and from 2 to 3. Without a template, nothing happens.
        If fileVersion < PreferenceVersion Then
            If PreviousOptionsTemplate IsNot Nothing Then
                PreviousOptionsTemplate.Upgrade(fileVersion, progOption)
                UpgradePropertiesFromPrevious(PreviousOptionsTemplate)
            End If
        ElseIf fileVersion = PreferenceVersion Then
            'write the current version to the global file
            Dim newTemp As New ProgramOptions(progOption.ProgramName) With {.GlobalOptType = progOption.GlobalOptType, .GlobalFileName = progOption.GlobalFileName}
            ' The matching instance goes into a new ProgramOptions with the same global type and
            ' file name before InitializeGlobal(False) runs.
            newTemp.AddGlobalOption(Me)
            newTemp.InitializeGlobal(False)
        Else
            ' A file version newer than this class is rejected.
            Throw New NotSupportedException()
        End If
    End Sub

End Class
