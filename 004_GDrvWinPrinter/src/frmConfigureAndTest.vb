' Dialog that takes its captions from message group 0 when it loads, then builds a fixed sample
' layout on the shared printer object when the test button is clicked. The click handler fills
' ObjPr.Fields through AddFieldText and then calls StartTestPrint. The layout holds axis markers,
' a ladder of "A" glyphs with matching labels, style samples and one caption per writing
' direction. ObjPr is set from outside and must be assigned before the test button is used. Print
' failures are reported, not rethrown.
Imports GDevice
Imports GDevice.GDeclaration
Imports System.Drawing.Printing
Friend Class frmConfigureAndTest
    Inherits System.Windows.Forms.Form

    Public ObjPr As GGDrvWinPrinter
    Private collFields As Collection
    ''' <summary>
    '''   LabelCaption
    ''' </summary>
    ''' <remarks></remarks>
	Private Enum ELabel
		''' <summary>
		''' These values are message indices in group 0, so each member picks its own caption. The
		''' chain gives ETitle 0, EUnderline 1, EBold 2, EReverse 3, ELeftRight 4, ERightLeft 5,
		''' ETopBottom 6, EBottomTop 7 and EcmdTestPrint 8.
		''' </summary>
		ETitle = 0
		EUnderline = ETitle + 1
		EBold = EUnderline + 1
		EReverse = EBold + 1
		ELeftRight = EReverse + 1
		ERightLeft = ELeftRight + 1
		ETopBottom = ERightLeft + 1
		EBottomTop = ETopBottom + 1
		EcmdTestPrint = EBottomTop + 1
	End Enum

	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub

	Private Sub frmConfigureAndTest_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
		LoadMessage()
	End Sub

	Private Sub LoadMessage()
		' Index 0 here is ETitle. The close button uses the global translator instead of group 0.
		Me.Text = GGlobal.MMessage.FindMessage(0, 0)
		Me.cmdClose.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EcmdClose)
		' The literal 8 equals ELabel.EcmdTestPrint.
		Me.cmdTestPrint.Text = GGlobal.MMessage.FindMessage(0, 8)
	End Sub

    Private Sub cmdTestPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTestPrint.Click

        ' A new list is assigned on each click, so fields from an earlier test are not carried
        ' over. ObjPr is dereferenced here, outside the Try.
        ObjPr.Fields = New List(Of GRField)
                AddFieldText(1, 5, 1, 2, EFieldWritingDirection.ELeftRight, "O", EFieldStyle.ENormal)
                AddFieldText(5, 5, 1, 2, EFieldWritingDirection.ELeftRight, "---------------------> X", EFieldStyle.ENormal)
                AddFieldText(1, 6, 1, 2, EFieldWritingDirection.ETopBottom, "---------------------> Y", EFieldStyle.ENormal)

        ' Each label in the row at y 24 repeats the third and fourth arguments of the "A" above it
        ' at the same x. For example, (25, 20, 2, 3) is labelled "2-3".
        AddFieldText(10, 20, 1, 1, EFieldWritingDirection.ELeftRight, "A", EFieldStyle.ENormal)
        AddFieldText(17, 20, 1, 2, EFieldWritingDirection.ELeftRight, "A", EFieldStyle.ENormal)
        AddFieldText(25, 20, 2, 3, EFieldWritingDirection.ELeftRight, "A", EFieldStyle.ENormal)
        AddFieldText(33, 20, 3, 4, EFieldWritingDirection.ELeftRight, "A", EFieldStyle.ENormal)
        AddFieldText(42, 20, 3, 5, EFieldWritingDirection.ELeftRight, "A", EFieldStyle.ENormal)
        AddFieldText(50, 20, 4, 6, EFieldWritingDirection.ELeftRight, "A", EFieldStyle.ENormal)

        AddFieldText(10, 24, 1, 1, EFieldWritingDirection.ELeftRight, "1-1", EFieldStyle.ENormal)
        AddFieldText(17, 24, 1, 1, EFieldWritingDirection.ELeftRight, "1-2", EFieldStyle.ENormal)
        AddFieldText(25, 24, 1, 1, EFieldWritingDirection.ELeftRight, "2-3", EFieldStyle.ENormal)
        AddFieldText(33, 24, 1, 1, EFieldWritingDirection.ELeftRight, "3-4", EFieldStyle.ENormal)
        AddFieldText(42, 24, 1, 1, EFieldWritingDirection.ELeftRight, "3-5", EFieldStyle.ENormal)
        AddFieldText(50, 24, 1, 1, EFieldWritingDirection.ELeftRight, "4-6", EFieldStyle.ENormal)

        AddFieldText(2, 30, 1, 2, EFieldWritingDirection.ELeftRight, GGlobal.MMessage.FindMessage(0, ELabel.EBold), EFieldStyle.EBold)
        AddFieldText(2, 35, 1, 2, EFieldWritingDirection.ELeftRight, GGlobal.MMessage.FindMessage(0, ELabel.EUnderline), EFieldStyle.EUnderline)
        AddFieldText(2, 40, 1, 2, EFieldWritingDirection.ELeftRight, GGlobal.MMessage.FindMessage(0, ELabel.EReverse), EFieldStyle.EReverse)
        ' All four direction samples start at the same point (40, 35). The literals 4 and 6 equal
        ' ELeftRight and ETopBottom.
        AddFieldText(40, 35, 1, 2, EFieldWritingDirection.ELeftRight, " " & GGlobal.MMessage.FindMessage(0, 4), EFieldStyle.ENormal)
        AddFieldText(40, 35, 1, 2, EFieldWritingDirection.ETopBottom, " " & GGlobal.MMessage.FindMessage(0, 6), EFieldStyle.ENormal)
        AddFieldText(40, 35, 1, 2, EFieldWritingDirection.EBottomTop, " " & GGlobal.MMessage.FindMessage(0, ELabel.EBottomTop), EFieldStyle.ENormal)
        AddFieldText(40, 35, 1, 2, EFieldWritingDirection.ERightLeft, " " & GGlobal.MMessage.FindMessage(0, ELabel.ERightLeft), EFieldStyle.ENormal)

        Try
            ' Any exception is logged with the source "GGDrvWinPrinter" and the method
            ' "TestPrint". It is also shown in a message box, so the handler returns normally and
            ' the form stays open.
            ObjPr.StartTestPrint()
        Catch ex As Exception
            GBasicGBGlobal_definst.GB.Error.InitWithString("Error Windows Printer", GBasic.GDeclaration.EErrorLevel.ERROR, "GGDrvWinPrinter", "TestPrint", ex.ToString, "", 0, "")
            MessageBox.Show(ex.ToString)
        End Try

    End Sub

End Class
