Imports GKDLibCS

''' <summary>
''' Explicit values 0 to 5 keep each member's number fixed, even if members are reordered.
''' </summary>
Friend Enum CoderSourceEnum As Integer
    Front = 0
    Rear = 1
    Stack1 = 2
    Stack2 = 3
    Stack3 = 4
    Up = 5
End Enum

''' <summary>
''' One shared instance per library, created when the module is first used and kept for the life
''' of the program.
''' </summary>
Module UpgradeSupport
    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal()
    Friend GDataGDGlobal_definst As New GData.GDGlobal()
    Friend GSafeGSGlobal_definst As New GSafe.GSGlobal()
    Friend GUIGUIGlobal_definst As New GUI.GUIGlobal()
    Friend GDeviceGDevGlobal_definst As New GDevice.GDevGlobal()
    Friend GSDKeyDGSDKDGlobal_definst As New GSDKeyD.GSDKDGlobal()
    Friend GSDControlGSDGlobal_definst As New GSDControl.GSDGlobal()
End Module

''' <summary>
''' Globals of the driver, shared by the driver class and its forms: the coder's link and the
''' state read from the coder at Init.
''' </summary>
Module GGlobal
    ' Lien avec le coder, créé par Init
    Friend _bll As BLLKDLib
    Friend _IsPrinterTX As Boolean
    ' Nombre de bacs du coder
    Friend NBTrays As Integer
    ' Une erreur demande de réchauffer avant le prochain travail
    Friend bInitAfterError As Boolean
    ' Catalogue des messages du pilote
    Friend MMessage As GBasic.GMMessage

    Private m_Co370 As CO370
    Private m_Co370Bll As BLLKDLib

    ''' <summary>
    ''' The command set of the coder, over the link _bll.
    ''' </summary>
    Friend Function GetCo370() As CO370
        If m_Co370 Is Nothing OrElse m_Co370Bll IsNot _bll Then
            m_Co370 = New CO370(_bll)
            m_Co370Bll = _bll
        End If
        Return m_Co370
    End Function

    Friend ReadOnly Property IsPrinterTX() As Boolean
        Get
            Return _IsPrinterTX
        End Get
    End Property

    ''' <summary>
    ''' Traces in the trace of the print task that runs the driver.
    ''' </summary>
    Friend Sub Trace(ByVal level As GBasicCS.TraceLevel, ByVal format As String, ByVal ParamArray args() As Object)
        GDevice.GGDevice.TracePrintEngine.Print(level, format, args)
    End Sub

    Friend Function GetTickCount() As Integer
        Return Environment.TickCount
    End Function
End Module
