Public Module GDeclaration

    ' Kinds of contract components a host can load
    Public Enum EContractCUType
        ECTDGRideContract
    End Enum

End Module
