' Dialog that accepts a new value only after the translation editor has checked it. Before showing
' the form, the caller sets ValidateType, TransEdit and MyNls, and for keys also CurrentCategory
' and OldKey. The Validating handler asks the editor to check TBoxValue1 and keeps focus there
' with a translated error until the value passes, and Validated clears that error.
Imports VALRETIA.Framework.Text
Imports System.ComponentModel

Public Class NewValuesForm
#Region "Properties"
    Public Enum EValidateType
        NoValidate
        Category
        Language
        Key
    End Enum
    ''' <summary>
    ''' With NoValidate, no editor check runs in the Validating handler and errId stays Success.
    ''' </summary>
    Public Property ValidateType As EValidateType = EValidateType.NoValidate
    Public Property TransEdit As LangTranslationEditor
    Public Property CurrentCategory As String
    ''' <summary>
    ''' When validating a key, text equal to OldKey skips ValidateKey and is accepted.
    ''' </summary>
    Public Property OldKey As String
    Public Property MyNls As NLS

#End Region

#Region "Form"

    Private Sub NewValuesForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        BtnOK.Text = MyNls.NLTranslate("NewKeyForm", "BtnOK")
    End Sub

    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
        ' Setting DialogResult to OK on a form shown with ShowDialog closes it and returns OK to
        ' the caller.
        Me.Visible = False
        Me.DialogResult = DialogResult.OK

    End Sub

    Private Sub TBoxValue1_Validating(sender As Object, e As CancelEventArgs) Handles TBoxValue1.Validating
        Dim errId As LangTranslationEditor.EEditError = LangTranslationEditor.EEditError.Success
        ' An empty box clears any error and is accepted without asking the editor.
        If TBoxValue1.Text.Length = 0 Then
            ErrorProvider1.SetError(TBoxValue1, "")
            Return
        End If
        Select Case ValidateType
            Case EValidateType.Language
                ' Language validation also passes the text of TBoxValue2.
                errId = TransEdit.ValidateLanguage(TBoxValue1.Text, TBoxValue2.Text)
            Case EValidateType.Category
                errId = TransEdit.ValidateCategory(TBoxValue1.Text)
            Case EValidateType.Key
                If TBoxValue1.Text <> OldKey Then errId = TransEdit.ValidateKey(TBoxValue1.Text, CurrentCategory)
        End Select
        If errId <> LangTranslationEditor.EEditError.Success Then
            ' Cancelling keeps focus in the box, and selecting all of its text lets the user type
            ' over it.
            e.Cancel = True
            TBoxValue1.Select(0, TBoxValue1.Text.Length)
            ErrorProvider1.SetError(TBoxValue1, TranslateError(MyNls, TBoxValue1.Text, ValidateType, errId))
        End If
    End Sub

    Private Sub TBoxValue1_Validated(sender As Object, e As EventArgs) Handles TBoxValue1.Validated
        ErrorProvider1.SetError(TBoxValue1, "")
    End Sub

    ''' <summary>
    ''' The type name is itself translated from the enum member name, so Key looks up
    ''' NewKeyForm/Key. Statuses other than Exists and Invalid give an empty message.
    ''' </summary>
    Private Function TranslateError(myNls As NLS, value As String, valType As EValidateType, status As LangTranslationEditor.EEditError) As String
        Dim retVal As String = ""
        Dim typeName As String = myNls.NLTranslate("NewKeyForm", valType.ToString)

        Select Case status
            Case LangTranslationEditor.EEditError.Exists
                retVal = myNls.NLTranslate("NewKeyForm", "InvalidExisting", typeName, value)
            Case LangTranslationEditor.EEditError.Invalid
                retVal = myNls.NLTranslate("NewKeyForm", "InvalidValue", typeName, value)
        End Select
        Return retVal
    End Function

#End Region

End Class
