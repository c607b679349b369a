' Reading CII invoices back (ReadXml_CII): ReadFile and ShowXRechnung on a file made by CreateFile.
Imports System.FormattableString
Imports XR = norteRex.XRechnung

''' <summary>
''' xUnit makes a new instance for each test and calls Dispose after it, so every test writes into
''' its own Tmp folder and leaves nothing behind.
''' </summary>
Public Class ReadCiiTests
    Implements IDisposable

    Private ReadOnly Tmp As String = Path.Combine(Path.GetTempPath(), "readcii-" & Guid.NewGuid().ToString("N"))

    ' Fills the records as frmXRCreate.DoCreateXRechnung does and writes a CII file. The paths
    ' use "\" as on Windows: Attachment takes the file name after the last "\" (MONO_IOMAP maps it).
    Private Function MakeCii(debitorNo As String) As String
        Directory.CreateDirectory(Tmp)
        ' Writes a few fixed bytes as the attachment; ShowOfCiiFileWritesPageAndAttachmentBesideIt
        ' compares the copy written beside the page byte for byte with this file.
        File.WriteAllBytes(Tmp & "\beleg.pdf", {37, 80, 68, 70, 45, 49, 10})
        Dim x As New XR("DEMO")
        ' XmlFormat 1 makes CreateFile write CII; 0 would give UBL, as MakeXml in ZUGFeRDTests
        ' uses it.
        x.SetProperty("XmlFormat", 1)
        Assert.True(x.SetInvoiceData(New XR.InvoiceData With {.InvNo = "R-2024-17", .InvDate = "15.03.2024", .DeliveryDate = "14.03.2024",
            .PaymentDate = "29.03.2024", .BillingDateFrom = "01.03.2024", .BillingDateTo = "14.03.2024", .OrderNo = "B-55", .BuyerReference = "04011000-12345-67",
            .ProjectNo = "P-9", .ContractNo = "V-1", .SalesOrderID = "A-77", .Memo = "Erste Zeile" & vbCr & "Zweite Zeile", .PrevInvNo = "R-2024-01", .PrevInvDate = "01.02.2024"}))
        Assert.True(x.SetSellerData(New XR.SellerData With {.SellerName = "Firma", .CreditorNo = "K-1", .TradeNo = "HRB 1234", .VATRegistrationID = "DE123456789",
            .TaxRegistrationNo = "12/345/67890", .TradeAgreement = "GmbH", .SellerEMail = "info@muster.de", .PostalLine1 = "Weg 1", .PostalZipCode = "1", .PostalCity = "Ort",
            .PostalCountryCode = "DE", .ContactName = "Erika Muster", .ContactEMail = "erika@muster.de", .ContactPhone = "0123-4567"}))
        Assert.True(x.SetCustomerData(New XR.CustomerData With {.CustomerName = "Stadt Beispiel", .TradeName = "Bauamt", .DebitorNo = debitorNo, .TradeNo = "HRA 99",
            .VATRegistrationID = "DE987654321", .CustomerEMail = "rechnung@beispiel.de", .PostalLine1 = "Rathausplatz 2", .PostalZipCode = "54321", .PostalCity = "Beispielstadt",
            .PostalCountryCode = "DE", .ContactName = "Hans Amt", .ContactEMail = "hans@beispiel.de", .ContactPhone = "0987-654"}))
        Assert.True(x.SetDeliveryData(New XR.DeliveryData With {.RecipientName = "Lager Nord", .PostalLine1 = "Industriestr. 5", .PostalZipCode = "54322",
            .PostalCity = "Beispielstadt", .PostalCountryCode = "AT", .DeliveryLocation = "LOC-1"}))
        Assert.True(x.SetPaymentData(New XR.PaymentData With {.Code = "58", .AccountName = "Max Mustermann", .IBAN = "DE02120300000000202051", .BIC = "BYLADEM1001",
            .UsageDescr = "R-2024-17", .PaymentTerm = "Zahlbar innerhalb 14 Tagen"}))
        Assert.True(x.AddPosition(New XR.InvoicePos With {.ArticleName = "Beratung", .ArticleNo = "A-1", .ArticlePos = "10", .ArticleDescr = "Fachberatung",
            .ArticleText = "laut Angebot", .Quantity = 2, .UnitCode = "HUR", .PricePerUnitNet = 40, .TaxCategoryCode = "S", .TaxPercentage = 19, .DateFrom = "01.03.2024",
            .DateTo = "07.03.2024", .DiscountPercentage = 10, .DiscountReason = "Treuerabatt", .ItemStdID = "4012345000009", .ItemStdIDScheme = "0160",
            .ItemBuyersID = "K-77", .ItemClassID = "43211503", .ItemClassIDScheme = "TST", .ItemOriginCountry = "DE"}))
        Assert.True(x.AddPosition(New XR.InvoicePos With {.ArticleName = "Kabel", .ArticleNo = "A-2", .Quantity = 3, .UnitCode = "C62", .PricePerUnitNet = 10,
            .TaxCategoryCode = "S", .TaxPercentage = 7, .DiscountAmountNet = 1.5}))
        ' Tax category "*" spreads this 4 % allowance over every tax group: it reads back as 2.88
        ' on 72 at 19 % and 1.02 on 25.5 at 7 %.
        Assert.True(x.AddCharge(New XR.ChargeAllowance With {.ReasonText = "Skonto", .Percentage = 4, .TaxCategoryCode = "*"}))
        Assert.True(x.AddAttachment(New XR.Attachment With {.Filename = Tmp & "\beleg.pdf", .ID = "Beleg-1", .Description = "Lieferschein"}))
        ' ErrText serves as the assertion message, so a failed write shows the library's reason.
        Assert.True(x.CreateFile(Tmp & "\rechnung.xml"), x.ErrText)
        Return Tmp & "\rechnung.xml"
    End Function

    <Fact>
    Public Sub CiiFileReadsBackIntoTheGetData()
        Dim x As XR = Nothing, ok As Boolean
        Dialogs.Run(Sub()
                        Dim xml = MakeCii("")
                        ' The writer knows no tax currency; one is added as other producers write it.
                        File.WriteAllText(xml, File.ReadAllText(xml).
                            Replace("<ram:InvoiceCurrencyCode>", "<ram:TaxCurrencyCode>USD</ram:TaxCurrencyCode><ram:InvoiceCurrencyCode>").
                            Replace("<ram:SpecifiedTradeSettlementPaymentMeans>", "<ram:TaxApplicableTradeCurrencyExchange><ram:SourceCurrencyCode>EUR</ram:SourceCurrencyCode><ram:TargetCurrencyCode>USD</ram:TargetCurrencyCode><ram:ConversionRate>1.087</ram:ConversionRate><ram:ConversionRateDateTime><udt:DateTimeString format=""102"">20240320</udt:DateTimeString></ram:ConversionRateDateTime></ram:TaxApplicableTradeCurrencyExchange><ram:SpecifiedTradeSettlementPaymentMeans>").
                            Replace("<ram:GrandTotalAmount>", "<ram:TaxTotalAmount currencyID=""USD"">16.13</ram:TaxTotalAmount><ram:GrandTotalAmount>"))
                        ' A fresh instance reads the file, so every value asserted below comes
                        ' from the XML and not from the records MakeCii filled.
                        x = New XR("DEMO")
                        ok = x.ReadFile(xml)
                    End Sub)
        Assert.True(ok)
        Dim d = x.GetInvoiceData
        ' VB strings have no escape sequences, so the memo is expected with a literal backslash
        ' and "n" where vbCr was written; the exchange date given in format 102 comes back as
        ' day.month.year.
        Assert.Equal({"R-2024-17", "Rechnung", "15.03.2024", "14.03.2024", "29.03.2024", "01.03.2024", "14.03.2024", "B-55", "04011000-12345-67", "P-9", "V-1", "A-77",
                      "Erste Zeile\nZweite Zeile", "R-2024-01", "01.02.2024", "EUR", "USD", "EUR", "USD", "1.087", "20.03.2024"},
                     {d.InvNo, d.InvType.ToString(), d.InvDate, d.DeliveryDate, d.PaymentDate, d.BillingDateFrom, d.BillingDateTo, d.OrderNo, d.BuyerReference, d.ProjectNo,
                      d.ContractNo, d.SalesOrderID, d.Memo, d.PrevInvNo, d.PrevInvDate, d.CurrencyCode, d.TaxCurrencyCode, d.SourceCurrencyCode, d.TargetCurrencyCode,
                      d.ConversionRate, d.ConversionDate})
        ' The demo licence replaces the seller's name and address (its trade name is left out:
        ' the "&" in it is escaped twice on writing).
        Dim s = x.GetSellerData
        Assert.Equal({"Max Mustermann", "K-1", "HRB 1234", "DE123456789", "12/345/67890", "GmbH", "info@muster.de", "Musterstraße 1", "12345", "Musterstadt", "DE",
                      "Erika Muster", "0123-4567", "erika@muster.de"},
                     {s.SellerName, s.CreditorNo, s.TradeNo, s.VATRegistrationID, s.TaxRegistrationNo, s.TradeAgreement, s.SellerEMail, s.PostalLine1, s.PostalZipCode,
                      s.PostalCity, s.PostalCountryCode, s.ContactName, s.ContactPhone, s.ContactEMail})
        ' Without a debitor number the legal organisation's ID is the buyer's first ram:ID.
        Dim c = x.GetCustomerData
        Assert.Equal({"Stadt Beispiel", "Bauamt", "", "HRA 99", "DE987654321", "rechnung@beispiel.de", "Rathausplatz 2", "54321", "Beispielstadt", "DE",
                      "Hans Amt", "0987-654", "hans@beispiel.de"},
                     {c.CustomerName, c.TradeName, c.DebitorNo, c.TradeNo, c.VATRegistrationID, c.CustomerEMail, c.PostalLine1, c.PostalZipCode, c.PostalCity,
                      c.PostalCountryCode, c.ContactName, c.ContactPhone, c.ContactEMail})
        Dim l = x.GetDeliveryData
        ' The delivery country "AT" differs from the buyer's "DE", so this proves the country is
        ' taken from the delivery address itself.
        Assert.Equal({"Lager Nord", "LOC-1", "Industriestr. 5", "54322", "Beispielstadt", "AT"},
                     {l.RecipientName, l.DeliveryLocation, l.PostalLine1, l.PostalZipCode, l.PostalCity, l.PostalCountryCode})
        Dim z = x.GetPaymentData
        ' Single also asserts there is exactly one payment term, and its date equals the
        ' PaymentDate set with the invoice data.
        Assert.Equal({"58", "DE02120300000000202051", "BYLADEM1001", "Max Mustermann", "R-2024-17", "Zahlbar innerhalb 14 Tagen", "29.03.2024"},
                     {z.Code, z.IBAN, z.BIC, z.AccountName, z.UsageDescr, z.PaymentTerm, x.GetPaymentTerm.Single().PaymentDate})
        ' Line 1 has a percentage discount (line allowance), line 2 a fixed one (gross price).
        Assert.Equal({"1|Beratung|A-1|10|Fachberatung|laut Angebot|2 HUR|40.00|S 19|01.03.2024-07.03.2024|10% 8 von 80.00 Treuerabatt|72|4012345000009 0160 K-77 43211503 TST DE",
                      "2|Kabel|A-2||||3 C62|8.50|S 7|-|0% 1.5 von 10.00 |25.5|     "},
                     x.GetInvoicePos.Select(Function(p) Invariant($"{p.PosNr}|{p.ArticleName}|{p.ArticleNo}|{p.ArticlePos}|{p.ArticleDescr}|{p.ArticleText}|{p.Quantity} {p.UnitCode}|{p.PricePerUnitOrg}|{p.TaxCategoryCode} {p.TaxPercentage}|{p.DateFrom}-{p.DateTo}|{p.DiscountPercentage}% {p.DiscountAmountNet} von {p.BaseAmountOrg} {p.DiscountReason}|{p.SumNet}|{p.ItemStdID} {p.ItemStdIDScheme} {p.ItemBuyersID} {p.ItemClassID} {p.ItemClassIDScheme} {p.ItemOriginCountry}")))
        ' The "*" allowance was spread over both tax groups.
        Assert.Equal({"False 4% 2.88 von 72 Skonto S 19", "False 4% 1.02 von 25.5 Skonto S 7"},
                     x.GetChargeAllowance.Select(Function(a) Invariant($"{a.Indicator} {a.Percentage}% {a.AmountNet} von {a.BaseNet} {a.ReasonText} {a.TaxCategoryCode} {a.TaxPercentage}")))
        ' Tax groups after the allowance: 72 − 2.88 = 69.12 at 19 % gives 13.1328, kept as 13.13;
        ' 25.5 − 1.02 = 24.48 at 7 % gives 1.7136, kept as 1.71. Invariant formatting keeps the
        ' point as decimal separator.
        Assert.Equal({"S 19 69.12 13.13", "S 7 24.48 1.71"}, x.GetTaxPos.Select(Function(t) Invariant($"{t.TaxCategoryCode} {t.TaxPercentage} {t.SumNet} {t.SumTax}")))
        Dim m = x.GetInvoiceSum
        ' 97.5 = 72 + 25.5, allowance 3.9 = 2.88 + 1.02, net 93.6, tax 14.84 = 13.13 + 1.71, gross
        ' 108.44; 16.13 is the USD tax amount added to the file, which is 14.84 × 1.087 rounded.
        Assert.Equal(New Double() {97.5, 0, 3.9, 93.6, 14.84, 16.13, 108.44, 108.44},
                     {m.SumInvPosNet, m.SumCharge, m.SumAllowance, m.SumInvoiceNet, m.SumInvoiceTax, m.SumTaxCurrency, m.SumInvoiceGross, m.SumPayable})
        Dim f = x.GetAttachment.Single()
        ' File holds only the name after the last "\" of the path given to AddAttachment, while
        ' Filename, the source path, comes back empty from reading.
        Assert.Equal({"Beleg-1", "Lieferschein", "beleg.pdf", "application/pdf", ""}, {f.ID, f.Description, f.File, f.MimeCode, f.Filename})
    End Sub

    <Fact>
    Public Sub ShowOfCiiFileWritesPageAndAttachmentBesideIt()
        Dim ok As Boolean
        Dialogs.Run(Sub()
                        ' This time there is a debitor number, which the page must show after
                        ' "Debitorennummer:".
                        Dim xml = MakeCii("D-4711")
                        ' The html subfolder exists before ShowXRechnung writes the page into it,
                        ' so the attachment copy can be compared against the source in Tmp.
                        Directory.CreateDirectory(Path.Combine(Tmp, "html"))
                        ok = New XR("DEMO").ShowXRechnung(xml, Tmp & "\html\rechnung.html", "", True)
                    End Sub)
        Assert.True(ok)
        ' The attachment lands beside the page in the html folder with the same bytes MakeCii
        ' wrote.
        Assert.Equal(File.ReadAllBytes(Path.Combine(Tmp, "beleg.pdf")), File.ReadAllBytes(Path.Combine(Tmp, "html", "beleg.pdf")))
        Dim page = File.ReadAllText(Path.Combine(Tmp, "html", "rechnung.html"))
        For Each s In {"<title>XRechnung R-2024-17 vom 15.03.2024</title>", "Max Mustermann", "Stadt Beispiel", "Debitorennummer:</td><td>D-4711", "Lieferanschrift:<br />Lager Nord",
                       "Beratung", "Preis<span class='small'> Brutto", "<td width='90px' align='right'>10,00</td>", "108,44 EUR", "Kategorie S<br />7% von 24,48 EUR", "Nachlass</td>", "DE02120300000000202051",
                       "Erste Zeile</p><p", "href=""" & Tmp & "\html\beleg.pdf"""}
            Assert.Contains(s, page)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The Exists check covers a test that failed before MakeCii created the folder; the
        ' recursive delete removes the XML, the attachment and the html folder.
        If Directory.Exists(Tmp) Then Directory.Delete(Tmp, True)
    End Sub

End Class
