' Jobs L6-L8 / D7: reading, recognising and showing an XRechnung, and the slips of issue 6.
Public Class ReadTests
    Implements IDisposable

    ''' <summary>
    ''' Created when the instance is built; xUnit builds one per test, so each test has its own
    ''' folder, and Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "readtests_" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    ' A small valid invoice (within the demo limits) written by CreateFile.
    Private Function MakeInvoice(x As norteRex.XRechnung, name As String, Optional cii As Boolean = False, Optional attach As String = "") As String
        Dim f = Path.Combine(Dir, name)
        ' The format is set on the instance passed in, so a later call without cii switches that
        ' same instance back to UBL.
        x.SetProperty("XmlFormat", If(cii, 1, 0))
        Assert.True(x.SetInvoiceData("R-4711", "15.03.2024", DeliveryDate:="14.03.2024", BuyerReference:="LW-991", OrderNo:="B-12"))
        Assert.True(x.SetSellerData("S", VATRegistrationID:="DE123456789", SellerEMail:="s@example.com", ContactName:="Anna", ContactEMail:="a@example.com", ContactPhone:="0301234"))
        Assert.True(x.SetCustomerData("Kunde GmbH", DebitorNo:="K-7", PostalLine1:="Hauptweg 2", PostalZipCode:="54321", PostalCity:="Berghausen", PostalCountryCode:="DE"))
        Assert.True(x.SetPaymentData("58", "Max Mustermann", "DE02120300000000202051", "BYLADEM1001", "R-4711"))
        ' 10 × 5 = 50 at 19 % and 2 × 20 = 40 at 7 % give net 90, tax 9.50 + 2.80 = 12.30 and
        ' gross 102.30, the sums the read test expects.
        Assert.True(x.AddPosition("Schraube", "A-1", Quantity:=10, UnitCode:="C62", PricePerUnitNet:=5, TaxCategoryCode:="S", TaxPercentage:=19))
        Assert.True(x.AddPosition("Buch", "A-2", Quantity:=2, UnitCode:="C62", PricePerUnitNet:=20, TaxCategoryCode:="S", TaxPercentage:=7))
        If attach <> "" Then Assert.True(x.AddAttachment(attach, "Liste", "Stueckliste"))
        ' ErrText is the assertion message, so a rejected invoice shows the library's reason.
        Assert.True(x.CreateFile(f), x.ErrText)
        Return f
    End Function

    <Fact>
    Public Sub ReadFileOfCreatedUblInvoiceFillsGetData()
        Dim d As norteRex.XRechnung.InvoiceData = Nothing, s As norteRex.XRechnung.InvoiceSum = Nothing
        Dim c As norteRex.XRechnung.CustomerData = Nothing, pay As norteRex.XRechnung.PaymentData = Nothing
        Dim pos As List(Of norteRex.XRechnung.InvoicePos) = Nothing, tax As List(Of norteRex.XRechnung.TaxPos) = Nothing
        Dim seller = ""
        Dialogs.Run(Sub()
                        Dim x As New norteRex.XRechnung("DEMO")
                        Dim f = MakeInvoice(x, "inv.xml")
                        ' ReadFile runs on the instance that wrote the file; every Get result is
                        ' copied out before Run returns.
                        Assert.True(x.ReadFile(f))
                        d = x.GetInvoiceData : s = x.GetInvoiceSum : c = x.GetCustomerData : pay = x.GetPaymentData
                        pos = x.GetInvoicePos : tax = x.GetTaxPos : seller = x.GetSellerData.SellerName
                    End Sub)
        Assert.Equal({"R-4711", "15.03.2024", "LW-991", "B-12", "EUR"}, {d.InvNo, d.InvDate, d.BuyerReference, d.OrderNo, d.CurrencyCode})
        ' The seller was written as "S"; the demo licence's own seller name comes back instead, as
        ' ReadCiiTests also shows.
        Assert.Equal("Max Mustermann", seller)
        Assert.Equal({"Kunde GmbH", "K-7", "Berghausen"}, {c.CustomerName, c.DebitorNo, c.PostalCity})
        Assert.Equal({"58", "DE02120300000000202051", "BYLADEM1001"}, {pay.Code, pay.IBAN, pay.BIC})
        Assert.Equal({"Schraube", "Buch"}, pos.Select(Function(p) p.ArticleName))
        Assert.Equal({10.0, 2.0}, pos.Select(Function(p) p.Quantity))
        ' One tax group each for 19 % and 7 %.
        Assert.Equal(2, tax.Count)
        Assert.Equal({90.0, 12.3, 102.3, 102.3}, {s.SumInvoiceNet, s.SumInvoiceTax, s.SumInvoiceGross, s.SumPayable})
    End Sub

    <Fact>
    Public Sub IsXRechnungTellsUblFromCiiAndNoInvoiceGivesWrongFormatEverywhere()
        Dim plain = Path.Combine(Dir, "plain.xml")
        ' Well-formed XML that is not an invoice, so only the kind check can reject it.
        File.WriteAllText(plain, "<?xml version=""1.0""?><Liste><Eintrag>1</Eintrag></Liste>")
        Dim kinds As New List(Of Integer), codes As New List(Of norteRex.XRechnung.XRErrCode)
        Dim read = True, shown = True, errText = "", after As norteRex.XRechnung.XRErrCode
        Dialogs.Run(Sub()
                        Dim x As New norteRex.XRechnung("DEMO")
                        ' IsXRechnung gives 1 for UBL and 2 for CII, and 0 for the plain file
                        ' below.
                        kinds.Add(x.IsXRechnung(MakeInvoice(x, "ubl.xml")))
                        kinds.Add(x.IsXRechnung(MakeInvoice(x, "cii.xml", cii:=True)))
                        ' ErrCode and ErrText are read right away because the next call sets them
                        ' again.
                        kinds.Add(x.IsXRechnung(plain)) : codes.Add(x.ErrCode) : errText = x.ErrText
                        read = x.ReadFile(plain) : codes.Add(x.ErrCode)
                        shown = x.ShowXRechnung(plain, Dir & "\plain.html", "", True) : codes.Add(x.ErrCode)
                        ' A successful check after the failures resets ErrCode to ErrorNone, which
                        ' "after" holds.
                        kinds.Add(x.IsXRechnung(Path.Combine(Dir, "ubl.xml"))) : after = x.ErrCode
                    End Sub)
        Assert.Equal({1, 2, 0, 1}, kinds)
        Assert.Equal(norteRex.XRechnung.XRErrCode.ErrorNone, after)
        Assert.False(read)
        Assert.False(shown)
        ' IsXRechnung, ReadFile and ShowXRechnung each report the same wrong-format code for the
        ' plain file.
        Assert.All(codes, Sub(e) Assert.Equal(norteRex.XRechnung.XRErrCode.ErrorXRReadWrongFormat, e))
        Assert.NotEmpty(errText)
        ' A rejected file leaves no page behind.
        Assert.False(File.Exists(Path.Combine(Dir, "plain.html")))
    End Sub

    <Fact>
    Public Sub ShowXRechnungWritesPageWithAttachmentBesideIt()
        Dim csv = Path.Combine(Dir, "teile.csv")
        File.WriteAllText(csv, "Nr;Teil" & vbCrLf & "1;Schraube" & vbCrLf)
        ' The page goes into a separate html folder, so the attachment found there can only be a
        ' copy and not the source file.
        Dim outDir = Directory.CreateDirectory(Path.Combine(Dir, "html")).FullName
        Dim ok = False
        Dialogs.Run(Sub()
                        Dim x As New norteRex.XRechnung("DEMO")
                        ' A Windows path, as the library takes only "\" as separator (MONO_IOMAP maps it).
                        Dim f = MakeInvoice(x, "att.xml", attach:=Dir & "\teile.csv")
                        ok = x.ShowXRechnung(f, outDir & "\att.html", "", True)
                    End Sub)
        Assert.True(ok)
        Dim page = File.ReadAllText(Path.Combine(outDir, "att.html"))
        Assert.Contains("R-4711", page)
        Assert.Contains("Kunde GmbH", page)
        Assert.Contains("teile.csv", page)
        ' The copy beside the page has the same text as the CSV, line breaks included.
        Assert.Equal(File.ReadAllText(csv), File.ReadAllText(Path.Combine(outDir, "teile.csv")))
    End Sub

    ' Unprefixed UBL credit note with a second TaxTotal in the tax currency, a TaxExchangeRate
    ' and a hex character reference (then a dropped one at the end): rules 1, 2, 4 and 5 of issue 6.
    <Fact>
    Public Sub UnprefixedCreditNoteWithTaxCurrencyIsReadAndShown()
        ' Default-namespace CreditNote with type 381, a hex and a decimal character reference in
        ' the note, and a second TaxTotal that carries only a USD amount.
        Dim f = Path.Combine(Dir, "gs.xml")
        File.WriteAllText(f, "<?xml version=""1.0"" encoding=""UTF-8""?>
<CreditNote xmlns=""urn:oasis:names:specification:ubl:schema:xsd:CreditNote-2"" xmlns:cac=""urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"" xmlns:cbc=""urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"">
  <cbc:CustomizationID>urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0</cbc:CustomizationID>
  <cbc:ID>G-7</cbc:ID>
  <cbc:IssueDate>2024-03-01</cbc:IssueDate>
  <cbc:CreditNoteTypeCode>381</cbc:CreditNoteTypeCode>
  <cbc:Note>R&#xFC;ckgabe&#9;</cbc:Note>
  <cbc:DocumentCurrencyCode>EUR</cbc:DocumentCurrencyCode>
  <cbc:TaxCurrencyCode>USD</cbc:TaxCurrencyCode>
  <cbc:BuyerReference>LW-1</cbc:BuyerReference>
  <cac:AccountingSupplierParty><cac:Party><cac:PartyLegalEntity><cbc:RegistrationName>Lieferant AG</cbc:RegistrationName></cac:PartyLegalEntity></cac:Party></cac:AccountingSupplierParty>
  <cac:AccountingCustomerParty><cac:Party><cac:PartyLegalEntity><cbc:RegistrationName>Kunde GmbH</cbc:RegistrationName></cac:PartyLegalEntity></cac:Party></cac:AccountingCustomerParty>
  <cac:TaxExchangeRate>
    <cbc:SourceCurrencyCode>EUR</cbc:SourceCurrencyCode>
    <cbc:TargetCurrencyCode>USD</cbc:TargetCurrencyCode>
    <cbc:CalculationRate>1.1</cbc:CalculationRate>
    <cbc:Date>2024-02-29</cbc:Date>
  </cac:TaxExchangeRate>
  <cac:TaxTotal>
    <cbc:TaxAmount currencyID=""EUR"">19.00</cbc:TaxAmount>
    <cac:TaxSubtotal><cbc:TaxableAmount currencyID=""EUR"">100.00</cbc:TaxableAmount><cbc:TaxAmount currencyID=""EUR"">19.00</cbc:TaxAmount><cac:TaxCategory><cbc:ID>S</cbc:ID><cbc:Percent>19</cbc:Percent></cac:TaxCategory></cac:TaxSubtotal>
  </cac:TaxTotal>
  <cac:TaxTotal><cbc:TaxAmount currencyID=""USD"">20.90</cbc:TaxAmount></cac:TaxTotal>
  <cac:LegalMonetaryTotal><cbc:TaxExclusiveAmount currencyID=""EUR"">100.00</cbc:TaxExclusiveAmount><cbc:TaxInclusiveAmount currencyID=""EUR"">119.00</cbc:TaxInclusiveAmount><cbc:PayableAmount currencyID=""EUR"">119.00</cbc:PayableAmount></cac:LegalMonetaryTotal>
  <cac:CreditNoteLine><cbc:ID>1</cbc:ID><cbc:CreditedQuantity unitCode=""C62"">2</cbc:CreditedQuantity><cbc:LineExtensionAmount currencyID=""EUR"">100.00</cbc:LineExtensionAmount><cac:Item><cbc:Name>Ware</cbc:Name></cac:Item><cac:Price><cbc:PriceAmount currencyID=""EUR"">50</cbc:PriceAmount></cac:Price></cac:CreditNoteLine>
</CreditNote>")
        Dim kind = 0, read = False, shown = False
        Dim d As norteRex.XRechnung.InvoiceData = Nothing, s As norteRex.XRechnung.InvoiceSum = Nothing
        Dim pos As List(Of norteRex.XRechnung.InvoicePos) = Nothing
        Dialogs.Run(Sub()
                        Dim x As New norteRex.XRechnung("DEMO")
                        ' The credit note counts as UBL, kind 1.
                        kind = x.IsXRechnung(f)
                        read = x.ReadFile(f)
                        d = x.GetInvoiceData : s = x.GetInvoiceSum : pos = x.GetInvoicePos
                        shown = x.ShowXRechnung(f, Dir & "\gs.html", "", False)
                    End Sub)
        Assert.Equal(1, kind)
        Assert.True(read)
        ' Type code 381 reads back as Gutschrift.
        Assert.Equal(norteRex.XRechnung.XRInvoiceType.Gutschrift, d.InvType)
        ' CreditedQuantity is taken as the line quantity, 2.
        Assert.Equal(2.0, pos.Single().Quantity)
        ' The hex reference becomes "ü", and the tab from the trailing decimal reference is
        ' dropped.
        Assert.Equal("Rückgabe", d.Memo)
        ' 20.90 comes from the second TaxTotal and equals 19 × 1.1; the first TaxTotal supplies
        ' the 19.
        Assert.Equal({19.0, 20.9}, {s.SumInvoiceTax, s.SumTaxCurrency})
        ' The ISO date of TaxExchangeRate comes back as day.month.year, while the rate stays the
        ' string "1.1".
        Assert.Equal({"EUR", "USD", "1.1", "29.02.2024"}, {d.SourceCurrencyCode, d.TargetCurrencyCode, d.ConversionRate, d.ConversionDate})
        Assert.True(shown)
        Dim page = File.ReadAllText(Path.Combine(Dir, "gs.html"))
        ' The page formats the USD tax amount with a comma, yet shows the rate as written with a
        ' point.
        Assert.Contains("20,90 USD", page)
        Assert.Contains("Währungsumrechnung", page)
        Assert.Contains("1.1", page)
    End Sub

End Class
