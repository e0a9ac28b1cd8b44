' Lazily yields each drawing view of a sheet; the debugger steps over it, and it is called as a
' plain function.
Namespace SolidEdge.Extensions

Friend Module SheetExtensions


    <System.Diagnostics.DebuggerStepThrough()> _
    Public Iterator Function EnumerateDrawingViews(ByVal thisSheet As SolidEdgeDraft_VALRETIA.Sheet) As IEnumerable(Of SolidEdgeDraft_VALRETIA.DrawingView)

        For Each drawingView As SolidEdgeDraft_VALRETIA.DrawingView In thisSheet.DrawingViews
            Yield drawingView
        Next
    End Function

End Module
End Namespace
