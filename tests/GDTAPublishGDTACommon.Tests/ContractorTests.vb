''' <summary>
''' These tests check Contractor's XML round trip, its clean pass and the XML of two more catalog
''' types. Contractor.serialize and deserialize report success as a Boolean and pass their result
''' back through the second argument; on malformed XML, deserialize returns False and leaves
''' Nothing. The tests run clean on a Holder graph, where it sets empty generic lists to Nothing
''' after walking into their items, and on a Contractor, where arrays stay as they are. AgeCategory
''' and AdditionalProductItem go through a GBasic.XmlManager built for their type; the second reads
''' an xsi:type attribute into the StringAttributeValue subclass.
''' </summary>
Public Class ContractorTests

    <Fact> Public Sub RoundTripKeepsLanguagesCurrenciesSeasonAndLocations()
        Dim c As New Contractor()
        c.ContractorId = "C1"
        c.SupportedLanguageSet = New LanguageCodeEnum() {LanguageCodeEnum.de, LanguageCodeEnum.fr}
        c.DefaultCurrency = New Currency With {.CurrencyCode = CurrencyCodeEnum.CHF, .RoundingPrecision = 0.05D}
        c.SupportedCurrencySet = New Currency() {c.DefaultCurrency, New Currency With {.CurrencyCode = CurrencyCodeEnum.EUR}}
        c.Season = New Season With {.ActualSeasonStartDate = #12/1/2026#, .NextSeasonEndDate = #4/30/2028#}
        ' The LocationDescriptor array holds two subclasses, and the round trip must give each
        ' element its own type back.
        c.AccessLocations = New LocationDescriptor() {New GateDescriptor With {.Id = "G1"}, New CheckpointDescriptor With {.Id = "K2"}}
        Dim xml As String = Nothing
        Assert.True(Contractor.serialize(c, xml))

        Dim back As Contractor = Nothing
        Assert.True(Contractor.deserialize(xml, back))
        Assert.Equal("C1", back.ContractorId)
        Assert.Equal(c.SupportedLanguageSet, back.SupportedLanguageSet)
        Assert.Equal(CurrencyCodeEnum.CHF, back.DefaultCurrency.CurrencyCode)
        ' The decimal rounding precision must survive the text form unchanged.
        Assert.Equal(0.05D, back.DefaultCurrency.RoundingPrecision)
        Assert.Equal(CurrencyCodeEnum.EUR, back.SupportedCurrencySet(1).CurrencyCode)
        Assert.Equal(#12/1/2026#, back.Season.ActualSeasonStartDate)
        Assert.Equal(#4/30/2028#, back.Season.NextSeasonEndDate)
        Assert.IsType(Of GateDescriptor)(back.AccessLocations(0))
        Assert.IsType(Of CheckpointDescriptor)(back.AccessLocations(1))
        Assert.Equal("K2", back.AccessLocations(1).Id)
    End Sub

    <Fact> Public Sub DeserializeOfMalformedXmlFails()
        Dim back As Contractor = Nothing
        Assert.False(Contractor.deserialize("<Contractor><ContractorId>C1</Contr", back))
        Assert.Null(back)
    End Sub

    <Fact> Public Sub CleanDropsEmptyCollectionsAndWalksNestedItems()
        Dim inner As New Holder()
        Dim outer As New Holder()
        outer.Items.Add(inner)
        ' outer.Items is not empty and is kept; inner's lists are both empty, so both become
        ' Nothing, which shows clean reached inner through outer.Items.
        Contractor.clean(outer)
        Assert.Null(outer.Names)
        Assert.Same(inner, outer.Items(0))
        Assert.Null(inner.Names)
        Assert.Null(inner.Items)

        ' Arrays of a Contractor graph are left as they are.
        Dim c As New Contractor With {.SupportedCurrencySet = New Currency() {}, .DefaultCurrency = New Currency()}
        Contractor.clean(c)
        Assert.Empty(c.SupportedCurrencySet)
    End Sub

    <Fact> Public Sub AgeCategoryWritesBothBounds()
        Dim a As New AgeCategory("KID", 6, 15)
        Dim xml As String = Nothing
        ' Both age bounds must appear as elements, including the lower bound 6.
        Assert.True(New GBasic.XmlManager(GetType(AgeCategory)).serialize(a, xml))
        Assert.Contains(">6</MinAgeIncluded>", xml)
        Assert.Contains(">15</MaxAgeIncluded>", xml)
        Assert.Equal("T1", New TicketProduct("T1").Id)
    End Sub

    <Fact> Public Sub AttributesReadIntoTheServiceAttributeType()
        Dim xml As String =
            "<AdditionalProductItem xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance'>" &
            "<Attributes xmlns='http://www.torvozo.com/contractor/dtaservice/v9/catalog'>" &
            "<Attribute xmlns='http://www.torvozo.com/contractor/dtaservice/v9/common'>" &
            "<Key>PLATE</Key><Value xsi:type='StringAttributeValue'><Value>ZH 1234</Value></Value>" &
            "</Attribute></Attributes></AdditionalProductItem>"
        Dim o As Object = Nothing
        Assert.True(New GBasic.XmlManager(GetType(AdditionalProductItem)).deserialize(xml, o))
        ' The xsi:type attribute selects StringAttributeValue as the class of the attribute value.
        Dim attr As LorvaNor.Attribute = DirectCast(o, AdditionalProductItem).Attributes(0)
        Assert.Equal("PLATE", attr.Key)
        Assert.Equal("ZH 1234", DirectCast(attr.Value, StringAttributeValue).Value)
    End Sub

    ''' <summary>A graph with generic collections, in the namespace that clean walks into.</summary>
    Public Class Holder
        ''' <summary>
        ''' The New initializers give each Holder empty lists, which are what clean replaces with
        ''' Nothing.
        ''' </summary>
        Public Property Names As New List(Of String)
        Public Property Items As New List(Of Holder)
    End Class

End Class
