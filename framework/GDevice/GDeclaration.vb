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
        krPrinterNotOnLine = 12
        krPlainPaper = 13
        krUnsealedKeycard = 14
        krHeadOverHeat = 15
        krPaperSourceError = 16
        krKeycardPresented = 17
        krPaperSourceUnknown = 18
        krReadingMediaError = 19
        Busy = InProgress
        EditError = PrintError
        PrinterUnknown = 20
        TimeOutPrinterNotReady = 21
        PrinterError = 22
        CoverOpen = 23
        PrinterOutOfInk = 24
        CorrectPaperJamm = 25
        PrintingPaused = 26
        krMoneticProtocol = 27
        DisconnectedPrinter = krPrinterNotOnLine
        DisabledPrinter = 28
        DisableUnableRW = 29
        PrintingInProcess = krPlainPaper
        JobInProcess = krKeycardPresented
        JobCancelled = Printed
        PaperSourceNotPresent = 30
        PaperMedium = krPaperSourceUnknown
    End Enum

    ''' <summary>
    ''' Where the ticket or keycard comes from. Keycard sources: 2 back, 3 the card presented on
    ''' the coder's reader (Up), 4 front, 9-11 tray 1-3, 20-23 trays 1/2, 1/3, 2/3 and 1/2/3 taken
    ''' in turn. Paper sources: 1 and 32 back, 16 front, 12-14 tray 1-3, 15, 17, 18, 19 the tray
    ''' pairs and all three. The Co460 names its paper magazines 1 and 2 (12, 13), magazine 1
    ''' through the SAS (14) and the passive source, the card presented on the reader (Up).
    ''' </summary>
    Public Enum EPaperSource
        ePaperSourceBW = 2
        krPaperSourceUp = 3
        ePaperSourceUP = krPaperSourceUp
        ePaperSourceFR = 4
        ePaperSourceLC1 = 9
        ePaperSourceLC2 = 10
        ePaperSourceLC3 = 11
        ePaperSourceLC4 = 20
        ePaperSourceLC5 = 21
        ePaperSourceLC6 = 22
        ePaperSourceLC7 = 23
        SourceMDP1 = 12
        SourceMDP2 = 13
        SASIMDP1 = 14
        SourcePassive = krPaperSourceUp
    End Enum

    ''' <summary>
    ''' Electronic-purse operation of a CashLoad request.
    ''' </summary>
    Public Enum ERTRequestMoneticType
        krMoneticInsert = 1
        krMoneticRead = 2
        krMoneticWrite = 3
        krMoneticEject = 4
        None = 0
        Read = krMoneticRead
        Write = krMoneticWrite
        [Erase] = krMoneticEject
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

    Public Enum EConnectType
        NativeUSB
        ThroughCanalbox
    End Enum

End Module
