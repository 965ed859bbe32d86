' Holds command bar placement options, a floating flag and top and left positions, each tagged
' with a category, description and display name for property-grid display. It implements
' IToolOptions, and ShallowCopy duplicates an instance through MemberwiseClone.
Imports System.ComponentModel

Public Class ToolCommonCommandBarOptions
  Implements IToolOptions(Of ToolCommonCommandBarOptions)

  ''' <summary>
  ''' Shared, so one value serves every instance: each constructor call resets it to False, and both
  ''' IsGlobal and GlobalOptions read it.
  ''' </summary>
  Private Shared _IsGlobal As Boolean = False

  <Category("VALRETIACommandBar"), _
   Description("Form floating or bound"), _
    DisplayName("FormFloating")> _
  Public Property Floating As Boolean

  <Category("VALRETIACommandBar"), _
     Description("Form top position"), _
     DisplayName("FormTop")> _
  Public Property TBTop As Integer

  <Category("VALRETIACommandBar"), _
     Description("Form left position"), _
     DisplayName("FormLeft")> _
  Public Property TBLeft As Integer

  Public Sub New()
    _IsGlobal = False
  End Sub

  Public ReadOnly Property IsGlobal() As Boolean
    Get
      Return _IsGlobal
    End Get
  End Property

  Public Shared ReadOnly Property GlobalOptions() As Boolean
    Get
      Return _IsGlobal
    End Get
  End Property

  ''' <summary>
  ''' MemberwiseClone copies Floating, TBTop and TBLeft; the shared flag belongs to no single object
  ''' and is left unchanged.
  ''' </summary>
  Public Function ShallowCopy() As ToolCommonCommandBarOptions Implements IToolOptions(Of ToolCommonCommandBarOptions).ShallowCopy
    Return DirectCast(MemberwiseClone(), ToolCommonCommandBarOptions)
  End Function

  Public Function ToXML() As String Implements IToolOptions(Of ToolCommonCommandBarOptions).ToXML
    Return ""
  End Function

  Public Function FromXML(serialString As String) As ToolCommonCommandBarOptions Implements IToolOptions(Of ToolCommonCommandBarOptions).FromXML
    Return New ToolCommonCommandBarOptions
  End Function

End Class
