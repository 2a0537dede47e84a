' Builds the main MDI window. On load it fetches its title and menu captions from the message
' database through GGlobal.MMessage, under the EUIDDAccueil domain. Each menu item shows a child
' form through that form's DefInstance. Each Popup handler forwards to its Click handler, so
' opening a submenu acts like clicking it. Quitting from the menu or closing the window ends the
' whole process.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class MDIaccueil
    Inherits System.Windows.Forms.Form
    '-------------------------------------------------------------------------------
    '*******************************************************************************
    '
    '   MDIAccueil.Frm
    '
    ' Description :
    '   Principal Form
    '
    ' Functions :
    '---
    ' Called by : none
    '
    '---
    '
    ' Version   : V4.1
    '
    '-------------------------------------------------------------------------------
    '*******************************************************************************

    Dim Title As String
    ''' <summary>
    ''' Values run from ETitle = 0 to EmnuQuitter = 7 and serve as message numbers within the
    ''' Accueil domain. Reordering them changes which text each control receives.
    ''' </summary>
    Private Enum ELabel '*** Labels used in this form
        ETitle
        EmnuRep
        EmnuAssOrg
        EmnuAssCaiss
        EmnuTarif
        EmnuTarOrg
        EmnuTarTitre
        EmnuQuitter
    End Enum
    Private Sub MDIaccueil_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' LoadMessage must run first because it is what fills Title.
        LoadMessage()
        Me.Text = Title
    End Sub

    Private Sub LoadMessage()

        ' Depends on GGlobal.MMessage having been opened on the message database by
        ' GGUIState.Init.
        Title = GGlobal.MMessage.FindMessage(EUIDataDomain.EUIDDAccueil, ELabel.ETitle)
        MNU_Repartition.Text = GGlobal.MMessage.FindMessage(EUIDataDomain.EUIDDAccueil, ELabel.EmnuRep)
        MNU_AssOrg.Text = GGlobal.MMessage.FindMessage(EUIDataDomain.EUIDDAccueil, ELabel.EmnuAssOrg)
        MNU_Tarif.Text = GGlobal.MMessage.FindMessage(EUIDataDomain.EUIDDAccueil, ELabel.EmnuTarif)
        MNU_TarOrg.Text = GGlobal.MMessage.FindMessage(EUIDataDomain.EUIDDAccueil, ELabel.EmnuTarOrg)
        MNU_Quitter.Text = GGlobal.MMessage.FindMessage(EUIDataDomain.EUIDDAccueil, ELabel.EmnuQuitter)

    End Sub
    Public Sub MNU_AssOrg_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MNU_AssOrg.Popup
        ' Opening the submenu has the same effect as clicking it.
        MNU_AssOrg_Click(eventSender, eventArgs)
    End Sub

    Public Sub MNU_AssOrg_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MNU_AssOrg.Click
        ' DefInstance returns the existing form unless it is missing or disposed, so repeated
        ' clicks show the same window.
        FrmRepOrganismes.DefInstance.Show()
    End Sub

    Public Sub MNU_JournalCA_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MNU_JournalCA.Popup
        MNU_JournalCA_Click(eventSender, eventArgs)
    End Sub

    Public Sub MNU_JournalCA_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MNU_JournalCA.Click
        FrmJournal.DefInstance.Show()
    End Sub

    Public Sub MNU_JournalJA_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MNU_JournalJA.Popup
        MNU_JournalJA_Click(eventSender, eventArgs)
    End Sub

    Public Sub MNU_JournalJA_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MNU_JournalJA.Click
        FrmJournalJournees.DefInstance.Show()
    End Sub

    Public Sub MNU_Quitter_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MNU_Quitter.Popup
        MNU_Quitter_Click(eventSender, eventArgs)
    End Sub

    ''' <summary>
    ''' End stops the process at once; the Closing and Closed events of open forms are not raised.
    ''' </summary>
    Public Sub MNU_Quitter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MNU_Quitter.Click
        End
    End Sub

    Public Sub MNU_Tar_Jour_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MNU_Tar_Jour.Popup
        MNU_Tar_Jour_Click(eventSender, eventArgs)
    End Sub

    Public Sub MNU_Tar_Jour_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MNU_Tar_Jour.Click
        FrmTarJours.DefInstance.Show()
    End Sub

    Public Sub MNU_TarOrg_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MNU_TarOrg.Popup
        MNU_TarOrg_Click(eventSender, eventArgs)
    End Sub

    Public Sub MNU_TarOrg_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MNU_TarOrg.Click
        FrmTarifsOrg.DefInstance.Show()
    End Sub
    ''' <summary>
    ''' Closing the main window ends the process as well, taking every child form with it.
    ''' </summary>
    Private Sub MDIaccueil_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        End
    End Sub
#Region "Upgrade Support "
    Private Shared m_vb6FormDefInstance As MDIaccueil
    Private Shared m_InitializingDefInstance As Boolean
    ''' <summary>
    ''' Lazily creates the single shared form. A new one is built on first use or after the previous
    ''' one was disposed.
    ''' </summary>
    Public Shared Property DefInstance() As MDIaccueil
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                ' The flag is True only while the constructor runs inside this getter.
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New MDIaccueil()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As MDIaccueil)
            ' Setting Nothing makes the next Get build a fresh form.
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region 
End Class
