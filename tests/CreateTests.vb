Imports System.Globalization
Imports System.Xml
Imports XR = norteRex.XRechnung
Imports E = norteRex.XRechnung.XRErrCode

' Creating an invoice through the library (L2-L5, D6): records, positions, charges, attachments,
' totals and the UBL/CII writers, all in demo mode.
Public Class CreateTests

    ''' <summary>
    ''' Namespace prefix/URI pairs for Reader, in the order the UBL XPaths below use them: "cac" for
    ''' aggregate elements and "cbc" for basic elements.
    ''' </summary>
    Private Shared ReadOnly Ubl As String() = {"cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2", "cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"}

    ' Valid records as the demo program sets them; fmt 0 = UBL, 1 = CII.
    Private Shared Function NewInvoice(fmt As Integer) As XR
        Dim x As New XR("DEMO")
        x.SetProperty("XmlFormat", fmt)
        Assert.True(x.SetInvoiceData("R-1", "01.03.2024", DeliveryDate:="01.03.2024", PaymentDate:="15.03.2024", BuyerReference:="Leitweg-ID"))
        Assert.True(x.SetSellerData("Max", CreditorNo:="K-1", VATRegistrationID:="DE123456789", SellerEMail:="a@b.example", ContactName:="Max", ContactEMail:="a@b.example", ContactPhone:="0123"))
        Assert.True(x.SetCustomerData("Kunde <A&B>", CustomerEMail:="k@k.example", PostalLine1:="Hauptstr. 1", PostalZipCode:="10115", PostalCity:="Berlin", PostalCountryCode:="DE"))
        Assert.True(x.SetPaymentData("58", "Max", "DE02120300000000202051", "BYLADEM1001"))
        Return x
    End Function

    ''' <summary>
    ''' The arguments after the document must come in prefix/URI pairs; an odd count makes
    ''' prefixAndUri(i + 1) run past the end.
    ''' </summary>
    Private Shared Function Reader(doc As XmlDocument, ParamArray prefixAndUri() As String) As Func(Of String, String)
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        For i = 0 To prefixAndUri.Length - 1 Step 2 : ns.AddNamespace(prefixAndUri(i), prefixAndUri(i + 1)) : Next
        ' The returned reader joins the trimmed inner text of every match with "|", in document
        ' order, so repeated elements compare as one string such as "1|2"; no match gives "".
        Return Function(p) String.Join("|", doc.SelectNodes(p, ns).Cast(Of XmlNode).Select(Function(n) n.InnerText.Trim()))
    End Function

    ''' <summary>
    ''' Uses the invariant culture because XML amounts use "." as the decimal separator; a German
    ''' culture would read "145.62" as 14562.
    ''' </summary>
    Private Shared Function Num(s As String) As Double
        Return Double.Parse(s, CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub CreateFileWritesUbl()
        ' GetTempFileName creates an empty file, which CreateFile then overwrites; the file is
        ' deleted as soon as it has been loaded.
        Dim f = Path.GetTempFileName()
        Dialogs.Run(Sub()
                        Dim x = NewInvoice(0)
                        ' Quantity 2 at 50 gives a line of 100 at 19 %, and the next position adds
                        ' 40 at 7 %, so the line total is 140.
                        Assert.True(x.AddPosition("Beratung", Quantity:=2, UnitCode:="HUR", PricePerUnitNet:=50, TaxCategoryCode:="S", TaxPercentage:=19, ArticleText:="Text" & vbCrLf & "mehr"))
                        Assert.True(x.AddPosition("Buch", Quantity:=1, PricePerUnitNet:=40, TaxCategoryCode:="S", TaxPercentage:=7))
                        ' False with 10 and category "*" is checked below as a 10 % allowance that
                        ' the library splits over every tax category of the positions.
                        Assert.True(x.AddCharge(False, 10, ReasonText:="Rabatt", TaxCategoryCode:="*"))
                        x.SetProperty("PrepaidAmount", 50.0)
                        Assert.True(x.CreateFile(f), x.ErrText)
                    End Sub)
        Dim doc As New XmlDocument
        doc.Load(f)
        File.Delete(f)
        Dim v = Reader(doc, Ubl)
        ' The supplier's party name is not the name passed to SetSellerData, so it is checked
        ' against the text the library writes in demo mode.
        Assert.Equal("Software-Entwicklung & Vertrieb", v("//cac:AccountingSupplierParty//cac:PartyName/cbc:Name"))
        ' The "<" and "&" must survive escaping by the writer and unescaping by the parser to
        ' compare equal here.
        Assert.Equal("Kunde <A&B>", v("//cac:AccountingCustomerParty//cbc:RegistrationName"))
        Assert.Equal("1|2", v("//cac:InvoiceLine/cbc:ID"))
        ' The CR LF put into ArticleText comes back as a single LF.
        Assert.Equal("Text" & vbLf & "mehr", v("//cac:InvoiceLine/cbc:Note"))
        ' the 10 % "*" allowance spread over 100 at 19 % and 40 at 7 %
        Assert.Equal("10|4", v("/*/cac:AllowanceCharge/cbc:Amount"))
        Assert.Equal("S|S", v("/*/cac:AllowanceCharge/cac:TaxCategory/cbc:ID"))
        Dim sums = {"LineExtensionAmount", "TaxExclusiveAmount", "TaxInclusiveAmount", "AllowanceTotalAmount", "PrepaidAmount", "PayableAmount"}.Select(Function(t) Num(v("//cac:LegalMonetaryTotal/cbc:" & t)))
        ' Traced: 140 lines less 14 allowance gives 126; tax is 90 × 19 % = 17,10 plus 36 × 7 % =
        ' 2,52, so 145,62 inclusive; less 50 prepaid leaves 95,62.
        Assert.Equal({140, 126, 145.62, 14, 50, 95.62}, sums)
    End Sub

    <Fact>
    Public Sub CreateFileWritesCii()
        Dim doc As XmlDocument = Nothing
        Dialogs.Run(Sub()
                        Dim x = NewInvoice(1)
                        ' Traced: 2 × 60 = 120, less the 10 % line discount, gives the 108 checked
                        ' as LineTotalAmount below.
                        Assert.True(x.AddPosition("Beratung", Quantity:=2, PricePerUnitNet:=60, TaxCategoryCode:="S", TaxPercentage:=19, DiscountPercentage:=10))
                        ' Passed as a String here and as a Double in the UBL test; both reach the
                        ' totals as 50.
                        x.SetProperty("PrepaidAmount", "50")
                        ' An empty path still builds the document in XMLDoc, so this test reads
                        ' the result without a file.
                        Assert.True(x.CreateFile(""), x.ErrText)
                        doc = x.XMLDoc
                    End Sub)
        Dim v = Reader(doc, "ram", "urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100")
        Assert.Equal("Software-Entwicklung & Vertrieb", v("//ram:SellerTradeParty//ram:TradingBusinessName"))
        Assert.Equal("Kunde <A&B>", v("//ram:BuyerTradeParty/ram:Name"))
        Assert.Equal("1", v("//ram:IncludedSupplyChainTradeLineItem//ram:LineID"))
        ' the seller's creditor number has no scheme: ram:ID, not GlobalID
        Assert.Equal("K-1|", v("//ram:SellerTradeParty/ram:ID") & "|" & v("//ram:SellerTradeParty/ram:GlobalID"))
        Assert.Equal("108", v("//ram:SpecifiedTradeSettlementLineMonetarySummation/ram:LineTotalAmount"))
        Dim sums = {"TaxBasisTotalAmount", "TaxTotalAmount", "GrandTotalAmount", "TotalPrepaidAmount", "DuePayableAmount"}.Select(Function(t) Num(v("//ram:SpecifiedTradeSettlementHeaderMonetarySummation/ram:" & t)))
        ' 108 × 19 % = 20,52 tax and 128,52 grand total; less 50 prepaid leaves 78,52 due.
        Assert.Equal({108, 20.52, 128.52, 50, 78.52}, sums)
    End Sub

    <Fact>
    Public Sub TotalsWithLineDiscountStarAllowanceRoundingAndPrepaid()
        Dim s As XR.InvoiceSum = Nothing, first As Double() = Nothing, p As XR.InvoicePos = Nothing
        Dialogs.Run(Sub()
                        Dim x As New XR("DEMO")
                        x.AddPosition("A", Quantity:=2, PricePerUnitNet:=50, TaxCategoryCode:="S", TaxPercentage:=19, DiscountPercentage:=10)
                        x.AddPosition("B", Quantity:=1, PricePerUnitNet:=40, TaxCategoryCode:="S", TaxPercentage:=7)
                        x.AddCharge(False, 10, TaxCategoryCode:="*")
                        ' A target total of 135 is set against a computed gross of 134,91, so the
                        ' 0,09 difference lands in SumRounding.
                        x.SetProperty("InvTotalAmount", 135.0)
                        ' Read before DoCalc is called, so XRInvoiceSum already returns the
                        ' current allowance and net sums at this point.
                        first = {x.XRInvoiceSum().SumAllowance, x.XRInvoiceSum().SumInvoiceNet}
                        ' a fixed discount comes off the unit price once, however often the line is checked
                        p = New XR.InvoicePos("C", Quantity:=3, PricePerUnitNet:=10, TaxCategoryCode:="S", TaxPercentage:=19, DiscountAmountNet:=1.5)
                        ' Called twice on purpose: a second call must not take the 1,50 off again,
                        ' which would give 7 instead of 8,5.
                        p.ValidateData() : p.ValidateData()
                        x.SetProperty("PrepaidAmount", 20.0)
                        x.DoCalc()
                        s = x.XRInvoiceSum()
                    End Sub)
        ' lines 90 + 40; allowance 9 + 4; groups 81 (+15,39) and 36 (+2,52); 135 asked for gives 0,09 rounding
        Assert.Equal({13, 117}, first)
        ' 10 − 1,50 = 8,50 per unit, times 3 gives 25,50.
        Assert.Equal({8.5, 25.5}, {p.PricePerUnitNet, p.SumNet})
        ' Payable is the requested 135 less 20 prepaid, so 115, not 134,91 − 20.
        Assert.Equal({130, 13, 117, 17.91, 134.91, 0.09, 20, 115},
                     {s.SumInvPosNet, s.SumAllowance, s.SumInvoiceNet, s.SumInvoiceTax, s.SumInvoiceGross, Math.Round(s.SumRounding, 2), s.SumPrepaid, s.SumPayable})
    End Sub

    <Fact>
    Public Sub StarAllowanceSpreadUnderVatRuleAndBadChargeCategory()
        Dim s As XR.InvoiceSum = Nothing, cats = "", err As E, txt = ""
        Dialogs.Run(Sub()
                        Dim x As New XR("DEMO")
                        ' "X" is refused with ErrorXRChargeTaxCategory before any position exists;
                        ' ErrCode and ErrText are saved right away, before later calls can change
                        ' them.
                        Assert.False(x.AddCharge(True, AmountNet:=5, TaxCategoryCode:="X", TaxPercentage:=19))
                        err = x.ErrCode : txt = x.ErrText
                        ' Set before the position and the "*" allowance are added, so the spread
                        ' uses this rule.
                        x.SetProperty("VATRule", XR.XRVATRules.isVATnotApplicable)
                        x.AddPosition("A", Quantity:=1, PricePerUnitNet:=100, TaxCategoryCode:="S", TaxPercentage:=19)
                        Assert.True(x.AddCharge(False, 10, TaxCategoryCode:="*"))
                        x.DoCalc()
                        s = x.XRInvoiceSum()
                        cats = String.Join("|", x.XRChargeAllowances().Cast(Of XR.ChargeAllowance).Select(Function(c) c.TaxCategoryCode & c.AmountNet))
                    End Sub)
        Assert.Equal(E.ErrorXRChargeTaxCategory, err)
        Assert.Contains("(Nachlass/Aufschlag)", txt)
        ' Under this VAT rule the whole 10 goes to a single "K" entry, while the original "*"
        ' entry stays in the list with amount 0.
        Assert.Equal("*0|K10", cats)
        ' No tax is added, so 100 − 10 = 90 is net and payable alike.
        Assert.Equal({10, 90, 0, 90}, {s.SumAllowance, s.SumInvoiceNet, s.SumInvoiceTax, s.SumPayable})
    End Sub

    <Fact>
    Public Sub AttachmentsTakeOdsAndSeveralUrlOnlyEntries()
        Dim ods = Path.Combine(Path.GetTempPath(), "Liste.ods"), res As New List(Of Object), doc As XmlDocument = Nothing
        ' The content is only a placeholder; the checks below look at the ID and the mimeCode
        ' taken from the ".ods" extension.
        File.WriteAllText(ods, "x")
        Dialogs.Run(Sub()
                        Dim x = NewInvoice(0)
                        x.AddPosition("A", Quantity:=1, PricePerUnitNet:=10, TaxCategoryCode:="S", TaxPercentage:=19)
                        res.Add(x.AddAttachment(ods, "Liste"))
                        ' Entries with only an ID and an external URL need no file, and two of
                        ' them are both accepted.
                        res.Add(x.AddAttachment(ID:="U1", ExternalURL:="https://a.example/1"))
                        res.Add(x.AddAttachment(ID:="U2", ExternalURL:="https://a.example/2"))
                        ' The same file added a second time is refused, and ErrCode records it as
                        ' a duplicate file name.
                        res.Add(x.AddAttachment(ods)) : res.Add(x.ErrCode)
                        x.CreateFile("")
                        doc = x.XMLDoc
                    End Sub)
        File.Delete(ods)
        Assert.Equal(New Object() {True, True, True, False, E.ErrorXRAttachmentDuplicateFilename}, res)
        Dim v = Reader(doc, Ubl)
        ' The refused duplicate adds no fourth reference.
        Assert.Equal("Liste|U1|U2", v("//cac:AdditionalDocumentReference/cbc:ID"))
        ' Only the first element carrying a mimeCode is checked, which is the embedded .ods.
        Assert.Equal("application/vnd.oasis.opendocument.spreadsheet", doc.SelectSingleNode("//*[@mimeCode]").Attributes("mimeCode").Value)
    End Sub

    <Fact>
    Public Sub HalfCentTaxRoundsAwayFromZero()
        Dim s As XR.InvoiceSum = Nothing
        Dialogs.Run(Sub()
                        Dim x As New XR("DEMO")
                        ' 20,50 × 19 % = 3,895 and 14,50 × 7 % = 1,015.
                        x.AddPosition("A", Quantity:=1, PricePerUnitNet:=20.5, TaxCategoryCode:="S", TaxPercentage:=19)
                        x.AddPosition("B", Quantity:=1, PricePerUnitNet:=14.5, TaxCategoryCode:="S", TaxPercentage:=7)
                        x.DoCalc()
                        s = x.XRInvoiceSum()
                    End Sub)
        ' 3,895 and 1,015 are held just below the half as Double
        Assert.Equal({35, 4.92, 39.92}, {s.SumInvoiceNet, s.SumInvoiceTax, s.SumInvoiceGross})
        ' fnRound also rounds a negative half away from zero: −3,895 becomes −3,90, not −3,89.
        Assert.Equal(-3.9, norteRex.modBasic.fnRound(-20.5 / 100 * 19))
    End Sub

    <Fact>
    Public Sub BadInputGivesItsErrorCode()
        Dim codes As New List(Of E)
        Dialogs.Run(Sub()
                        Dim x = NewInvoice(0)
                        ' Six positions of 60 each; the last of these calls leaves
                        ' ErrorXRPositionLimitExceeded in ErrCode.
                        For i = 1 To 6
                            x.AddPosition("P" & i, Quantity:=1, PricePerUnitNet:=60, TaxCategoryCode:="S", TaxPercentage:=19)
                        Next
                        ' ErrCode is read right after each call, so each entry in codes belongs to
                        ' exactly one call.
                        codes.Add(x.ErrCode)
                        x.CreateFile("") : codes.Add(x.ErrCode)
                        x.SetInvoiceData("", "01.03.2024", BuyerReference:="L") : codes.Add(x.ErrCode)
                        ' "max.example" has no "@"; the code recorded for this call is the e-mail
                        ' error.
                        x.SetSellerData("Max", VATRegistrationID:="DE1", SellerEMail:="max.example") : codes.Add(x.ErrCode)
                        x.SetPaymentData("58", "Max") : codes.Add(x.ErrCode)
                    End Sub)
        Assert.Equal(New E() {E.ErrorXRPositionLimitExceeded, E.ErrorXRCreateTotalAmount, E.ErrorXRRechDataRechNr, E.ErrorXRSellerEMail, E.ErrorXRPaymentIBAN}, codes.ToArray())
    End Sub

End Class
