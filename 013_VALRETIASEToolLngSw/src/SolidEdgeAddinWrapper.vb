Namespace Global.VALRETIAToolInterface

    ''' <summary>
    ''' The tool's wrapper of the Solid Edge add-in object (written for this build; it was missing).
    ''' Same shape as 008's C# VALRETIA.AddIn.SolidEdgeAddin: built from the add-in object (MyAddin)
    ''' or from the application alone; holds both references.
    ''' </summary>
    Friend Class SolidEdgeAddin
        Private _addInInstance As SolidEdgeFramework_VALRETIA.AddIn
        Private _application As SolidEdgeFramework_VALRETIA.Application

        Friend Sub New(ByVal SEAddin As SolidEdgeFramework_VALRETIA.AddIn)
            _addInInstance = SEAddin
            If SEAddin IsNot Nothing Then
                _application = TryCast(SEAddin.Application, SolidEdgeFramework_VALRETIA.Application)
            End If
        End Sub

        Friend Sub New(ByVal SEApplication As SolidEdgeFramework_VALRETIA.Application)
            _application = SEApplication
        End Sub

        Public ReadOnly Property Application As SolidEdgeFramework_VALRETIA.Application
            Get
                Return _application
            End Get
        End Property

        Public ReadOnly Property AddIn As SolidEdgeFramework_VALRETIA.ISEAddIn
            Get
                Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISEAddIn)
            End Get
        End Property
    End Class

End Namespace
