Imports GSDControl

''' <summary>
''' The CO370 driver's jobs against the coder stand-in: start and status, keycards encoded, read,
''' cancelled and printed, the sources and functions it refuses, firmware, and its dialog.
''' </summary>
Public Class GGSD360Tests
    Implements IClassFixture(Of Coder)

    Private ReadOnly Coder As Coder
    ''' <summary>
    ''' The tests cast this driver to IPrinterReadPermission, IPrinterRental, IPrinterMonetic,
    ''' IPrinterRecycle and IFirmwareUpdatable; each cast throws InvalidCastException if the driver
    ''' stops implementing that interface.
    ''' </summary>
    Private ReadOnly Driver As GPrinterDriver

    Public Sub New(ByVal Fixture As Coder)
        Coder = Fixture
        Driver = Fixture.Driver
    End Sub

    ''' <summary>
    ''' Init must have left GSD360.ini in the 2425 folder of LocalIni, and GetStatus must map the
    ''' coder's states: ready gives krSuccess, an open cover gives CoverOpen, and a port that cannot
    ''' be opened gives krPrinterNotOnLine.
    ''' </summary>
    <Fact>
    Public Sub InitCopiesTheSeasonIniAndGetStatusMapsTheCoder()
        Assert.True(File.Exists(Path.Combine(Coder.Root, "Local", "LocalIni", "2425", "GSD360.ini")))
        Assert.Equal(ERequestStatus.krSuccess, Driver.GetStatus())
        File.WriteAllText(Path.Combine(Coder.Output, "COVER"), "")
        Assert.Equal(ERequestStatus.CoverOpen, Driver.GetStatus())
        ' An edit stopped by the open cover lets go of the link, so a coder gone since is seen off-line
        Assert.Equal(ERequestStatus.CoverOpen, Driver.Edit(Coder.Request("E5", "PaperSource=9"), ""))
        ' The marker goes before COM1 is restored, so the next GetStatus on the real port sees a
        ' closed cover.
        File.Delete(Path.Combine(Coder.Output, "COVER"))
        ' COM1 now names a path that socat never created, so the driver's next open of the link
        ' fails; this only works because the failed edit above let go of the old link.
        Environment.SetEnvironmentVariable("COM1", Coder.Port & ".none")
        Assert.Equal(ERequestStatus.krPrinterNotOnLine, Driver.GetStatus())
        ' Later tests reuse the same driver, so the real port has to be named again.
        Environment.SetEnvironmentVariable("COM1", Coder.Port)
    End Sub

    <Fact>
    Public Sub KeycardEncodedOnTheReaderIsReadBackAndCancelled()
        ' PaperSource 3 is the keycard reader; the edit leaves the card there, so the expected
        ' result is krKeycardPresented rather than krSuccess.
        Dim Edit As GRequest = Coder.Request("U1", "PaperSource=3", "MainTicketCode=T1", "PersoClient=Jane Doe", "TicketCount=1", "[Ticket1]", "TicketCode=WEEK", "ValidTo=2030-01-31")
        Assert.Equal(ERequestStatus.krKeycardPresented, Driver.Edit(Edit, ""))
        Dim Serial As String = Edit.SerialNumber.Value
        ' The driver writes the new serial number into the request and builds each ticket's
        ' permission UPID as that serial plus the ticket index; for Ticket1, serial S gives "S.1".
        Assert.Equal(Serial & ".1", Edit.RTicketsCodes(1).PermissionUPID)

        Dim Read As GRequest = Coder.Request("R1", "Type=3", "PaperSource=3")
        Assert.True(CType(Driver, IPrinterReadPermission).ReadPermission(Read))
        Assert.Equal(Serial, Read.SerialNumber.Value)
        ' The raw permission data is index;ticket code;valid-to, one field each, here for Ticket1
        ' with its WEEK code.
        Assert.Equal("1;WEEK;2030-01-31", Read.PermissionsRawData)
        ' Type 4 is GetSerialNumber; on this card it also returns the client name that the edit
        ' wrote.
        Dim Perso As GRequest = Coder.Request("S1", "Type=4", "PaperSource=3")
        Assert.True(CType(Driver, IPrinterReadPermission).GetSerialNumber(Perso))
        Assert.Equal("Jane Doe", Perso.PersoClient)

        Dim Cancel As GRequest = Coder.Request("C1", "Type=2", "PaperSource=3")
        ' Cancelling a keycard on the reader reports krUnsealedKeycard both as the result and in
        ' the request's Status.
        Assert.Equal(ERequestStatus.krUnsealedKeycard, Driver.Cancel(Cancel))
        Assert.Equal(ERequestStatus.krUnsealedKeycard, Cancel.Status)
        ' After the cancel the card can still be read, but it now carries no permission data.
        Assert.True(CType(Driver, IPrinterReadPermission).ReadPermission(Read))
        Assert.Equal("", Read.PermissionsRawData)
        ' Source 1 yields no readable card here: ReadPermission returns False and records
        ' krReadingMediaError in the request.
        Dim Blank As GRequest = Coder.Request("R2", "Type=3", "PaperSource=1")
        Assert.False(CType(Driver, IPrinterReadPermission).ReadPermission(Blank))
        Assert.Equal(ERequestStatus.krReadingMediaError, Blank.Status)
    End Sub

    <Fact>
    Public Sub TrayCardIsEncodedPrintedWithItsNumbersAndTheNextOneEjected()
        ' A batch of 7 from tray 2, which holds 5 cards: each card takes the next number, and the request counts the 5 printed
        Dim Batch As GRequest = Coder.Request("E4", "Quantity=7", "PaperSource=10", "MainTicketCode=T3", "PrintingFormatCode=F1", "FieldCount=1", "[Field1]", "FieldType=1", "Info=100", "AutoIncr=5", "XPos=5", "YPos=10", "XDim=2", "YDim=3")
        Assert.NotEqual(ERequestStatus.krSuccess, Driver.Edit(Batch, ""))
        Assert.Equal(5, Batch.NumberOfPrinted)
        For i As Integer = 1 To 5
            ' With Info=100 and AutoIncr=5, card i prints 95+5i, so the five cards carry 100, 105,
            ' 110, 115 and 120; each is found by the serial digits 30000i in its card file name.
            Assert.Contains("text """ & (95 + 5 * i) & """", File.ReadAllText(Assert.Single(Directory.GetFiles(Coder.Output, "card-*30000" & i & "???.txt"))))
        Next
        ' The batch used up tray 2, so a read on source 10 finds no card.
        Assert.False(CType(Driver, IPrinterReadPermission).ReadPermission(Coder.Request("R3", "Type=3", "PaperSource=10")))

        ' Field 1 prints its text at 5,10 mm with height 3; FieldType 11 prints the card's own
        ' number.
        Dim Edit As GRequest = Coder.Request("E1", "PaperSource=9", "MainTicketCode=T2", "PrintingFormatCode=F1", "FieldCount=2", "[Field1]", "FieldType=1", "Info=Day pass", "XPos=5", "YPos=10", "XDim=2", "YDim=3", "[Field2]", "FieldType=11", "XPos=5", "YPos=20", "XDim=2", "YDim=2")
        Assert.Equal(ERequestStatus.krSuccess, Driver.Edit(Edit, ""))
        Assert.Equal(1, Edit.NumberOfPrinted)
        Dim Printed As String = File.ReadAllText(Assert.Single(Directory.GetFiles(Coder.Output, "card-*" & Edit.SerialNumber.Value & ".txt")))
        Assert.Contains("text ""Day pass"" at 5,10 mm height 3", Printed)
        ' The number field prints the serial with its Luhn key, followed by ".1".
        Assert.Contains("text """ & GBasic.GGBasic.FormatSerialNumberWithLuhnKey(Edit.SerialNumber.Value, True) & ".1"" at 5,20", Printed)
        Dim Log As String = Path.Combine(Coder.Output, "CO370.log")
        Assert.Contains("ejected card " & Edit.SerialNumber.Value, File.ReadAllText(Log))
        ' PreInsert fed the next card of the tray: EjectCard takes it out
        Dim EjectedCards As Func(Of Integer) = Function() File.ReadAllText(Log).Split(New String() {"ejected card"}, StringSplitOptions.None).Length
        ' Split gives one piece more than there are "ejected card" entries; only differences
        ' between counts are checked, so that offset cancels out.
        Dim Ejected As Integer = EjectedCards()
        Assert.True(CType(Driver, IPrinterReadPermission).EjectCard(Coder.Request("E3", "PaperSource=9")))
        Assert.Equal(Ejected + 1, EjectedCards())
        ' A keycard cancelled from the back is cleared and given back
        Assert.Equal(ERequestStatus.krSuccess, Driver.Cancel(Coder.Request("C2", "Type=2", "PaperSource=2")))
        ' The cancel from the back (source 2) adds exactly one ejection to the log.
        Assert.Equal(Ejected + 2, EjectedCards())
    End Sub

    <Fact>
    Public Sub RentalAndPurseDataStayOnTheCard()
        ' Type 6 writes the rental text to the card on the reader, and the Type 7 read must return
        ' the same text.
        CType(Driver, IPrinterRental).RentalWrite(Coder.Request("W1", "Type=6", "PaperSource=3", "PermissionRental=SKI-42"))
        Dim Rental As GRequest = Coder.Request("W2", "Type=7", "PaperSource=3")
        Assert.Equal(ERequestStatus.krSuccess, CType(Driver, IPrinterRental).RentalRead(Rental))
        Assert.Equal("SKI-42", Rental.PermissionRental)
        ' Monetic function 3 stores MoneticData on the card, and function 2 reads back the same
        ' "25.00".
        CType(Driver, IPrinterMonetic).TreatMonetic(Coder.Request("M1", "Type=8", "PaperSource=3", "MoneticFunction=3", "MoneticData=25.00"))
        Dim Purse As GRequest = Coder.Request("M2", "Type=8", "PaperSource=3", "MoneticFunction=2")
        Assert.Equal(ERequestStatus.krSuccess, CType(Driver, IPrinterMonetic).TreatMonetic(Purse))
        Assert.Equal("25.00", Purse.MoneticData)
    End Sub

    <Fact>
    Public Sub PaperSourcesAndUnknownFunctionsAreRefused()
        ' Sources 12 and 13 are refused as unknown by the monetic, recycle and rental paths before
        ' any card work.
        Assert.Equal(ERequestStatus.krPaperSourceUnknown, CType(Driver, IPrinterMonetic).TreatMonetic(Coder.Request("M3", "Type=8", "PaperSource=12", "MoneticFunction=2")))
        Dim Unknown As GRequest = Coder.Request("M4", "Type=8", "PaperSource=3", "MoneticFunction=9")
        ' A monetic function outside the handled set gives krMoneticProtocol, and the status text
        ' names the number that was sent.
        Assert.Equal(ERequestStatus.krMoneticProtocol, CType(Driver, IPrinterMonetic).TreatMonetic(Unknown))
        Assert.Equal("Invalid monetic function: 9", Unknown.StatusText)
        Assert.Equal(ERequestStatus.krPaperSourceUnknown, CType(Driver, IPrinterRecycle).Recycle(Coder.Request("Y1", "Type=5", "PaperSource=13")))
        Assert.Equal(ERequestStatus.krPaperSourceUnknown, CType(Driver, IPrinterRental).RentalWrite(Coder.Request("W3", "Type=6", "PaperSource=12")))
        ' Source 0 is refused by Edit with krPaperSourceError, a different code from the one the
        ' other paths use for an unknown source.
        Assert.Equal(ERequestStatus.krPaperSourceError, Driver.Edit(Coder.Request("E2", "PaperSource=0"), ""))
    End Sub

    <Fact>
    Public Sub PrintedCardNumberIsCheckedByItsLuhnKey()
        Dim CardType As String = "", CardNumber As String = "", TypeCode As Integer
        ' The card number is the middle group without its last digit (9000017 gives 900001); that
        ' last digit is the Luhn key that gets checked.
        Assert.True(GGSDControl.CheckSerialNumber("001-9000017-037", CardType, CardNumber, TypeCode))
        Assert.Equal("900001", CardNumber)
        Assert.Equal(1, TypeCode)
        ' Changing only the key digit from 7 to 3 makes the check fail.
        Assert.False(GGSDControl.CheckSerialNumber("001-9000013-037", CardType, CardNumber, TypeCode))
        ' A six-digit middle group and a one-digit last group do not fit the format and are
        ' refused.
        Assert.False(GGSDControl.CheckSerialNumber("001-900001-7", CardType, CardNumber, TypeCode))
    End Sub

    <Fact>
    Public Sub NewerFirmwareIsOfferedAndInstalled()
        Dim Folder As String = Path.Combine(Coder.Root, "Shared", "Firmware", "CO370")
        ' Each firmware file starts with a COx70TX version line; of the two files placed here,
        ' only the higher version is offered.
        File.WriteAllText(Path.Combine(Folder, "TX010100.x70"), "COx70TX 01.01.00" & vbLf)
        File.WriteAllText(Path.Combine(Folder, "TX010300.x70"), "COx70TX 01.03.00" & vbLf)
        Dim Updatable As IFirmwareUpdatable = CType(Driver, IFirmwareUpdatable)
        Dim Offered As GFirmwareUpdate = Assert.Single(Updatable.QueryFirmwareUpdates())
        Assert.Equal("TX010300.x70", Path.GetFileName(Offered.Filename))
        Assert.True(Updatable.ApplyFirmwareUpdate(Offered))
        ' Right after ApplyFirmwareUpdate, the progress report is expected to fall between 15 and
        ' 25 percent.
        Assert.InRange(Updatable.GetFirmwareUpdateProgress().Percent, 15, 25)
        ' Once the newer firmware is installed, the query returns Nothing rather than an empty
        ' list.
        Assert.Null(Updatable.QueryFirmwareUpdates())
        Dim Refused As String = Path.Combine(Coder.Output, "TX010500.x70")
        File.WriteAllText(Refused, "not a firmware" & vbLf)
        ' A file whose first line is not a version header is refused, even though its name looks
        ' like a later version.
        Assert.False(Updatable.ApplyFirmwareUpdate(New GFirmwareUpdate(Refused)))
    End Sub

    <Fact>
    Public Sub DialogOkWritesTheParametersIntoTheSeasonIni()
        ' A Windows Forms timer ticks through the message loop of the thread that created it, so
        ' the handler runs while the dialog opened by ConfigureAndTest is up; it stops itself
        ' first so it acts only once.
        Dim Click As New Windows.Forms.Timer With {.Interval = 500}
        AddHandler Click.Tick, Sub()
                                   Click.Stop()
                                   ' The newest open form is taken to be the dialog;
                                   ' Controls.Find(...)(0) throws if any of the named controls is
                                   ' renamed.
                                   Dim Dialog As Windows.Forms.Form = Windows.Forms.Application.OpenForms(Windows.Forms.Application.OpenForms.Count - 1)
                                   CType(Dialog.Controls.Find("chkRecycleBack", True)(0), Windows.Forms.CheckBox).Checked = True
                                   CType(Dialog.Controls.Find("chkDeleteExpiredLevels", True)(0), Windows.Forms.CheckBox).Checked = False
                                   CType(Dialog.Controls.Find("cmdOK", True)(0), Windows.Forms.Button).PerformClick()
                               End Sub
        Click.Start()
        Assert.True(Driver.ConfigureAndTest())
        Dim Ini As String = File.ReadAllText(Path.Combine(Coder.Root, "Local", "LocalIni", "2425", "GSD360.ini"))
        ' OK writes both changed boxes into the season ini, and PreInsert must still read True
        ' there.
        Assert.Contains("RecycleBack=True", Ini)
        Assert.Contains("DeleteExpiredLevels=False", Ini)
        Assert.Contains("PreInsert=True", Ini)
    End Sub

End Class
