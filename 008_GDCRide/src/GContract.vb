' Ride contract entity that checks its own fields and then hands persistence to the shared
' MRideContract module, passing itself and the commit flag. AddNew and Update both run Mandatory
' first, which reports each empty company code, code or label through GDCRI's error object and
' blocks the write. ValorisationPriceGroup fills a private link cache through
' GetInvoicePriceGroupList on first use, then maps a sale price group to the group held in the
' matching link. Show and IsOpen tie the contract to its mdiContract window, and IsOpen finds an
' already open one for the same company and code pair.
Option Strict Off
Option Explicit On
Public Class GContract
    Inherits GData.GAbstractGContract

    ''' <summary>
    ''' Filled by GetInvoicePriceGroupList. ValorisationPriceGroup loads it only while it is empty,
    ''' and nothing in this class clears it.
    ''' </summary>
    Private mvarIPriceGroups As New GCollectionGContractPriceGroupLink


    Private mvarPriceGroup_CompanyCode As New GBasic.GBString
    Public Property PriceGroup_CompanyCode() As GBasic.GBString
        Get
            PriceGroup_CompanyCode = mvarPriceGroup_CompanyCode
        End Get
        Set(ByVal valueset As GBasic.GBString)
            mvarPriceGroup_CompanyCode = valueset
        End Set
    End Property

    Private mvarPrivilegedPriceGroup As New GBasic.GBString
    Public Property PrivilegedPriceGroup() As GBasic.GBString
        Get
            PrivilegedPriceGroup = mvarPrivilegedPriceGroup
        End Get
        Set(ByVal valueset As GBasic.GBString)
            mvarPrivilegedPriceGroup = valueset
        End Set
    End Property

    Private mvarInvoiceMode As GSDControl.IRide.RideForInvoicingModeEnum
    Public Property InvoiceMode() As GSDControl.IRide.RideForInvoicingModeEnum
        Get
            InvoiceMode = mvarInvoiceMode
        End Get
        Set(ByVal valueset As GSDControl.IRide.RideForInvoicingModeEnum)
            mvarInvoiceMode = valueset
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh mdiContract on each call and lets ShowMe bind it to this contract and to the
    ''' caller's forms, cashier and company. The new form is returned.
    ''' </summary>
    Overrides Function Show(ByRef frmMain As System.Windows.Forms.Form, frmList As System.Windows.Forms.Form, ByRef Cashier As GData.GCashier, ByRef CreateFrom As Boolean, Company As GData.GCompany) As System.Windows.Forms.Form
        Dim ret As System.Windows.Forms.Form

        Dim tmp As New mdiContract

        tmp.ShowMe(Me, frmMain, frmList, Cashier, CreateFrom, Company)
        ret = tmp

        Show = ret

    End Function

    'AddNew
    Overrides Function AddNew(ByRef GCommit As Boolean) As Boolean

        AddNew = True

        ' Verify datas.
        AddNew = ValidateAddNew()

        ' The store call runs only when Mandatory found no empty required field. Otherwise False
        ' is returned, and each error has already been reported.
        If AddNew Then
            AddNew = GGlobal.MRideContract.AddNewContract(Me, GCommit)
        End If

    End Function

    'LinkPG
    Function AddLinkPG(ByRef PriceGroupCompany As GBasic.GBString, ByRef PriceGroupCode As GBasic.GBString, ByRef GCommit As Boolean) As Boolean

        AddLinkPG = True
        'Verify datas
        AddLinkPG = ValidateLinkPG(PriceGroupCompany)

        If AddLinkPG Then
            ' ValidateLinkPG always returns True, so the request always reaches
            ' MRideContract.AddLinkPG.
            AddLinkPG = GGlobal.MRideContract.AddLinkPG(Me, PriceGroupCompany, PriceGroupCode, GCommit)
        End If

    End Function

    'Delete
    Public Overrides Function Delete(ByRef GCommit As Boolean) As Boolean

        Delete = True

        ' Verify datas.
        Delete = ValidateDelete()

        If Delete Then
            ' ValidateDelete always returns True, so the outcome rests solely on
            ' MRideContract.DeleteContract.
            Delete = GGlobal.MRideContract.DeleteContract(Me, GCommit)
        End If

    End Function

    'GetSalePriceGroupeList
    Overrides Function GetSalePriceGroupeList(ByRef PGList As GBasic.GCollectionGCodeAndCompany) As Boolean
        GetSalePriceGroupeList = GGlobal.MRideContract.GetSalePriceGroupeList(Me, PGList)
    End Function

    'DeleteAllPG
    Function DeleteAllPG(ByRef GCommit As Boolean) As Boolean

        DeleteAllPG = True

        ' The flag was set True just above, so MRideContract.DeleteAllPG always runs.
        If DeleteAllPG Then
            DeleteAllPG = GGlobal.MRideContract.DeleteAllPG(Me, GCommit)
        End If

    End Function

    'Update
    Overrides Function Update(ByRef GCommit As Boolean) As Boolean
        Update = True

        ' Verify datas.
        Update = ValidateUpdate()

        ' When ValidateUpdate passed, it already stamped UpdateDate with Now, so the stored record
        ' carries the time of this call.
        If Update Then
            Update = GGlobal.MRideContract.UpdateContract(Me, GCommit)
        End If

    End Function

    'GetInvoicePriceGroupList
    Friend Function GetInvoicePriceGroupList() As Boolean

        GetInvoicePriceGroupList = GGlobal.MRideContract.GetInvoicePriceGroupeList(Me, mvarIPriceGroups)

    End Function

    'ValorisationPriceGroup
    Public Function ValorisationPriceGroup(ByVal SalePG_CompanyCode As GBasic.GBString, ByVal SalePG_Code As GBasic.GBString) As GBasic.GCodeAndCompany
        Dim retVal As New GBasic.GCodeAndCompany
        Dim tmpContractPriceGroupLink As New GContractPriceGroupLink

        ' An empty cache triggers a fetch. A fetch that returns no links leaves it empty, so the
        ' fetch is repeated on every later call.
        If mvarIPriceGroups.Count = 0 Then GetInvoicePriceGroupList()

        Try
            ' The key is the trimmed company code, a dash, then the trimmed code, so " C1 " and
            ' "PG2 " give "C1-PG2". A lookup that throws is treated like a miss and returns
            ' Nothing.
            tmpContractPriceGroupLink = mvarIPriceGroups.FindItem(Trim(SalePG_CompanyCode.Value) & "-" & Trim(SalePG_Code.Value))
        Catch ex As Exception
            ValorisationPriceGroup = Nothing
            Exit Function
        End Try

        If Not IsNothing(tmpContractPriceGroupLink) Then
            ' The result is a new object holding copies of the link's RPriceGroup company and code
            ' values, not the link itself.
            retVal.CompanyCode = tmpContractPriceGroupLink.RPriceGroup_CompanyCode.Value
            retVal.Code = tmpContractPriceGroupLink.RPriceGroup_Code.Value
        Else
            ValorisationPriceGroup = Nothing
            Exit Function
        End If
        ValorisationPriceGroup = retVal
    End Function

    'ValPriceGroup
    Public Function ValPriceGroup() As GBasic.GCollectionGCodeAndCompany
        Dim PGList As New GBasic.GCollectionGCodeAndCompany()

        ' Returns the filled list only when GetValPriceGroup reports success. A failure yields
        ' Nothing, not an empty list.
        If GGlobal.MRideContract.GetValPriceGroup(Me, PGList) Then
            ValPriceGroup = PGList
        Else
            ValPriceGroup = Nothing
        End If

    End Function

    ''' <summary>
    ''' Members are passed as error numbers to Error_Renamed.Init, so their implicit values 0 to 4
    ''' follow declaration order. Reordering them changes the numbers reported.
    ''' </summary>
    Private Enum Error_Renamed
        EMandatoryCompanyCode
        EMandatoryCode
        EValidateLinkPG
        EMandatoryCustomerCode
        EMandatoryLabel
    End Enum

    ''' <summary>
    ''' All three checks run even after one fails, so each empty field makes its own Init call with
    ''' its own error number before False is returned. EMandatoryCustomerCode and EValidateLinkPG
    ''' are not raised here.
    ''' </summary>
    Private Function Mandatory() As Boolean

        Mandatory = True
        ' Company code.
        If mvarCompanyCode.Value = "" Then
            GGlobal.GDCRI.Error_Renamed.Init(GGlobal.MMessage, 2, Error_Renamed.EMandatoryCompanyCode, GBasic.GDeclaration.EErrorLevel.ELError, "GContract", "Mandatory")
            Mandatory = False
        End If
        ' Contract code.
        If mvarCode.Value = "" Then
            GGlobal.GDCRI.Error_Renamed.Init(GGlobal.MMessage, 2, Error_Renamed.EMandatoryCode, GBasic.GDeclaration.EErrorLevel.ELError, "GContract", "Mandatory")
            Mandatory = False
        End If
        ' Label.
        If mvarLabel.Value = "" Then
            GGlobal.GDCRI.Error_Renamed.Init(GGlobal.MMessage, 2, Error_Renamed.EMandatoryLabel, GBasic.GDeclaration.EErrorLevel.ELError, "GContract", "Mandatory")
            Mandatory = False
        End If

    End Function

    Private Function ValidateDelete() As Boolean

        ValidateDelete = True

    End Function

    Private Function ValidateUpdate() As Boolean

        ValidateUpdate = True


        ' Mandatory.
        ValidateUpdate = Mandatory()
        If ValidateUpdate Then
            ' The stamp is set only after the required fields pass, so a rejected update leaves
            ' UpdateDate unchanged.
            UpdateDate.Value = Now
        End If

    End Function

    Private Function ValidateAddNew() As Boolean

        ValidateAddNew = True

        ValidateAddNew = Mandatory()
    End Function


    Private Function ValidateLinkPG(ByRef PriceGroupCompany As GBasic.GBString) As Boolean

        ValidateLinkPG = True

    End Function

    'IsOpen
    Overrides Function IsOpen(ByVal MDIs As Collection) As System.Windows.Forms.Form
        For Each tmpMDI As System.Windows.Forms.Form In MDIs
            If TypeOf tmpMDI Is mdiContract Then
                ' The first open mdiContract whose contract code and company code both match is
                ' returned. If none matches, Nothing is returned.
                If (CType(tmpMDI, mdiContract).ContractCode = Code.Value) And (CType(tmpMDI, mdiContract).ContractCompanyCode = CompanyCode.Value) Then
                    IsOpen = tmpMDI
                    Exit Function
                End If
            End If
        Next tmpMDI
        IsOpen = Nothing

    End Function
End Class
