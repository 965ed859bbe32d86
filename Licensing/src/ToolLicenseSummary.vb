' Builds a read-only license summary for a list of add-in tools. The constructor has each tool
' that needs a license check itself against the given licenses and records whether any tool needs
' one. It then copies the license form, days left, count, warning threshold and error text into
' fields. ClearToolLicenses passes Nothing to the same per-tool check.
Imports Microsoft.VisualBasic
Imports log4net

Friend Class ToolLicenseSummary
    ''' <summary>
    ''' Days-left warning threshold used for Demo licenses.
    ''' </summary>
    Const WARN_DEMO_THRASHOLD As Integer = 5
    Const WARN_SUBSCRIPTION_THRESHOLD As Integer = 14

    Private _Logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Stays Undefined when no licenses are given, and is reset to Undefined when they are invalid.
    ''' </summary>
    Private _ToolLicenseMode As SETools_Licenses.ELicenseForm = SETools_Licenses.ELicenseForm.Undefined
    Private _NeedsAnyLicense As Boolean
    Private _LicenseCount As Integer
    Private _LicenseDaysLeft As Integer
    Private _LicenseWarnThreshold As Integer
    Private _LicenseErrorText As String

    Private Sub New()
        _LicenseErrorText = ""
        _LicenseCount = 0
    End Sub

    Public Sub New(licenses As SETools_Licenses, tools As List(Of SEAddinToolInfo))
        Me.New()

        ' Must run before AssignLicenses, because AssignLicenses reads NeedsAnyLicense to decide
        ' whether to keep the license error text.
        Me._NeedsAnyLicense = CheckAllToolLicenses(tools, licenses)
        AssignLicenses(tools, licenses)
    End Sub

    Private Function CheckAllToolLicenses(addinTools As List(Of SEAddinToolInfo), addinLicenses As SETools_Licenses) As Boolean
        Dim NeedsLicense As Boolean = False

        ' Tools whose NeedsLicense is False are skipped. The loop still checks every remaining
        ' tool after the first match.
        For I As Integer = 0 To addinTools.Count - 1
            If addinTools(I).NeedsLicense Then
                NeedsLicense = True
                addinTools(I).CheckLicense(addinLicenses)
            End If
        Next

        Return NeedsLicense
    End Function

    ''' <summary>
    ''' Clears the licenses assigned to all tools. Equivalent to calling 
    ''' CheckAllToolLicenses(addinTools, Nothing)
    ''' </summary>
    Friend Sub ClearToolLicenses(addinTools As List(Of SEAddinToolInfo))
        For I As Integer = 0 To addinTools.Count - 1
            If addinTools(I).NeedsLicense Then
                addinTools(I).CheckLicense(Nothing)
            End If
        Next
    End Sub

    Friend Sub AssignLicenses(addinTools As List(Of SEAddinToolInfo), addinLicenses As SETools_Licenses)
        ' With Nothing, the summary keeps its defaults: mode Undefined, count 0, days left 0,
        ' empty error text.
        If addinLicenses Is Nothing Then Return

        If addinTools.Count > 0 Then
            CheckAllToolLicenses(addinTools, addinLicenses)
        End If

        _ToolLicenseMode = addinLicenses.LicenseForm

        ' Valid licenses whose form is not Normal, such as Demo or Subscription, take the end
        ' date, count and threshold from the licenses.
        If addinLicenses.ValidLicenses And addinLicenses.LicenseForm <> SETools_Licenses.ELicenseForm.Normal Then
            _LicenseDaysLeft = addinLicenses.DaysToLicenseEnd(Now())
            _LicenseCount = addinLicenses.LicenseCount
            ' At 0 or fewer days, only a warning is logged and the threshold stays 0.
            If Me.LicenseDaysLeft <= 0 Then
                _Logger.Warn("License period expired")
            Else
                ' For example, a Demo license with 3 days left gets threshold 5. Any other
                ' non-Normal form keeps threshold 0.
                If addinLicenses.LicenseForm = SETools_Licenses.ELicenseForm.Demo Then
                    _LicenseWarnThreshold = WARN_DEMO_THRASHOLD
                ElseIf addinLicenses.LicenseForm = SETools_Licenses.ELicenseForm.Subscription Then
                    _LicenseWarnThreshold = WARN_SUBSCRIPTION_THRESHOLD
                End If
            End If
        Else
            ' Reached for invalid licenses or a valid Normal license.
            If Not addinLicenses.ValidLicenses Then
                _LicenseDaysLeft = 0
                _ToolLicenseMode = SETools_Licenses.ELicenseForm.Undefined
                If Me.NeedsAnyLicense Then
                    _LicenseErrorText = addinLicenses.LicenseErrorText
                    _Logger.Warn(String.Format("Tools found that need a license. License problem: {0}", addinLicenses.LicenseErrorText))
                End If
            Else
                ' A valid Normal license counts as one license, and days left is not set.
                Me._LicenseCount = 1
            End If
        End If
    End Sub

    Friend ReadOnly Property ToolLicenseMode As SETools_Licenses.ELicenseForm
        Get
            Return Me._ToolLicenseMode
        End Get
    End Property

    Friend ReadOnly Property NeedsAnyLicense As Boolean
        Get
            Return Me._NeedsAnyLicense
        End Get
    End Property

    Friend ReadOnly Property LicenseCount As Integer
        Get
            Return Me._LicenseCount
        End Get
    End Property
    Friend ReadOnly Property LicenseDaysLeft As Integer
        Get
            Return Me._LicenseDaysLeft
        End Get
    End Property
    Friend ReadOnly Property LicenseWarnThreshold As Integer
        Get
            Return Me._LicenseWarnThreshold
        End Get
    End Property

    Friend ReadOnly Property LicenseErrorText As String
        Get
            Return Me._LicenseErrorText
        End Get
    End Property
End Class
