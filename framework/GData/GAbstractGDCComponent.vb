''' <summary>
''' A contract component: the plug-in that keeps one kind of contract in its own database. The
''' host creates it, calls Init, and reaches its contracts and their windows through it.
''' </summary>
Public MustInherit Class GAbstractGDCComponent

    ' DSN of the component's database
    Public Property DSN As String = ""
    Public Property BaseType As GBasic.GDeclaration.EDBJob

    Public MustOverride Function Init() As Boolean
    Public MustOverride Function ConnectDB() As Boolean
    Public MustOverride Sub DisconnectDB()
    Public MustOverride Function BeginTransaction() As Boolean
    Public MustOverride Function EndTransaction(ByVal result As Boolean) As Boolean
    Public MustOverride Function ExecuteQueryWithResult(ByVal Query As String, ByRef result As GMDBResultSet, ByRef nbr As Integer) As Boolean
    Public MustOverride Function ExecuteQuery(ByVal Query As String) As Boolean
    Public MustOverride Function MakeItemList(ByVal IsSortedByCodeAndCompanyCode As Boolean, ByVal bDisplayCompanyCode As Boolean, ByVal query As String, ByVal CodeField As String, ByVal CompanyCodeField As String, ByVal LabelField As String) As GItemList

    Public MustOverride Function FindAllContracts(ByVal Company As GCompany, ByRef List As GCollectionGAbstractGContract) As Boolean
    Public MustOverride Function FindContract(ByRef CompanyCode As GBString, ByRef Code As GBString, ByRef Contract As GAbstractGContract) As Boolean
    Public MustOverride Function CreateContract() As GAbstractGContract
    Public MustOverride Sub PrintReport(ByRef Company As GCompany, ByRef ContractCodes As GCollectionGCodeAndCompany, ByRef ContractFilter As String, ByRef ReportSort As String)

    Public MustOverride Function GetContractType() As GDeclaration.EContractCUType
    Public MustOverride Function GetContractTypeName() As String
    Public MustOverride Function GetIcon() As System.Drawing.Icon

    ' Rights of a cashier, or of the installation when no cashier is logged in
    Public MustOverride Function IsAllowed(ByVal Cashier As GCashier) As Boolean
    Public MustOverride Function IsAllowed() As Boolean
    Public MustOverride Function IsUpdateAllowed(ByVal Cashier As GCashier) As Boolean

End Class

''' <summary>
''' A contract of a component, and its window in the host's main window.
''' </summary>
Public MustInherit Class GAbstractGContract

    Protected mvarCompanyCode As New GBString
    Protected mvarCode As New GBString
    Protected mvarLabel As New GBString

    Public Property CompanyCode() As GBString
        Get
            Return mvarCompanyCode
        End Get
        Set(ByVal Value As GBString)
            mvarCompanyCode = Value
        End Set
    End Property

    Public Property Code() As GBString
        Get
            Return mvarCode
        End Get
        Set(ByVal Value As GBString)
            mvarCode = Value
        End Set
    End Property

    Public Property Label() As GBString
        Get
            Return mvarLabel
        End Get
        Set(ByVal Value As GBString)
            mvarLabel = Value
        End Set
    End Property

    ' A new contract is made now
    Public Property InsertDate As New GBDate(Now)
    Public Property UpdateDate As New GBDate(Now)

    Public MustOverride Function AddNew(ByRef GCommit As Boolean) As Boolean
    Public MustOverride Function Update(ByRef GCommit As Boolean) As Boolean
    Public MustOverride Function Delete(ByRef GCommit As Boolean) As Boolean
    Public MustOverride Function GetSalePriceGroupeList(ByRef PGList As GCollectionGCodeAndCompany) As Boolean

    ' Opens the contract's window as a child of frmMain; frmList is shown again when it closes
    Public MustOverride Function Show(ByRef frmMain As System.Windows.Forms.Form, ByVal frmList As System.Windows.Forms.Form, ByRef Cashier As GCashier, ByRef CreateFrom As Boolean, ByVal Company As GCompany) As System.Windows.Forms.Form
    ' The window of this contract among the host's open windows; Nothing when it is not open
    Public MustOverride Function IsOpen(ByVal MDIs As Collection) As System.Windows.Forms.Form

End Class

Public Class GCollectionGAbstractGContract
    Inherits GGenericCollection(Of GAbstractGContract)
End Class
