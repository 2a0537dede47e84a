''' <summary>
''' Device enums. Names that parts spell differently for one meaning share one value.
''' </summary>
Public Module GDeclaration

    Public Enum ERequestType
        WritePermission = 1
        PreviewPermission = 2
        ReadPermission = 3
        GetSerialNumber = 4
        Recycle = 5
        RentalWrite = 6
        RentalRead = 7
        CashLoad = 8
    End Enum

    ''' <summary>
    ''' Status of a request, and of a device: Printed is also "ready".
    ''' </summary>
    Public Enum ERequestStatus
        Open = 0
        InProgress = 1
        Printed = 2
        DriverReady = Printed
        PrinterReady = Printed
        krSuccess = Printed
        FinishedWrongStatus = 3
        PrinterPrepare = 4
        PrinterInterrupted = 5
        PrinterResume = 6
        PrintError = 7
        PrinterUnavailable = 8
        CodeMainTicketCodeDuplicated = 9
        ReadingUPID = 10
        WritingUPID = 11
    End Enum

    Public Enum EFieldType
        Text = 1
        Picture = 2
        BarCode = 3
        [Date] = 4
    End Enum

    ''' <summary>
    ''' Direction of a field: its rotation in degrees, clockwise on the page.
    ''' </summary>
    Public Enum EFieldWritingDirection
        ELeftRight = 0
        ETopBottom = 90
        ERightLeft = 180
        EBottomTop = 270
    End Enum

    ''' <summary>
    ''' Style bits of a text field.
    ''' </summary>
    Public Enum EFieldStyle
        ENormal = 0
        EBold = 2
        EUnderline = 4
        EReverse = 8
    End Enum

End Module
