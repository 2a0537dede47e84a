Partial Public Module GDeclaration

    Public Enum EErrorLevel
        InfoError = 1
        [Error] = 2
        ''' <summary>
        ''' ELError is another name for Error, so both equal 2.
        ''' </summary>
        ELError = [Error]
    End Enum

    Public Enum EPictureFormat
        Bmp
        GBasic_BMPBinary = Bmp
        BMP24Bits
    End Enum

End Module
