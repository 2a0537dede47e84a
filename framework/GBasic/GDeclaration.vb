Partial Public Module GDeclaration

    Public Enum EErrorLevel
        [Error] = 2
    End Enum

    Public Enum EPictureFormat
        Bmp
        GBasic_BMPBinary = Bmp
        BMP24Bits
    End Enum

End Module
