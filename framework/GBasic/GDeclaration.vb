Partial Public Module GDeclaration

    Public Enum EErrorLevel
        [Error] = 2
    End Enum

    Public Enum EPictureFormat
        Bmp
    End Enum

End Module
