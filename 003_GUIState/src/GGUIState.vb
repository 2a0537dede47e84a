' Defines the message domains and duration labels, and a state object that holds the company,
' cashier and cash desk data and starts the dependent libraries. Init starts GData, then GUI, then
' GSTATE. It then loads GUIState.ini into the shared GGlobal.Config, reads the message database
' name and the ReturnList flag, opens GGlobal.MMessage on that database, and reads an optional
' picture name. The constructor creates GGlobal.Config and GGlobal.MMessage, so it must run before
' Init. Finalization sets both back to Nothing.
Option Strict Off
Option Explicit On 
Module GDeclaration
    ''' <summary>
    ''' Numbering starts at 1, so EUIDDAccueil = 1, EUIDDConnect = 2 and EUIDDRepOrganismes = 3.
    ''' These values are passed as the domain argument of FindMessage.
    ''' </summary>
    Public Enum EUIDataDomain
        EUIDDAccueil = 1
        EUIDDConnect
        EUIDDRepOrganismes
    End Enum
    ''' <summary>
    ''' Numbering starts at 0, so EDLJanuary = 0 through EDLDecember = 11 match zero-based month
    ''' indexes. EDLYear = 12, EDLsMonday = 27 and EDLsDecember = 45.
    ''' </summary>
    Public Enum EDurationLabel
        EDLJanuary
        EDLFebruary
        EDLMarch
        EDLApril
        EDLMay
        EDLJune
        EDLJuly
        EDLAugust
        EDLSeptember
        EDLOctober
        EDLNovember
        EDLDecember
        EDLYear
        EDLQuarter
        EDLMonth
        EDLWeek
        EDLDay
        EDLHour
        EDLMinute
        EDLSecond
        EDLMonday
        EDLTuesday
        EDLWednesday
        EDLThursday
        EDLFriday
        EDLSaturday
        EDLSunday
        EDLsMonday
        EDLsTuesday
        EDLsWednesday
        EDLsThursday
        EDLsFriday
        EDLsSaturday
        EDLsSunday
        EDLsJanuary
        EDLsFebruary
        EDLsMarch
        EDLsApril
        EDLsMay
        EDLsJune
        EDLsJuly
        EDLsAugust
        EDLsSeptember
        EDLsOctober
        EDLsNovember
        EDLsDecember
    End Enum
End Module
'-------------------------------------------------------------------------------
'*******************************************************************************
'
'   GGUIState.vb
'
' Description :
'   Define globals fields and functions
'
' Functions :
'   - New   : Initialize the global object
'   - Init  : Initialize module
'
' Version   : V4.1
'
'-------------------------------------------------------------------------------
'*******************************************************************************

Friend Class GGUIState
    '*** Object of Gemski Data
    Public Company As GData.GCompany
    Public Cashier As GData.GCashier
    Public CashDesk As GData.GCashDesk

    '*** Edition of template
    Public MDataBaseName As String
    ''' <summary>
    ''' Holds an empty string when Parameters/Picture cannot be read.
    ''' </summary>
    Public PictureName As String
    ''' <summary>
    ''' Set in Init; True only when Parameters/ReturnList reads as exactly 1.
    ''' </summary>
    Public ReturnList As Boolean
    '*** Gemski Company name
    Public GemskiCompany As String
    ''' <summary>
    ''' Copied into GemskiCompany at the end of Init, whatever the result of the earlier steps.
    ''' </summary>
    Const CGEMSKICOMPANY = "ADMIN"

    '*** Init Module Variables
    '*---------------------------------------------------------------------------
    '*  Function   :
    '*      Init - Initialize Object variables
    '*
    '*  Parameters :
    '*      None
    '*
    '*  Returns    :
    '*      True        : Successful
    '*      False       : Error
    '*---------------------------------------------------------------------------
    Public Function Init() As Boolean
        Dim Result As Boolean

        Result = True

        '*** Initialize GData
        Result = GDataGDGlobal_definst.GD.Init()
        If Not Result Then MsgBox("Erreur initialisation GDATA")

        '*** Initialize GUI
        If Result Then Result = GUIGUIGlobal_definst.GU.Init()
        If Not Result Then MsgBox("Erreur initialisation GUI")

        '*** Initialize GSTATE
        If Result Then Result = GSTATEGSGLobal_definst.GSTA.Init()
        If Not Result Then MsgBox("Erreur initialisation GSTATE")

        '*** Initialize GUIState.ini
        If Result Then GGlobal.Config.Init(GBasicGBGlobal_definst.GB.GPath & "\ini\" & "GUIState.ini")
        If Not Result Then MsgBox("Erreur initialisation Guistate.ini")

        '*** Read Value in .ini
        If Result Then
            Result = GGlobal.Config.ReadString("Database", "Message", "", MDataBaseName, False)
            ' Prefixes the bare name with G7Path and a backslash; for example, "msg.mdb" becomes
            ' G7Path & "\msg.mdb".
            MDataBaseName = GBasicGBGlobal_definst.GB.G7Path & "\" & MDataBaseName
            If Result Then Result = GGlobal.MMessage.Init(MDataBaseName)
            Dim LReturnList As Short
            If Result Then Result = GGlobal.Config.ReadInteger("Parameters", "ReturnList", 1, LReturnList)
            ' The second "=" is a comparison. A value of 1 gives True; 0, 2 or any other value
            ' gives False. The call passes 1 as the default.
            If Result Then ReturnList = LReturnList = 1
        End If
        If Not Result Then MsgBox("Erreur lecture guistate.ini")

        If Result Then
            Result = GGlobal.Config.ReadString("Parameters", "Picture", "", PictureName, False)
            ' A missing picture is not an error: the name is cleared and Result is restored to
            ' True, so Init's outcome does not depend on it.
            If Not Result Then
                PictureName = ""
                Result = True
            End If
        End If

        GemskiCompany = CGEMSKICOMPANY

        Init = Result
    End Function


    '*** Object Construction / Initialization
    '*----------------------------------------------------------------------------
    '*  Sub        :
    '*      Class_Initialize - Initialize GGUIState object
    '*
    '*  Parameters :
    '*      None
    '*
    '*  Returns    :
    '*      Nothing
    '*----------------------------------------------------------------------------
    Private Sub Class_Initialize_Renamed()
        ' These are shared globals, so building a second GGUIState replaces the objects the first
        ' one set up.
        GGlobal.Config = New GBasic.GConfig
        GGlobal.MMessage = New GBasic.GMMessage
    End Sub
    Public Sub New()
        MyBase.New()
        ' Created here so the data objects exist before Init runs.
        Company = New GData.GCompany
        Cashier = New GData.GCashier
        CashDesk = New GData.GCashDesk
        Class_Initialize_Renamed()
    End Sub


    '*** Clean Object
    '*----------------------------------------------------------------------------
    '*  Sub        :
    '*      Class_Terminate - Clean GGUIState Object
    '*
    '*  Parameters :
    '*      None
    '*
    '*  Returns    :
    '*      Nothing
    '*----------------------------------------------------------------------------
    Private Sub Class_Terminate_Renamed()
        ' Clears the shared objects when this instance is collected, so later users of
        ' GGlobal.Config or GGlobal.MMessage find Nothing.
        GGlobal.Config = Nothing
        GGlobal.MMessage = Nothing
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
'----Fin General--------------------------------------------------------------------------------------------------
