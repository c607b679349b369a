' Fills the XRechnung invoice model from e-invoice XML held as a string, with one reader for UBL
' documents and one for UN/CEFACT CII documents, plus a path check used before embedded
' attachments are written to disk. Neither reader builds an XML document; both cut element blocks
' out of the raw text with xmlExtractBlock, read values with xmlGetValue, and walk repeated
' elements by calling FindString again from one past the previous hit until it returns 0. Results
' go into shared class state: xRechData, xRechOwner, xRechCustomer, xRechDelivery, xRechZahlung
' and xRechSumme, and the collections xAnlagen, xZahlung, xNachlassPos, xSteuerPos and xRechPos.
' The code here only adds to those collections and never clears them. Within each reader some
' steps rely on fields set earlier, such as the currency codes that are later used to pick tax
' totals.
Imports System.IO
Imports System.Xml

Partial Public Class XRechnung
    Implements IDisposable

#Region "Declarations"

#End Region

#Region "Functions"

#Region "Read DocFromXml"

    ''' <summary>
    ''' Fills the invoice model from a UBL Invoice or CreditNote. InvType is spliced into tag names:
    ''' "cbc:" &amp; "CreditNote" &amp; "TypeCode" gives cbc:CreditNoteTypeCode, and "cac:" &amp;
    ''' "Invoice" &amp; "Line" gives cac:InvoiceLine. Only the value "CreditNote" is tested by name,
    ''' so any other value takes the invoiced-quantity path for lines. Sections are read in a fixed
    ''' order: header, attachments, seller, buyer, delivery, payment, document allowances, exchange
    ''' rate, tax totals, monetary totals and lines.
    ''' </summary>
    Private Function ReadXml_UBL(ByVal sXmlBuffer As String, ByVal InvType As String, Optional ByVal ExtractAttachments As Boolean = False, Optional ByVal AttachPath As String = "") As Boolean
        ' Nothing below sets this to False, so the caller always gets True. A missing element
        ' shows up only as an empty, zero or default field value.
        Dim bResult As Boolean = True
        Dim xBuffer As String
        Dim xBlock As String
        Dim xTBuffer As String
        ' One cursor is shared by every FindString loop, so each loop resets it to 0 before its
        ' first search.
        Dim xPos As Integer
        Dim xTotalPos As Integer
        Dim xAttach As Attachment

        'read first part of xml-file containing general invoice information
        xBuffer = sXmlBuffer
        ' The header is read from the text before the supplier party, so that the first cbc:ID or
        ' cbc:Note found is the document's own and not one inside a party or a line. If the tag is
        ' absent, FindString gives 0 and the whole document is used.
        xPos = FindString(xBuffer, "<cac:AccountingSupplierParty", -1)
        If xPos > 0 Then xBuffer = Left(xBuffer, xPos - 1)

        'read general invoice data
        xRechData.InvNo = xmlGetValue(xBuffer, "cbc:ID", "")
        xRechData.InvDate = xmlGetDate(xmlGetValue(xBuffer, "cbc:IssueDate", ""))
        xRechData.PaymentDate = xmlGetDate(xmlGetValue(xBuffer, "cbc:DueDate", ""))
        ' Val turns empty or non-numeric text into 0 and stops at the first non-digit, so "381x"
        ' becomes 381. CType then casts that integer to XRInvoiceType, and it does not reject
        ' numbers that are not members of the enum.
        xRechData.InvType = CType(CInt(Val(xmlGetValue(xBuffer, "cbc:" & InvType & "TypeCode", ""))), XRInvoiceType)
        xPos = 0
        ' Each pass searches from one character after the previous hit, so each cbc:Note in the
        ' header text is visited once. Passing Mid from the hit onward makes xmlGetValue read that
        ' note rather than the first one.
        Do
            xPos = FindString(xBuffer, "<cbc:Note", xPos + 1, True)
            If xPos > 0 Then
                ' In Visual Basic "\n" is the two characters backslash and n, not a line break.
                ' Memo is appended to, so any text it already held before the call is kept at the
                ' front.
                If Len(xRechData.Memo) > 0 Then xRechData.Memo &= "\n"
                xRechData.Memo &= xmlGetValue(Mid(xBuffer, xPos), "cbc:Note", "")
            End If
        Loop While xPos <> 0

        ' CurrencyCode and TaxCurrencyCode are needed later, where they select the TaxAmount in
        ' the right currency inside the tax totals.
        xRechData.CurrencyCode = xmlGetValue(xBuffer, "cbc:DocumentCurrencyCode", "")
        xRechData.TaxCurrencyCode = xmlGetValue(xBuffer, "cbc:TaxCurrencyCode", "")
        xRechData.BuyerReference = xmlGetValue(xBuffer, "cbc:BuyerReference", "")

        ' Only the header text is searched, so the invoice periods of lines are not taken here.
        ' Both dates stay unchanged when the block is missing.
        xBlock = xmlExtractBlock(xBuffer, "cac:InvoicePeriod", True)
        If Len(xBlock) > 0 Then
            xRechData.BillingDateFrom = xmlGetDate(xmlGetValue(xBlock, "cbc:StartDate", ""))
            xRechData.BillingDateTo = xmlGetDate(xmlGetValue(xBlock, "cbc:EndDate", ""))
        End If

        ' cbc:ID occurs in many blocks, so each reference number is read inside its own block. The
        ' OrderReference block is cut out once for each of its two fields.
        xRechData.OrderNo = xmlGetValue(xmlExtractBlock(xBuffer, "cac:OrderReference", True), "cbc:ID", "")
        xRechData.SalesOrderID = xmlGetValue(xmlExtractBlock(xBuffer, "cac:OrderReference", True), "cbc:SalesOrderID", "")
        xRechData.ContractNo = xmlGetValue(xmlExtractBlock(xBuffer, "cac:ContractDocumentReference", True), "cbc:ID", "")
        xRechData.ProjectNo = xmlGetValue(xmlExtractBlock(xBuffer, "cac:ProjectReference", True), "cbc:ID", "")

        ' The previous invoice number and date are set only when BillingReference contains an
        ' InvoiceDocumentReference. Otherwise both keep their earlier values.
        xBlock = xmlExtractBlock(xBuffer, "cac:BillingReference", True)
        If Len(xBlock) > 0 Then
            xBlock = xmlExtractBlock(xBlock, "cac:InvoiceDocumentReference", True)
            If Len(xBlock) > 0 Then
                xRechData.PrevInvNo = xmlGetValue(xBlock, "cbc:ID", "")
                xRechData.PrevInvDate = xmlGetDate(xmlGetValue(xBlock, "cbc:IssueDate", ""))
            End If
        End If

        'read attachments/invoice...
        xPos = 0
        Do
            Dim xTempname As String
            ' Attachments are searched in the whole document and not in the truncated header text.
            xPos = FindString(sXmlBuffer, "<cac:AdditionalDocumentReference", xPos + 1, True)
            If xPos > 0 Then
                ' xBuffer is reused from here on; the header text is no longer needed.
                xBuffer = xmlExtractBlock(Mid(sXmlBuffer, xPos), "cac:AdditionalDocumentReference", True)
                ' A fresh Attachment is made for each hit, and it is added to xAnlagen only when
                ' its block is not empty.
                xAttach = New Attachment("", "", "", "")
                If Len(xBuffer) > 0 Then
                    xAttach.ID = xmlGetValue(xBuffer, "cbc:ID", "")
                    xAttach.Description = xmlGetValue(xBuffer, "cbc:DocumentDescription", "")
                    xBlock = xmlExtractBlock(xBuffer, "cac:Attachment", True)
                    If Len(xBlock) > 0 Then
                        xAttach.ExternalURL = xmlGetValue(xmlExtractBlock(xBlock, "cac:ExternalReference", True), "cbc:URI", "")
                        ' File and MimeCode are read from the filename and mimeCode attributes of
                        ' the embedded object. They are filled even when extraction is off.
                        xAttach.File = xmlGetValue(xBlock, "cbc:EmbeddedDocumentBinaryObject", "filename")
                        xAttach.MimeCode = xmlGetValue(xBlock, "cbc:EmbeddedDocumentBinaryObject", "mimeCode")
                        If ExtractAttachments Then
                            ' The Base64 content is read only when ExtractAttachments is set.
                            ' Otherwise BinaryData is never filled.
                            xAttach.BinaryData = xmlGetValue(xBlock, "cbc:EmbeddedDocumentBinaryObject", "")
                            If Len(xAttach.BinaryData) > 0 And Len(xAttach.File) > 0 Then
                                ' The path written is the same concatenation that IsPathInFolder
                                ' checks, so the check and the write refer to one path. AttachPath
                                ' needs a trailing separator for the file to land inside the
                                ' folder: "C:\att" & "a.pdf" gives "C:\atta.pdf".
                                xTempname = AttachPath & xAttach.File
                                If IsPathInFolder(AttachPath, xAttach.File) Then
                                    ' Filename is set only when Base64ToFile reports success. A
                                    ' rejected path or a failed write leaves it at its initial
                                    ' value.
                                    If Base64ToFile(xTempname, xAttach.BinaryData) Then xAttach.Filename = xTempname
                                End If
                            End If
                            ' The Base64 text is dropped whether or not the file was written, so
                            ' the collected attachments do not keep the payload.
                            xAttach.BinaryData = ""
                        End If
                    End If
                    xAnlagen.Add(xAttach)
                End If
            End If
        Loop While xPos <> 0

        'read seller/supplier data
        xBuffer = xmlExtractBlock(sXmlBuffer, "cac:AccountingSupplierParty", True)
        If Len(xBuffer) > 0 Then
            ' From here on xBuffer is the supplier's cac:Party block, so each following lookup
            ' stays inside the seller.
            xBuffer = xmlExtractBlock(xBuffer, "cac:Party", True)
            ' EndpointID counts as the seller's e-mail only when its schemeID is EM after
            ' upper-casing, so "em" matches too. Any other scheme leaves SellerEMail unchanged.
            If UCase(xmlGetValue(xBuffer, "cbc:EndpointID", "schemeID")) = "EM" Then
                xRechOwner.SellerEMail = xmlGetValue(xBuffer, "cbc:EndpointID", "")
            End If
            ' CreditorNo must be read before the payment section, which copies it into CdtrId when
            ' a mandate is present.
            xRechOwner.CreditorNo = xmlGetValue(xmlExtractBlock(xBuffer, "cac:PartyIdentification", True), "cbc:ID", "")
            xRechOwner.TradeName = xmlGetValue(xmlExtractBlock(xBuffer, "cac:PartyName", True), "cbc:Name", "")

            xBlock = xmlExtractBlock(xBuffer, "cac:PostalAddress", True)
            If Len(xBlock) > 0 Then
                xRechOwner.PostalLine1 = xmlGetValue(xBlock, "cbc:StreetName", "")
                xRechOwner.PostalLine2 = xmlGetValue(xBlock, "cbc:AdditionalStreetName", "")
                xRechOwner.PostalCity = xmlGetValue(xBlock, "cbc:CityName", "")
                xRechOwner.PostalZipCode = xmlGetValue(xBlock, "cbc:PostalZone", "")
                ' The single AddressLine/Line value goes into PostalLine3, after street and
                ' additional street.
                xRechOwner.PostalLine3 = xmlGetValue(xmlExtractBlock(xBlock, "cac:AddressLine", True), "cbc:Line", "")
                xRechOwner.PostalCountryCode = xmlGetValue(xmlExtractBlock(xBlock, "cac:Country", True), "cbc:IdentificationCode", "")
            End If

            xPos = 0
            Do
                ' Every PartyTaxScheme of the seller is visited. If two carry the same scheme, the
                ' later one overwrites the earlier.
                xPos = FindString(xBuffer, "<cac:PartyTaxScheme", xPos + 1, True)
                If xPos > 0 Then
                    xBlock = xmlExtractBlock(Mid(xBuffer, xPos), "cac:PartyTaxScheme", True)
                    If Len(xBlock) > 0 Then
                        ' The scheme is the ID of the nested TaxScheme, upper-cased. VAT fills the
                        ' VAT ID, FC fills the tax number, and any other scheme is ignored.
                        Select Case UCase(xmlGetValue(xmlExtractBlock(xBlock, "cac:TaxScheme", True), "cbc:ID", ""))
                            Case "VAT"
                                xRechOwner.VATRegistrationID = xmlGetValue(xBlock, "cbc:CompanyID", "")
                            Case "FC"
                                xRechOwner.TaxRegistrationNo = xmlGetValue(xBlock, "cbc:CompanyID", "")
                        End Select
                    End If
                End If
            Loop While xPos <> 0

            ' The legal entity supplies the registered name, CompanyID as TradeNo and
            ' CompanyLegalForm as TradeAgreement.
            xBlock = xmlExtractBlock(xBuffer, "cac:PartyLegalEntity", True)
            If Len(xBlock) > 0 Then
                xRechOwner.SellerName = xmlGetValue(xBlock, "cbc:RegistrationName", "")
                xRechOwner.TradeNo = xmlGetValue(xBlock, "cbc:CompanyID", "")
                xRechOwner.TradeAgreement = xmlGetValue(xBlock, "cbc:CompanyLegalForm", "")
            End If

            xBlock = xmlExtractBlock(xBuffer, "cac:Contact", True)
            If Len(xBlock) > 0 Then
                xRechOwner.ContactName = xmlGetValue(xBlock, "cbc:Name", "")
                xRechOwner.ContactPhone = xmlGetValue(xBlock, "cbc:Telephone", "")
                xRechOwner.ContactEMail = xmlGetValue(xBlock, "cbc:ElectronicMail", "")
            End If
        End If

        'read customer/buyer data
        xBuffer = xmlExtractBlock(sXmlBuffer, "cac:AccountingCustomerParty", True)
        ' The buyer is read in the same way as the seller, but without a tax number or legal form.
        ' Its PartyIdentification becomes DebitorNo.
        If Len(xBuffer) > 0 Then
            xBuffer = xmlExtractBlock(xBuffer, "cac:Party", True)
            If UCase(xmlGetValue(xBuffer, "cbc:EndpointID", "schemeID")) = "EM" Then
                xRechCustomer.CustomerEMail = xmlGetValue(xBuffer, "cbc:EndpointID", "")
            End If
            xRechCustomer.DebitorNo = xmlGetValue(xmlExtractBlock(xBuffer, "cac:PartyIdentification", True), "cbc:ID", "")
            xRechCustomer.TradeName = xmlGetValue(xmlExtractBlock(xBuffer, "cac:PartyName", True), "cbc:Name", "")
            xBlock = xmlExtractBlock(xBuffer, "cac:PostalAddress", True)
            If Len(xBlock) > 0 Then
                xRechCustomer.PostalLine1 = xmlGetValue(xBlock, "cbc:StreetName", "")
                xRechCustomer.PostalLine2 = xmlGetValue(xBlock, "cbc:AdditionalStreetName", "")
                xRechCustomer.PostalCity = xmlGetValue(xBlock, "cbc:CityName", "")
                xRechCustomer.PostalZipCode = xmlGetValue(xBlock, "cbc:PostalZone", "")
                xRechCustomer.PostalLine3 = xmlGetValue(xmlExtractBlock(xBlock, "cac:AddressLine", True), "cbc:Line", "")
                xRechCustomer.PostalCountryCode = xmlGetValue(xmlExtractBlock(xBlock, "cac:Country", True), "cbc:IdentificationCode", "")
            End If
            xPos = 0
            Do
                ' Only a VAT scheme is stored for the buyer; an FC entry is skipped.
                xPos = FindString(xBuffer, "<cac:PartyTaxScheme", xPos + 1, True)
                If xPos > 0 Then
                    xBlock = xmlExtractBlock(Mid(xBuffer, xPos), "cac:PartyTaxScheme", True)
                    If Len(xBlock) > 0 Then
                        Select Case UCase(xmlGetValue(xmlExtractBlock(xBlock, "cac:TaxScheme", True), "cbc:ID", ""))
                            Case "VAT"
                                xRechCustomer.VATRegistrationID = xmlGetValue(xBlock, "cbc:CompanyID", "")
                        End Select
                    End If
                End If
            Loop While xPos <> 0

            xBlock = xmlExtractBlock(xBuffer, "cac:PartyLegalEntity", True)
            If Len(xBlock) > 0 Then
                xRechCustomer.CustomerName = xmlGetValue(xBlock, "cbc:RegistrationName", "")
                xRechCustomer.TradeNo = xmlGetValue(xBlock, "cbc:CompanyID", "")
            End If

            xBlock = xmlExtractBlock(xBuffer, "cac:Contact", True)
            If Len(xBlock) > 0 Then
                xRechCustomer.ContactName = xmlGetValue(xBlock, "cbc:Name", "")
                xRechCustomer.ContactPhone = xmlGetValue(xBlock, "cbc:Telephone", "")
                xRechCustomer.ContactEMail = xmlGetValue(xBlock, "cbc:ElectronicMail", "")
            End If
        End If

        'read delivery data
        xBuffer = xmlExtractBlock(sXmlBuffer, "cac:Delivery", True)
        If Len(xBuffer) > 0 Then
            ' The delivery date goes into xRechData, while the location and address go into
            ' xRechDelivery.
            xRechData.DeliveryDate = xmlGetDate(xmlGetValue(xBuffer, "cbc:ActualDeliveryDate", ""))
            ' The address is nested inside DeliveryLocation, so a delivery address without a
            ' location element is not read.
            xBlock = xmlExtractBlock(xBuffer, "cac:DeliveryLocation", True)
            If Len(xBlock) > 0 Then
                xRechDelivery.DeliveryLocation = xmlGetValue(xBlock, "cbc:ID", "")
                xBlock = xmlExtractBlock(xBlock, "cac:Address", True)
                If Len(xBlock) > 0 Then
                    xRechDelivery.PostalLine1 = xmlGetValue(xBlock, "cbc:StreetName", "")
                    xRechDelivery.PostalLine2 = xmlGetValue(xBlock, "cbc:AdditionalStreetName", "")
                    xRechDelivery.PostalCity = xmlGetValue(xBlock, "cbc:CityName", "")
                    xRechDelivery.PostalZipCode = xmlGetValue(xBlock, "cbc:PostalZone", "")
                    xRechDelivery.PostalCountryCode = xmlGetValue(xmlExtractBlock(xBlock, "cac:Country", True), "cbc:IdentificationCode", "")
                End If
            End If
            ' Only the name of the delivery party is taken, from its PartyName block.
            xBlock = xmlExtractBlock(xBuffer, "cac:DeliveryParty", True)
            If Len(xBlock) > 0 Then
                xRechDelivery.RecipientName = xmlGetValue(xmlExtractBlock(xBlock, "cac:PartyName", True), "cbc:Name", "")
            End If
        End If

        'read payment data
        xBuffer = xmlExtractBlock(sXmlBuffer, "cac:PaymentMeans", True)
        ' Only the first PaymentMeans block is read; any further ones are ignored.
        If Len(xBuffer) > 0 Then
            xRechZahlung.Code = xmlGetValue(xBuffer, "cbc:PaymentMeansCode", "")
            xRechZahlung.UsageDescr = xmlGetValue(xBuffer, "cbc:PaymentID", "")
            ' Card details come from CardAccount: the account number, network and holder name.
            xBlock = xmlExtractBlock(xBuffer, "cac:CardAccount", True)
            If Len(xBlock) > 0 Then
                xRechZahlung.CardAccountNo = xmlGetValue(xBlock, "cbc:PrimaryAccountNumberID", "")
                xRechZahlung.NetworkID = xmlGetValue(xBlock, "cbc:NetworkID", "")
                xRechZahlung.CardAccountName = xmlGetValue(xBlock, "cbc:HolderName", "")
            End If
            xBlock = xmlExtractBlock(xBuffer, "cac:PaymentMandate", True)
            If Len(xBlock) > 0 Then
                xRechZahlung.MandateRef = xmlGetValue(xBlock, "cbc:ID", "")
                ' This IBAN belongs to the payer's account under the direct debit mandate.
                xRechZahlung.IBAN = xmlGetValue(xmlExtractBlock(xBlock, "cac:PayerFinancialAccount", True), "cbc:ID", "")
                ' Copies the seller's CreditorNo set earlier in this method. If this step ran
                ' before the supplier section, it would copy an empty or earlier value.
                xRechZahlung.CdtrId = xRechOwner.CreditorNo
            End If
            xBlock = xmlExtractBlock(xBuffer, "cac:PayeeFinancialAccount", True)
            If Len(xBlock) > 0 Then
                ' A payee account overwrites the mandate IBAN taken above, so when both are
                ' present the payee IBAN is kept.
                xRechZahlung.IBAN = xmlGetValue(xBlock, "cbc:ID", "")
                xRechZahlung.AccountName = xmlGetValue(xBlock, "cbc:Name", "")
                xRechZahlung.BIC = xmlGetValue(xmlExtractBlock(xBlock, "cac:FinancialInstitutionBranch", True), "cbc:ID", "")
            End If
        End If

        ' Only the note of the first PaymentTerms block is used, with line breaks removed by
        ' StripCrLf.
        xRechZahlung.PaymentTerm = StripCrLf(xmlGetValue(xmlExtractBlock(sXmlBuffer, "cac:PaymentTerms", True), "cbc:Note", ""))
        Dim xPaymentTerm As New PaymentTerm
        xPaymentTerm.Description = xRechZahlung.PaymentTerm
        xPaymentTerm.PaymentDate = xRechData.PaymentDate
        ' One PaymentTerm is always added, even when there is no PaymentTerms block. It then has
        ' an empty description and the header due date.
        xZahlung.Add(xPaymentTerm)

        xPos = FindString(sXmlBuffer, "<cac:TaxTotal", 1, True)
        If xPos > 0 Then
            ' Document allowances and charges are taken only from the text before the first
            ' TaxTotal, so those inside lines, which UBL places after the totals, are not counted.
            ' Without any TaxTotal, no document allowance is read.
            xTBuffer = Left(sXmlBuffer, xPos - 1)

            'read document allowances/charges
            xPos = 0
            Do
                xPos = FindString(xTBuffer, "<cac:AllowanceCharge", xPos + 1, True)
                If xPos > 0 Then
                    xBuffer = xmlExtractBlock(Mid(xTBuffer, xPos), "cac:AllowanceCharge", True)
                    If Len(xBuffer) > 0 Then
                        ' A new entry is made for each block found, starting from zero amounts and
                        ' empty texts, so absent elements leave those defaults.
                        Dim xNachlass As New ChargeAllowance(False, 0, 0, 0, 0, 0, "", "", 0)
                        xNachlass.Indicator = xmlGetBool(xmlGetValue(xBuffer, "cbc:ChargeIndicator", ""))
                        xNachlass.ReasonText = xmlGetValue(xBuffer, "cbc:AllowanceChargeReason", "")
                        ' MultiplierFactorNumeric becomes the percentage; Amount and BaseAmount
                        ' become the net amount and the base.
                        xNachlass.Percentage = ValD(xmlGetValue(xBuffer, "cbc:MultiplierFactorNumeric", ""))
                        xNachlass.AmountNet = ValD(xmlGetValue(xBuffer, "cbc:Amount", ""))
                        xNachlass.BaseNet = ValD(xmlGetValue(xBuffer, "cbc:BaseAmount", ""))
                        ' Tax category and rate are read only from the block's own TaxCategory.
                        xBlock = xmlExtractBlock(xBuffer, "cac:TaxCategory", True)
                        If Len(xBlock) > 0 Then
                            xNachlass.TaxCategoryCode = xmlGetValue(xBlock, "cbc:ID", "")
                            xNachlass.TaxPercentage = ValD(xmlGetValue(xBlock, "cbc:Percent", ""))
                        End If
                        xNachlassPos.Add(xNachlass)
                    End If
                End If
            Loop While xPos <> 0
        End If

        ' The exchange rate is searched in the whole document. CalculationRate is stored as raw
        ' text, not converted with ValD.
        xBlock = xmlExtractBlock(sXmlBuffer, "cac:TaxExchangeRate", True)
        If Len(xBlock) > 0 Then
            xRechData.SourceCurrencyCode = xmlGetValue(xBlock, "cbc:SourceCurrencyCode", "")
            xRechData.TargetCurrencyCode = xmlGetValue(xBlock, "cbc:TargetCurrencyCode", "")
            xRechData.ConversionRate = xmlGetValue(xBlock, "cbc:CalculationRate", "")
            xRechData.ConversionDate = xmlGetDate(xmlGetValue(xBlock, "cbc:Date", ""))
        End If

        ' The TaxTotal loop has its own cursor because the subtotal loop inside it reuses xPos.
        xTotalPos = 0
        Do
            'read total values
            xTotalPos = FindString(sXmlBuffer, "<cac:TaxTotal", xTotalPos + 1, True)
            If xTotalPos > 0 Then
                xBuffer = xmlExtractBlock(Mid(sXmlBuffer, xTotalPos), "cac:TaxTotal", True)
                If Len(xBuffer) > 0 Then
                    ' The whole document is searched for a TaxAmount tag that carries the invoice
                    ' currency as its currencyID. If none is found, the first TaxAmount of the
                    ' current TaxTotal is taken. SumInvoiceTax is assigned again on each TaxTotal
                    ' pass.
                    If FindString(sXmlBuffer, "cbc:TaxAmount currencyID=" & QuoteString(xRechData.CurrencyCode, "")) > 0 Then
                        xRechSumme.SumInvoiceTax = ValD(xmlGetValue(sXmlBuffer, "cbc:TaxAmount currencyID=" & QuoteString(xRechData.CurrencyCode, ""), ""))
                    Else
                        xRechSumme.SumInvoiceTax = ValD(xmlGetValue(xBuffer, "cbc:TaxAmount", ""))
                    End If
                    ' A separate tax-currency amount is read only when a tax currency is declared
                    ' and it differs from the invoice currency. Otherwise SumTaxCurrency keeps its
                    ' earlier value.
                    If Len(xRechData.TaxCurrencyCode) > 0 And xRechData.TaxCurrencyCode <> xRechData.CurrencyCode Then
                        If FindString(sXmlBuffer, "cbc:TaxAmount currencyID=" & QuoteString(xRechData.TaxCurrencyCode, "")) > 0 Then
                            xRechSumme.SumTaxCurrency = ValD(xmlGetValue(sXmlBuffer, "cbc:TaxAmount currencyID=" & QuoteString(xRechData.TaxCurrencyCode, ""), ""))
                        End If
                    End If

                    'read tax positions
                    If xSteuerPos.Count = 0 Then
                        ' Subtotals are taken only while xSteuerPos is empty. The first TaxTotal
                        ' that yields subtotals fills the list, so a second TaxTotal, such as one
                        ' in the tax currency, adds no duplicates. A list filled before the call
                        ' blocks them all.
                        xPos = 0
                        ' The TaxTotal is kept in xTBuffer so that xBuffer can hold each subtotal.
                        ' The next outer pass reassigns xBuffer before using it.
                        xTBuffer = xBuffer
                        Do
                            xPos = FindString(xTBuffer, "<cac:TaxSubtotal", xPos + 1, True)
                            If xPos > 0 Then
                                xBuffer = xmlExtractBlock(Mid(xTBuffer, xPos), "cac:TaxSubtotal", True)
                                If Len(xBuffer) > 0 Then
                                    Dim xTaxPos As New TaxPos("", "", 0, 0, 0, 0, "")
                                    xTaxPos.SumNet = ValD(xmlGetValue(xBuffer, "cbc:TaxableAmount", ""))
                                    xTaxPos.SumTax = ValD(xmlGetValue(xBuffer, "cbc:TaxAmount", ""))
                                    xBlock = xmlExtractBlock(xBuffer, "cac:TaxCategory", True)
                                    If Len(xBlock) > 0 Then
                                        xTaxPos.TaxCategoryCode = xmlGetValue(xBlock, "cbc:ID", "")
                                        xTaxPos.TaxPercentage = ValD(xmlGetValue(xBlock, "cbc:Percent", ""))
                                        xTaxPos.ReasonText = xmlGetValue(xBlock, "cbc:TaxExemptionReason", "")
                                        ' Categories other than S and Z that give no exemption
                                        ' reason get the MapSteuerKat text for their code. For
                                        ' example, code "E" with no TaxExemptionReason takes
                                        ' MapSteuerKat("E") if that key exists. Otherwise the text
                                        ' stays empty.
                                        If Len(xTaxPos.ReasonText) = 0 And xTaxPos.TaxCategoryCode <> "S" And xTaxPos.TaxCategoryCode <> "Z" Then
                                            If IsInCollection(MapSteuerKat, xTaxPos.TaxCategoryCode) Then
                                                xTaxPos.ReasonText = CStr(MapSteuerKat(xTaxPos.TaxCategoryCode))
                                            End If
                                        End If
                                    End If
                                    xSteuerPos.Add(xTaxPos)
                                End If
                            End If
                        Loop While xPos <> 0
                    End If
                End If
            End If
        Loop While xTotalPos <> 0

        'read summary
        xBuffer = xmlExtractBlock(sXmlBuffer, "cac:LegalMonetaryTotal", True)
        ' All amounts of the monetary total come from LegalMonetaryTotal. An element that is
        ' missing is passed to ValD as whatever xmlGetValue returns.
        If Len(xBuffer) > 0 Then
            xRechSumme.SumInvPosNet = ValD(xmlGetValue(xBuffer, "cbc:LineExtensionAmount", ""))
            xRechSumme.SumInvoiceNet = ValD(xmlGetValue(xBuffer, "cbc:TaxExclusiveAmount", ""))
            xRechSumme.SumInvoiceGross = ValD(xmlGetValue(xBuffer, "cbc:TaxInclusiveAmount", ""))
            xRechSumme.SumAllowance = ValD(xmlGetValue(xBuffer, "cbc:AllowanceTotalAmount", ""))
            xRechSumme.SumCharge = ValD(xmlGetValue(xBuffer, "cbc:ChargeTotalAmount", ""))
            xRechSumme.SumPrepaid = ValD(xmlGetValue(xBuffer, "cbc:PrepaidAmount", ""))
            xRechSumme.SumRounding = ValD(xmlGetValue(xBuffer, "cbc:PayableRoundingAmount", ""))
            xRechSumme.SumPayable = ValD(xmlGetValue(xBuffer, "cbc:PayableAmount", ""))
        End If

        'read invoice/credit positions
        xPos = 0
        Do
            ' Lines are searched in the whole document, under the tag built from InvType.
            xPos = FindString(sXmlBuffer, "<cac:" & InvType & "Line", xPos + 1, True)
            If xPos > 0 Then
                xBuffer = xmlExtractBlock(Mid(sXmlBuffer, xPos), "cac:" & InvType & "Line", True)
                If Len(xBuffer) > 0 Then
                    ' A new position starts with empty texts and zero amounts, so any element the
                    ' line lacks leaves that default.
                    Dim xPosition As New InvoicePos("", "", "", "", "", 0, "", 0, 0, "", 0, "", "", 0, 0, 0, "", "", "", "", "", "", "")
                    xPosition.PosNr = xmlGetValue(xBuffer, "cbc:ID", "")
                    xPosition.ArticleText = xmlGetValue(xBuffer, "cbc:Note", "")
                    ' Credit note lines carry the quantity in CreditedQuantity. The unit is read
                    ' from that element's unitCode attribute.
                    If InvType = "CreditNote" Then
                        xPosition.Quantity = ValD(xmlGetValue(xBuffer, "cbc:CreditedQuantity", ""))
                        xPosition.UnitCode = xmlGetValue(xBuffer, "cbc:CreditedQuantity", "unitCode")
                    Else
                        xPosition.Quantity = ValD(xmlGetValue(xBuffer, "cbc:InvoicedQuantity", ""))
                        xPosition.UnitCode = xmlGetValue(xBuffer, "cbc:InvoicedQuantity", "unitCode")
                    End If
                    xPosition.SumNet = ValD(xmlGetValue(xBuffer, "cbc:LineExtensionAmount", ""))

                    'read line billing date
                    xBlock = xmlExtractBlock(xBuffer, "cac:InvoicePeriod", True)
                    ' The line's own period is taken here; the header period was read earlier from
                    ' the truncated header text.
                    If Len(xBlock) > 0 Then
                        xPosition.DateFrom = xmlGetDate(xmlGetValue(xBlock, "cbc:StartDate", ""))
                        xPosition.DateTo = xmlGetDate(xmlGetValue(xBlock, "cbc:EndDate", ""))
                    End If
                    ' The buyer's order line number comes from OrderLineReference/LineID and is
                    ' stored as ArticlePos.
                    xPosition.ArticlePos = xmlGetValue(xmlExtractBlock(xBuffer, "cac:OrderLineReference", True), "cbc:LineID", "")

                    'read line discount
                    xBlock = xmlExtractBlock(xBuffer, "cac:AllowanceCharge", True)
                    ' Only the first AllowanceCharge found in the line is read as its discount.
                    If Len(xBlock) > 0 Then
                        xPosition.Indicator = xmlGetBool(xmlGetValue(xBlock, "cbc:ChargeIndicator", ""))
                        xPosition.DiscountReason = xmlGetValue(xBlock, "cbc:AllowanceChargeReason", "")
                        xPosition.DiscountPercentage = ValD(xmlGetValue(xBlock, "cbc:MultiplierFactorNumeric", ""))
                        xPosition.DiscountAmountNet = ValD(xmlGetValue(xBlock, "cbc:Amount", ""))
                        xPosition.BaseAmount = ValD(xmlGetValue(xBlock, "cbc:BaseAmount", ""))
                        ' BaseAmountOrg keeps the unparsed text next to the ValD number in
                        ' BaseAmount.
                        xPosition.BaseAmountOrg = xmlGetValue(xBlock, "cbc:BaseAmount", "")
                    End If

                    'read article
                    xBlock = xmlExtractBlock(xBuffer, "cac:Item", True)
                    If Len(xBlock) > 0 Then
                        xPosition.ArticleDescr = xmlGetValue(xBlock, "cbc:Description", "")
                        xPosition.ArticleName = xmlGetValue(xBlock, "cbc:Name", "")
                        ' cbc:ID occurs in several item sub-blocks, so each identifier is read
                        ' inside its own block.
                        xPosition.ArticleNo = xmlGetValue(xmlExtractBlock(xBlock, "cac:SellersItemIdentification", True), "cbc:ID", "")
                        xPosition.ItemStdID = xmlGetValue(xmlExtractBlock(xBlock, "cac:StandardItemIdentification", True), "cbc:ID", "")
                        ' The scheme comes from the schemeID attribute of the same ID element.
                        xPosition.ItemStdIDScheme = xmlGetValue(xmlExtractBlock(xBlock, "cac:StandardItemIdentification", True), "cbc:ID", "schemeID")
                        xPosition.ItemBuyersID = xmlGetValue(xmlExtractBlock(xBlock, "cac:BuyersItemIdentification", True), "cbc:ID", "")
                        xPosition.ItemClassID = xmlGetValue(xmlExtractBlock(xBlock, "cac:CommodityClassification", True), "cbc:ItemClassificationCode", "")
                        xPosition.ItemClassIDScheme = xmlGetValue(xmlExtractBlock(xBlock, "cac:CommodityClassification", True), "cbc:ItemClassificationCode", "listID")
                        xPosition.ItemOriginCountry = xmlGetValue(xmlExtractBlock(xBlock, "cac:OriginCountry", True), "cbc:IdentificationCode", "")

                        ' xBlock is narrowed from the Item to its ClassifiedTaxCategory only after
                        ' all item fields are read. Item reads placed below this line would search
                        ' the tax category instead.
                        xBlock = xmlExtractBlock(xBlock, "cac:ClassifiedTaxCategory", True)
                        If Len(xBlock) > 0 Then
                            xPosition.TaxCategoryCode = xmlGetValue(xBlock, "cbc:ID", "")
                            xPosition.TaxPercentage = ValD(xmlGetValue(xBlock, "cbc:Percent", ""))
                        End If
                    End If

                    'read prices
                    xBlock = xmlExtractBlock(xBuffer, "cac:Price", True)
                    If Len(xBlock) > 0 Then
                        xPosition.PricePerUnitNet = ValD(xmlGetValue(xBlock, "cbc:PriceAmount", ""))
                        ' PricePerUnitOrg keeps the price text as written, next to the parsed
                        ' PricePerUnitNet.
                        xPosition.PricePerUnitOrg = xmlGetValue(xBlock, "cbc:PriceAmount", "")
                        ' The price's own allowance is used only when the line gave no discount
                        ' percentage. It then overwrites Indicator, DiscountAmountNet and
                        ' BaseAmount, but not the reason or BaseAmountOrg. For example, a line
                        ' discount of 10% skips this, while a line discount of 5 with no
                        ' percentage becomes 2 if the price allowance says 2.
                        If xPosition.DiscountPercentage = 0 Then
                            ' xBlock moves from the Price block to its nested AllowanceCharge.
                            xBlock = xmlExtractBlock(xBlock, "cac:AllowanceCharge", True)
                            If Len(xBlock) > 0 Then
                                xPosition.Indicator = xmlGetBool(xmlGetValue(xBlock, "cbc:ChargeIndicator", ""))
                                xPosition.DiscountAmountNet = ValD(xmlGetValue(xBlock, "cbc:Amount", ""))
                                xPosition.BaseAmount = ValD(xmlGetValue(xBlock, "cbc:BaseAmount", ""))
                            End If
                        End If
                    End If

                    ' Positions are added in document order.
                    xRechPos.Add(xPosition)
                End If
            End If
        Loop While xPos <> 0
        Return bResult
    End Function

    ''' <summary>
    ''' Fills the invoice model from a UN/CEFACT CII document held as text, the counterpart of
    ''' CreateXml_CII. InvType is not used: CII names the type only in its TypeCode. Because
    ''' xmlGetValue and xmlExtractBlock return the first match, every field is read inside its own
    ''' block: the document header, the header agreement, delivery and settlement blocks (the line
    ''' items come before them) and each line item. When ExtractAttachments is set, embedded files
    ''' are written under AttachPath as in ReadXml_UBL. The result is always True.
    ''' </summary>
    Private Function ReadXml_CII(ByVal sXmlBuffer As String, ByVal InvType As String, Optional ByVal ExtractAttachments As Boolean = False, Optional ByVal AttachPath As String = "") As Boolean
        ' As in ReadXml_UBL, nothing sets this to False.
        Dim bResult As Boolean = True
        Dim xBuffer As String
        Dim xBlock As String
        ' The agreement block is kept separately because attachments and both parties are read
        ' from it after xBuffer has been reused.
        Dim xAgreement As String
        Dim xPos As Integer
        Dim i As Integer
        Dim xAttach As Attachment

        'read general invoice data from the document header
        xBuffer = xmlExtractBlock(sXmlBuffer, "rsm:ExchangedDocument", True)
        ' The number is the first ram:ID inside ExchangedDocument, and the type is converted
        ' through Val, CInt and CType just as in ReadXml_UBL.
        xRechData.InvNo = xmlGetValue(xBuffer, "ram:ID", "")
        xRechData.InvType = CType(CInt(Val(xmlGetValue(xBuffer, "ram:TypeCode", ""))), XRInvoiceType)
        ' The issue date is read from the DateTimeString inside IssueDateTime.
        xRechData.InvDate = xmlGetDate(xmlGetValue(xmlExtractBlock(xBuffer, "ram:IssueDateTime", True), "udt:DateTimeString", ""))
        xPos = 0
        Do
            ' Every header note is appended in document order, joined as in ReadXml_UBL.
            xPos = FindString(xBuffer, "<ram:IncludedNote", xPos + 1, True)
            ' Mid from the hit onward makes xmlGetValue take that note's ram:Content.
            If xPos > 0 Then
                If Len(xRechData.Memo) > 0 Then xRechData.Memo &= "\n"
                xRechData.Memo &= xmlGetValue(Mid(xBuffer, xPos), "ram:Content", "")
            End If
        Loop While xPos <> 0

        xAgreement = xmlExtractBlock(sXmlBuffer, "ram:ApplicableHeaderTradeAgreement", True)
        xRechData.BuyerReference = xmlGetValue(xAgreement, "ram:BuyerReference", "")
        ' Seller order, buyer order and contract references all use IssuerAssignedID, so each is
        ' read inside its own block.
        xRechData.SalesOrderID = xmlGetValue(xmlExtractBlock(xAgreement, "ram:SellerOrderReferencedDocument", True), "ram:IssuerAssignedID", "")
        xRechData.OrderNo = xmlGetValue(xmlExtractBlock(xAgreement, "ram:BuyerOrderReferencedDocument", True), "ram:IssuerAssignedID", "")
        xRechData.ContractNo = xmlGetValue(xmlExtractBlock(xAgreement, "ram:ContractReferencedDocument", True), "ram:IssuerAssignedID", "")
        xRechData.ProjectNo = xmlGetValue(xmlExtractBlock(xAgreement, "ram:SpecifiedProcuringProject", True), "ram:ID", "")

        'read attachments/invoice...
        xPos = 0
        Do
            Dim xTempname As String
            ' Attachments are searched only inside the header trade agreement.
            xPos = FindString(xAgreement, "<ram:AdditionalReferencedDocument", xPos + 1, True)
            If xPos > 0 Then
                xBlock = xmlExtractBlock(Mid(xAgreement, xPos), "ram:AdditionalReferencedDocument", True)
                If Len(xBlock) > 0 Then
                    xAttach = New Attachment("", "", "", "")
                    xAttach.ID = xmlGetValue(xBlock, "ram:IssuerAssignedID", "")
                    xAttach.Description = xmlGetValue(xBlock, "ram:Name", "")
                    ' The external link is the ram:URIID of the referenced document.
                    xAttach.ExternalURL = xmlGetValue(xBlock, "ram:URIID", "")
                    xAttach.File = xmlGetValue(xBlock, "ram:AttachmentBinaryObject", "filename")
                    xAttach.MimeCode = xmlGetValue(xBlock, "ram:AttachmentBinaryObject", "mimeCode")
                    If ExtractAttachments Then
                        ' Written only inside AttachPath, then the Base64 text is dropped, as in
                        ' ReadXml_UBL.
                        xAttach.BinaryData = xmlGetValue(xBlock, "ram:AttachmentBinaryObject", "")
                        If Len(xAttach.BinaryData) > 0 And Len(xAttach.File) > 0 Then
                            ' As in ReadXml_UBL, AttachPath needs a trailing separator for the
                            ' file to land inside that folder.
                            xTempname = AttachPath & xAttach.File
                            If IsPathInFolder(AttachPath, xAttach.File) Then
                                If Base64ToFile(xTempname, xAttach.BinaryData) Then xAttach.Filename = xTempname
                            End If
                        End If
                        xAttach.BinaryData = ""
                    End If
                    xAnlagen.Add(xAttach)
                End If
            End If
        Loop While xPos <> 0

        'read seller and buyer: both parties have the same layout and are read alike
        For i = 1 To 2
            ' Pass 1 reads the seller and pass 2 the buyer, each from its own party block within
            ' the agreement.
            xBuffer = xmlExtractBlock(xAgreement, IIf(i = 1, "ram:SellerTradeParty", "ram:BuyerTradeParty"), True)
            ' A new SellerData on each pass keeps seller values from leaking into the buyer.
            Dim xParty As New SellerData()
            ' GlobalID is the default creditor number. The test below needs the block text to
            ' begin exactly with "<ram:ID", with no leading whitespace.
            xParty.CreditorNo = xmlGetValue(xBuffer, "ram:GlobalID", "")
            ' The writer puts the seller's creditor number, which has no scheme, into the party's
            ' first element ram:ID, as it does the buyer's own ID.
            If Left(xBuffer, 7) = "<ram:ID" Then xParty.CreditorNo = xmlGetValue(xBuffer, "ram:ID", "")
            xParty.SellerName = xmlGetValue(xBuffer, "ram:Name", "")
            ' The party's ram:Description is stored as TradeAgreement.
            xParty.TradeAgreement = xmlGetValue(xBuffer, "ram:Description", "")
            ' The legal organisation supplies TradeNo from its ID and TradeName from its trading
            ' business name.
            xBlock = xmlExtractBlock(xBuffer, "ram:SpecifiedLegalOrganization", True)
            xParty.TradeNo = xmlGetValue(xBlock, "ram:ID", "")
            xParty.TradeName = xmlGetValue(xBlock, "ram:TradingBusinessName", "")
            ' Phone and e-mail are read inside their own communication blocks within the contact.
            xBlock = xmlExtractBlock(xBuffer, "ram:DefinedTradeContact", True)
            xParty.ContactName = xmlGetValue(xBlock, "ram:PersonName", "")
            xParty.ContactPhone = xmlGetValue(xmlExtractBlock(xBlock, "ram:TelephoneUniversalCommunication", True), "ram:CompleteNumber", "")
            xParty.ContactEMail = xmlGetValue(xmlExtractBlock(xBlock, "ram:EmailURIUniversalCommunication", True), "ram:URIID", "")
            ' Address lines one to three, postcode, city and country come from PostalTradeAddress.
            xBlock = xmlExtractBlock(xBuffer, "ram:PostalTradeAddress", True)
            xParty.PostalZipCode = xmlGetValue(xBlock, "ram:PostcodeCode", "")
            xParty.PostalLine1 = xmlGetValue(xBlock, "ram:LineOne", "")
            xParty.PostalLine2 = xmlGetValue(xBlock, "ram:LineTwo", "")
            xParty.PostalLine3 = xmlGetValue(xBlock, "ram:LineThree", "")
            xParty.PostalCity = xmlGetValue(xBlock, "ram:CityName", "")
            xParty.PostalCountryCode = xmlGetValue(xBlock, "ram:CountryID", "")
            ' The contact's e-mail (EmailURIUniversalCommunication) comes first, so the party's
            ' own address is read inside its URIUniversalCommunication block.
            xParty.SellerEMail = xmlGetValue(xmlExtractBlock(xBuffer, "ram:URIUniversalCommunication", True), "ram:URIID", "")
            xPos = 0
            Do
                ' Each tax registration of the party is visited. A later registration with the
                ' same scheme overwrites the earlier one.
                xPos = FindString(xBuffer, "<ram:SpecifiedTaxRegistration", xPos + 1, True)
                If xPos > 0 Then
                    xBlock = xmlExtractBlock(Mid(xBuffer, xPos), "ram:SpecifiedTaxRegistration", True)
                    ' Scheme VA fills the VAT ID and FC the tax number; others are ignored.
                    Select Case UCase(xmlGetValue(xBlock, "ram:ID", "schemeID"))
                        Case "VA"
                            xParty.VATRegistrationID = xmlGetValue(xBlock, "ram:ID", "")
                        Case "FC"
                            xParty.TaxRegistrationNo = xmlGetValue(xBlock, "ram:ID", "")
                    End Select
                End If
            Loop While xPos <> 0

            ' The seller object replaces xRechOwner as a whole, so owner fields set before the
            ' call are discarded, unlike ReadXml_UBL, which assigns fields one by one. The buyer
            ' is likewise rebuilt as a new CustomerData.
            If i = 1 Then
                xRechOwner = xParty
            Else
                ' For the buyer, GlobalID, description and tax number are not stored, as in
                ' ReadXml_UBL.
                xRechCustomer = New CustomerData(xParty.SellerName, xParty.TradeName, "", xParty.TradeNo, xParty.VATRegistrationID, xParty.SellerEMail, xParty.PostalLine1, xParty.PostalLine2, xParty.PostalLine3, xParty.PostalZipCode, xParty.PostalCity, xParty.PostalCountryCode, xParty.ContactName, xParty.ContactEMail, xParty.ContactPhone)
                ' The buyer's own ID is the party's first element. Without it, the first ram:ID
                ' would be that of the legal organisation or the tax registration.
                If Left(xBuffer, 7) = "<ram:ID" Then xRechCustomer.DebitorNo = xmlGetValue(xBuffer, "ram:ID", "")
            End If
        Next

        'read delivery data
        xBuffer = xmlExtractBlock(sXmlBuffer, "ram:ApplicableHeaderTradeDelivery", True)
        ' Delivery data is read only when the header delivery block exists.
        If Len(xBuffer) > 0 Then
            ' The delivery date goes into xRechData and comes from the
            ' ActualDeliverySupplyChainEvent's DateTimeString.
            xRechData.DeliveryDate = xmlGetDate(xmlGetValue(xmlExtractBlock(xBuffer, "ram:ActualDeliverySupplyChainEvent", True), "udt:DateTimeString", ""))
            ' xBuffer narrows to the ship-to party, so its first ram:ID becomes the delivery
            ' location.
            xBuffer = xmlExtractBlock(xBuffer, "ram:ShipToTradeParty", True)
            If Len(xBuffer) > 0 Then
                xRechDelivery.DeliveryLocation = xmlGetValue(xBuffer, "ram:ID", "")
                xRechDelivery.RecipientName = xmlGetValue(xBuffer, "ram:Name", "")
                xBlock = xmlExtractBlock(xBuffer, "ram:PostalTradeAddress", True)
                xRechDelivery.PostalZipCode = xmlGetValue(xBlock, "ram:PostcodeCode", "")
                xRechDelivery.PostalLine1 = xmlGetValue(xBlock, "ram:LineOne", "")
                xRechDelivery.PostalLine2 = xmlGetValue(xBlock, "ram:LineTwo", "")
                xRechDelivery.PostalCity = xmlGetValue(xBlock, "ram:CityName", "")
                xRechDelivery.PostalCountryCode = xmlGetValue(xBlock, "ram:CountryID", "")
            End If
        End If

        'read settlement: payment, taxes, allowances/charges, totals
        xBuffer = xmlExtractBlock(sXmlBuffer, "ram:ApplicableHeaderTradeSettlement", True)
        ' Here CdtrId comes from CreditorReferenceID in the settlement block, not from the
        ' seller's creditor number as in ReadXml_UBL.
        xRechZahlung.CdtrId = xmlGetValue(xBuffer, "ram:CreditorReferenceID", "")
        xRechZahlung.UsageDescr = xmlGetValue(xBuffer, "ram:PaymentReference", "")
        ' CurrencyCode must be read before the summation below, which builds its TaxTotalAmount
        ' tag from it.
        xRechData.CurrencyCode = xmlGetValue(xBuffer, "ram:InvoiceCurrencyCode", "")
        xRechData.TaxCurrencyCode = xmlGetValue(xBuffer, "ram:TaxCurrencyCode", "")

        xBlock = xmlExtractBlock(xBuffer, "ram:TaxApplicableTradeCurrencyExchange", True)
        If Len(xBlock) > 0 Then
            xRechData.SourceCurrencyCode = xmlGetValue(xBlock, "ram:SourceCurrencyCode", "")
            xRechData.TargetCurrencyCode = xmlGetValue(xBlock, "ram:TargetCurrencyCode", "")
            ' The rate is stored as raw text, as in ReadXml_UBL.
            xRechData.ConversionRate = xmlGetValue(xBlock, "ram:ConversionRate", "")
            xRechData.ConversionDate = xmlGetDate(xmlGetValue(xBlock, "udt:DateTimeString", ""))
        End If

        ' Only the first payment means block is read.
        xBlock = xmlExtractBlock(xBuffer, "ram:SpecifiedTradeSettlementPaymentMeans", True)
        If Len(xBlock) > 0 Then
            xRechZahlung.Code = xmlGetValue(xBlock, "ram:TypeCode", "")
            ' The IBAN is that of the payer account (direct debit) or else of the payee account.
            xRechZahlung.IBAN = xmlGetValue(xBlock, "ram:IBANID", "")
            ' Account name and BIC are each read inside their own payee block.
            xRechZahlung.AccountName = xmlGetValue(xmlExtractBlock(xBlock, "ram:PayeePartyCreditorFinancialAccount", True), "ram:AccountName", "")
            xRechZahlung.BIC = xmlGetValue(xmlExtractBlock(xBlock, "ram:PayeeSpecifiedCreditorFinancialInstitution", True), "ram:BICID", "")
            ' xBlock narrows to the financial card, so card number and holder name stay inside it.
            xBlock = xmlExtractBlock(xBlock, "ram:ApplicableTradeSettlementFinancialCard", True)
            xRechZahlung.CardAccountNo = xmlGetValue(xBlock, "ram:ID", "")
            xRechZahlung.CardAccountName = xmlGetValue(xBlock, "ram:CardholderName", "")
        End If

        ' Only the first payment terms block is read, with line breaks removed. One PaymentTerm
        ' entry is always added, as in ReadXml_UBL.
        xBlock = xmlExtractBlock(xBuffer, "ram:SpecifiedTradePaymentTerms", True)
        xRechZahlung.PaymentTerm = StripCrLf(xmlGetValue(xBlock, "ram:Description", ""))
        ' In CII the mandate reference sits in the payment terms, not in the payment means.
        xRechZahlung.MandateRef = xmlGetValue(xBlock, "ram:DirectDebitMandateID", "")
        ' The due date also comes from the payment terms, and it is read before the PaymentTerm
        ' entry is built from it.
        xRechData.PaymentDate = xmlGetDate(xmlGetValue(xmlExtractBlock(xBlock, "ram:DueDateDateTime", True), "udt:DateTimeString", ""))
        Dim xPaymentTerm As New PaymentTerm
        xPaymentTerm.Description = xRechZahlung.PaymentTerm
        xPaymentTerm.PaymentDate = xRechData.PaymentDate
        xZahlung.Add(xPaymentTerm)

        ' This is the header billing period; line periods lie in the line items, outside the
        ' settlement block.
        xBlock = xmlExtractBlock(xBuffer, "ram:BillingSpecifiedPeriod", True)
        If Len(xBlock) > 0 Then
            xRechData.BillingDateFrom = xmlGetDate(xmlGetValue(xmlExtractBlock(xBlock, "ram:StartDateTime", True), "udt:DateTimeString", ""))
            xRechData.BillingDateTo = xmlGetDate(xmlGetValue(xmlExtractBlock(xBlock, "ram:EndDateTime", True), "udt:DateTimeString", ""))
        End If

        xBlock = xmlExtractBlock(xBuffer, "ram:InvoiceReferencedDocument", True)
        If Len(xBlock) > 0 Then
            xRechData.PrevInvNo = xmlGetValue(xBlock, "ram:IssuerAssignedID", "")
            ' The previous invoice date is read from a qdt:DateTimeString inside the referenced
            ' document.
            xRechData.PrevInvDate = xmlGetDate(xmlGetValue(xBlock, "qdt:DateTimeString", ""))
        End If

        'read tax positions
        xPos = 0
        Do
            ' Taxes are searched only in the header settlement block, so line taxes are not
            ' counted. Unlike ReadXml_UBL, there is no test for an empty xSteuerPos, so every
            ' header tax is added.
            xPos = FindString(xBuffer, "<ram:ApplicableTradeTax", xPos + 1, True)
            If xPos > 0 Then
                xBlock = xmlExtractBlock(Mid(xBuffer, xPos), "ram:ApplicableTradeTax", True)
                If Len(xBlock) > 0 Then
                    Dim xTaxPos As New TaxPos("", "", 0, 0, 0, 0, "")
                    xTaxPos.SumTax = ValD(xmlGetValue(xBlock, "ram:CalculatedAmount", ""))
                    xTaxPos.SumNet = ValD(xmlGetValue(xBlock, "ram:BasisAmount", ""))
                    xTaxPos.TaxCategoryCode = xmlGetValue(xBlock, "ram:CategoryCode", "")
                    xTaxPos.TaxPercentage = ValD(xmlGetValue(xBlock, "ram:RateApplicablePercent", ""))
                    xTaxPos.ReasonText = xmlGetValue(xBlock, "ram:ExemptionReason", "")
                    ' As in ReadXml_UBL, categories other than S and Z without a reason get the
                    ' MapSteuerKat text of their code.
                    If Len(xTaxPos.ReasonText) = 0 And xTaxPos.TaxCategoryCode <> "S" And xTaxPos.TaxCategoryCode <> "Z" Then
                        If IsInCollection(MapSteuerKat, xTaxPos.TaxCategoryCode) Then
                            xTaxPos.ReasonText = CStr(MapSteuerKat(xTaxPos.TaxCategoryCode))
                        End If
                    End If
                    xSteuerPos.Add(xTaxPos)
                End If
            End If
        Loop While xPos <> 0

        'read document allowances/charges (those of the lines are outside this block)
        xPos = 0
        Do
            xPos = FindString(xBuffer, "<ram:SpecifiedTradeAllowanceCharge", xPos + 1, True)
            If xPos > 0 Then
                xBlock = xmlExtractBlock(Mid(xBuffer, xPos), "ram:SpecifiedTradeAllowanceCharge", True)
                If Len(xBlock) > 0 Then
                    ' A new entry is made for each allowance or charge, starting from zero amounts
                    ' and empty texts.
                    Dim xNachlass As New ChargeAllowance(False, 0, 0, 0, 0, 0, "", "", 0)
                    xNachlass.Indicator = xmlGetBool(xmlGetValue(xBlock, "udt:Indicator", ""))
                    xNachlass.ReasonText = xmlGetValue(xBlock, "ram:Reason", "")
                    xNachlass.Percentage = ValD(xmlGetValue(xBlock, "ram:CalculationPercent", ""))
                    xNachlass.AmountNet = ValD(xmlGetValue(xBlock, "ram:ActualAmount", ""))
                    xNachlass.BaseNet = ValD(xmlGetValue(xBlock, "ram:BasisAmount", ""))
                    xNachlass.TaxCategoryCode = xmlGetValue(xBlock, "ram:CategoryCode", "")
                    xNachlass.TaxPercentage = ValD(xmlGetValue(xBlock, "ram:RateApplicablePercent", ""))
                    xNachlassPos.Add(xNachlass)
                End If
            End If
        Loop While xPos <> 0

        'read summary
        xBuffer = xmlExtractBlock(xBuffer, "ram:SpecifiedTradeSettlementHeaderMonetarySummation", True)
        If Len(xBuffer) > 0 Then
            xRechSumme.SumInvPosNet = ValD(xmlGetValue(xBuffer, "ram:LineTotalAmount", ""))
            xRechSumme.SumCharge = ValD(xmlGetValue(xBuffer, "ram:ChargeTotalAmount", ""))
            xRechSumme.SumAllowance = ValD(xmlGetValue(xBuffer, "ram:AllowanceTotalAmount", ""))
            xRechSumme.SumInvoiceNet = ValD(xmlGetValue(xBuffer, "ram:TaxBasisTotalAmount", ""))
            ' The tax total in the invoice currency, else the first one. A second total in a
            ' differing tax currency is read only when that currency is declared.
            If FindString(xBuffer, "<ram:TaxTotalAmount currencyID=" & QuoteString(xRechData.CurrencyCode, "")) > 0 Then
                xRechSumme.SumInvoiceTax = ValD(xmlGetValue(xBuffer, "ram:TaxTotalAmount currencyID=" & QuoteString(xRechData.CurrencyCode, ""), ""))
            Else
                xRechSumme.SumInvoiceTax = ValD(xmlGetValue(xBuffer, "ram:TaxTotalAmount", ""))
            End If
            If Len(xRechData.TaxCurrencyCode) > 0 And xRechData.TaxCurrencyCode <> xRechData.CurrencyCode Then
                ' A tax-currency total is read only when a differing tax currency is declared;
                ' otherwise SumTaxCurrency is left as it was.
                xRechSumme.SumTaxCurrency = ValD(xmlGetValue(xBuffer, "ram:TaxTotalAmount currencyID=" & QuoteString(xRechData.TaxCurrencyCode, ""), ""))
            End If
            xRechSumme.SumRounding = ValD(xmlGetValue(xBuffer, "ram:RoundingAmount", ""))
            xRechSumme.SumInvoiceGross = ValD(xmlGetValue(xBuffer, "ram:GrandTotalAmount", ""))
            xRechSumme.SumPrepaid = ValD(xmlGetValue(xBuffer, "ram:TotalPrepaidAmount", ""))
            xRechSumme.SumPayable = ValD(xmlGetValue(xBuffer, "ram:DuePayableAmount", ""))
        End If

        'read invoice positions
        xPos = 0
        Do
            ' Line items are searched in the whole document.
            xPos = FindString(sXmlBuffer, "<ram:IncludedSupplyChainTradeLineItem", xPos + 1, True)
            If xPos > 0 Then
                xBuffer = xmlExtractBlock(Mid(sXmlBuffer, xPos), "ram:IncludedSupplyChainTradeLineItem", True)
                If Len(xBuffer) > 0 Then
                    Dim xPosition As New InvoicePos("", "", "", "", "", 0, "", 0, 0, "", 0, "", "", 0, 0, 0, "", "", "", "", "", "", "")
                    ' Line number and line note come from AssociatedDocumentLineDocument.
                    xBlock = xmlExtractBlock(xBuffer, "ram:AssociatedDocumentLineDocument", True)
                    xPosition.PosNr = xmlGetValue(xBlock, "ram:LineID", "")
                    xPosition.ArticleText = xmlGetValue(xBlock, "ram:Content", "")
                    ' The buyer's order line number is stored as ArticlePos, as in ReadXml_UBL.
                    xPosition.ArticlePos = xmlGetValue(xmlExtractBlock(xBuffer, "ram:BuyerOrderReferencedDocument", True), "ram:LineID", "")
                    xPosition.Quantity = ValD(xmlGetValue(xBuffer, "ram:BilledQuantity", ""))
                    xPosition.UnitCode = xmlGetValue(xBuffer, "ram:BilledQuantity", "unitCode")
                    ' The net line total is read inside the line monetary summation, because
                    ' ram:LineTotalAmount also appears in the header summation.
                    xPosition.SumNet = ValD(xmlGetValue(xmlExtractBlock(xBuffer, "ram:SpecifiedTradeSettlementLineMonetarySummation", True), "ram:LineTotalAmount", ""))

                    'read article
                    xBlock = xmlExtractBlock(xBuffer, "ram:SpecifiedTradeProduct", True)
                    ' The standard ID and its scheme come from the product's GlobalID element and
                    ' its schemeID attribute.
                    xPosition.ItemStdID = xmlGetValue(xBlock, "ram:GlobalID", "")
                    xPosition.ItemStdIDScheme = xmlGetValue(xBlock, "ram:GlobalID", "schemeID")
                    xPosition.ArticleNo = xmlGetValue(xBlock, "ram:SellerAssignedID", "")
                    xPosition.ItemBuyersID = xmlGetValue(xBlock, "ram:BuyerAssignedID", "")
                    xPosition.ArticleName = xmlGetValue(xBlock, "ram:Name", "")
                    xPosition.ArticleDescr = xmlGetValue(xBlock, "ram:Description", "")
                    xPosition.ItemClassID = xmlGetValue(xBlock, "ram:ClassCode", "")
                    xPosition.ItemClassIDScheme = xmlGetValue(xBlock, "ram:ClassCode", "listID")
                    xPosition.ItemOriginCountry = xmlGetValue(xmlExtractBlock(xBlock, "ram:OriginTradeCountry", True), "ram:ID", "")

                    'read line tax and billing date
                    xBlock = xmlExtractBlock(xBuffer, "ram:ApplicableTradeTax", True)
                    xPosition.TaxCategoryCode = xmlGetValue(xBlock, "ram:CategoryCode", "")
                    xPosition.TaxPercentage = ValD(xmlGetValue(xBlock, "ram:RateApplicablePercent", ""))
                    xBlock = xmlExtractBlock(xBuffer, "ram:BillingSpecifiedPeriod", True)
                    If Len(xBlock) > 0 Then
                        xPosition.DateFrom = xmlGetDate(xmlGetValue(xmlExtractBlock(xBlock, "ram:StartDateTime", True), "udt:DateTimeString", ""))
                        xPosition.DateTo = xmlGetDate(xmlGetValue(xmlExtractBlock(xBlock, "ram:EndDateTime", True), "udt:DateTimeString", ""))
                    End If

                    'read line discount
                    xBlock = xmlExtractBlock(xBuffer, "ram:SpecifiedTradeAllowanceCharge", True)
                    ' Only the first SpecifiedTradeAllowanceCharge in the line is read as its
                    ' discount.
                    If Len(xBlock) > 0 Then
                        xPosition.Indicator = xmlGetBool(xmlGetValue(xBlock, "udt:Indicator", ""))
                        xPosition.DiscountReason = xmlGetValue(xBlock, "ram:Reason", "")
                        xPosition.DiscountPercentage = ValD(xmlGetValue(xBlock, "ram:CalculationPercent", ""))
                        xPosition.DiscountAmountNet = ValD(xmlGetValue(xBlock, "ram:ActualAmount", ""))
                        xPosition.BaseAmount = ValD(xmlGetValue(xBlock, "ram:BasisAmount", ""))
                        xPosition.BaseAmountOrg = xmlGetValue(xBlock, "ram:BasisAmount", "")
                    End If

                    'read prices
                    xBlock = xmlExtractBlock(xBuffer, "ram:NetPriceProductTradePrice", True)
                    ' The net price is the ChargeAmount of NetPriceProductTradePrice, stored both
                    ' parsed and as raw text.
                    xPosition.PricePerUnitNet = ValD(xmlGetValue(xBlock, "ram:ChargeAmount", ""))
                    xPosition.PricePerUnitOrg = xmlGetValue(xBlock, "ram:ChargeAmount", "")
                    ' The gross price and its allowance are used only when the line gave no
                    ' discount percentage, as in ReadXml_UBL. The gross price is the base amount.
                    xBlock = xmlExtractBlock(xBuffer, "ram:GrossPriceProductTradePrice", True)
                    If xPosition.DiscountPercentage = 0 And Len(xBlock) > 0 Then
                        xPosition.BaseAmount = ValD(xmlGetValue(xBlock, "ram:ChargeAmount", ""))
                        xPosition.BaseAmountOrg = xmlGetValue(xBlock, "ram:ChargeAmount", "")
                        xBlock = xmlExtractBlock(xBlock, "ram:AppliedTradeAllowanceCharge", True)
                        If Len(xBlock) > 0 Then
                            xPosition.Indicator = xmlGetBool(xmlGetValue(xBlock, "udt:Indicator", ""))
                            xPosition.DiscountAmountNet = ValD(xmlGetValue(xBlock, "ram:ActualAmount", ""))
                        End If
                    End If

                    ' Positions are added in document order.
                    xRechPos.Add(xPosition)
                End If
            End If
        Loop While xPos <> 0
        Return bResult
    End Function

    ''' <summary>
    ''' Tells whether sBasePath &amp; sFileName resolves to a file inside the folder given by
    ''' sBasePath. Both are joined the same way as the attachment writers join them. The result is
    ''' False for relative escapes such as "..\a.pdf" and for any path that makes the path functions
    ''' throw.
    ''' </summary>
    Private Function IsPathInFolder(ByVal sBasePath As String, ByVal sFileName As String) As Boolean
        Try
            ' Appending "x" before GetDirectoryName yields the folder itself when sBasePath ends
            ' in a separator: "C:\att\" gives "C:\att". Without a trailing separator, "C:\att"
            ' gives "C:\", which matches the target "C:\atta.pdf".
            Dim sFolder As String = Path.GetDirectoryName(Path.GetFullPath(sBasePath & "x"))
            Dim sTarget As String = Path.GetFullPath(sBasePath & sFileName)
            ' The trailing separator keeps a sibling folder such as "C:\att2" from passing as
            ' inside "C:\att".
            If Not sFolder.EndsWith(Path.DirectorySeparatorChar.ToString()) Then sFolder &= Path.DirectorySeparatorChar
            ' The prefix comparison ignores case. For example, with base "C:\att\", the name
            ' "..\a.pdf" resolves to "C:\a.pdf" and fails.
            Return sTarget.StartsWith(sFolder, StringComparison.OrdinalIgnoreCase)
        Catch
            ' Any exception from the path functions, for example on invalid characters or a
            ' Nothing argument, counts as outside the folder.
            Return False
        End Try
    End Function

#End Region

#End Region

End Class
