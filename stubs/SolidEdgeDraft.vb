' Stand-in for the CAD host's draft (drawing) document types (the host can't be had here).
Namespace SolidEdgeDraft_VALRETIA

    Public Class DraftDocument
        Public Property ActiveSheet As New Sheet
    End Class

    Public Class Sheet
        Public ReadOnly Property Layers As New SolidEdgeFramework_VALRETIA.Layers
        Public Property Background As Sheet
        Public ReadOnly Property DrawingViews As New List(Of DrawingView)
    End Class

    ''' <summary>A drawing view on a sheet, with a sheet of its own.</summary>
    Public Class DrawingView
        Public ReadOnly Property Sheet As New Sheet
    End Class

End Namespace
