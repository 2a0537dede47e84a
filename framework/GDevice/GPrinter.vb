''' <summary>
''' A configured printer. The site's printers are listed in GSharedPath\Printers.INI:
''' [Printers] Count=N, then [Printer1]..[PrinterN] with Workstation (the key of the workstation
''' it is attached to), LocalPrinterCode, Name, Param, Type, dx, dy, and the supports it takes,
''' CardSupports and PaperSupports (lists "company/code,company/code"); Type names a
''' [PrinterTypeN] section (see GPrinterType).
''' </summary>
Public Class GPrinter

    Private m_Workstation As String = ""
    Private m_LocalPrinterCode As Short
    Private m_PrinterName As String = ""
    Private m_Param As String = ""
    Private m_PrinterType As GPrinterType
    Private m_dx, m_dy As Short
    Friend ReadOnly Supports As New Dictionary(Of SupportTypeEnum, String)

    Public Shared Function GetAllPrinters() As IEnumerable(Of GPrinter)
        Dim GB As GGBasic = (New GBGlobal).GB
        Dim Config As New GConfig
        Dim Printers As New List(Of GPrinter)
        Dim Count As Integer
        Config.Init(GB.ConcatDirectoryFile(GB.GSharedPath, "Printers.INI"))
        Config.ReadLong("Printers", "Count", 0, Count)
        For i As Integer = 1 To Count
            Dim p As New GPrinter
            Dim Section As String = "Printer" & i
            Dim TypeCode As Short
            Config.ReadString(Section, "Workstation", "", p.m_Workstation, False)
            Config.ReadInteger(Section, "LocalPrinterCode", 0, p.m_LocalPrinterCode)
            Config.ReadString(Section, "Name", "", p.m_PrinterName, False)
            Config.ReadString(Section, "Param", "", p.m_Param, False)
            Config.ReadInteger(Section, "dx", 0, p.m_dx)
            Config.ReadInteger(Section, "dy", 0, p.m_dy)
            Config.ReadInteger(Section, "Type", 0, TypeCode)
            p.m_PrinterType = New GPrinterType(Config, TypeCode)
            Dim List As String = ""
            Config.ReadString(Section, "CardSupports", "", List, False) : p.Supports(SupportTypeEnum.CardSupport) = List
            Config.ReadString(Section, "PaperSupports", "", List, False) : p.Supports(SupportTypeEnum.PaperSupport) = List
            Printers.Add(p)
        Next
        Return Printers
    End Function

    ''' <summary>
    ''' Attached to this workstation: its Workstation is the key of this one.
    ''' </summary>
    Public ReadOnly Property IsLocal() As Boolean
        Get
            Dim Key As GBString = Nothing
            Return (New GBGlobal).GB.LockKey(Key) AndAlso String.Equals(Key.Value, m_Workstation, StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    Public ReadOnly Property LocalPrinterCode() As Short
        Get
            Return m_LocalPrinterCode
        End Get
    End Property

    Public ReadOnly Property PrinterName() As String
        Get
            Return m_PrinterName
        End Get
    End Property

    Public ReadOnly Property Param() As String
        Get
            Return m_Param
        End Get
    End Property

    Public ReadOnly Property PrinterType() As GPrinterType
        Get
            Return m_PrinterType
        End Get
    End Property

    Public ReadOnly Property dx() As Short
        Get
            Return m_dx
        End Get
    End Property

    Public ReadOnly Property dy() As Short
        Get
            Return m_dy
        End Get
    End Property

End Class

''' <summary>
''' A kind of printer ([PrinterTypeN] of Printers.INI, N its Code): the driver that runs it,
''' Assembly (file name without .dll) and Class (full class name), the size of its pictures in
''' dots (PictureWidth, PictureHeight) and the folder of its firmware files below GSharedPath
''' (FirmwareUpdateDirectory).
''' </summary>
Public Class GPrinterType

    Private m_Code As Short
    Private m_AssemblyName As String = ""
    Private m_ClassName As String = ""
    Private m_PictureWidth, m_PictureHeight As Integer
    Private m_FirmwareUpdateDirectory As String = ""

    Friend Sub New(ByVal Config As GConfig, ByVal Code As Short)
        m_Code = Code
        Config.ReadString("PrinterType" & Code, "Assembly", "", m_AssemblyName, False)
        Config.ReadString("PrinterType" & Code, "Class", "", m_ClassName, False)
        Config.ReadLong("PrinterType" & Code, "PictureWidth", 0, m_PictureWidth)
        Config.ReadLong("PrinterType" & Code, "PictureHeight", 0, m_PictureHeight)
        Config.ReadString("PrinterType" & Code, "FirmwareUpdateDirectory", "", m_FirmwareUpdateDirectory, False)
    End Sub

    Public ReadOnly Property Code() As Short
        Get
            Return m_Code
        End Get
    End Property

    Public ReadOnly Property PictureWidth() As Integer
        Get
            Return m_PictureWidth
        End Get
    End Property

    Public ReadOnly Property PictureHeight() As Integer
        Get
            Return m_PictureHeight
        End Get
    End Property

    ''' <summary>
    ''' The full path of the firmware folder; "" when the type has none.
    ''' </summary>
    Public Function GetFirmwareUpdateDirectory() As String
        If m_FirmwareUpdateDirectory = "" Then Return ""
        Dim GB As GGBasic = (New GBGlobal).GB
        Return GB.ConcatDirectoryFile(GB.GSharedPath, m_FirmwareUpdateDirectory)
    End Function

    Public ReadOnly Property AssemblyName() As String
        Get
            Return m_AssemblyName
        End Get
    End Property

    Public ReadOnly Property ClassName() As String
        Get
            Return m_ClassName
        End Get
    End Property

End Class
