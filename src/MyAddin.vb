''' <summary>
''' Hands the host add-in object unchanged to the SolidEdgeAddin base constructor and adds no
''' behaviour of its own.
''' </summary>
Friend Class MyAddin
    Inherits SolidEdgeAddin

    Friend Sub New(ByVal SEAddin As SolidEdgeFramework_VALRETIA.AddIn)
        MyBase.New(SEAddin)
    End Sub

End Class
