''' <summary>
''' Enumerations whose implicit values are cast to integers and used as domain and message numbers
''' in MMessage.FindMessage lookups.
''' </summary>
Public Class GDeclaration

    Friend Enum EGDCRDomain
        EGDCRDGGlobal
        EGDCRDGMContract
        EGDCRDGContract
        EGDCRDmdiContract
        EGDCRDReportContractList
    End Enum

    Friend Enum EGlobalMessages
        EGMContractTypeName
    End Enum

End Class
