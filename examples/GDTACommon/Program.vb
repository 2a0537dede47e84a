' Example for part 005: builds a small Contractor, serializes it, reads the text back and prints both.
Module Program

    ''' <summary>
    ''' Fills a Contractor with lists, nested objects, enums, dates and two LocationDescriptor
    ''' subtypes. It round-trips the Contractor through serialize and deserialize, then prints the
    ''' values read back so they can be compared with those set here.
    ''' </summary>
    Sub Main()
        Dim c As New Contractor()
        c.ContractorId = "C-001"
        c.ContractorName = New LorvaNor.LocalizedText() {New LorvaNor.LocalizedText With {.LanguageCode = LorvaNor.LanguageCodeEnum.de, .Text = "Bergbahnen"}}
        c.DefaultLanguage = LorvaNor.LanguageCodeEnum.de
        c.SupportedLanguageSet = New LorvaNor.LanguageCodeEnum() {LorvaNor.LanguageCodeEnum.de, LorvaNor.LanguageCodeEnum.en}
        c.DefaultCurrency = New Currency With {.CurrencyCode = LorvaNor.CurrencyCodeEnum.EUR, .RoundingPrecision = 0.05D}
        ' The supported set holds the same Currency object as DefaultCurrency.
        c.SupportedCurrencySet = New Currency() {c.DefaultCurrency}
        c.SupportedChipTypeSet = New ContractorSystemChipType() {New ContractorSystemChipType("KeyCard")}
        c.Season = New Season With {.ActualSeasonStartDate = #12/1/2026#, .ActualSeasonEndDate = #4/15/2027#}
        ' Both elements sit in one LocationDescriptor array, and the output prints each one's
        ' runtime type name. This shows whether the Gate and Area subtypes come back as they went
        ' in.
        c.AccessLocations = New LocationDescriptor() {New GateDescriptor With {.Id = "G1"}, New AreaDescriptor With {.Id = "A1"}}

        Dim xml As String = Nothing
        ' Both calls return False on failure, and the program then ends with exit code 1.
        If Not Contractor.serialize(c, xml) Then
            Console.WriteLine("serialize failed")
            Environment.Exit(1)
        End If
        Console.WriteLine(xml)

        Dim back As Contractor = Nothing
        If Not Contractor.deserialize(xml, back) Then
            Console.WriteLine("deserialize failed")
            Environment.Exit(1)
        End If
        ' The {5:d} and {6:d} formats print the season dates as short dates in the current
        ' culture.
        Console.WriteLine("Id {0}, name {1}, languages {2}, currency {3}, chip {4}, season {5:d} - {6:d}, locations {7}",
            back.ContractorId, back.ContractorName(0).Text, String.Join(",", back.SupportedLanguageSet),
            back.DefaultCurrency.CurrencyCode, back.SupportedChipTypeSet(0).ChipTypeCode,
            back.Season.ActualSeasonStartDate, back.Season.ActualSeasonEndDate,
            String.Join(",", Array.ConvertAll(back.AccessLocations, Function(l) l.GetType().Name & " " & l.Id)))
    End Sub

End Module
