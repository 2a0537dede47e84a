''' <summary>
''' A configured printer. The site's printers are listed in GSharedPath\Printers.INI:
''' [Printers] Count=N, then [Printer1]..[PrinterN] with Workstation (the key of the workstation
''' it is attached to), LocalPrinterCode, Name, Param, Type, dx, dy, cut (1 cut after each ticket,
''' 0 after the last of a batch, -1 never), the supports it takes, CardSupports and PaperSupports
''' (lists "company/code,company/code"); Type names a [PrinterTypeN] section (see GPrinterType).
''' </summary>
Public Class GPrinter

    Private m_Workstation As String = ""
    Private m_LocalPrinterCode As Short
    Private m_PrinterName As String = ""
    Private m_Param As String = ""
    Private m_PrinterType As GPrinterType
    Private m_dx, m_dy As Short
    Private m_cut As Short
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
            Config.ReadInteger(Section, "cut", 0, p.m_cut)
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

    Public ReadOnly Property PrinterTypeCode() As GDeclaration.EPrinterType
        Get
            Return m_PrinterType.Code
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

    Public ReadOnly Property cut() As Short
        Get
            Return m_cut
        End Get
    End Property

End Class

''' <summary>
''' A kind of printer ([PrinterTypeN] of Printers.INI, N its code): the driver that runs it,
''' Assembly (file name without .dll) and Class (full class name), its Label, the size in dots of
''' its photos (PictureWidth, PictureHeight), the folder of its firmware files below GSharedPath
''' (FirmwareUpdateDirectory) and, for a USB printer, its hexadecimal VendorId and ProductId.
''' </summary>
Public Class GPrinterType

    Private m_Code As Short
    Private m_AssemblyName As String = ""
    Private m_ClassName As String = ""
    Private m_Label As String = ""
    Private m_PictureWidth, m_PictureHeight As Integer
    Private m_VendorId, m_ProductId As Integer
    Private m_FirmwareUpdateDirectory As String = ""

    Friend Sub New(ByVal Config As GConfig, ByVal Code As Short)
        Dim s As String = ""
        m_Code = Code
        Config.ReadString("PrinterType" & Code, "Assembly", "", m_AssemblyName, False)
        Config.ReadString("PrinterType" & Code, "Class", "", m_ClassName, False)
        Config.ReadString("PrinterType" & Code, "Label", "", m_Label, False)
        Config.ReadLong("PrinterType" & Code, "PictureWidth", 0, m_PictureWidth)
        Config.ReadLong("PrinterType" & Code, "PictureHeight", 0, m_PictureHeight)
        Config.ReadString("PrinterType" & Code, "FirmwareUpdateDirectory", "", m_FirmwareUpdateDirectory, False)
        Config.ReadString("PrinterType" & Code, "VendorId", "0", s, False) : m_VendorId = Convert.ToInt32(s, 16)
        Config.ReadString("PrinterType" & Code, "ProductId", "0", s, False) : m_ProductId = Convert.ToInt32(s, 16)
    End Sub

    Public ReadOnly Property Code() As GDeclaration.EPrinterType
        Get
            Return CType(m_Code, GDeclaration.EPrinterType)
        End Get
    End Property

    Public ReadOnly Property Label() As String
        Get
            Return m_Label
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

    Public ReadOnly Property VendorId() As Integer
        Get
            Return m_VendorId
        End Get
    End Property

    Public ReadOnly Property ProductId() As Integer
        Get
            Return m_ProductId
        End Get
    End Property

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

    ''' <summary>
    ''' The full path of the firmware folder; "" when the type has none or the folder is missing.
    ''' </summary>
    Public Function GetFirmwareUpdateDirectory() As String
        If m_FirmwareUpdateDirectory = "" Then Return ""
        Dim GB As GGBasic = (New GBGlobal).GB
        Dim Folder As String = GB.ConcatDirectoryFile(GB.GSharedPath, m_FirmwareUpdateDirectory)
        Return If(Directory.Exists(Folder), Folder, "")
    End Function

End Class
