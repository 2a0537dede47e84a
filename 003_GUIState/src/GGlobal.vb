'-------------------------------------------------------------------------------
'*******************************************************************************
'
'   GGlobal.vb
'
' Description :
'   Globals of the program and its start
'
' Functions :
'   - Main  : Initialize the program, connect the user, show the main window
'
'-------------------------------------------------------------------------------
'*******************************************************************************
Friend Module GGlobal

    '*** Configuration (GUIState.ini) and messages
    Friend Config As GBasic.GConfig
    Friend MMessage As GBasic.GMMessage

    '*** State of the program (company, cashier, cash desk)
    Friend UI As GGUIState

    '*** Set by frmConnect when the user is connected
    Friend mContinue As Boolean

    <STAThread()> _
    Public Sub Main()
        UI = New GGUIState
        If Not UI.Init() Then Exit Sub

        Call (New frmConnect).ShowDialog()
        If mContinue Then Application.Run(MDIaccueil.DefInstance)
    End Sub

End Module
