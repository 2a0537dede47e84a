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
        Busy = InProgress
        EditError = PrintError
        PrinterUnknown = 20
        TimeOutPrinterNotReady = 21
        PrinterError = 22
        CoverOpen = 23
        PrinterOutOfInk = 24
        CorrectPaperJamm = 25
        PrintingPaused = 26
        DisconnectedPrinter = 30
        DisabledPrinter = 31
        DisableUnableRW = 32
        PrintingInProcess = 33
        JobInProcess = 34
        JobCancelled = 35
        PaperSourceNotPresent = 36
        PaperMedium = 37
    End Enum

    Public Enum EFieldType
        Text = 1
        Picture = 2
        BarCode = 3
        [Date] = 4
        PrintingTime = [Date]
        PictureOld = Picture
        LoadedPicture = 5
        Logo = 6
        SerialNumber = 7
        SerialNumberMDKL2Of5 = 8
        SerialNumberLuhnKey2Of5 = 9
        SerialNumberMPLRandomKey = 10
        PermissionSerialNumber = 11
        SerialNumber3_7 = 13
        PaymentMethod = 15
        Picture2 = Logo
        SerialNumberColumn1 = SerialNumberMDKL2Of5
        SerialNumberColumn2 = SerialNumberLuhnKey2Of5
        SerialNumberColumn3 = SerialNumberMPLRandomKey
        UPID = PermissionSerialNumber
        SerialNumberWithLuhn = SerialNumber3_7
        AccessControlBarCode = 14
        TextRepeatable = 16
    End Enum

    ''' <summary>
    ''' Direction of a field: its rotation in degrees, clockwise on the page.
    ''' </summary>
    Public Enum EFieldWritingDirection
        ELeftRight = 0
        ETopBottom = 90
        ERightLeft = 180
        EBottomTop = 270
        Options_Left_To_Right = ELeftRight
        Options_Top_To_Bottom = ETopBottom
        Options_Right_To_Left = ERightLeft
        Options_Bottom_To_Top = EBottomTop
        ToRight = ELeftRight
        ToDown = ETopBottom
        ToLeft = ERightLeft
        ToUp = EBottomTop
    End Enum

    ''' <summary>
    ''' Style bits of a text field.
    ''' </summary>
    Public Enum EFieldStyle
        ENormal = 0
        options_LegendInBarCode = 1
        EBold = 2
        EUnderline = 4
        EReverse = 8
    End Enum

    Public Enum EBarCodeFormat
        Interleaved2of5 = 0
        Industrial2of5 = 1
        Code39 = 2
        CODE128 = 3
        Ean128 = 4
        EAN13 = 5
        EAN8 = 6
        UPCA = 7
        UPCE = 8
    End Enum

    ''' <summary>
    ''' Kinds of printer: the number of their [PrinterTypeN] section in Printers.INI.
    ''' </summary>
    Public Enum EPrinterType
        PF4 = 4
        CoderUnlimitedMaglineGhent = 21
        CoderUnlimitedMasterGhent = 22
        CoderUnlimitedSlavForGhent = 23
    End Enum

    ''' <summary>
    ''' Where a printer takes the medium of a request from.
    ''' </summary>
    Public Enum EPaperSource
        SourcePassive = 0
        SourceMDP1 = 9
        SourceMDP2 = 10
        SASIMDP1 = 12
    End Enum

    ''' <summary>
    ''' The medium of a request: paper, a keycard of the printer's sources, or a keycard presented
    ''' from outside.
    ''' </summary>
    Public Enum EMedia
        Paper = 0
        Keycard = 1
        KeycardExternal = 2
    End Enum

    ''' <summary>
    ''' The electronic-purse operation of a request (Erase only puts the card out).
    ''' </summary>
    Public Enum ERTRequestMoneticType
        None = 0
        Read = 1
        Write = 2
        [Erase] = 3
    End Enum

    Public Enum EConnectType
        NativeUSB
        ThroughCanalbox
    End Enum

End Module
