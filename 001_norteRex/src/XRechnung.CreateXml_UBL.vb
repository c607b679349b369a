Imports System.Xml
Imports System.IO

Partial Public Class XRechnung
    Implements IDisposable

#Region "UBL - Universal Business Language (Invoice)"

    ''' <summary>
    ''' Builds the complete UBL document as one string, with root Invoice or CreditNote depending on
    ''' InvType. Blocks are appended in the element order of the UBL schema, so moving a block
    ''' changes the sequence the schema checks. Optional blocks are left out entirely when their
    ''' source fields are empty.
    ''' </summary>
    Private Function CreateXml_UBL() As String
        Dim I, N As Integer
        ' xml collects the whole document. sCreditNote holds the root name, "Invoice" or
        ' "CreditNote", and every element name, tag or test that depends on the document kind
        ' reads it. Remark holds the memo text not yet split, and sRemark holds the current piece.
        Dim xml, sCreditNote, Remark, sRemark As String
        Dim IC As InvoicePos
        Dim ChA As ChargeAllowance
        Dim TP As TaxPos

        ' Later code compares sCreditNote with the exact literals "Invoice" and "CreditNote". Both
        ' spellings must stay as they are, or some branches would pick the wrong element names.
        sCreditNote = "Invoice"  'Hauptelement
        ' Only the Gutschrift value of InvType selects the CreditNote root. Every other InvType
        ' value keeps the Invoice root.
        If _RechData.InvType = XRechnung.XRInvoiceType.Gutschrift Then sCreditNote = "CreditNote"

        ' The declaration states utf-8. Whoever writes the returned string must encode it as UTF-8
        ' so the bytes match the declaration.
        xml = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & AddCrLf()
        ' The root is written as Invoice even for a credit note. The later replace of every
        ' ":Invoice" then turns both "ubl:Invoice" and the namespace URN "xsd:Invoice-2" into
        ' CreditNote. The replace is case-sensitive and runs before anything else is appended, so
        ' later text is never touched.
        xml = xml & "<ubl:Invoice xmlns:ubl=" & Chr(34) & "urn:oasis:names:specification:ubl:schema:xsd:Invoice-2" & Chr(34)
        ' This declares the cac prefix. Every aggregate element below (cac:Party, cac:TaxTotal and
        ' so on) depends on this declaration.
        xml = xml & " xmlns:cac=" & Chr(34) & "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2" & Chr(34)
        ' This line closes the root start tag, so the header text that the following replace scans
        ' ends here. It holds only the declaration, the root name and the three namespace URIs.
        xml = xml & " xmlns:cbc=" & Chr(34) & "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2" & Chr(34) & ">" & AddCrLf()
        '
        If sCreditNote <> "Invoice" Then xml = Replace$(xml, ":Invoice", ":" & sCreditNote, 1, -1, CompareMethod.Binary)
        '
        If IsDemoVersion Then
            ' These notice comments sit between the root start tag and the first element. XML
            ' comments are not elements, so they do not change the element sequence the schema
            ' checks.
            xml = xml & "<!--XRechnung created by renvefenXRechnung powered by Max Mustermann, Software-Entwicklung -->" & AddCrLf()
            xml = xml & "<!--For more information visit our Website: https://xrechnung-component.example -->" & AddCrLf()
            xml = xml & "<!--Or contact us by E-Mail: info@component.example -->" & AddCrLf()
        End If
        '
        xml = xml & "<cbc:CustomizationID>urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0</cbc:CustomizationID>" & AddCrLf()
        ' CustomizationID and ProfileID are fixed literals. They are written unchanged for both
        ' invoices and credit notes, so the identifiers here are the only place to change the
        ' targeted specification.
        xml = xml & "<cbc:ProfileID>urn:fdc:peppol.eu:2017:poacc:billing:01:1.0</cbc:ProfileID>" & AddCrLf()

        ' The invoice number and issue date are written unconditionally. Nothing here checks them
        ' for emptiness first.
        xml = xml & AddXml("cbc:ID", xmlSetValue(_RechData.InvNo, 0), 0, True, "")
        xml = xml & AddXml("cbc:IssueDate", xmlSetDateUBL(_RechData.InvDate), 0, True, "")
        ' Written only for invoices. The CreditNote document has no DueDate at this place.
        If sCreditNote <> "CreditNote" Then
            ' The due date comes from PaymentDate and goes through the same UBL date conversion as
            ' the other dates.
            xml = xml & AddXml("cbc:DueDate", xmlSetDateUBL(_RechData.PaymentDate), 0, True, "")
        End If
        ' The element name follows the root, InvoiceTypeCode or CreditNoteTypeCode. The value is
        ' the numeric value of InvType.
        xml = xml & AddXml("cbc:" & sCreditNote & "TypeCode", CStr(_RechData.InvType), 0, True, "")
        ' The memo loop runs only for a non-empty memo. An empty memo produces no Note at all.
        If Len(_RechData.Memo) > 0 Then
            I = 0
            Remark = _RechData.Memo
            Do
                ' The memo is split at carriage returns only. Each piece is trimmed, and every
                ' non-empty piece becomes its own Note. For example, "A" CR "B" gives two notes,
                ' while an empty line or a trailing CR adds nothing.
                I = FindString(Remark, Chr(13))
                If I > 0 Then
                    sRemark = Trim$(Left(Remark, I - 1))
                    ' Continue after the CR. The loop stops when nothing is left, so a memo ending
                    ' in CR ends here too.
                    Remark = Mid(Remark, I + 1)
                Else
                    ' This is the last piece, with no CR left in it. Setting Remark to empty makes
                    ' the loop condition end the loop after this pass.
                    sRemark = Trim$(Remark)
                    Remark = ""
                End If
                If Len(sRemark) > 0 Then
                    xml = xml & AddXml("cbc:Note", xmlSetValue(sRemark, 0), 0, True, "")
                End If
            Loop Until Len(Remark) = 0
        End If
        ' This currency code is reused as the currencyID of every amount below, so all amounts
        ' share one currency.
        xml = xml & AddXml("cbc:DocumentCurrencyCode", xmlSetValue(_RechData.CurrencyCode, 0), 0, True, "")
        ' BuyerReference is written for every document, directly after the currency code, whether
        ' or not it has content.
        xml = xml & AddXml("cbc:BuyerReference", xmlSetValue(_RechData.BuyerReference, 0), 0, True, "")
        'Optional
        If Len(_RechData.BillingDateFrom) > 0 And Len(_RechData.BillingDateTo) > 0 Then
            ' The header period is written only when both BillingDateFrom and BillingDateTo are
            ' set. With only one date, the whole InvoicePeriod block is left out.
            xml = xml & "<cac:InvoicePeriod>" & AddCrLf()
            xml = xml & AddXml("cbc:StartDate", xmlSetDateUBL(_RechData.BillingDateFrom), 2, True, "")
            xml = xml & AddXml("cbc:EndDate", xmlSetDateUBL(_RechData.BillingDateTo), 2, True, "")
            xml = xml & "</cac:InvoicePeriod>" & AddCrLf()
        End If
        '
        If Len(_RechData.OrderNo) > 0 Or Len(_RechData.SalesOrderID) > 0 Then
            xml = xml & "<cac:OrderReference>" & AddCrLf()
            ' OrderReference can be opened because only SalesOrderID is set. The literal "NA" then
            ' fills the ID, so the block still carries an ID before the SalesOrderID.
            If Len(_RechData.OrderNo) = 0 Then
                xml = xml & AddXml("cbc:ID", xmlSetValue("NA", 0), 2, True, "")
            Else
                xml = xml & AddXml("cbc:ID", xmlSetValue(_RechData.OrderNo, 0), 2, True, "")
            End If
            ' SalesOrderID is optional inside the block. It follows the ID, as the element order
            ' requires.
            If Len(_RechData.SalesOrderID) > 0 Then
                xml = xml & AddXml("cbc:SalesOrderID", xmlSetValue(_RechData.SalesOrderID, 0), 2, True, "")
            End If
            xml = xml & "</cac:OrderReference>" & AddCrLf()
        End If
        ' Refers to a preceding invoice. The date is taken from PrevInvDate even if only the
        ' number is checked here.
        If Len(_RechData.PrevInvNo) > 0 Then
            ' BillingReference wraps an InvoiceDocumentReference carrying the earlier invoice's
            ' number and issue date, one level deeper.
            xml = xml & "<cac:BillingReference>" & AddCrLf()
            xml = xml & AddSpace(2) & "<cac:InvoiceDocumentReference>" & AddCrLf()
            xml = xml & AddXml("cbc:ID", xmlSetValue(_RechData.PrevInvNo, 0), 4, True, "")
            xml = xml & AddXml("cbc:IssueDate", xmlSetDateUBL(_RechData.PrevInvDate), 4, True, "")
            xml = xml & AddSpace(2) & "</cac:InvoiceDocumentReference>" & AddCrLf()
            xml = xml & "</cac:BillingReference>" & AddCrLf()
        End If
        '
        If Len(_RechData.ContractNo) > 0 Then
            ' The contract reference is written only when ContractNo is set, and it carries just
            ' the ID.
            xml = xml & "<cac:ContractDocumentReference>" & AddCrLf()
            xml = xml & AddXml("cbc:ID", xmlSetValue(_RechData.ContractNo, 0), 2, True, "")
            xml = xml & "</cac:ContractDocumentReference>" & AddCrLf()
        End If
        '
        If Not IsNothing(_Anlagen) Then
            ' A collection that exists but is empty writes nothing. The Count check and the
            ' Nothing check are separate, so both cases are covered.
            If _Anlagen.Count > 0 Then
                Dim A As Attachment
                N = _Anlagen.Count
                ' Attachments are read by index from 1 to Count, and invalid ones are skipped.
                For I = 1 To N
                    A = _Anlagen(I)
                    ' The attachment's own IsValid decides whether it is written. An invalid entry
                    ' leaves no trace, and the next index continues.
                    If A.IsValid Then
                        xml = xml & "<cac:AdditionalDocumentReference>" & AddCrLf()
                        xml = xml & AddXml("cbc:ID", xmlSetValue(A.ID, 0), 2, True, "")
                        xml = xml & AddXml("cbc:DocumentDescription", xmlSetValue(A.Description, 0), 2, True, "")
                        ' The inner Attachment element is opened only when there is something to
                        ' put in it: a file name, an external URL, or both. An attachment with
                        ' neither gets only ID and description.
                        If Len(A.Filename) > 0 Or Len(A.ExternalURL) > 0 Then
                            xml = xml & AddSpace(2) & "<cac:Attachment>" & AddCrLf()
                            ' Embedded content is written only when a file name is set. Embedded
                            ' data and an external URI can both be present in the same attachment.
                            If Len(A.Filename) > 0 Then
                                ' The test checks Filename, but the filename attribute is taken
                                ' from A.File and mimeCode from A.MimeCode. BinaryData is passed
                                ' on directly, without the xmlSetValue call used for the text
                                ' fields.
                                xml = xml & AddXml("cbc:EmbeddedDocumentBinaryObject", A.BinaryData, 4, True, "mimeCode=" & QuoteString(A.MimeCode, "") & " filename=" & QuoteString(A.File, ""))
                            End If
                            If Len(A.ExternalURL) > 0 Then
                                xml = xml & AddSpace(4) & "<cac:ExternalReference>" & AddCrLf()
                                xml = xml & AddXml("cbc:URI", xmlSetValue(A.ExternalURL, 0), 6, True, "")
                                xml = xml & AddSpace(4) & "</cac:ExternalReference>" & AddCrLf()
                            End If
                            xml = xml & AddSpace(2) & "</cac:Attachment>" & AddCrLf()
                        End If
                        xml = xml & "</cac:AdditionalDocumentReference>" & AddCrLf()
                    End If
                Next
            End If
        End If
        '
        'Headerdaten (Supplier)
        If sCreditNote <> "CreditNote" Then
            ' ProjectReference is written only for invoices that have a ProjectNo. It sits between
            ' the document references and the supplier party.
            If Len(_RechData.ProjectNo) > 0 Then
                xml = xml & "<cac:ProjectReference>" & AddCrLf()
                xml = xml & AddXml("cbc:ID", xmlSetValue(_RechData.ProjectNo, 0), 2, True, "")
                xml = xml & "</cac:ProjectReference>" & AddCrLf()
            End If
        End If
        ' The supplier party is always written, and its sub-blocks follow the Party element order:
        ' EndpointID, identification, name, address, tax schemes, legal entity, contact.
        xml = xml & "<cac:AccountingSupplierParty>" & AddCrLf()
        xml = xml & AddSpace(2) & "<cac:Party>" & AddCrLf()
        ' The seller endpoint is the e-mail address, marked with scheme "EM".
        xml = xml & AddXml("cbc:EndpointID", xmlSetValue(_RechOwner.SellerEMail, 0), 4, True, "schemeID=" & QuoteString("EM", ""))
        '
        If Len(_RechOwner.CreditorNo) > 0 Or _RechZahlung.Code = "59" Then
            xml = xml & AddSpace(4) & "<cac:PartyIdentification>" & AddCrLf()
            If _RechZahlung.Code = "59" Then
                xml = xml & AddXml("cbc:ID", xmlSetValue(_RechZahlung.CdtrId, 0), 6, True, "schemeID=" & QuoteString("SEPA", ""))
            Else
                xml = xml & AddXml("cbc:ID", xmlSetValue(_RechOwner.CreditorNo, 0), 6, True, "")
            End If
            xml = xml & AddSpace(4) & "</cac:PartyIdentification>" & AddCrLf()
        End If
        ' PartyName is written only when a trade name exists. The legal name is written separately
        ' as RegistrationName further down.
        If Len(_RechOwner.TradeName) > 0 Then
            xml = xml & AddSpace(4) & "<cac:PartyName>" & AddCrLf()
            xml = xml & AddXml("cbc:Name", xmlSetValue(_RechOwner.TradeName, 0), 6, True, "")
            xml = xml & AddSpace(4) & "</cac:PartyName>" & AddCrLf()
        End If
        '
        xml = xml & AddSpace(4) & "<cac:PostalAddress>" & AddCrLf()
        ' Street, additional street, city and postal zone are written each time, in this fixed
        ' order. Only the third address line depends on having content.
        xml = xml & AddXml("cbc:StreetName", xmlSetValue(_RechOwner.PostalLine1, 0), 6, True, "")
        xml = xml & AddXml("cbc:AdditionalStreetName", xmlSetValue(_RechOwner.PostalLine2, 0), 6, True, "")
        xml = xml & AddXml("cbc:CityName", xmlSetValue(_RechOwner.PostalCity, 0), 6, True, "")
        xml = xml & AddXml("cbc:PostalZone", xmlSetValue(_RechOwner.PostalZipCode, 0), 6, True, "")
        If Len(_RechOwner.PostalLine3) > 0 Then
            xml = xml & AddSpace(6) & "<cac:AddressLine>" & AddCrLf()
            xml = xml & AddXml("cbc:Line", xmlSetValue(_RechOwner.PostalLine3, 0), 8, True, "")
            xml = xml & AddSpace(6) & "</cac:AddressLine>" & AddCrLf()
        End If
        ' The country code is the last child of PostalAddress and is written for every supplier
        ' address.
        xml = xml & AddSpace(6) & "<cac:Country>" & AddCrLf()
        xml = xml & AddXml("cbc:IdentificationCode", xmlSetValue(_RechOwner.PostalCountryCode, 0), 8, True, "")
        xml = xml & AddSpace(6) & "</cac:Country>" & AddCrLf()
        xml = xml & AddSpace(4) & "</cac:PostalAddress>" & AddCrLf()
        '
        If Len(_RechOwner.VATRegistrationID) > 0 Then
            xml = xml & AddSpace(4) & "<cac:PartyTaxScheme>" & AddCrLf()
            xml = xml & AddXml("cbc:CompanyID", xmlSetValue(_RechOwner.VATRegistrationID, 0), 6, True, "")
            xml = xml & AddSpace(6) & "<cac:TaxScheme>" & AddCrLf()
            xml = xml & AddXml("cbc:ID", "VAT", 8, True, "")
            xml = xml & AddSpace(6) & "</cac:TaxScheme>" & AddCrLf()
            xml = xml & AddSpace(4) & "</cac:PartyTaxScheme>" & AddCrLf()
        End If
        '
        If Len(_RechOwner.TaxRegistrationNo) > 0 Then
            ' The tax registration number gets its own PartyTaxScheme, separate from the VAT block
            ' above. If both are set, the supplier carries two of these blocks.
            xml = xml & AddSpace(4) & "<cac:PartyTaxScheme>" & AddCrLf()
            xml = xml & AddXml("cbc:CompanyID", xmlSetValue(_RechOwner.TaxRegistrationNo, 0), 6, True, "")
            xml = xml & AddSpace(6) & "<cac:TaxScheme>" & AddCrLf()
            xml = xml & AddXml("cbc:ID", "FC", 8, True, "")
            xml = xml & AddSpace(6) & "</cac:TaxScheme>" & AddCrLf()
            xml = xml & AddSpace(4) & "</cac:PartyTaxScheme>" & AddCrLf()
        End If
        '
        xml = xml & AddSpace(4) & "<cac:PartyLegalEntity>" & AddCrLf()
        xml = xml & AddXml("cbc:RegistrationName", xmlSetValue(_RechOwner.SellerName, 0), 6, True, "")
        xml = xml & AddXml("cbc:CompanyID", xmlSetValue(_RechOwner.TradeNo, 0), 6, True, "")
        xml = xml & AddXml("cbc:CompanyLegalForm", xmlSetValue(_RechOwner.TradeAgreement, 0), 6, True, "")
        xml = xml & AddSpace(4) & "</cac:PartyLegalEntity>" & AddCrLf()
        ' Any one of contact name, e-mail or phone opens the Contact block. All three elements are
        ' then written in the order Name, Telephone, ElectronicMail.
        If Len(_RechOwner.ContactName) > 0 Or Len(_RechOwner.ContactEMail) > 0 Or Len(_RechOwner.ContactPhone) > 0 Then
            xml = xml & AddSpace(4) & "<cac:Contact>" & AddCrLf()
            xml = xml & AddXml("cbc:Name", xmlSetValue(_RechOwner.ContactName, 0), 6, True, "")
            xml = xml & AddXml("cbc:Telephone", xmlSetValue(_RechOwner.ContactPhone, 0), 6, True, "")
            xml = xml & AddXml("cbc:ElectronicMail", xmlSetValue(_RechOwner.ContactEMail, 0), 6, True, "")
            xml = xml & AddSpace(4) & "</cac:Contact>" & AddCrLf()
        End If
        ' This closes Party and then AccountingSupplierParty, in reverse order of opening.
        xml = xml & AddSpace(2) & "</cac:Party>" & AddCrLf()
        xml = xml & "</cac:AccountingSupplierParty>" & AddCrLf()

        'Headerdaten (Customer)
        xml = xml & "<cac:AccountingCustomerParty>" & AddCrLf()
        ' The customer party follows the supplier layout. It has no tax-number "FC" block and no
        ' CompanyLegalForm, and its identification is DebitorNo without a scheme.
        xml = xml & AddSpace(2) & "<cac:Party>" & AddCrLf()
        ' The buyer endpoint is likewise the customer e-mail address with scheme "EM".
        xml = xml & AddXml("cbc:EndpointID", xmlSetValue(_RechCustomer.CustomerEMail, 0), 4, True, "schemeID=" & Chr(34) & "EM" & Chr(34))
        ' The customer identification is written only when DebitorNo is set. It carries no scheme
        ' attribute.
        If Len(_RechCustomer.DebitorNo) > 0 Then
            xml = xml & AddSpace(4) & "<cac:PartyIdentification>" & AddCrLf()
            xml = xml & AddXml("cbc:ID", xmlSetValue(_RechCustomer.DebitorNo, 0), 6, True, "")
            xml = xml & AddSpace(4) & "</cac:PartyIdentification>" & AddCrLf()
        End If
        If Len(_RechCustomer.TradeName) > 0 Then
            xml = xml & AddSpace(4) & "<cac:PartyName>" & AddCrLf()
            xml = xml & AddXml("cbc:Name", xmlSetValue(_RechCustomer.TradeName, 0), 6, True, "")
            xml = xml & AddSpace(4) & "</cac:PartyName>" & AddCrLf()
        End If
        '
        xml = xml & AddSpace(4) & "<cac:PostalAddress>" & AddCrLf()
        ' The customer address uses the same fixed order as the supplier address: street,
        ' additional street, city, postal zone, then the optional AddressLine and the country.
        xml = xml & AddXml("cbc:StreetName", xmlSetValue(_RechCustomer.PostalLine1, 0), 6, True, "")
        xml = xml & AddXml("cbc:AdditionalStreetName", xmlSetValue(_RechCustomer.PostalLine2, 0), 6, True, "")
        xml = xml & AddXml("cbc:CityName", xmlSetValue(_RechCustomer.PostalCity, 0), 6, True, "")
        xml = xml & AddXml("cbc:PostalZone", xmlSetValue(_RechCustomer.PostalZipCode, 0), 6, True, "")
        If Len(_RechCustomer.PostalLine3) > 0 Then
            xml = xml & AddSpace(6) & "<cac:AddressLine>" & AddCrLf()
            xml = xml & AddXml("cbc:Line", xmlSetValue(_RechCustomer.PostalLine3, 0), 8, True, "")
            xml = xml & AddSpace(6) & "</cac:AddressLine>" & AddCrLf()
        End If
        xml = xml & AddSpace(6) & "<cac:Country>" & AddCrLf()
        xml = xml & AddXml("cbc:IdentificationCode", xmlSetValue(_RechCustomer.PostalCountryCode, 0), 8, True, "")
        xml = xml & AddSpace(6) & "</cac:Country>" & AddCrLf()
        xml = xml & AddSpace(4) & "</cac:PostalAddress>" & AddCrLf()
        '
        If Len(_RechCustomer.VATRegistrationID) > 0 Then
            xml = xml & AddSpace(4) & "<cac:PartyTaxScheme>" & AddCrLf()
            xml = xml & AddXml("cbc:CompanyID", xmlSetValue(_RechCustomer.VATRegistrationID, 0), 6, True, "")
            xml = xml & AddSpace(6) & "<cac:TaxScheme>" & AddCrLf()
            xml = xml & AddXml("cbc:ID", "VAT", 8, True, "")
            xml = xml & AddSpace(6) & "</cac:TaxScheme>" & AddCrLf()
            xml = xml & AddSpace(4) & "</cac:PartyTaxScheme>" & AddCrLf()
        End If
        '
        xml = xml & AddSpace(4) & "<cac:PartyLegalEntity>" & AddCrLf()
        ' CustomerName becomes the RegistrationName and the customer TradeNo the CompanyID.
        xml = xml & AddXml("cbc:RegistrationName", xmlSetValue(_RechCustomer.CustomerName, 0), 6, True, "")
        xml = xml & AddXml("cbc:CompanyID", xmlSetValue(_RechCustomer.TradeNo, 0), 6, True, "")
        xml = xml & AddSpace(4) & "</cac:PartyLegalEntity>" & AddCrLf()
        ' The customer contact uses the same any-of-three test and element order as the supplier
        ' contact.
        If Len(_RechCustomer.ContactName) > 0 Or Len(_RechCustomer.ContactEMail) > 0 Or Len(_RechCustomer.ContactPhone) > 0 Then
            xml = xml & AddSpace(4) & "<cac:Contact>" & AddCrLf()
            xml = xml & AddXml("cbc:Name", xmlSetValue(_RechCustomer.ContactName, 0), 6, True, "")
            xml = xml & AddXml("cbc:Telephone", xmlSetValue(_RechCustomer.ContactPhone, 0), 6, True, "")
            xml = xml & AddXml("cbc:ElectronicMail", xmlSetValue(_RechCustomer.ContactEMail, 0), 6, True, "")
            xml = xml & AddSpace(4) & "</cac:Contact>" & AddCrLf()
        End If
        xml = xml & AddSpace(2) & "</cac:Party>" & AddCrLf()
        xml = xml & "</cac:AccountingCustomerParty>" & AddCrLf()
        '
        'Delivery (optional)
        If Len(_RechData.DeliveryDate) > 0 Or (Not IsNothing(_RechDelivery) AndAlso _RechDelivery.IsValid AndAlso Len(_RechDelivery.RecipientName) > 0) Then
            xml = xml & "<cac:Delivery>" & AddCrLf()
            xml = xml & AddXml("cbc:ActualDeliveryDate", xmlSetDateUBL(_RechData.DeliveryDate), 2, True, "")
            '
            If Not IsNothing(_RechDelivery) AndAlso _RechDelivery.IsValid AndAlso Len(_RechDelivery.RecipientName) > 0 Then
                xml = xml & AddSpace(2) & "<cac:DeliveryLocation>" & AddCrLf()
                ' The DeliveryLocation ID is filled from DeliveryLocation, ahead of the postal
                ' address.
                xml = xml & AddXml("cbc:ID", xmlSetValue(_RechDelivery.DeliveryLocation, 0), 4, True, "")
                xml = xml & AddSpace(4) & "<cac:Address>" & AddCrLf()
                xml = xml & AddXml("cbc:StreetName", xmlSetValue(_RechDelivery.PostalLine1, 0), 6, True, "")
                xml = xml & AddXml("cbc:AdditionalStreetName", xmlSetValue(_RechDelivery.PostalLine2, 0), 6, True, "")
                xml = xml & AddXml("cbc:CityName", xmlSetValue(_RechDelivery.PostalCity, 0), 6, True, "")
                xml = xml & AddXml("cbc:PostalZone", xmlSetValue(_RechDelivery.PostalZipCode, 0), 6, True, "")
                xml = xml & AddSpace(8) & "<cac:Country>" & AddCrLf()
                xml = xml & AddXml("cbc:IdentificationCode", xmlSetValue(_RechDelivery.PostalCountryCode, 0), 6, True, "")
                xml = xml & AddSpace(6) & "</cac:Country>" & AddCrLf()
                xml = xml & AddSpace(4) & "</cac:Address>" & AddCrLf()
                xml = xml & AddSpace(2) & "</cac:DeliveryLocation>" & AddCrLf()
                'Beginn
                xml = xml & AddSpace(2) & "<cac:DeliveryParty>" & AddCrLf()
                ' DeliveryParty holds only the recipient name, as PartyName/Name.
                xml = xml & AddSpace(4) & "<cac:PartyName>" & AddCrLf()
                xml = xml & AddXml("cbc:Name", xmlSetValue(_RechDelivery.RecipientName, 0), 6, True, "")
                xml = xml & AddSpace(4) & "</cac:PartyName>" & AddCrLf()
                xml = xml & AddSpace(2) & "</cac:DeliveryParty>" & AddCrLf()
                'Ende
            End If
            '
            xml = xml & "</cac:Delivery>" & AddCrLf()
        End If
        '
        'Zahlung
        If _RechZahlung.IsValid Then
            ' PaymentMeans is written only when the payment data reports IsValid. The code then
            ' chooses one of three layouts: "59" direct debit, "48"/"54"/"55" card, or any other
            ' code with a payee account.
            xml = xml & "<cac:PaymentMeans>" & AddCrLf()
            xml = xml & AddXml("cbc:PaymentMeansCode", xmlSetValue(_RechZahlung.Code, 0), 2, True, "")
            ' PaymentID comes from UsageDescr and is written for every payment code, before any
            ' branch-specific block.
            xml = xml & AddXml("cbc:PaymentID", xmlSetValue(_RechZahlung.UsageDescr, 0), 2, True, "")
            'SEPA-Lastschrift
            If _RechZahlung.Code = "59" Then
                xml = xml & AddSpace(2) & "<cac:PaymentMandate>" & AddCrLf()
                ' The mandate reference becomes the ID of PaymentMandate, and the debited IBAN
                ' follows inside it.
                xml = xml & AddXml("cbc:ID", xmlSetValue(_RechZahlung.MandateRef, 0), 4, True, "")
                xml = xml & AddSpace(2) & "<cac:PayerFinancialAccount>" & AddCrLf()
                ' For direct debit the IBAN is the debited account, so it goes into
                ' PayerFinancialAccount under the mandate. It is not written as a payee account.
                xml = xml & AddXml("cbc:ID", xmlSetValue(_RechZahlung.IBAN, 0), 4, True, "")
                xml = xml & AddSpace(2) & "</cac:PayerFinancialAccount>" & AddCrLf()
                xml = xml & AddSpace(2) & "</cac:PaymentMandate>" & AddCrLf()
            ElseIf _RechZahlung.Code = "48" Or _RechZahlung.Code = "54" Or _RechZahlung.Code = "55" Then
                ' For the card codes, the card number and holder are written, and NetworkID is the
                ' fixed literal "NA".
                xml = xml & AddSpace(2) & "<cac:CardAccount>" & AddCrLf()
                xml = xml & AddXml("cbc:PrimaryAccountNumberID", xmlSetValue(_RechZahlung.CardAccountNo, 0), 4, True, "")
                xml = xml & AddXml("cbc:NetworkID", "NA", 4, True, "")
                xml = xml & AddXml("cbc:HolderName", xmlSetValue(_RechZahlung.CardAccountName, 0), 4, True, "")
                xml = xml & AddSpace(2) & "</cac:CardAccount>" & AddCrLf()
            Else
                ' Payee account details are written only when at least one of IBAN, BIC or account
                ' name is set. The branch with the BIC is added only when a BIC exists.
                If Len(_RechZahlung.IBAN) > 0 Or Len(_RechZahlung.BIC) > 0 Or Len(_RechZahlung.AccountName) > 0 Then
                    ' In this branch, Code is neither "59" nor one of the card codes, such as a
                    ' transfer code. The IBAN becomes the account ID and AccountName the account
                    ' name.
                    xml = xml & AddSpace(2) & "<cac:PayeeFinancialAccount>" & AddCrLf()
                    xml = xml & AddXml("cbc:ID", xmlSetValue(_RechZahlung.IBAN, 0), 4, True, "")
                    xml = xml & AddXml("cbc:Name", xmlSetValue(_RechZahlung.AccountName, 0), 4, True, "")
                    If Len(_RechZahlung.BIC) > 0 Then
                        xml = xml & AddSpace(4) & "<cac:FinancialInstitutionBranch>" & AddCrLf()
                        xml = xml & AddXml("cbc:ID", xmlSetValue(_RechZahlung.BIC, 0), 6, True, "")
                        xml = xml & AddSpace(4) & "</cac:FinancialInstitutionBranch>" & AddCrLf()
                    End If
                    xml = xml & AddSpace(2) & "</cac:PayeeFinancialAccount>" & AddCrLf()
                End If
            End If
            '
            xml = xml & "</cac:PaymentMeans>" & AddCrLf()
        End If
        '
        If Len(_RechZahlung.PaymentTerm) > 0 Then
            ' PaymentTerms carries only free text as a Note, and it is written only when
            ' PaymentTerm is non-empty.
            xml = xml & "<cac:PaymentTerms>" & AddCrLf()
            xml = xml & AddXml("cbc:Note", xmlSetValue(_RechZahlung.PaymentTerm, 0), 2, True, "")
            xml = xml & "</cac:PaymentTerms>" & AddCrLf()
        End If

        '
        'Zu-/Abschläge (AllowanceCharge)
        If Not IsNothing(_NachlassPos) Then
            ' Document-level allowances and charges are read by index from 1 to Count. Each entry
            ' must pass IsValid and have a non-zero net amount to be written.
            If _NachlassPos.Count > 0 Then
                N = _NachlassPos.Count
                For I = 1 To N
                    ChA = _NachlassPos(I)
                    If ChA.IsValid Then
                        ' Entries with a net amount of zero are dropped entirely, even when they
                        ' are valid.
                        If ChA.AmountNet <> 0.0 Then
                            xml = xml & "<cac:AllowanceCharge>" & AddCrLf()
                            ' The Indicator value is passed through unchanged: true marks a charge
                            ' and false an allowance.
                            xml = xml & AddXml("cbc:ChargeIndicator", xmlSetBool(ChA.Indicator), 2, True, "")
                            xml = xml & AddXml("cbc:AllowanceChargeReason", xmlSetValue(ChA.ReasonText, 0), 2, True, "")
                            ' Factor and base use the same test, so they are always written
                            ' together or not at all.
                            If ChA.Percentage <> 0.0 Or ChA.BaseNet <> 0.0 Then
                                ' The document-level factor uses 2 decimal places, while the
                                ' line-level discount factor below uses 3.
                                xml = xml & AddXml("cbc:MultiplierFactorNumeric", xmlSetWert(ChA.Percentage, 2, True), 2, True, "")
                            End If
                            ' The net amount is written with its sign unchanged, and its currency
                            ' attribute is the document currency.
                            xml = xml & AddXml("cbc:Amount", xmlSetWert(ChA.AmountNet, 2, True), 2, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
                            If ChA.Percentage <> 0.0 Or ChA.BaseNet <> 0.0 Then
                                xml = xml & AddXml("cbc:BaseAmount", xmlSetWert(ChA.BaseNet, 2, True), 2, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
                            End If
                            '
                            xml = xml & AddSpace(2) & "<cac:TaxCategory>" & AddCrLf()
                            ' Each allowance or charge carries its own tax category code and rate,
                            ' with _TaxScheme as the scheme ID.
                            xml = xml & AddXml("cbc:ID", xmlSetValue(ChA.TaxCategoryCode, 0), 4, True, "")
                            xml = xml & AddXml("cbc:Percent", xmlSetWert(ChA.TaxPercentage, 2, True), 4, True, "")
                            xml = xml & AddSpace(4) & "<cac:TaxScheme>" & AddCrLf()
                            xml = xml & AddXml("cbc:ID", _TaxScheme, 6, True, "")
                            xml = xml & AddSpace(4) & "</cac:TaxScheme>" & AddCrLf()
                            xml = xml & AddSpace(2) & "</cac:TaxCategory>" & AddCrLf()
                            xml = xml & "</cac:AllowanceCharge>" & AddCrLf()
                        End If
                    End If
                Next
            End If
        End If

        'Steuerinfos
        If Not IsNothing(_SteuerPos) Then
            ' TaxTotal is written only when there is at least one tax position.
            If _SteuerPos.Count > 0 Then
                ' One TaxTotal wraps all subtotals. It opens with the header TaxAmount, then adds
                ' one TaxSubtotal for each tax position.
                xml = xml & "<cac:TaxTotal>" & AddCrLf()
                ' The header tax amount comes from the totals and is not summed from the subtotals
                ' below. The two must agree for the breakdown to validate.
                xml = xml & AddXml("cbc:TaxAmount", xmlSetWert(_RechSumme.SumInvoiceTax, 2, True), 2, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
                N = _SteuerPos.Count
                For I = 1 To N
                    ' Every tax position is written. There is no IsValid or zero-amount filter
                    ' here, unlike attachments and allowances.
                    TP = _SteuerPos(I)
                    xml = xml & AddSpace(2) & "<cac:TaxSubtotal>" & AddCrLf()
                    xml = xml & AddXml("cbc:TaxableAmount", xmlSetWert(TP.SumNet, 2, True), 4, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
                    xml = xml & AddXml("cbc:TaxAmount", xmlSetWert(TP.SumTax, 2, True), 4, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
                    xml = xml & AddSpace(4) & "<cac:TaxCategory>" & AddCrLf()
                    xml = xml & AddXml("cbc:ID", xmlSetValue(TP.TaxCategoryCode, 0), 6, True, "")
                    xml = xml & AddXml("cbc:Percent", xmlSetWert(TP.TaxPercentage, 2, True), 6, True, "")
                    '
                    If _VATRule = "E" Then
                        If Len(_ReasonTaxCategoryE) > 0 Then
                            xml = xml & AddXml("cbc:TaxExemptionReason", xmlSetValue(_ReasonTaxCategoryE, 0), 6, True, "")
                        Else
                            If IsInCollection(MapRegelung, _VATRule) Then
                                xml = xml & AddXml("cbc:TaxExemptionReason", xmlSetValue(CStr(MapRegelung(_VATRule)), 0), 6, True, "")
                            End If
                        End If
                    Else
                        ' Standard rate "S" and zero rate "Z" never get an exemption reason. Other
                        ' categories take the mapped text for their code, if a mapping exists.
                        If TP.TaxCategoryCode <> "S" And TP.TaxCategoryCode <> "Z" Then
                            ' For other rules, the reason is looked up in MapSteuerKat by the
                            ' subtotal's own category code. A code without an entry gets no
                            ' TaxExemptionReason.
                            If IsInCollection(MapSteuerKat, TP.TaxCategoryCode) Then
                                xml = xml & AddXml("cbc:TaxExemptionReason", xmlSetValue(CStr(MapSteuerKat(TP.TaxCategoryCode)), 0), 6, True, "")
                            End If
                        End If
                    End If
                    '
                    xml = xml & AddSpace(6) & "<cac:TaxScheme>" & AddCrLf()
                    ' The subtotal's TaxScheme ID is _TaxScheme, the same value used in allowance
                    ' and line tax categories.
                    xml = xml & AddXml("cbc:ID", _TaxScheme, 8, True, "")
                    xml = xml & AddSpace(6) & "</cac:TaxScheme>" & AddCrLf()
                    xml = xml & AddSpace(4) & "</cac:TaxCategory>" & AddCrLf()
                    xml = xml & AddSpace(2) & "</cac:TaxSubtotal>" & AddCrLf()
                Next
                xml = xml & "</cac:TaxTotal>" & AddCrLf()
            End If
        End If
        '
        'Summen
        xml = xml & "<cac:LegalMonetaryTotal>" & AddCrLf()
        ' All totals are taken from _RechSumme as they are. This method sums nothing, so the
        ' totals must be computed beforehand and match the lines, allowances and tax subtotals
        ' written here.
        xml = xml & AddXml("cbc:LineExtensionAmount", xmlSetWert(_RechSumme.SumInvPosNet, 2, True), 2, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
        xml = xml & AddXml("cbc:TaxExclusiveAmount", xmlSetWert(_RechSumme.SumInvoiceNet, 2, True), 2, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
        xml = xml & AddXml("cbc:TaxInclusiveAmount", xmlSetWert(_RechSumme.SumInvoiceGross, 2, True), 2, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))

        If _RechSumme.SumAllowance <> 0.0 Then
            ' SumAllowance may be held with either sign, but the total is always written positive.
            ' For example, -12.5 is written as the amount 12.5. SumCharge is written with its own
            ' sign.
            xml = xml & AddXml("cbc:AllowanceTotalAmount", xmlSetWert(Math.Abs(_RechSumme.SumAllowance), 2, True), 2, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
        End If

        If _RechSumme.SumCharge <> 0.0 Then
            xml = xml & AddXml("cbc:ChargeTotalAmount", xmlSetWert(_RechSumme.SumCharge, 2, True), 2, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
        End If

        ' Prepaid and rounding amounts are omitted when zero and written with their sign
        ' otherwise.
        If _RechSumme.SumPrepaid <> 0.0 Then
            xml = xml & AddXml("cbc:PrepaidAmount", xmlSetWert(_RechSumme.SumPrepaid, 2, True), 2, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
        End If

        If _RechSumme.SumRounding <> 0.0 Then
            xml = xml & AddXml("cbc:PayableRoundingAmount", xmlSetWert(_RechSumme.SumRounding, 2, True), 2, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
        End If

        ' PayableAmount is always written, even when zero. It is the last element of
        ' LegalMonetaryTotal.
        xml = xml & AddXml("cbc:PayableAmount", xmlSetWert(_RechSumme.SumPayable, 2, True), 2, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))

        xml = xml & "</cac:LegalMonetaryTotal>" & AddCrLf()

        'Rechnungspositionen
        N = _RechPos.Count
        ' _RechPos is read without a Nothing check, so it must be set before this runs. An empty
        ' collection writes no lines.
        For I = 1 To N
            ' Lines are read in collection order from index 1. That order is the order they appear
            ' in the document.
            IC = _RechPos(I)
            '
            xml = xml & "<cac:" & sCreditNote & "Line>" & AddCrLf()
            ' The line ID is the loop index, so lines are numbered 1 to N in output order. No
            ' stored position number is used.
            xml = xml & AddXml("cbc:ID", CStr(I), 2, True, "")
            ' ArticleText becomes the line Note and is written whether or not it has content.
            xml = xml & AddXml("cbc:Note", xmlSetValue(IC.ArticleText, 0), 2, True, "")
            ' The quantity element name follows the root, CreditedQuantity for credit notes and
            ' InvoicedQuantity otherwise.
            If sCreditNote = "CreditNote" Then
                ' The quantity uses 3 decimal places. The unit code goes through xmlSetValue
                ' before being quoted into the unitCode attribute.
                xml = xml & AddXml("cbc:CreditedQuantity", xmlSetWert(IC.Quantity, 3, True), 2, True, "unitCode=" & QuoteString(xmlSetValue(IC.UnitCode, 0), ""))
            Else
                xml = xml & AddXml("cbc:InvoicedQuantity", xmlSetWert(IC.Quantity, 3, True), 2, True, "unitCode=" & QuoteString(xmlSetValue(IC.UnitCode, 0), ""))
            End If
            ' The line net amount comes from IC.SumNet as stored. It is not recomputed from
            ' quantity and price.
            xml = xml & AddXml("cbc:LineExtensionAmount", xmlSetWert(IC.SumNet, 2, True), 2, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
            '
            If Len(IC.DateFrom) > 0 Or Len(IC.DateTo) > 0 Then
                ' Unlike the header period, the line period needs only one date. With just
                ' DateFrom set, both StartDate and EndDate are still written, EndDate from the
                ' empty DateTo.
                xml = xml & AddSpace(2) & "<cac:InvoicePeriod>" & AddCrLf()
                xml = xml & AddXml("cbc:StartDate", xmlSetDateUBL(IC.DateFrom), 4, True, "")
                xml = xml & AddXml("cbc:EndDate", xmlSetDateUBL(IC.DateTo), 4, True, "")
                xml = xml & AddSpace(2) & "</cac:InvoicePeriod>" & AddCrLf()
            End If
            '
            'OrderDocumentReference(Bestellposition)
            If Len(IC.ArticlePos) > 0 Then
                ' The order line reference carries ArticlePos as LineID, placed between the period
                ' and the line discount.
                xml = xml & AddSpace(2) & "<cac:OrderLineReference>" & AddCrLf()
                xml = xml & AddXml("cbc:LineID", xmlSetValue(IC.ArticlePos, 0), 4, True, "")
                xml = xml & AddSpace(2) & "</cac:OrderLineReference>" & AddCrLf()
            End If
            '
            'Rabatt
            If IC.DiscountPercentage <> 0.0 Then
                ' This line-level AllowanceCharge comes before Item. It is written only for a
                ' non-zero DiscountPercentage.
                xml = xml & AddSpace(2) & "<cac:AllowanceCharge>" & AddCrLf()
                ' A positive percentage is a discount (ChargeIndicator false) and a negative one a
                ' surcharge. The factor is written unsigned, so -5 becomes a charge with factor 5.
                If IC.DiscountPercentage > 0.0 Then
                    xml = xml & AddXml("cbc:ChargeIndicator", xmlSetBool(False), 4, True, "")
                Else
                    xml = xml & AddXml("cbc:ChargeIndicator", xmlSetBool(True), 4, True, "")
                End If
                xml = xml & AddXml("cbc:AllowanceChargeReason", xmlSetValue(IC.DiscountReason, 0), 4, True, "")
                ' The line discount factor is written with 3 places, while amounts use 2.
                xml = xml & AddXml("cbc:MultiplierFactorNumeric", xmlSetWert(Math.Abs(IC.DiscountPercentage), 3, True), 4, True, "")
                ' Amount and BaseAmount take the stored DiscountAmountNet and BaseAmount. They are
                ' not derived from the factor here.
                xml = xml & AddXml("cbc:Amount", xmlSetWert(IC.DiscountAmountNet, 2, True), 4, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
                xml = xml & AddXml("cbc:BaseAmount", xmlSetWert(IC.BaseAmount, 2, True), 4, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
                xml = xml & AddSpace(2) & "</cac:AllowanceCharge>" & AddCrLf()
            End If
            '
            'Details zur Ware
            xml = xml & AddSpace(2) & "<cac:Item>" & AddCrLf()
            ' Description is written before Name, and both are written for every line.
            xml = xml & AddXml("cbc:Description", xmlSetValue(IC.ArticleDescr, 0), 4, True, "")
            xml = xml & AddXml("cbc:Name", xmlSetValue(IC.ArticleName, 0), 4, True, "")
            '
            If Len(IC.ItemBuyersID) > 0 Then
                ' The buyer's item ID comes before the seller's article number and the standard
                ' ID, in Item element order.
                xml = xml & AddSpace(4) & "<cac:BuyersItemIdentification>" & AddCrLf()
                xml = xml & AddXml("cbc:ID", xmlSetValue(IC.ItemBuyersID, 0), 6, True, "")
                xml = xml & AddSpace(4) & "</cac:BuyersItemIdentification>" & AddCrLf()
            End If
            '
            If Len(IC.ArticleNo) > 0 Then
                xml = xml & AddSpace(4) & "<cac:SellersItemIdentification>" & AddCrLf()
                xml = xml & AddXml("cbc:ID", xmlSetValue(IC.ArticleNo, 0), 6, True, "")
                xml = xml & AddSpace(4) & "</cac:SellersItemIdentification>" & AddCrLf()
            End If
            '
            If Len(IC.ItemStdID) > 0 Then
                ' The scheme for the standard item ID comes from ItemStdIDScheme.
                xml = xml & AddSpace(4) & "<cac:StandardItemIdentification>" & AddCrLf()
                xml = xml & AddXml("cbc:ID", xmlSetValue(IC.ItemStdID, 0), 6, True, "schemeID=" & QuoteString(IC.ItemStdIDScheme, ""))
                xml = xml & AddSpace(4) & "</cac:StandardItemIdentification>" & AddCrLf()
            End If
            '
            If Len(IC.ItemOriginCountry) > 0 Then
                xml = xml & AddSpace(4) & "<cac:OriginCountry>" & AddCrLf()
                xml = xml & AddXml("cbc:IdentificationCode", xmlSetValue(IC.ItemOriginCountry, 0), 6, True, "")
                xml = xml & AddSpace(4) & "</cac:OriginCountry>" & AddCrLf()
            End If
            '
            If Len(IC.ItemClassID) > 0 And Len(IC.ItemClassIDScheme) > 0 Then
                ' A classification is written only when both the class ID and its list scheme are
                ' set. Either one alone is dropped.
                xml = xml & AddSpace(4) & "<cac:CommodityClassification>" & AddCrLf()
                xml = xml & AddXml("cbc:ItemClassificationCode", xmlSetValue(IC.ItemClassID, 0), 6, True, "listID=" & QuoteString(IC.ItemClassIDScheme, ""))
                xml = xml & AddSpace(4) & "</cac:CommodityClassification>" & AddCrLf()
            End If
            '
            'Property
            xml = xml & AddSpace(4) & "<cac:ClassifiedTaxCategory>" & AddCrLf()
            ' Every line carries its own tax category and rate under ClassifiedTaxCategory.
            xml = xml & AddXml("cbc:ID", xmlSetValue(IC.TaxCategoryCode, 0), 6, True, "")
            xml = xml & AddXml("cbc:Percent", xmlSetWert(IC.TaxPercentage, 2, True), 6, True, "")
            xml = xml & AddSpace(6) & "<cac:TaxScheme>" & AddCrLf()
            xml = xml & AddXml("cbc:ID", _TaxScheme, 8, True, "")
            xml = xml & AddSpace(6) & "</cac:TaxScheme>" & AddCrLf()
            xml = xml & AddSpace(4) & "</cac:ClassifiedTaxCategory>" & AddCrLf()
            '
            xml = xml & AddSpace(2) & "</cac:Item>" & AddCrLf()
            '
            'Preis pro Einheit
            xml = xml & AddSpace(2) & "<cac:Price>" & AddCrLf()
            ' A net discount amount without a percentage goes into the Price as a price-level
            ' allowance. A non-zero percentage is written as a line-level AllowanceCharge instead,
            ' so the two paths never both fire. PriceAmount is written before the AllowanceCharge
            ' in both branches, which is the order Price expects.
            If IC.DiscountAmountNet > 0.0 And IC.DiscountPercentage = 0.0 Then
                ' Unit price and price discount use _PosDecimals, whereas the other amounts use 2
                ' places.
                xml = xml & AddXml("cbc:PriceAmount", xmlSetWert(IC.PricePerUnitNet, _PosDecimals, False), 4, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
                '
                xml = xml & AddSpace(2) & "<cac:AllowanceCharge>" & AddCrLf()
                ' The price-level allowance is always marked as an allowance (false). It is
                ' reached only for a positive DiscountAmountNet, so a surcharge never appears at
                ' price level.
                xml = xml & AddXml("cbc:ChargeIndicator", xmlSetBool(False), 4, True, "")
                ' The price discount uses _PosDecimals, the same precision as the unit price it
                ' reduces.
                xml = xml & AddXml("cbc:Amount", xmlSetWert(IC.DiscountAmountNet, _PosDecimals, False), 4, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
                xml = xml & AddXml("cbc:BaseAmount", xmlSetWert(IC.BaseAmount, _PosDecimals, False), 4, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
                xml = xml & AddSpace(2) & "</cac:AllowanceCharge>" & AddCrLf()
            Else
                ' This branch covers a non-zero percentage as well as a zero or negative
                ' DiscountAmountNet without a percentage. For example, DiscountAmountNet -2 with
                ' percentage 0 writes only the unit price and no price allowance.
                xml = xml & AddXml("cbc:PriceAmount", xmlSetWert(IC.PricePerUnitNet, _PosDecimals, False), 4, True, "currencyID=" & QuoteString(_RechData.CurrencyCode, ""))
            End If

            ' This closes Price and then the line element, whose name comes from sCreditNote, as
            ' InvoiceLine or CreditNoteLine.
            xml = xml & AddSpace(2) & "</cac:Price>" & AddCrLf()
            xml = xml & "</cac:" & sCreditNote & "Line>" & AddCrLf()

        Next

        ' The closing tag uses sCreditNote, so it matches the root that was renamed after the
        ' header was built.
        xml = xml & "</ubl:" & sCreditNote & ">"

        ' The string ends with the root closing tag and no line break. The caller must write it
        ' with UTF-8 encoding to match the declaration.
        Return xml
    End Function
#End Region

End Class
