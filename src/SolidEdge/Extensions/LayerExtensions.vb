' Name lookups over a Solid Edge Layers collection that ignore case under the invariant culture
' and walk the 1-based collection in order. No Extension attribute is applied, so these are called
' as plain module functions.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SolidEdgeDraft_VALRETIA

Namespace SolidEdge.Extensions

Friend Module LayerExtensions

    ''' <summary>
    ''' Returns the first matching layer, or Nothing when the collection is Nothing or nothing
    ''' matches.
    ''' </summary>
    Public Function LookupByName(ByVal ThisLayers As Layers, ByVal Name As String) As Layer

        If ThisLayers Is Nothing Then Return Nothing

        For i As Integer = 1 To ThisLayers.Count
            If ThisLayers.Item(i).Name.Equals(Name, StringComparison.InvariantCultureIgnoreCase) Then
                Return ThisLayers.Item(i)
            End If
        Next
        Return Nothing
    End Function

    Public Function ContainsName(ByVal ThisLayers As Layers, ByVal Name As String) As Boolean

        If ThisLayers Is Nothing Then Return False

        For i As Integer = 1 To ThisLayers.Count
            If ThisLayers.Item(i).Name.Equals(Name, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

End Module
End Namespace
