Partial Public Module GDeclaration

    Public Enum EErrorLevel
        [Error] = 2
    End Enum

End Module
