''' <summary>
''' Groups public counters and integer arrays for the model's nodes, elements, areas, subregions and
''' windings, and has no logic of its own. The arrays come in Data and Pointer pairs whose sizes and
''' contents are set entirely by the code that fills them. Until they are assigned, the arrays are
''' Nothing and the counters are 0.
''' </summary>
Class CBVariables

    Public NGeoPoints As Integer
    Public NGeoObjects As Integer

    Public NMeshNodes As Integer
    Public NMeshNodeToMeshElements As Integer
    Public AMeshNodeToMeshElement_Data() As Integer
    Public AMeshNodeToMeshElement_Pointer() As Integer

    Public NNodeChains As Integer

    Public NMeshElements As Integer

    Public NMeshElementsToMeshNodes As Integer
    Public AMeshElementToMeshNode_Data() As Integer
    Public AMeshElementToMeshNode_Pointer() As Integer

    Public NGeoAreas As Integer
    Public NGeoAreasToNodeChains As Integer
    Public AGeoAreaToNodeChain_Data() As Integer
    Public AGeoAreaToNodeChain_Pointer() As Integer
    Public NGeoAreasToMeshElements As Integer
    Public AGeoAreaToMeshElement_Data() As Integer
    Public AGeoAreaToMeshElement_Pointer() As Integer

    Public NSubregions As Integer
    Public NSubregionsToGeoAreas As Integer
    Public ASubregionToGeoArea_Data() As Integer
    Public ASubregionToGeoArea_Pointer() As Integer

    ''' <summary>
    ''' NWB, NOB, NDV, NMC, NCF and NWN are plain counters, and nothing here ties any counter to an
    ''' array size.
    ''' </summary>
    Public NWB As Integer
    Public NWBToSubregions As Integer
    Public AWindingToSubregion_Data() As Integer
    Public AWindingToSubregion_Pointer() As Integer

    Public NOB As Integer
    Public NOBToSubregions As Integer

    Public NDV As Integer
    Public NDVToOB As Integer

    Public NMC As Integer
    Public NCF As Integer
    Public NCF_MC As Integer

    Public NWN As Integer
    Public NWNToSW As Integer

End Class
