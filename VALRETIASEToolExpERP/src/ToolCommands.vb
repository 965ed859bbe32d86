' Imports SolidEdgeConstants = SolidEdgeFramework_VALRETIA.SolidEdgeConstants (unused; the alias clashes with the interop namespace SolidEdgeConstants)
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Collections.ObjectModel

''' <summary>
''' Holds the command list and the environment mapping, and tracks which SECommand is running.
''' </summary>
Friend Class ToolCommands

    Private _ToolCommands As List(Of CommandInfo)
    Private _Environments As List(Of EnvCommands)
    Private _RunningCommand As SECommand = Nothing
    Private _PreviousCommand As SECommand = Nothing
    Private _HelpFile As String
    Private _TestActivation As Boolean

    Private Function InitCommandList() As List(Of CommandInfo)
        '----- initialize menus, commandbar, buttons here.
        Dim EC As Boolean = False
        Dim TCI As CommandInfo
        Dim CmdList As List(Of CommandInfo) = New List(Of CommandInfo)
        ' Set while the commands are built, so GetActivation checks the document type unless
        ' this is switched off later.
        TestActivation = True
        ' Exactly one command, index 0. Its language keys start at 1, so index 0 reads
        ' "Cmd1.cmdText" and so on.
        For n As Integer = 0 To 0
            TCI = New CommandInfo(n, Me)
            With TCI
                .CommandText = GetLangText(n, "cmdText", EC)
                .CommandToolTip = GetLangText(n, "CmdToolTip", EC)
                .CommandGroup = GetLangText(n, "CmdGroup", EC)
                .CommandIcon = GetLangText(n, "CmdIcon", EC)
                .CommandStyle = GetLangInt(n, "CmdStyle", EC)
                .CommandStatusText = GetLangText(n, "CmdStatusText", EC)
            End With
            CmdList.Add(TCI)
        Next
        ' Command 0 does its whole work in DoInit on activation instead of waiting for clicks
        ' or keys.
        CmdList(0).RunAndTerminate = True 'Modified 25.01.2003

        CmdList(0).ToolSteps = New CmdStepController
        'Initialize CommandStepController
        ToolComand_ExportERP.InitStepDelegates(CmdList(0).ToolSteps)

        Return CmdList
    End Function

    Private Function InitEnvironmentList() As List(Of EnvCommands)
        ' Each category id is lower-cased because the literals mix upper and lower case. Each
        ' entry offers command 0 only.
        Return New List(Of EnvCommands) From {
            New EnvCommands With {.Catid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower(), .CommandIDs = New Collection(Of Integer) From {0}},
            New EnvCommands With {.Catid = "{26618398-09D6-11D1-BA07-080036230602}".ToLower(), .CommandIDs = New Collection(Of Integer) From {0}},
            New EnvCommands With {.Catid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower(), .CommandIDs = New Collection(Of Integer) From {0}},
            New EnvCommands With {.Catid = "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower(), .CommandIDs = New Collection(Of Integer) From {0}},
            New EnvCommands With {.Catid = "{26618395-09D6-11d1-BA07-080036230602}".ToLower(), .CommandIDs = New Collection(Of Integer) From {0}},
            New EnvCommands With {.Catid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower(), .CommandIDs = New Collection(Of Integer) From {0}}
        }
    End Function
    Private Function GetLangText(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As String
        Dim EC As Integer
        ' The key is one-based: index 0 with name "CmdIcon" gives "Cmd1.CmdIcon".
        Dim TipImg As String = String.Format("Cmd{0}.{1}", (index + 1).ToString, name)
        Dim Result As String = VALRETIATool.MyNls.GetNLString(TipImg, EC)
        FoundError = FoundError Or ShowLangFileError(EC, TipImg)
        Return Result
    End Function
    Private Function GetLangInt(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As Integer
        Dim EC As Integer
        Dim TipImg As String = String.Format("Cmd{0}.{1}", (index + 1).ToString, name)
        Dim Result As Integer = VALRETIATool.MyNls.GetNLInt(TipImg, EC)
        FoundError = FoundError Or ShowLangFileError(EC, TipImg)
        Return Result
    End Function
    ''' <summary>
    ''' Code 0 means no error, and 1, 2 and 3 show their own message. Any other non-zero code
    ''' shows an empty message but still counts as an error.
    ''' </summary>
    Private Function ShowLangFileError(ByVal RC As Integer, ByVal Tip As String) As Object
        Dim Result As Boolean
        Result = False
        Dim ErrText As String = ""
        If RC = 0 Then Return Result

        If RC = 1 Then ErrText = "Key: " + Tip + " not found"
        If RC = 2 Then ErrText = "Substitute error: " + Tip
        If RC = 3 Then ErrText = "Value error: " + Tip

        MsgBox(ErrText, MsgBoxStyle.Exclamation, "ExpERP")
        Result = True
        Return Result
    End Function


    ''' <summary>
    ''' constructor initialize command list (operation: see global variables below)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Reads the language texts through VALRETIATool.MyNls, so that must be set up before
        ' this constructor runs.
        _ToolCommands = InitCommandList()
        _Environments = InitEnvironmentList()

    End Sub

    ''' <summary>
    ''' Liste aller Kommandos
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property CommandInfos() As List(Of CommandInfo)
        Get
            Return _ToolCommands
        End Get
    End Property

    Friend ReadOnly Property Environments() As List(Of EnvCommands)
        Get
            Return _Environments
        End Get
    End Property

    '-----------------------------------------------------------------------
    '--- Active Command interfaces ---------------------------------------
    '-----------------------------------------------------------------------
    ''' <summary>
    ''' the actual running command or nothing
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property CurrentCommand() As SECommand
        Get
            ' A command object that exists but has terminated counts as no command.
            If Not _RunningCommand Is Nothing Then
                If _RunningCommand.IsStarted Then
                    Return _RunningCommand
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Maintenance Pack
    ''' </summary>
    ''' <value>The BuildNumber of SEMP (was once the Version Number)</value>
    ''' <returns>Major * 10000 + Update * 100 + Detail</returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property SolidEdgeMaintenancePack() As Integer
        Get
            Return ToolBase.GetSEMPVersion(VALRETIATool.SEApplication)
        End Get
    End Property
    ''' <summary>
    ''' The name of the SE-Helpfile 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HelpFile() As String
        Get
            Return _HelpFile
        End Get
        Set(ByVal Value As String)
            _HelpFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Flag for noreal command activation test
    ''' </summary>
    ''' <value>true = test activation </value>
    ''' <returns></returns>
    ''' <remarks>for solid edge addin only</remarks>
    Public Property TestActivation() As Boolean
        Get
            Return _TestActivation
        End Get
        Set(ByVal Value As Boolean)
            _TestActivation = Value
        End Set
    End Property

    ''' <summary>
    ''' start the command
    ''' </summary>
    ''' <param name="CmdID"></param>
    ''' <remarks>call when command enabled by activation machine and user has clicked </remarks>
    Public Sub StartCommand(ByVal CmdID As Integer)
        ' Valid ids are 0 to Count - 1. With one command only 0 is accepted.
        If (CmdID < 0) Or (CmdID > (_ToolCommands.Count - 1)) Then
            MsgBox("command not implemented " + CmdID.ToString)
            Return

        End If

        ' A started command is ended first. It is moved to _PreviousCommand before
        ' TerminateCommand, so _RunningCommand is Nothing while it terminates.
        If Not _RunningCommand Is Nothing Then
            If _RunningCommand.IsStarted Then
                If _RunningCommand.TCommandInfo.HasDialog Then
                    'Hide dialog before for move transfer the ownership (important for SE 11 / 12)
                    _RunningCommand.TCommandInfo.Dialogs(0).Hide()
                End If

                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing

                _PreviousCommand.TerminateCommand()
            End If
        End If

        _RunningCommand = New SECommand()
        _RunningCommand.StartCommand(_ToolCommands(CmdID))

    End Sub

    ''' <summary>
    '''  Stop the command from outside even if it's not the click command id
    '''  call only when command is terminated from outside (not by click, only in case of error forces)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub TerminateRunningCommand()
        'Running command
        If Not _RunningCommand Is Nothing Then
            If _RunningCommand.IsStarted Then
                ' A previous command that is still started only triggers the message;
                ' termination goes on.
                If Not _PreviousCommand Is Nothing Then
                    If _PreviousCommand.IsStarted Then
                        MsgBox("Error command is still running")
                    End If
                End If
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing
                _PreviousCommand.TerminateCommand()
                _PreviousCommand = Nothing
            End If
        End If

    End Sub

    '----- implementation (actually) no visual basic commands started. Only dialog forced commands
    '----- Create Dialog or start and stop function
    ''' <summary>
    ''' sets activation for client (dialog) command id
    ''' </summary>
    ''' <param name="CmdId"></param>
    ''' <param name="SEAppl"></param>
    ''' <returns>Solid Edge activation codes</returns>
    ''' <remarks></remarks>
    Public Function GetActivation(ByVal CmdId As Integer, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer
        ' Returns only 1 or 0. Without TestActivation every document gets 1. Assemblies always
        ' get 1, and parts and sheet metal get 1 only with DoNodeOutput.
        Dim DH As SolidEdgeDraft_VALRETIA.ModelLinks = Nothing

        If Not _TestActivation Then Return 1
        If SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument Then Return 1
        If (SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument) Or
                (SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument) Then
            If VALRETIATool.MyOptions.PrefsOutput.DoNodeOutput Then Return 1
        End If

        ' For a draft the first model link decides. An assembly link gives 1, any other link
        ' needs DoNodeOutput, and no link gives 0. Errors are ignored and end in 0.
        If SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
            Try
                DH = CType(SEAppl.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument).ModelLinks
                If DH.Count > 0 Then
                    If DH.Item(1).ModelType = SolidEdgeDraft_VALRETIA.ModelLinkTypeConstants.igAssemblyModel Then Return 1
                    If VALRETIATool.MyOptions.PrefsOutput.DoNodeOutput Then Return 1
                Else
                    Return 0
                End If
            Catch ex As Exception

            Finally
                ToolBase.ReleaseCOM(DH)
            End Try

        End If

        Return 0
    End Function

    ''' <summary>
    ''' Makes a Form  - floating or document window docking
    ''' </summary>
    ''' <param name="ThisForm">The Form</param>
    ''' <param name="SEAppl">Solid Edge Application</param>
    ''' <param name="Change">Change From - To for latch or nolatch mode</param>
    ''' <param name="FrmFloating">from floating &lt;- to document window docked</param>
    ''' <param name="FrmLeft">X position on the Form incl. Solid Edge Windows Bar</param>
    ''' <param name="FrmTop">Y position on the Form incl. Solid Edge Windows Bar</param>
    ''' <remarks></remarks>
    Public Sub SetFormMode(ByRef ThisForm As System.Windows.Forms.Form, ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application,
                           ByVal Change As Boolean, ByVal FrmFloating As Boolean,
                           ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        ' Floating: the form is detached from the application window. It keeps its position
        ' only where its top-left corner lies on a screen, otherwise it moves to 0,0.
        If FrmFloating Then
            'Form is free floating
            'if not Change the form is not docked and user take it in the right screen
            '  it is important to keep the position in the right screen
            If Change Then
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If

            ' Parent 0 makes the form a top-level window, so Left and Top are screen
            ' coordinates from here on.
            SetParent(ThisForm.Handle, 0)

            GetFormScreenPosition(FrmLeft, FrmTop)
            If (FrmLeft = 0) And (FrmTop = 0) Then
            End If

            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft
            Return
        End If

        'if changed and form not docked then return
        If Not SEAppl Is Nothing Then
            'Wenn active document == nothing (close all docs) hier abfangen
            'Latch mode or change from latch to nolatch
            If Change Then
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If

            ' Docked: as a child of the application window, Left and Top are taken relative to
            ' that window.
            SetParent(ThisForm.Handle, SEAppl.hWnd)


            ' Without a mode change the stored position is checked against the application
            ' window and reset to 0,0 if outside.
            If Not Change Then
                GetFormAppPosition(SEAppl, FrmLeft, FrmTop)

                If (FrmLeft = 0) And (FrmTop = 0) Then
                End If
            End If

            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft

            ' Records how far the form ended up from the requested position, and
            ' GetCurrentLocation adds it back. For example, a requested Top of 100 with the
            ' form at 96 gives TopDelta 4, and the reported location is 100 again.
            TopDelta = FrmTop - ThisForm.Top
            LeftDelta = FrmLeft - ThisForm.Left

            ' On a mode change the position is corrected by the deltas, checked against the
            ' application window, and written back to FrmLeft and FrmTop.
            If Change Then
                Dim T As Integer
                Dim L As Integer
                T = FrmTop + TopDelta
                L = FrmLeft + LeftDelta
                GetFormAppPosition(SEAppl, L, T)
                If (L = 0) And (T = 0) Then
                End If
                ThisForm.Top = T
                ThisForm.Left = L
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If

        End If

    End Sub

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="ThisForm"></param>
    ''' <param name="FrmFloating"></param>
    ''' <param name="FrmLeft"></param>
    ''' <param name="FrmTop"></param>
    ''' <remarks></remarks>
    Public Sub GetCurrentLocation(ByRef ThisForm As System.Windows.Forms.Form, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If FrmFloating Then
            FrmTop = ThisForm.Top
            FrmLeft = ThisForm.Left
        Else
            ' The deltas are zero until a docked SetFormMode has set them.
            FrmTop = ThisForm.Top + TopDelta
            FrmLeft = ThisForm.Left + LeftDelta
        End If
    End Sub
    ''' <summary>
    ''' Must keep the Win32 RECT layout: four 32-bit integers in the order left, top, right,
    ''' bottom.
    ''' </summary>
    Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function SetParent(ByVal hWndChild As Integer,
            ByVal hWndNewParent As Integer) As Integer
    End Function
    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function GetWindowRect(ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    End Function

    ''' <summary>
    ''' gets teh window recangle in screen koordinaten top left with hight and width
    ''' </summary>
    ''' <param name="WinHandle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetWindowRectangle(ByVal WinHandle As Integer) As Rectangle
        Dim Rec As RECT
        ' A failed call returns an empty rectangle, which GetFormAppPosition treats as no
        ' usable window.
        If 0 = GetWindowRect(WinHandle, Rec) Then Return New Rectangle
        Return New Rectangle(Rec.Left, Rec.Top, Rec.Right - Rec.Left, Rec.Bottom - Rec.Top)
    End Function

    Private Sub GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer)
        Dim frmPnt As New Point(xPos, yPos)
        Dim OnScreen As Boolean

        OnScreen = False
        ' Only the top-left corner is tested, so a form hanging off a screen edge still counts
        ' as on screen.
        For Each scrn As Screen In Screen.AllScreens
            If scrn.Bounds.Contains(frmPnt) Then OnScreen = True
        Next
        If Not OnScreen Then
            xPos = 0
            yPos = 0
        End If
    End Sub
    Private Sub GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPos As Integer, ByRef yPos As Integer)
        Dim appRect As Rectangle = GetWindowRectangle(oApp.hWnd)

        ' Converts the stored position to screen coordinates with fixed offsets of 4 and 65.
        ' For example, a window at 200,100 and a stored 10,20 give 214,185.
        Dim frmPnt As New Point(xPos + 4 + appRect.Left, yPos + 65 + appRect.Top)
        If appRect.Width = 0 And appRect.Height = 0 Then
            xPos = 0
            yPos = 0
        Else
            ' Shrinking by 10 makes points in the last 10 pixels of the right and bottom edge
            ' count as outside. Sides of 10 pixels or less are not shrunk.
            If appRect.Width > 10 Then appRect.Width -= 10
            If appRect.Height > 10 Then appRect.Height -= 10
            If appRect.Contains(frmPnt) = False Then
                xPos = 0
                yPos = 0
            End If
        End If

        appRect = New Rectangle()
        frmPnt = New Point()
    End Sub
    Private TopDelta As Integer
    Private LeftDelta As Integer

End Class
