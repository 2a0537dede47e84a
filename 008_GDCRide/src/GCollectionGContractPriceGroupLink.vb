''' <summary>
''' Typed collection of GContractPriceGroupLink items, used as GContract's price group link cache.
''' </summary>
Class GCollectionGContractPriceGroupLink
    Inherits GBasic.GGenericCollection(Of GContractPriceGroupLink)
End Class
