''' <summary>
''' Wraps the Solid Edge add-in object by handing it unchanged to the SolidEdgeAddin base
''' constructor.
''' </summary>
Friend Class MyAddin
    Inherits VALRETIA.AddIn.SolidEdgeAddin

    Friend Sub New(ByVal SEAddin As SolidEdgeFramework_VALRETIA.AddIn)
        MyBase.New(SEAddin)


    End Sub

End Class
