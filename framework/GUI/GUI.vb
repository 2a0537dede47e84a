Public Module GDeclaration

    ''' <summary>
    ''' Numbers of the global texts in G7Path\Message\GUI.mdb (domain 0).
    ''' </summary>
    Public Enum EGGUIDglobalMessages
        EcmdClose = 0
        eglobalMessageDlgClose = EcmdClose
        eglobalMessageClear = 1
        eglobalMessageDlgPrint = 2
        B_OK = 3
        B_CANCEL = 4
        B_HELP
        L_CODE
        L_LABEL
        L_COMPANYCODE
        L_GROUPID
        TT_ADD_CODE
        TT_REMOVE_CODE
        EM_GRID_NEW_ROW
        EM_GRID_COPY_ROW
        EM_RIDE_READONLY
        EGGUIDGMNow
        EGGUIDGMCode
        EGGUIDGMLabel
        EGGUIDGMLetter
        EGGOK = B_OK
        EGGCancel = B_CANCEL
        EGGClear = eglobalMessageClear
    End Enum

    ''' <summary>
    ''' Questions of GMessageBox.Display, texts of domain 1 of GUI.mdb.
    ''' </summary>
    Public Enum ETypeMessageBox
        EM_ASERASE = 0
        EM_ASQUIT
    End Enum

End Module

''' <summary>
''' Holder of the user-interface object; every holder hands out the same process-wide GGUI.
''' </summary>
Public Class GUIGlobal

    Private Shared ReadOnly m_GU As New GGUI

    Public ReadOnly Property GU() As GGUI
        Get
            Return m_GU
        End Get
    End Property

End Class

Public Class GGUI

    Private ReadOnly m_Translator As New GTranslator
    Private ReadOnly m_ExclusiveCheckList As New GExclusiveCheckList

    ''' <summary>
    ''' Loads the global texts; later calls change nothing.
    ''' </summary>
    Public Function Init() As Boolean
        Return m_Translator.Init()
    End Function

    Public ReadOnly Property Translator() As GTranslator
        Get
            Return m_Translator
        End Get
    End Property

    Public ReadOnly Property ExclusiveCheckList() As GExclusiveCheckList
        Get
            Return m_ExclusiveCheckList
        End Get
    End Property

    ''' <summary>
    ''' Shows the label of a field in red while the field is not valid; answers bValid.
    ''' </summary>
    Public Function IsFieldValid(ByVal bValid As Boolean, ByVal Label As System.Windows.Forms.Label) As Boolean
        Label.ForeColor = If(bValid, System.Drawing.SystemColors.ControlText, System.Drawing.Color.Red)
        Return bValid
    End Function

    ''' <summary>
    ''' The icon embedded in Asm whose resource name is Name or ends with "." and Name.
    ''' </summary>
    Public Shared Function LoadIconFromAssembly(ByVal Name As String, ByVal Asm As System.Reflection.Assembly) As System.Drawing.Icon
        For Each Resource As String In Asm.GetManifestResourceNames()
            If Resource = Name OrElse Resource.EndsWith("." & Name) Then
                Using s As System.IO.Stream = Asm.GetManifestResourceStream(Resource)
                    Return New System.Drawing.Icon(s)
                End Using
            End If
        Next
        Return Nothing
    End Function

End Class

''' <summary>
''' The global texts of the user interface, read from G7Path\Message\GUI.mdb at first use.
''' </summary>
Public Class GTranslator

    Private m_Messages As GBasic.GMMessage

    Friend Function Init() As Boolean
        If m_Messages IsNot Nothing Then Return True
        Dim GB As GBasic.GGBasic = (New GBasic.GBGlobal).GB
        Dim Messages As New GBasic.GMMessage
        If Not Messages.Init(GB.ConcatDirectoryFile(GB.G7Path, "Message\GUI.mdb")) Then Return False
        m_Messages = Messages
        Return True
    End Function

    Public Function GetGlobalMessage(ByVal Id As GDeclaration.EGGUIDglobalMessages) As String
        Return GetMessage(0, Id)
    End Function

    Friend Function GetMessage(ByVal Domain As Integer, ByVal Number As Integer) As String
        If Not Init() Then Return ""
        Return m_Messages.FindMessage(Domain, Number)
    End Function

    ''' <summary>
    ''' The text without its accelerator marks (a single &amp;; &amp;&amp; stands for &amp;).
    ''' </summary>
    Public Function GetCleanMessage(ByVal Text As String) As String
        Return Text.Replace("&&", vbNullChar).Replace("&", "").Replace(vbNullChar, "&")
    End Function

End Class

Public Class GMessageBox

    ''' <summary>
    ''' Asks the standard question of that kind, with Yes and No.
    ''' </summary>
    Public Shared Function Display(ByRef Kind As GDeclaration.ETypeMessageBox) As MsgBoxResult
        Return MsgBox((New GUIGlobal).GU.Translator.GetMessage(1, Kind), MsgBoxStyle.YesNo Or MsgBoxStyle.Question)
    End Function

    Public Shared Function RetryCancel(ByVal Text As String, ByVal Title As String) As MsgBoxResult
        Return MsgBox(Text, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation, Title)
    End Function

End Class

Public Class GErrorMessage

    ''' <summary>
    ''' Shows the framework error, with Extra after it.
    ''' </summary>
    Public Shared Sub Display(ByVal Err As GBasic.GError, ByVal bFlag As Boolean, ByVal Extra As String)
        MsgBox(Err.ToString() & If(Extra = "", "", vbNewLine & Extra), MsgBoxStyle.Exclamation)
    End Sub

End Class

''' <summary>
''' A checked list box in which at most one item is checked.
''' </summary>
Public Class GExclusiveCheckList

    ' The index of the checked item; -1 when none is
    Public Function FindSelectedItem(ByVal List As System.Windows.Forms.CheckedListBox) As Integer
        If List.CheckedIndices.Count = 0 Then Return -1
        Return List.CheckedIndices(0)
    End Function

    ' Called from ItemCheck: checking an item unchecks the others; unchecking leaves none checked
    Public Sub MakeExclusiveNotMandatory(ByVal List As System.Windows.Forms.CheckedListBox, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        If e.NewValue <> System.Windows.Forms.CheckState.Checked Then Exit Sub
        For i As Integer = 0 To List.Items.Count - 1
            If i <> e.Index AndAlso List.GetItemChecked(i) Then List.SetItemChecked(i, False)
        Next
    End Sub

End Class
