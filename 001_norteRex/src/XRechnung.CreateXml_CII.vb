' Builds an invoice as one UN/CEFACT Cross Industry Invoice XML string, appending text in document
' order from the class's fields: invoice header, line items, seller, buyer, delivery, payment, tax
' rows, header allowances or charges, and totals. The helpers AddXml, AddSpace, AddCrLf,
' xmlSetValue, xmlSetWert, xmlSetDateCII and xmlSetBool supply each element's text, indentation
' and value formatting, so this method only decides which blocks appear and in what order. No
' totals are calculated here: line sums, tax rows and header totals are read as already computed,
' so they agree only if whatever filled those fields made them agree. Optional blocks are left out
' when their source text is empty or their amount is zero.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Partial Public Class XRechnung
    Implements IDisposable

#Region "XML-Erzeugung CII"
    ''' <summary>
    ''' Returns the complete document as text. _RechData, _RechOwner, _RechCustomer, _RechZahlung,
    ''' _RechSumme, _RechPos and _SteuerPos are read without any Nothing check, so they must be set
    ''' before the call. _Anlagen, _NachlassPos and _RechDelivery are tested first and may be
    ''' Nothing. The order of the appends fixes the sibling order in the output, and the CII schema
    ''' defines its children as ordered sequences, so moving a block can make the document fail
    ''' validation even though it stays well-formed XML.
    ''' </summary>
    Private Function CreateXml_CII() As String
        Dim strXML As String
        Dim strText As String
        Dim strRest As String
        ' iPos and strRest are used only to split the memo into notes. The counter i is reused by
        ' the line item, attachment, tax and allowance loops.
        Dim iPos As Integer
        Dim i As Integer

        ' The declaration says UTF-8, but the result is a .NET string, so whoever writes it out
        ' has to encode it as UTF-8 for the declaration to hold.
        strXML = "<?xml version=""1.0"" encoding=""utf-8""?>" & AddCrLf()
        ' Every namespace prefix used below is declared here on the root element, including qdt,
        ' which appears only in the previous-invoice date near the end.
        strXML = strXML & "<rsm:CrossIndustryInvoice xmlns:rsm=""urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100"" xmlns:qdt=""urn:un:unece:uncefact:data:standard:QualifiedDataType:100"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:ram=""urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100"" xmlns:udt=""urn:un:unece:uncefact:data:standard:UnqualifiedDataType:100"">" & AddCrLf()

        ' In the demo build, XML comments are placed right after the root start tag and before the
        ' first child element. They do not change the invoice data.
        If IsDemoVersion Then
            strXML = strXML & "<!--XRechnung created by renvefenXRechnung powered by Example Vendor -->" & AddCrLf()
            strXML = strXML & "<!--For more information visit our Website: https://xrechnung.example -->" & AddCrLf()
            strXML = strXML & "<!--Or contact us by E-Mail: info@xrechnung.example -->" & AddCrLf()
        End If

        ' The business process and guideline identifiers are fixed strings and do not depend on
        ' the invoice data. They state which profile the rest of the document is built to satisfy.
        strXML = strXML & "<rsm:ExchangedDocumentContext>" & AddCrLf()
        strXML = strXML & "<ram:BusinessProcessSpecifiedDocumentContextParameter>" & AddCrLf()
        strXML = strXML & AddXml("ram:ID", "urn:fdc:peppol.eu:2017:poacc:billing:01:1.0", 2)
        strXML = strXML & "</ram:BusinessProcessSpecifiedDocumentContextParameter>" & AddCrLf()
        strXML = strXML & "<ram:GuidelineSpecifiedDocumentContextParameter>" & AddCrLf()
        strXML = strXML & AddXml("ram:ID", "urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0", 2)
        strXML = strXML & "</ram:GuidelineSpecifiedDocumentContextParameter>" & AddCrLf()
        strXML = strXML & "</rsm:ExchangedDocumentContext>" & AddCrLf()

        strXML = strXML & "<rsm:ExchangedDocument>" & AddCrLf()
        strXML = strXML & AddXml("ram:ID", xmlSetValue(_RechData.InvNo), 2)
        ' The invoice type is written as its plain numeric text, without going through
        ' xmlSetValue.
        strXML = strXML & AddXml("ram:TypeCode", CStr(_RechData.InvType), 2)

        strXML = strXML & AddSpace(2) & "<ram:IssueDateTime>" & AddCrLf()
        strXML = strXML & AddXml("udt:DateTimeString", xmlSetDateCII(_RechData.InvDate), 4, True, "format=" & QuoteString("102"))
        strXML = strXML & AddSpace(2) & "</ram:IssueDateTime>" & AddCrLf()

        ' The memo is split at carriage returns, and each non-blank piece becomes its own
        ' IncludedNote. The code treats FindString's result as a 1-based position, with 0 meaning
        ' not found. Example: "Line one" & Chr(13) & "Line two" gives iPos 9, so the first note is
        ' "Line one" and the rest is "Line two", which becomes the second note. Trim removes only
        ' spaces, so a piece made of spaces alone is skipped by the length test, as is the empty
        ' piece between two adjacent carriage returns.
        If Len(_RechData.Memo) > 0 Then
            iPos = 0
            strRest = _RechData.Memo
            Do
                iPos = FindString(strRest, Chr(13))
                If iPos > 0 Then
                    strText = Trim(Left$(strRest, iPos - 1))
                    strRest = Mid$(strRest, iPos + 1)
                Else
                    strText = Trim(strRest)
                    strRest = ""
                End If
                If Len(strText) > 0 Then
                    strXML = strXML & AddSpace(2) & "<ram:IncludedNote>" & AddCrLf()
                    strXML = strXML & AddXml("ram:Content", xmlSetValue(strText), 4)
                    strXML = strXML & AddSpace(2) & "</ram:IncludedNote>" & AddCrLf()
                End If
            Loop While Len(strRest) > 0
        End If
        strXML = strXML & "</rsm:ExchangedDocument>" & AddCrLf()

        strXML = strXML & "<rsm:SupplyChainTradeTransaction>" & AddCrLf()

        '*** add Invoice Item / Position ***
        Dim cPos As InvoicePos
        ' _RechPos is read with 1-based indexes. The LineID written for each item is the loop
        ' counter, so items are numbered 1, 2, 3 in collection order regardless of ArticlePos.
        For i = 1 To _RechPos.Count
            ' CType throws InvalidCastException if an entry in the collection is not an
            ' InvoicePos, and that aborts the whole document.
            cPos = CType(_RechPos.Item(i), InvoicePos)
            strXML = strXML & AddSpace(2) & "<ram:IncludedSupplyChainTradeLineItem>" & AddCrLf()
            strXML = strXML & AddSpace(4) & "<ram:AssociatedDocumentLineDocument>" & AddCrLf()
            strXML = strXML & AddXml("ram:LineID", CStr(i), 6)
            If Len(cPos.ArticleText) > 0 Then
                strXML = strXML & AddSpace(6) & "<ram:IncludedNote>" & AddCrLf()
                strXML = strXML & AddXml("ram:Content", xmlSetValue(cPos.ArticleText), 8)
                strXML = strXML & AddSpace(6) & "</ram:IncludedNote>" & AddCrLf()
            End If
            strXML = strXML & AddSpace(4) & "</ram:AssociatedDocumentLineDocument>" & AddCrLf()
            strXML = strXML & AddSpace(4) & "<ram:SpecifiedTradeProduct>" & AddCrLf()
            ' GlobalID is written only when both the identifier and its scheme are present. An
            ' identifier without a scheme is silently left out, and so is a scheme without an
            ' identifier.
            If Len(cPos.ItemStdID) > 0 And Len(cPos.ItemStdIDScheme) > 0 Then
                strXML = strXML & AddXml("ram:GlobalID", xmlSetValue(cPos.ItemStdID), 6, True, "schemeID=" & QuoteString(cPos.ItemStdIDScheme))
            End If
            ' The seller article number, name and description are written for every item, even
            ' when empty. What an empty value produces is up to AddXml.
            strXML = strXML & AddXml("ram:SellerAssignedID", xmlSetValue(cPos.ArticleNo), 6)
            If Len(cPos.ItemBuyersID) > 0 Then
                strXML = strXML & AddXml("ram:BuyerAssignedID", xmlSetValue(cPos.ItemBuyersID), 6)
            End If
            strXML = strXML & AddXml("ram:Name", xmlSetValue(cPos.ArticleName), 6)
            strXML = strXML & AddXml("ram:Description", xmlSetValue(cPos.ArticleDescr), 6)
            ' The classification block needs both a class code and its list identifier; otherwise
            ' it is omitted entirely.
            If Len(cPos.ItemClassID) > 0 And Len(cPos.ItemClassIDScheme) > 0 Then
                strXML = strXML & AddSpace(6) & "<ram:DesignatedProductClassification>" & AddCrLf()
                strXML = strXML & AddXml("ram:ClassCode", xmlSetValue(cPos.ItemClassID), 6, True, "listID=" & QuoteString(cPos.ItemClassIDScheme))
                strXML = strXML & AddSpace(6) & "</ram:DesignatedProductClassification>" & AddCrLf()
            End If
            If Len(cPos.ItemOriginCountry) > 0 Then
                strXML = strXML & AddSpace(6) & "<ram:OriginTradeCountry>" & AddCrLf()
                strXML = strXML & AddXml("ram:ID", xmlSetValue(cPos.ItemOriginCountry), 6)
                strXML = strXML & AddSpace(6) & "</ram:OriginTradeCountry>" & AddCrLf()
            End If
            strXML = strXML & AddSpace(4) & "</ram:SpecifiedTradeProduct>" & AddCrLf()
            strXML = strXML & AddSpace(4) & "<ram:SpecifiedLineTradeAgreement>" & AddCrLf()
            ' ArticlePos is emitted as the buyer's order line reference, not as the LineID.
            If Len(cPos.ArticlePos) > 0 Then
                strXML = strXML & AddSpace(6) & "<ram:BuyerOrderReferencedDocument>" & AddCrLf()
                strXML = strXML & AddXml("ram:LineID", xmlSetValue(cPos.ArticlePos), 8)
                strXML = strXML & AddSpace(6) & "</ram:BuyerOrderReferencedDocument>" & AddCrLf()
            End If
            ' A fixed per-unit discount and a percentage discount are handled in mutually
            ' exclusive ways. With DiscountAmountNet > 0 and DiscountPercentage = 0, the price
            ' block shows the gross unit price BaseAmount plus the allowance, followed by the net
            ' price. Example: BaseAmount 10.00 and DiscountAmountNet 1.50 would normally go with
            ' PricePerUnitNet 8.50. The net price is taken as stored, not derived here.
            If cPos.DiscountAmountNet > 0 And cPos.DiscountPercentage = 0 Then
                strXML = strXML & AddSpace(6) & "<ram:GrossPriceProductTradePrice>" & AddCrLf()
                strXML = strXML & AddXml("ram:ChargeAmount", xmlSetWert(cPos.BaseAmount, _PosDecimals, False), 8)
                strXML = strXML & AddSpace(8) & "<ram:AppliedTradeAllowanceCharge>" & AddCrLf()
                strXML = strXML & AddSpace(10) & "<ram:ChargeIndicator>" & AddCrLf()
                strXML = strXML & AddXml("udt:Indicator", xmlSetBool(False), 12)
                strXML = strXML & AddSpace(10) & "</ram:ChargeIndicator>" & AddCrLf()
                strXML = strXML & AddXml("ram:ActualAmount", xmlSetWert(cPos.DiscountAmountNet, _PosDecimals, False), 10)
                strXML = strXML & AddSpace(8) & "</ram:AppliedTradeAllowanceCharge>" & AddCrLf()
                strXML = strXML & AddSpace(6) & "</ram:GrossPriceProductTradePrice>" & AddCrLf()
            End If
            ' The net unit price is always written, whether or not a gross price block came before
            ' it. Prices use _PosDecimals decimals, while the line and header totals below use 2.
            strXML = strXML & AddSpace(6) & "<ram:NetPriceProductTradePrice>" & AddCrLf()
            strXML = strXML & AddXml("ram:ChargeAmount", xmlSetWert(cPos.PricePerUnitNet, _PosDecimals, False), 8)
            strXML = strXML & AddSpace(6) & "</ram:NetPriceProductTradePrice>" & AddCrLf()
            strXML = strXML & AddSpace(4) & "</ram:SpecifiedLineTradeAgreement>" & AddCrLf()
            strXML = strXML & AddSpace(4) & "<ram:SpecifiedLineTradeDelivery>" & AddCrLf()
            ' The quantity is formatted with 3 decimals, and the item's UnitCode goes into the
            ' unitCode attribute.
            strXML = strXML & AddXml("ram:BilledQuantity", xmlSetWert(cPos.Quantity, 3, True), 6, True, "unitCode=" & QuoteString(cPos.UnitCode))
            strXML = strXML & AddSpace(4) & "</ram:SpecifiedLineTradeDelivery>" & AddCrLf()
            strXML = strXML & AddSpace(4) & "<ram:SpecifiedLineTradeSettlement>" & AddCrLf()
            strXML = strXML & AddSpace(6) & "<ram:ApplicableTradeTax>" & AddCrLf()
            ' The tax type comes from the class-wide _TaxScheme, while the category and rate come
            ' from the item. The same _TaxScheme also fills the header tax rows and the header
            ' allowance tax blocks.
            strXML = strXML & AddXml("ram:TypeCode", xmlSetValue(_TaxScheme), 8)
            strXML = strXML & AddXml("ram:CategoryCode", xmlSetValue(cPos.TaxCategoryCode), 8)
            strXML = strXML & AddXml("ram:RateApplicablePercent", xmlSetWert(cPos.TaxPercentage, 2, True), 8)
            strXML = strXML & AddSpace(6) & "</ram:ApplicableTradeTax>" & AddCrLf()
            ' Either date alone is enough to open the billing period, and only the bounds that are
            ' present are written.
            If Len(cPos.DateFrom) > 0 Or Len(cPos.DateTo) > 0 Then
                strXML = strXML & AddSpace(6) & "<ram:BillingSpecifiedPeriod>" & AddCrLf()
                If Len(cPos.DateFrom) > 0 Then
                    strXML = strXML & AddSpace(8) & "<ram:StartDateTime>" & AddCrLf()
                    strXML = strXML & AddXml("udt:DateTimeString", xmlSetDateCII(cPos.DateFrom), 10, True, "format=" & QuoteString("102"))
                    strXML = strXML & AddSpace(8) & "</ram:StartDateTime>" & AddCrLf()
                End If
                If Len(cPos.DateTo) > 0 Then
                    strXML = strXML & AddSpace(8) & "<ram:EndDateTime>" & AddCrLf()
                    strXML = strXML & AddXml("udt:DateTimeString", xmlSetDateCII(cPos.DateTo), 10, True, "format=" & QuoteString("102"))
                    strXML = strXML & AddSpace(8) & "</ram:EndDateTime>" & AddCrLf()
                End If
                strXML = strXML & AddSpace(6) & "</ram:BillingSpecifiedPeriod>" & AddCrLf()
            End If
            ' A non-zero percentage produces a line-level allowance or charge, chosen by sign. A
            ' positive value writes indicator False and a negative value writes True, and
            ' CalculationPercent always gets the absolute value. Example: DiscountPercentage -5
            ' gives indicator True with CalculationPercent 5.000, while BasisAmount and
            ' ActualAmount are copied from BaseAmount and DiscountAmountNet as stored.
            If cPos.DiscountPercentage <> 0 Then
                strXML = strXML & AddSpace(6) & "<ram:SpecifiedTradeAllowanceCharge>" & AddCrLf()
                strXML = strXML & AddSpace(8) & "<ram:ChargeIndicator>" & AddCrLf()
                If cPos.DiscountPercentage > 0 Then
                    strXML = strXML & AddXml("udt:Indicator", xmlSetBool(False), 10)
                Else
                    strXML = strXML & AddXml("udt:Indicator", xmlSetBool(True), 10)
                End If
                strXML = strXML & AddSpace(8) & "</ram:ChargeIndicator>" & AddCrLf()
                strXML = strXML & AddXml("ram:CalculationPercent", xmlSetWert(System.Math.Abs(cPos.DiscountPercentage), 3, True), 8)
                strXML = strXML & AddXml("ram:BasisAmount", xmlSetWert(cPos.BaseAmount, _PosDecimals, False), 8)
                strXML = strXML & AddXml("ram:ActualAmount", xmlSetWert(cPos.DiscountAmountNet, _PosDecimals, False), 8)
                strXML = strXML & AddXml("ram:Reason", xmlSetValue(cPos.DiscountReason), 8)
                strXML = strXML & AddSpace(6) & "</ram:SpecifiedTradeAllowanceCharge>" & AddCrLf()
            End If
            strXML = strXML & AddSpace(6) & "<ram:SpecifiedTradeSettlementLineMonetarySummation>" & AddCrLf()
            ' The line total is the item's stored SumNet, formatted with 2 decimals. It is not
            ' recomputed from quantity, price or discount.
            strXML = strXML & AddXml("ram:LineTotalAmount", xmlSetWert(cPos.SumNet, 2, True), 8)
            strXML = strXML & AddSpace(6) & "</ram:SpecifiedTradeSettlementLineMonetarySummation>" & AddCrLf()
            strXML = strXML & AddSpace(4) & "</ram:SpecifiedLineTradeSettlement>" & AddCrLf()
            strXML = strXML & AddSpace(2) & "</ram:IncludedSupplyChainTradeLineItem>" & AddCrLf()
        Next

        '*** Buyer Reference (BT-10) ***
        strXML = strXML & AddSpace(2) & "<ram:ApplicableHeaderTradeAgreement>" & AddCrLf()
        ' The buyer reference is written unconditionally as the first child of the header
        ' agreement.
        strXML = strXML & AddXml("ram:BuyerReference", xmlSetValue(_RechData.BuyerReference), 4)

        '*** Seller ***
        strXML = strXML & AddSpace(4) & "<ram:SellerTradeParty>" & AddCrLf()
        ' The seller's ID, name and description are always written. CreditorNo fills the party ID
        ' and TradeAgreement fills the description.
        strXML = strXML & AddXml("ram:ID", xmlSetValue(_RechOwner.CreditorNo), 6)
        strXML = strXML & AddXml("ram:Name", xmlSetValue(_RechOwner.SellerName), 6)
        strXML = strXML & AddXml("ram:Description", xmlSetValue(_RechOwner.TradeAgreement), 6)
        ' The legal organization block appears if either the registration number or the trading
        ' name is set. Inside it, both elements are passed on even if one is empty.
        If Len(_RechOwner.TradeNo) > 0 Or Len(_RechOwner.TradeName) > 0 Then
            strXML = strXML & AddSpace(6) & "<ram:SpecifiedLegalOrganization>" & AddCrLf()
            strXML = strXML & AddXml("ram:ID", xmlSetValue(_RechOwner.TradeNo), 8)
            strXML = strXML & AddXml("ram:TradingBusinessName", xmlSetValue(_RechOwner.TradeName), 8)
            strXML = strXML & AddSpace(6) & "</ram:SpecifiedLegalOrganization>" & AddCrLf()
        End If
        ' Any one of contact name, e-mail or phone opens the contact block. PersonName is always
        ' included inside it, and phone and e-mail each appear only when set.
        If Len(_RechOwner.ContactName) > 0 Or Len(_RechOwner.ContactEMail) > 0 Or Len(_RechOwner.ContactPhone) > 0 Then
            strXML = strXML & AddSpace(6) & "<ram:DefinedTradeContact>" & AddCrLf()
            strXML = strXML & AddXml("ram:PersonName", xmlSetValue(_RechOwner.ContactName), 8)

            If Len(_RechOwner.ContactPhone) > 0 Then
                strXML = strXML & AddSpace(8) & "<ram:TelephoneUniversalCommunication>" & AddCrLf()
                strXML = strXML & AddXml("ram:CompleteNumber", xmlSetValue(_RechOwner.ContactPhone), 10)
                strXML = strXML & AddSpace(8) & "</ram:TelephoneUniversalCommunication>" & AddCrLf()
            End If
            If Len(_RechOwner.ContactEMail) > 0 Then
                strXML = strXML & AddSpace(8) & "<ram:EmailURIUniversalCommunication>" & AddCrLf()
                strXML = strXML & AddXml("ram:URIID", xmlSetValue(_RechOwner.ContactEMail), 10)
                strXML = strXML & AddSpace(8) & "</ram:EmailURIUniversalCommunication>" & AddCrLf()
            End If
            strXML = strXML & AddSpace(6) & "</ram:DefinedTradeContact>" & AddCrLf()
        End If
        ' The postal address is always written, and all six fields are passed whether filled or
        ' not.
        strXML = strXML & AddSpace(6) & "<ram:PostalTradeAddress>" & AddCrLf()
        strXML = strXML & AddXml("ram:PostcodeCode", xmlSetValue(_RechOwner.PostalZipCode), 8)
        strXML = strXML & AddXml("ram:LineOne", xmlSetValue(_RechOwner.PostalLine1), 8)
        strXML = strXML & AddXml("ram:LineTwo", xmlSetValue(_RechOwner.PostalLine2), 8)
        strXML = strXML & AddXml("ram:LineThree", xmlSetValue(_RechOwner.PostalLine3), 8)
        strXML = strXML & AddXml("ram:CityName", xmlSetValue(_RechOwner.PostalCity), 8)
        strXML = strXML & AddXml("ram:CountryID", xmlSetValue(_RechOwner.PostalCountryCode), 8)
        strXML = strXML & AddSpace(6) & "</ram:PostalTradeAddress>" & AddCrLf()
        strXML = strXML & AddSpace(6) & "<ram:URIUniversalCommunication>" & AddCrLf()
        ' The seller's own e-mail, distinct from the contact e-mail, is the electronic address,
        ' written with schemeID EM.
        strXML = strXML & AddXml("ram:URIID", xmlSetValue(_RechOwner.SellerEMail), 8, True, "schemeID=" & QuoteString("EM"))
        strXML = strXML & AddSpace(6) & "</ram:URIUniversalCommunication>" & AddCrLf()
        ' The two tax registrations are independent. A seller with both a VAT ID (scheme VA) and a
        ' tax number (scheme FC) gets two sibling SpecifiedTaxRegistration elements, with VA
        ' first.
        If Len(_RechOwner.VATRegistrationID) > 0 Then
            strXML = strXML & AddSpace(6) & "<ram:SpecifiedTaxRegistration>" & AddCrLf()
            strXML = strXML & AddXml("ram:ID", xmlSetValue(_RechOwner.VATRegistrationID), 8, True, "schemeID=" & QuoteString("VA"))
            strXML = strXML & AddSpace(6) & "</ram:SpecifiedTaxRegistration>" & AddCrLf()
        End If
        If Len(_RechOwner.TaxRegistrationNo) > 0 Then
            strXML = strXML & AddSpace(6) & "<ram:SpecifiedTaxRegistration>" & AddCrLf()
            strXML = strXML & AddXml("ram:ID", xmlSetValue(_RechOwner.TaxRegistrationNo), 8, True, "schemeID=" & QuoteString("FC"))
            strXML = strXML & AddSpace(6) & "</ram:SpecifiedTaxRegistration>" & AddCrLf()
        End If
        strXML = strXML & AddSpace(4) & "</ram:SellerTradeParty>" & AddCrLf()

        '*** Buyer / customer ***
        strXML = strXML & AddSpace(4) & "<ram:BuyerTradeParty>" & AddCrLf()
        ' The buyer block mirrors the seller's, with DebitorNo as ID. The differences are that
        ' there is no description and only the VA tax registration can appear.
        strXML = strXML & AddXml("ram:ID", xmlSetValue(_RechCustomer.DebitorNo), 6)
        strXML = strXML & AddXml("ram:Name", xmlSetValue(_RechCustomer.CustomerName), 6)

        If Len(_RechCustomer.TradeNo) > 0 Or Len(_RechCustomer.TradeName) > 0 Then
            strXML = strXML & AddSpace(6) & "<ram:SpecifiedLegalOrganization>" & AddCrLf()
            strXML = strXML & AddXml("ram:ID", xmlSetValue(_RechCustomer.TradeNo), 8)
            strXML = strXML & AddXml("ram:TradingBusinessName", xmlSetValue(_RechCustomer.TradeName), 8)
            strXML = strXML & AddSpace(6) & "</ram:SpecifiedLegalOrganization>" & AddCrLf()
        End If

        If Len(_RechCustomer.ContactName) > 0 Or Len(_RechCustomer.ContactEMail) > 0 Or Len(_RechCustomer.ContactPhone) > 0 Then
            strXML = strXML & AddSpace(6) & "<ram:DefinedTradeContact>" & AddCrLf()
            strXML = strXML & AddXml("ram:PersonName", xmlSetValue(_RechCustomer.ContactName), 8)
            If Len(_RechCustomer.ContactPhone) > 0 Then
                strXML = strXML & AddSpace(8) & "<ram:TelephoneUniversalCommunication>" & AddCrLf()
                strXML = strXML & AddXml("ram:CompleteNumber", xmlSetValue(_RechCustomer.ContactPhone), 10)
                strXML = strXML & AddSpace(8) & "</ram:TelephoneUniversalCommunication>" & AddCrLf()
            End If
            If Len(_RechCustomer.ContactEMail) > 0 Then
                strXML = strXML & AddSpace(8) & "<ram:EmailURIUniversalCommunication>" & AddCrLf()
                strXML = strXML & AddXml("ram:URIID", xmlSetValue(_RechCustomer.ContactEMail), 10)
                strXML = strXML & AddSpace(8) & "</ram:EmailURIUniversalCommunication>" & AddCrLf()
            End If
            strXML = strXML & AddSpace(6) & "</ram:DefinedTradeContact>" & AddCrLf()
        End If
        strXML = strXML & AddSpace(6) & "<ram:PostalTradeAddress>" & AddCrLf()
        strXML = strXML & AddXml("ram:PostcodeCode", xmlSetValue(_RechCustomer.PostalZipCode), 8)
        strXML = strXML & AddXml("ram:LineOne", xmlSetValue(_RechCustomer.PostalLine1), 8)
        strXML = strXML & AddXml("ram:LineTwo", xmlSetValue(_RechCustomer.PostalLine2), 8)
        strXML = strXML & AddXml("ram:LineThree", xmlSetValue(_RechCustomer.PostalLine3), 8)
        strXML = strXML & AddXml("ram:CityName", xmlSetValue(_RechCustomer.PostalCity), 8)
        strXML = strXML & AddXml("ram:CountryID", xmlSetValue(_RechCustomer.PostalCountryCode), 8)
        strXML = strXML & AddSpace(6) & "</ram:PostalTradeAddress>" & AddCrLf()
        strXML = strXML & AddSpace(6) & "<ram:URIUniversalCommunication>" & AddCrLf()
        strXML = strXML & AddXml("ram:URIID", xmlSetValue(_RechCustomer.CustomerEMail), 8, True, "schemeID=" & QuoteString("EM"))
        strXML = strXML & AddSpace(6) & "</ram:URIUniversalCommunication>" & AddCrLf()

        If Len(_RechCustomer.VATRegistrationID) > 0 Then
            strXML = strXML & AddSpace(6) & "<ram:SpecifiedTaxRegistration>" & AddCrLf()
            strXML = strXML & AddXml("ram:ID", xmlSetValue(_RechCustomer.VATRegistrationID), 8, True, "schemeID=" & QuoteString("VA"))
            strXML = strXML & AddSpace(6) & "</ram:SpecifiedTaxRegistration>" & AddCrLf()
        End If
        strXML = strXML & AddSpace(4) & "</ram:BuyerTradeParty>" & AddCrLf()

        '*** BuyerOrder Reference ***
        If Len(_RechData.SalesOrderID) > 0 Then
            ' SalesOrderID goes into the seller order reference, and OrderNo into the buyer order
            ' reference. Each is written only when non-empty.
            strXML = strXML & AddSpace(4) & "<ram:SellerOrderReferencedDocument>" & AddCrLf()
            strXML = strXML & AddXml("ram:IssuerAssignedID", xmlSetValue(_RechData.SalesOrderID), 6)
            strXML = strXML & AddSpace(4) & "</ram:SellerOrderReferencedDocument>" & AddCrLf()
        End If
        If Len(_RechData.OrderNo) > 0 Then
            strXML = strXML & AddSpace(4) & "<ram:BuyerOrderReferencedDocument>" & AddCrLf()
            strXML = strXML & AddXml("ram:IssuerAssignedID", xmlSetValue(_RechData.OrderNo), 6)
            strXML = strXML & AddSpace(4) & "</ram:BuyerOrderReferencedDocument>" & AddCrLf()
        End If

        If Len(_RechData.ContractNo) > 0 Then
            strXML = strXML & AddSpace(4) & "<ram:ContractReferencedDocument>" & AddCrLf()
            strXML = strXML & AddXml("ram:IssuerAssignedID", xmlSetValue(_RechData.ContractNo), 6)
            strXML = strXML & AddSpace(4) & "</ram:ContractReferencedDocument>" & AddCrLf()
        End If

        '*** Anlagen in den Rechnungskopf eintragen ***
        If Not IsNothing(_Anlagen) Then
            ' Only entries whose IsValid is true are written. If Description or File is set, the
            ' entry is treated as a described document: it gets a fixed type code and a name, and
            ' embedded content is added only when File is set. Otherwise the entry is written as a
            ' reference to ExternalURL. So an entry with only a Description gets a name but
            ' neither binary data nor a URI.
            If _Anlagen.Count > 0 Then
                Dim cRow As Attachment
                For i = 1 To _Anlagen.Count
                    cRow = CType(_Anlagen.Item(i), Attachment)
                    If cRow.IsValid Then
                        strXML = strXML & Space(4) & "<ram:AdditionalReferencedDocument>" & AddCrLf()
                        strXML = strXML & AddXml("ram:IssuerAssignedID", xmlSetValue(cRow.ID), 6)
                        If Len(cRow.Description) > 0 Or Len(cRow.File) > 0 Then
                            strXML = strXML & AddXml("ram:TypeCode", xmlSetValue("916"), 6)
                            strXML = strXML & AddXml("ram:Name", xmlSetValue(cRow.Description), 6)
                            If Len(cRow.File) > 0 Then
                                ' BinaryData is passed to AddXml directly rather than through
                                ' xmlSetValue. The MIME type and file name become attributes of
                                ' the binary object.
                                strXML = strXML & AddXml("ram:AttachmentBinaryObject", cRow.BinaryData, 4, True, "mimeCode=" & QuoteString(cRow.MimeCode) & " filename=" & QuoteString(cRow.File))
                            End If
                            strXML = strXML & Space(4) & "</ram:AdditionalReferencedDocument>" & AddCrLf()
                        Else
                            strXML = strXML & AddXml("ram:URIID", xmlSetValue(cRow.ExternalURL), 6)
                            strXML = strXML & Space(4) & "</ram:AdditionalReferencedDocument>" & AddCrLf()
                        End If
                    End If
                Next
            End If
        End If

        '*** Projektkennung ***
        If Len(_RechData.ProjectNo) > 0 Then
            ' The single ProjectNo value fills both the project ID and the project name.
            strXML = strXML & AddSpace(4) & "<ram:SpecifiedProcuringProject>" & AddCrLf()
            strXML = strXML & AddXml("ram:ID", xmlSetValue(_RechData.ProjectNo), 6)
            strXML = strXML & AddXml("ram:Name", xmlSetValue(_RechData.ProjectNo), 6)
            strXML = strXML & AddSpace(4) & "</ram:SpecifiedProcuringProject>" & AddCrLf()
        End If

        ' The header agreement closes here, so every reference block above has to stay before this
        ' line to remain inside it.
        strXML = strXML & AddSpace(2) & "</ram:ApplicableHeaderTradeAgreement>" & AddCrLf()

        ' The delivery block is written when there is a delivery date or a recipient name. AndAlso
        ' keeps RecipientName from being read when _RechDelivery is Nothing. With only a date, the
        ' block holds just the delivery event; with only a recipient, it holds just the ship-to
        ' party.
        If Len(_RechData.DeliveryDate) > 0 Or (Not IsNothing(_RechDelivery) AndAlso Len(_RechDelivery.RecipientName) > 0) Then
            strXML = strXML & AddSpace(2) & "<ram:ApplicableHeaderTradeDelivery>" & AddCrLf()
            If Not IsNothing(_RechDelivery) AndAlso Len(_RechDelivery.RecipientName) > 0 Then
                strXML = strXML & AddSpace(4) & "<ram:ShipToTradeParty>" & AddCrLf()
                ' DeliveryLocation fills the ship-to ID. Unlike the seller and buyer addresses,
                ' this address has no third line.
                strXML = strXML & AddXml("ram:ID", xmlSetValue(_RechDelivery.DeliveryLocation), 6)
                strXML = strXML & AddXml("ram:Name", xmlSetValue(_RechDelivery.RecipientName), 6)
                strXML = strXML & AddSpace(6) & "<ram:PostalTradeAddress>" & AddCrLf()
                strXML = strXML & AddXml("ram:PostcodeCode", xmlSetValue(_RechDelivery.PostalZipCode), 8)
                strXML = strXML & AddXml("ram:LineOne", xmlSetValue(_RechDelivery.PostalLine1), 8)
                strXML = strXML & AddXml("ram:LineTwo", xmlSetValue(_RechDelivery.PostalLine2), 8)
                strXML = strXML & AddXml("ram:CityName", xmlSetValue(_RechDelivery.PostalCity), 8)
                strXML = strXML & AddXml("ram:CountryID", xmlSetValue(_RechDelivery.PostalCountryCode), 8)
                strXML = strXML & AddSpace(6) & "</ram:PostalTradeAddress>" & AddCrLf()
                strXML = strXML & AddSpace(4) & "</ram:ShipToTradeParty>" & AddCrLf()
            End If

            If Len(_RechData.DeliveryDate) > 0 Then
                strXML = strXML & AddSpace(4) & "<ram:ActualDeliverySupplyChainEvent>" & AddCrLf()
                strXML = strXML & AddSpace(6) & "<ram:OccurrenceDateTime>" & AddCrLf()
                strXML = strXML & AddXml("udt:DateTimeString", xmlSetDateCII(_RechData.DeliveryDate), 8, True, "format=" & QuoteString("102"))
                strXML = strXML & AddSpace(6) & "</ram:OccurrenceDateTime>" & AddCrLf()
                strXML = strXML & AddSpace(4) & "</ram:ActualDeliverySupplyChainEvent>" & AddCrLf()
            End If
            strXML = strXML & AddSpace(2) & "</ram:ApplicableHeaderTradeDelivery>" & AddCrLf()
        End If

        strXML = strXML & AddSpace(2) & "<ram:ApplicableHeaderTradeSettlement>" & AddCrLf()
        ' The creditor reference is written only for the direct-debit code 59, and it must come
        ' before the payment reference and the currency code. The payment reference and currency
        ' are written in every case.
        If _RechZahlung.Code = "59" Then
            strXML = strXML & AddXml("ram:CreditorReferenceID", xmlSetValue(_RechZahlung.CdtrId), 4)
        End If
        strXML = strXML & AddXml("ram:PaymentReference", xmlSetValue(_RechZahlung.UsageDescr), 4)
        strXML = strXML & AddXml("ram:InvoiceCurrencyCode", xmlSetValue(_RechData.CurrencyCode), 4)

        '*** Zahlungsdaten einsetzen ***
        strXML = strXML & AddSpace(4) & "<ram:SpecifiedTradeSettlementPaymentMeans>" & AddCrLf()
        ' The payment type code is always written. Account or card details follow only when
        ' _RechData.IsValid is true; otherwise the payment block contains the code alone.
        strXML = strXML & AddXml("ram:TypeCode", xmlSetValue(_RechZahlung.Code), 6)
        If _RechData.IsValid Then
            ' The branches are tried in order. Code 59 writes the payer's IBAN. Codes 48, 54 and
            ' 55 write card details. Any other code writes the payee account only if IBAN, BIC or
            ' account name is set, so an unrecognised code with no bank data produces no account
            ' element.
            If _RechZahlung.Code = "59" Then
                '*** Lastschrift ***
                strXML = strXML & AddSpace(6) & "<ram:PayerPartyDebtorFinancialAccount>" & AddCrLf()
                strXML = strXML & AddXml("ram:IBANID", xmlSetValue(_RechZahlung.IBAN), 8)
                strXML = strXML & AddSpace(6) & "</ram:PayerPartyDebtorFinancialAccount>" & AddCrLf()

            ElseIf _RechZahlung.Code = "48" Or _RechZahlung.Code = "54" Or _RechZahlung.Code = "55" Then
                '*** Kreditkarte ***
                strXML = strXML & AddSpace(6) & "<ram:ApplicableTradeSettlementFinancialCard>" & AddCrLf()
                strXML = strXML & AddXml("ram:ID", xmlSetValue(_RechZahlung.CardAccountNo), 8)
                strXML = strXML & AddXml("ram:CardholderName", xmlSetValue(_RechZahlung.CardAccountName), 8)
                strXML = strXML & AddSpace(6) & "</ram:ApplicableTradeSettlementFinancialCard>" & AddCrLf()

            ElseIf Len(_RechZahlung.IBAN) > 0 Or Len(_RechZahlung.BIC) > 0 Or Len(_RechZahlung.AccountName) > 0 Then
                '*** Überweisung ***
                strXML = strXML & AddSpace(6) & "<ram:PayeePartyCreditorFinancialAccount>" & AddCrLf()
                strXML = strXML & AddXml("ram:IBANID", xmlSetValue(_RechZahlung.IBAN), 8)
                strXML = strXML & AddXml("ram:AccountName", xmlSetValue(_RechZahlung.AccountName), 8)
                strXML = strXML & AddSpace(6) & "</ram:PayeePartyCreditorFinancialAccount>" & AddCrLf()
                ' The financial institution block is added only when a BIC is present, even though
                ' the account block above is written for any of the three bank values.
                If Len(_RechZahlung.BIC) > 0 Then
                    strXML = strXML & AddSpace(8) & "<ram:PayeeSpecifiedCreditorFinancialInstitution>" & AddCrLf()
                    strXML = strXML & AddXml("ram:BICID", xmlSetValue(_RechZahlung.BIC), 10)
                    strXML = strXML & AddSpace(8) & "</ram:PayeeSpecifiedCreditorFinancialInstitution>" & AddCrLf()
                End If
            End If
        End If
        strXML = strXML & AddSpace(4) & "</ram:SpecifiedTradeSettlementPaymentMeans>" & AddCrLf()

        '*** Steuerinformationen hinzufuegen ***
        For i = 1 To _SteuerPos.Count
            ' One ApplicableTradeTax element is written per entry in _SteuerPos, and each entry
            ' supplies its own calculated tax, basis, category and rate. For each row the
            ' exemption reason is chosen like this. If _VATRule is "E", every row gets
            ' _ReasonTaxCategoryE, or else the MapRegelung text stored under "E" if present.
            ' Otherwise, rows with a category other than S or Z get the MapSteuerKat text for that
            ' category. If no text is found, no reason is written.
            strXML = strXML & AddSpace(4) & "<ram:ApplicableTradeTax>" & AddCrLf()
            Dim cRow As TaxPos = CType(_SteuerPos.Item(i), TaxPos)
            strXML = strXML & AddXml("ram:CalculatedAmount", xmlSetWert(cRow.SumTax, 2, True), 6)
            strXML = strXML & AddXml("ram:TypeCode", xmlSetValue(_TaxScheme), 6)
            If _VATRule = "E" Then
                If _ReasonTaxCategoryE <> "" Then
                    strXML = strXML & AddXml("ram:ExemptionReason", xmlSetValue(_ReasonTaxCategoryE), 6)
                ElseIf IsInCollection(MapRegelung, _VATRule) Then
                    strXML = strXML & AddXml("ram:ExemptionReason", xmlSetValue(CType(MapRegelung.Item(_VATRule), String)), 6)
                End If
            ElseIf cRow.TaxCategoryCode <> "S" And cRow.TaxCategoryCode <> "Z" Then
                If IsInCollection(MapSteuerKat, cRow.TaxCategoryCode) Then
                    strXML = strXML & AddXml("ram:ExemptionReason", xmlSetValue(CType(MapSteuerKat.Item(cRow.TaxCategoryCode), String)), 6)
                End If
            End If
            ' Per the schema order, the basis amount must follow any exemption reason and come
            ' before the category and rate.
            strXML = strXML & AddXml("ram:BasisAmount", xmlSetWert(cRow.SumNet, 2, True), 6)
            strXML = strXML & AddXml("ram:CategoryCode", xmlSetValue(cRow.TaxCategoryCode), 6)
            strXML = strXML & AddXml("ram:RateApplicablePercent", xmlSetWert(cRow.TaxPercentage, 2, True), 6)
            strXML = strXML & AddSpace(4) & "</ram:ApplicableTradeTax>" & AddCrLf()
        Next

        ' The header billing period works like the line-level one: either date opens it, and only
        ' the present bounds are written.
        If Len(_RechData.BillingDateFrom) > 0 Or Len(_RechData.BillingDateTo) > 0 Then
            strXML = strXML & AddSpace(4) & "<ram:BillingSpecifiedPeriod>" & AddCrLf()
            If Len(_RechData.BillingDateFrom) > 0 Then
                strXML = strXML & AddSpace(6) & "<ram:StartDateTime>" & AddCrLf()
                strXML = strXML & AddXml("udt:DateTimeString", xmlSetDateCII(_RechData.BillingDateFrom), 8, True, "format=" & QuoteString("102"))
                strXML = strXML & AddSpace(6) & "</ram:StartDateTime>" & AddCrLf()
            End If
            If Len(_RechData.BillingDateTo) > 0 Then
                strXML = strXML & AddSpace(6) & "<ram:EndDateTime>" & AddCrLf()
                strXML = strXML & AddXml("udt:DateTimeString", xmlSetDateCII(_RechData.BillingDateTo), 8, True, "format=" & QuoteString("102"))
                strXML = strXML & AddSpace(6) & "</ram:EndDateTime>" & AddCrLf()
            End If
            strXML = strXML & AddSpace(4) & "</ram:BillingSpecifiedPeriod>" & AddCrLf()
        End If

        '*** Zu- oder Abschlaege ***
        If Not IsNothing(_NachlassPos) Then
            If _NachlassPos.Count > 0 Then
                For i = 1 To _NachlassPos.Count
                    ' Entries with AmountNet 0 are skipped. Percentage and basis are written
                    ' together if either is non-zero, so Percentage 0 with BaseNet 100 still
                    ' writes both. Example: Percentage 3, BaseNet 200 and AmountNet 6 writes all
                    ' three amounts. The indicator comes from the entry itself, and each entry
                    ' carries its own tax category and rate.
                    Dim cRow As ChargeAllowance = CType(_NachlassPos.Item(i), ChargeAllowance)
                    If cRow.AmountNet <> 0 Then             ' *** keine Zu-/Abschlaege mit 0
                        strXML = strXML & AddSpace(4) & "<ram:SpecifiedTradeAllowanceCharge>" & AddCrLf()
                        strXML = strXML & AddSpace(6) & "<ram:ChargeIndicator>" & AddCrLf()
                        strXML = strXML & AddXml("udt:Indicator", xmlSetBool(cRow.Indicator), 8)
                        strXML = strXML & AddSpace(6) & "</ram:ChargeIndicator>" & AddCrLf()
                        '*************************************************************
                        '* wir geben die Prozente nur aus wenn auch ein Wert darin sein sollte
                        '* Fehler durch Prozentwerte von 0 Prozent 
                        '*************************************************************
                        If cRow.Percentage <> 0 Or cRow.BaseNet <> 0 Then
                            strXML = strXML & AddXml("ram:CalculationPercent", xmlSetWert(cRow.Percentage, 2, True), 6)
                            strXML = strXML & AddXml("ram:BasisAmount", xmlSetWert(cRow.BaseNet, 2, True), 6)
                        End If
                        strXML = strXML & AddXml("ram:ActualAmount", xmlSetWert(cRow.AmountNet, 2, True), 6)
                        strXML = strXML & AddXml("ram:Reason", xmlSetValue(cRow.ReasonText), 6)
                        strXML = strXML & AddSpace(6) & "<ram:CategoryTradeTax>" & AddCrLf()
                        ' Here the tax scheme is passed as is, while the matching line and header
                        ' tax elements run it through xmlSetValue.
                        strXML = strXML & AddXml("ram:TypeCode", _TaxScheme, 8)
                        strXML = strXML & AddXml("ram:CategoryCode", xmlSetValue(cRow.TaxCategoryCode), 8)
                        strXML = strXML & AddXml("ram:RateApplicablePercent", xmlSetWert(cRow.TaxPercentage, 2, True), 8)
                        strXML = strXML & AddSpace(6) & "</ram:CategoryTradeTax>" & AddCrLf()
                        strXML = strXML & AddSpace(4) & "</ram:SpecifiedTradeAllowanceCharge>" & AddCrLf()
                    End If
                Next
            End If
        End If

        ' Payment terms appear for direct debit, when a term text exists, or when a due date
        ' exists. For code 59, the mandate reference is written and the due date is never written,
        ' even if PaymentDate is set. For any other code, the due date is written when present.
        If _RechZahlung.Code = "59" Or Len(_RechZahlung.PaymentTerm) > 0 Or Len(_RechData.PaymentDate) > 0 Then
            strXML = strXML & AddSpace(4) & "<ram:SpecifiedTradePaymentTerms>" & AddCrLf()
            strXML = strXML & AddXml("ram:Description", xmlSetValue(_RechZahlung.PaymentTerm), 6)
            If _RechZahlung.Code = "59" Then
                If Len(_RechZahlung.MandateRef) > 0 Then
                    strXML = strXML & AddXml("ram:DirectDebitMandateID", xmlSetValue(_RechZahlung.MandateRef), 6)
                End If
            ElseIf Len(_RechData.PaymentDate) > 0 Then
                strXML = strXML & AddSpace(6) & "<ram:DueDateDateTime>" & AddCrLf()
                strXML = strXML & AddXml("udt:DateTimeString", xmlSetDateCII(_RechData.PaymentDate), 8, True, "format=" & QuoteString("102"))
                strXML = strXML & AddSpace(6) & "</ram:DueDateDateTime>" & AddCrLf()
            End If
            strXML = strXML & AddSpace(4) & "</ram:SpecifiedTradePaymentTerms>" & AddCrLf()
        End If

        strXML = strXML & AddSpace(4) & "<ram:SpecifiedTradeSettlementHeaderMonetarySummation>" & AddCrLf()
        ' All header totals are taken as stored in _RechSumme. Charge, allowance, rounding and
        ' prepaid amounts are written only when non-zero, and the rest are always written.
        strXML = strXML & AddXml("ram:LineTotalAmount", xmlSetWert(_RechSumme.SumInvPosNet, 2, True), 6)
        If _RechSumme.SumCharge <> 0 Then
            strXML = strXML & AddXml("ram:ChargeTotalAmount", xmlSetWert(_RechSumme.SumCharge, 2, True), 8)
        End If
        If _RechSumme.SumAllowance <> 0 Then
            ' The allowance total is written as an absolute value, so a SumAllowance stored as
            ' -12.50 appears as 12.50, and one stored as 12.50 appears the same.
            strXML = strXML & AddXml("ram:AllowanceTotalAmount", xmlSetWert(System.Math.Abs(_RechSumme.SumAllowance), 2, True), 6)
        End If
        strXML = strXML & AddXml("ram:TaxBasisTotalAmount", xmlSetWert(_RechSumme.SumInvoiceNet, 2, True), 6)
        ' Among the totals, only the tax total carries a currencyID attribute, which is set to the
        ' invoice currency code.
        strXML = strXML & AddXml("ram:TaxTotalAmount", xmlSetWert(_RechSumme.SumInvoiceTax, 2, True), 6, True, "currencyID=" & QuoteString(_RechData.CurrencyCode))

        If _RechSumme.SumRounding <> 0 Then
            strXML = strXML & AddXml("ram:RoundingAmount", xmlSetWert(_RechSumme.SumRounding, 2, True), 6)
        End If

        strXML = strXML & AddXml("ram:GrandTotalAmount", xmlSetWert(_RechSumme.SumInvoiceGross, 2, True), 6)
        If _RechSumme.SumPrepaid <> 0 Then
            strXML = strXML & AddXml("ram:TotalPrepaidAmount", xmlSetWert(_RechSumme.SumPrepaid, 2, True), 6)
        End If
        strXML = strXML & AddXml("ram:DuePayableAmount", xmlSetWert(_RechSumme.SumPayable, 2, True), 6)
        strXML = strXML & AddSpace(4) & "</ram:SpecifiedTradeSettlementHeaderMonetarySummation>" & AddCrLf()

        ' The preceding invoice reference is written only when its number is set. The date is
        ' added only if PrevInvDate is also set, using the qdt namespace instead of udt.
        If Len(_RechData.PrevInvNo) > 0 Then
            strXML = strXML & AddSpace(4) & "<ram:InvoiceReferencedDocument>" & AddCrLf()
            strXML = strXML & AddXml("ram:IssuerAssignedID", xmlSetValue(_RechData.PrevInvNo), 6)
            If Len(_RechData.PrevInvDate) > 0 Then
                strXML = strXML & AddSpace(6) & "<ram:FormattedIssueDateTime>" & AddCrLf()
                strXML = strXML & AddXml("qdt:DateTimeString", xmlSetDateCII(_RechData.PrevInvDate), 8, True, "format=" & QuoteString("102"))
                strXML = strXML & AddSpace(6) & "</ram:FormattedIssueDateTime>" & AddCrLf()
            End If
            strXML = strXML & AddSpace(4) & "</ram:InvoiceReferencedDocument>" & AddCrLf()
        End If

        ' The closing tags must mirror the opening order of settlement, transaction and root for
        ' the result to be well-formed.
        strXML = strXML & AddSpace(2) & "</ram:ApplicableHeaderTradeSettlement>" & AddCrLf()

        strXML = strXML & "</rsm:SupplyChainTradeTransaction>" & AddCrLf()
        strXML = strXML & "</rsm:CrossIndustryInvoice>" & AddCrLf()
        ' The returned string is the whole document. Nothing is validated against the schema here.
        Return strXML
    End Function

#End Region


End Class
