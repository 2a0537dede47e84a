Partial Public Module GDeclaration

    Public Enum EErrorLevel
        [Error] = 2
    End Enum

    ''' <summary>
    ''' Formats GGBasic.ConvertPicture writes.
    ''' </summary>
    Public Enum EPictureFormat
        GBasic_BMPBinary = 1
    End Enum

End Module
