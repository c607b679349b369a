' Collects invoice input on the XRechnung object, validates it part by part, and turns it into UBL
' or CII XML, or reads such XML back into the same fields. Each Set and Add method builds a data
' object, copies in the current VAT rule or limits where needed, validates it, stores it in a
' shared field and copies its ErrCode into _ErrCode, so the last call decides what the object
' reports. CreateFile then checks that every mandatory part is present and valid, computes the
' totals, applies the VAT-rule and format checks, and writes the XML to a file or keeps it in
' _XMLData. On success it clears the input. ReadFile fills the fields from an existing file
' through the format-specific readers. The nested InvoiceData and SellerData classes hold the
' header and seller values, trim or normalise them on assignment, and report the validation result
' through IsValid and ErrCode.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml

Partial Public Class XRechnung
    Implements IDisposable

    ''' <summary>
    ''' Returns True only when the chosen reader succeeds; every other outcome returns False and
    ''' leaves a specific code in _ErrCode. The checks run in order: license, Pro edition, then file
    ''' existence. The maps are prepared and earlier data cleared only after all three pass, so a
    ''' call rejected at this stage leaves the previously loaded data untouched.
    ''' </summary>
    Public Function ReadFile(Filename As String) As Boolean
        Dim success As Boolean = False
        Dim xmlText As String
        Dim rootName As String = "Invoice"
        ' Reset first so that an error code from an earlier call does not survive a successful
        ' read.
        _ErrCode = XRErrCode.ErrorNone
        If NoLicense Then
            _ErrCode = XRErrCode.ErrorLicense
        Else
            ' A demo only shows the license message here; the edition check below still decides
            ' whether reading continues.
            If IsDemoVersion Then
                ShowLicenseMsg()
            End If
            If Not IsProVersion Then
                _ErrCode = XRErrCode.ErrorLicenseVersion
            ElseIf Not File.Exists(Filename) Then
                _ErrCode = XRErrCode.ErrorXRReadError
            Else
                ' InitMap and xClearData run before the file is opened, so a read that fails later
                ' leaves the object cleared rather than holding the previous invoice.
                InitMap()
                xClearData()
                ' Any exception inside this block, whether from reading the file or from the XML
                ' readers, is reported as ErrorXRReadIOError, so a parse failure is not told apart
                ' from a file access failure.
                Try
                    xmlText = File.ReadAllText(Filename)
                    Dim xmlKind As Integer = IsValidXRechnung(xmlText)
                    ' Kind 0 records the format error, and success stays False without either
                    ' reader being called.
                    If xmlKind = 0 Then _ErrCode = XRErrCode.ErrorXRReadWrongFormat
                    If xmlKind > 0 Then
                        ' IsValidXRechnung returns 0 for unrecognised content; 1 selects UBL and
                        ' any higher value selects CII.
                        ' Only UBL distinguishes credit notes by root element, with or without the
                        ' ubl prefix; everything else is read with the "Invoice" root.
                        If xmlKind = 1 AndAlso (modBasic.FindString(xmlText, "<ubl:CreditNote ", 1, True) > 0 Or modBasic.FindString(xmlText, "<CreditNote ", 1, True) > 0) Then
                            rootName = "CreditNote"
                        End If
                        If xmlKind = 1 Then
                            success = ReadXml_UBL(xmlText, rootName, False, "")
                        Else
                            success = ReadXml_CII(xmlText, rootName, False, "")
                        End If
                    End If
                Catch ex As Exception
                    _ErrCode = XRErrCode.ErrorXRReadIOError
                End Try
            End If
        End If
        Return success
    End Function

    ''' <summary>
    ''' Builds the XML only after all mandatory parts pass: invoice header, seller, customer,
    ''' payment data and at least one position. The first missing or invalid part sets its matching
    ''' error and stops the call. Delivery data, charges and attachments are optional here. When
    ''' Filename is Nothing or empty, the XML is kept in memory in _XMLData instead of being written
    ''' to a file.
    ''' </summary>
    Public Function CreateFile(Filename As String) As Boolean
        Dim success As Boolean = False
        Dim xmlText As String = ""
        _ErrCode = XRErrCode.ErrorNone
        ' Cleared at the start so that a failed call never leaves readable XML from an earlier
        ' run.
        _XMLData = Nothing
        If NoLicense Then
            _ErrCode = XRErrCode.ErrorLicense
        Else
            If IsDemoVersion Then
                ShowLicenseMsg()
            End If
            ' Each part must exist and must have passed its own ValidateData. A part stored by a
            ' failed Set call still counts as invalid here, so only a later Set call with valid
            ' values gets past this check.
            If IsNothing(_RechData) OrElse Not _RechData.IsValid Then
                _ErrCode = XRErrCode.ErrorXRCreateInvData
            ElseIf IsNothing(_RechOwner) OrElse Not _RechOwner.IsValid Then
                _ErrCode = XRErrCode.ErrorXRCreateSellerData
            ElseIf IsNothing(_RechCustomer) OrElse Not _RechCustomer.IsValid Then
                _ErrCode = XRErrCode.ErrorXRCreateCustomerData
            ElseIf IsNothing(_RechZahlung) OrElse Not _RechZahlung.IsValid Then
                _ErrCode = XRErrCode.ErrorXRCreatePaymentData
            ElseIf IsNothing(_RechPos) OrElse _RechPos.Count < 1 Then
                _ErrCode = XRErrCode.ErrorXRCreatePositionData
            Else
                ' The totals are computed here, before the demo limit check, because that check
                ' reads SumPayable from _RechSumme; this also refreshes what XRInvoiceSum returns.
                CreateTaxTotal()
                CreateMonetaryTotal()
                ' Math.Abs makes the demo limit apply to negative totals as well: with a limit of
                ' 1000, a payable amount of -1500 is rejected just like 1500.
                If IsDemoVersion AndAlso Math.Abs(_RechSumme.SumPayable) > _MaxRechSumme Then
                    _ErrCode = XRErrCode.ErrorXRCreateTotalAmount
                End If
                If _ErrCode = 0 Then
                    ' Under VAT rule "K", both seller and customer must carry a VAT registration
                    ' ID. The seller is checked first, so when both are empty only the seller
                    ' error is reported.
                    If _VATRule = "K" Then
                        If modBasic.Len(_RechOwner.VATRegistrationID) = 0 Then
                            _ErrCode = XRErrCode.ErrorXRSellerVATTaxRegistration
                        ElseIf modBasic.Len(_RechCustomer.VATRegistrationID) = 0 Then
                            _ErrCode = XRErrCode.ErrorXRCustomerVATTaxRegistration
                        End If
                    End If
                    ' CII output also requires a delivery date on the invoice header; for UBL this
                    ' check is not made here.
                    If _ErrCode = 0 AndAlso _XmlFormat = XRXmlFormat.CII AndAlso modBasic.Len(_RechData.DeliveryDate) = 0 Then
                        _ErrCode = XRErrCode.ErrorXRRechDataLieferDat
                    End If
                    If _ErrCode = 0 Then
                        ' Any format other than CII, including an unset one, produces UBL.
                        Select Case _XmlFormat
                            Case XRXmlFormat.CII
                                xmlText = CreateXml_CII()
                            Case Else
                                xmlText = CreateXml_UBL()
                        End Select
                        Try
                            If IsNothing(Filename) OrElse modBasic.Len(Filename) = 0 Then
                                _XMLData = New StringBuilder(xmlText)
                            Else
                                ' UTF8Encoding(False) writes UTF-8 without a byte order mark.
                                File.WriteAllText(Filename, xmlText, New UTF8Encoding(False))
                            End If
                            success = True
                        Catch ex As Exception
                            _ErrCode = XRErrCode.ErrorXRCreateError
                        End Try
                        ' ClearData runs only after a successful write, so on failure all input
                        ' stays set and CreateFile can be retried, for example with another path.
                        ' After a success, every part must be set again before the next invoice.
                        If success Then
                            ClearData()
                        End If
                    End If
                End If
            End If
        End If
        Return success
    End Function

    ''' <summary>
    ''' Unpacks an InvoiceData object into the parameter overload. That overload builds a new
    ''' object, so the values pass through the property setters again and are re-trimmed and
    ''' re-normalised. The internal currency and conversion fields are not passed on and start
    ''' empty. CBool converts the Object that the overload returns.
    ''' </summary>
    Public Function SetInvoiceData(Data As InvoiceData) As Boolean
        With Data
            Return CBool(SetInvoiceData(.InvNo, .InvDate, .InvType, .CurrencyCode, .OrderNo, .DeliveryDate, .PaymentDate, .BillingDateFrom, .BillingDateTo, .BuyerReference, .ProjectNo, .ContractNo, .SalesOrderID, .Memo, .PrevInvNo, .PrevInvDate))
        End With
    End Function

    ''' <summary>
    ''' Always replaces _RechData, even when validation fails, so an invalid header stays stored
    ''' until a later valid call. The Boolean result is returned boxed as Object. InitMap runs
    ''' before the object is built and validated.
    ''' </summary>
    Public Function SetInvoiceData(InvNo As String, InvDate As String, Optional InvType As XRInvoiceType = XRInvoiceType.Rechnung, Optional CurrencyCode As String = "EUR", Optional OrderNo As String = "", Optional DeliveryDate As String = "", Optional PaymentDate As String = "", Optional BillingDateFrom As String = "", Optional BillingDateTo As String = "", Optional BuyerReference As String = "", Optional ProjectNo As String = "", Optional ContractNo As String = "", Optional SalesOrderID As String = "", Optional Memo As String = "", Optional PrevInvNo As String = "", Optional PrevInvDate As String = "") As Object
        InitMap()
        _RechData = New InvoiceData(InvNo, InvDate, InvType, CurrencyCode, OrderNo, DeliveryDate, PaymentDate, BillingDateFrom, BillingDateTo, BuyerReference, ProjectNo, ContractNo, SalesOrderID, Memo, PrevInvNo, PrevInvDate)
        _RechData.ValidateData()
        _ErrCode = _RechData.ErrCode
        Return _RechData.IsValid
    End Function

    Public Function SetSellerData(Data As SellerData) As Boolean
        With Data
            Return SetSellerData(.SellerName, .TradeName, .CreditorNo, .TradeNo, .VATRegistrationID, .TaxRegistrationNo, .TradeAgreement, .SellerEMail, .PostalLine1, .PostalLine2, .PostalLine3, .PostalZipCode, .PostalCity, .PostalCountryCode, .ContactName, .ContactEMail, .ContactPhone)
        End With
    End Function

    Public Function SetSellerData(SellerName As String, Optional TradeName As String = "", Optional CreditorNo As String = "", Optional TradeNo As String = "", Optional VATRegistrationID As String = "", Optional TaxRegistrationNo As String = "", Optional TradeAgreement As String = "", Optional SellerEMail As String = "", Optional PostalLine1 As String = "", Optional PostalLine2 As String = "", Optional PostalLine3 As String = "", Optional PostalZipCode As String = "", Optional PostalCity As String = "", Optional PostalCountryCode As String = "", Optional ContactName As String = "", Optional ContactEMail As String = "", Optional ContactPhone As String = "") As Boolean
        ' In a demo, the seller's name, trade name and postal address are replaced with fixed
        ' sample values before the object is built. The VAT IDs, contacts and remaining fields
        ' keep the caller's values.
        If IsDemoVersion Then
            SellerName = "Max Mustermann"
            TradeName = "Software-Entwicklung & Vertrieb"
            PostalLine1 = "Musterstraße 1"
            PostalLine2 = ""
            PostalLine3 = ""
            PostalZipCode = "12345"
            PostalCity = "Musterstadt"
            PostalCountryCode = "DE"
        End If
        _RechOwner = New SellerData(SellerName, TradeName, CreditorNo, TradeNo, VATRegistrationID, TaxRegistrationNo, TradeAgreement, SellerEMail, PostalLine1, PostalLine2, PostalLine3, PostalZipCode, PostalCity, PostalCountryCode, ContactName, ContactEMail, ContactPhone)
        ' The VAT rule is copied into the seller at this moment; the customer, positions and
        ' charges copy it the same way. Changing _VATRule afterwards does not update objects
        ' already stored, so the rule has to be set before these calls.
        _RechOwner.VATRule = _VATRule
        _RechOwner.ValidateData()
        _ErrCode = _RechOwner.ErrCode
        Return _RechOwner.IsValid
    End Function

    Public Function SetCustomerData(Data As CustomerData) As Boolean
        With Data
            Return SetCustomerData(.CustomerName, .TradeName, .DebitorNo, .TradeNo, .VATRegistrationID, .CustomerEMail, .PostalLine1, .PostalLine2, .PostalLine3, .PostalZipCode, .PostalCity, .PostalCountryCode, .ContactName, .ContactEMail, .ContactPhone)
        End With
    End Function

    Public Function SetCustomerData(CustomerName As String, Optional TradeName As String = "", Optional DebitorNo As String = "", Optional TradeNo As String = "", Optional VATRegistrationID As String = "", Optional CustomerEMail As String = "", Optional PostalLine1 As String = "", Optional PostalLine2 As String = "", Optional PostalLine3 As String = "", Optional PostalZipCode As String = "", Optional PostalCity As String = "", Optional PostalCountryCode As String = "", Optional ContactName As String = "", Optional ContactEMail As String = "", Optional ContactPhone As String = "") As Boolean
        ' Like the seller, the customer replaces any earlier one even when invalid, and keeps the
        ' VAT rule that was current when it was created.
        _RechCustomer = New CustomerData(CustomerName, TradeName, DebitorNo, TradeNo, VATRegistrationID, CustomerEMail, PostalLine1, PostalLine2, PostalLine3, PostalZipCode, PostalCity, PostalCountryCode, ContactName, ContactEMail, ContactPhone)
        _RechCustomer.VATRule = _VATRule
        _RechCustomer.ValidateData()
        _ErrCode = _RechCustomer.ErrCode
        Return _RechCustomer.IsValid
    End Function

    Public Function SetDeliveryData(Data As DeliveryData) As Boolean
        With Data
            Return SetDeliveryData(.RecipientName, .PostalLine1, .PostalLine2, .PostalZipCode, .PostalCity, .PostalCountryCode, .DeliveryLocation)
        End With
    End Function

    Public Function SetDeliveryData(RecipientName As String, Optional PostalLine1 As String = "", Optional PostalLine2 As String = "", Optional PostalZipCode As String = "", Optional PostalCity As String = "", Optional PostalCountryCode As String = "", Optional DeliveryLocation As String = "") As Boolean
        ' Delivery data takes no VAT rule and replaces any earlier recipient even when invalid.
        ' CreateFile does not require it.
        _RechDelivery = New DeliveryData(RecipientName, PostalLine1, PostalLine2, PostalZipCode, PostalCity, PostalCountryCode, DeliveryLocation)
        _RechDelivery.ValidateData()
        _ErrCode = _RechDelivery.ErrCode
        Return _RechDelivery.IsValid
    End Function

    Public Function SetPaymentData(Data As PaymentData) As Boolean
        With Data
            Return SetPaymentData(.Code, .AccountName, .IBAN, .BIC, .UsageDescr, .PaymentTerm, .MandateRef, .CdtrId, .CardAccountNo, .CardAccountName)
        End With
    End Function

    Public Function SetPaymentData(Code As String, Optional AccountName As String = "", Optional IBAN As String = "", Optional BIC As String = "", Optional UsageDescr As String = "", Optional PaymentTerm As String = "", Optional MandateRef As String = "", Optional CdtrId As String = "", Optional CardAccountNo As String = "", Optional CardAccountName As String = "") As Boolean
        ' Replaces any earlier payment data. CreateFile reports ErrorXRCreatePaymentData unless
        ' the last call here produced a valid object.
        _RechZahlung = New PaymentData(Code, AccountName, IBAN, BIC, UsageDescr, PaymentTerm, MandateRef, CdtrId, CardAccountNo, CardAccountName)
        _RechZahlung.ValidateData()
        _ErrCode = _RechZahlung.ErrCode
        Return _RechZahlung.IsValid
    End Function

    ''' <summary>
    ''' The overload below constructs a fresh InvoicePos from these values, so the object passed in
    ''' is not the one that gets stored.
    ''' </summary>
    Public Function AddPosition(Data As InvoicePos) As Boolean
        With Data
            Return AddPosition(.ArticleName, .ArticleNo, .ArticlePos, .ArticleDescr, .ArticleText, .Quantity, .UnitCode, .PricePerUnitNet, .PricePerUnitGross, .TaxCategoryCode, .TaxPercentage, .DateFrom, .DateTo, .DiscountPercentage, .DiscountAmountNet, .DiscountAmountGross, .DiscountReason, .ItemStdID, .ItemStdIDScheme, .ItemBuyersID, .ItemClassID, .ItemClassIDScheme, .ItemOriginCountry)
        End With
    End Function

    Public Function AddPosition(ArticleName As String, Optional ArticleNo As String = "", Optional ArticlePos As String = "", Optional ArticleDescr As String = "", Optional ArticleText As String = "", Optional Quantity As Double = 0, Optional UnitCode As String = "", Optional PricePerUnitNet As Double = 0, Optional PricePerUnitGross As Double = 0, Optional TaxCategoryCode As String = "", Optional TaxPercentage As Double = 0, Optional DateFrom As String = "", Optional DateTo As String = "", Optional DiscountPercentage As Double = 0, Optional DiscountAmountNet As Double = 0, Optional DiscountAmountGross As Double = 0, Optional DiscountReason As String = "", Optional ItemStdID As String = "", Optional ItemStdIDScheme As String = "", Optional ItemBuyersID As String = "", Optional ItemClassID As String = "", Optional ItemClassIDScheme As String = "", Optional ItemOriginCountry As String = "") As Boolean
        ' Unlike the Set methods, this discards an invalid position instead of storing it, so
        ' earlier positions remain. The return value and _ErrCode report the validation result.
        Dim position As New InvoicePos(ArticleName, ArticleNo, ArticlePos, ArticleDescr, ArticleText, Quantity, UnitCode, PricePerUnitNet, PricePerUnitGross, TaxCategoryCode, TaxPercentage, DateFrom, DateTo, DiscountPercentage, DiscountAmountNet, DiscountAmountGross, DiscountReason, ItemStdID, ItemStdIDScheme, ItemBuyersID, ItemClassID, ItemClassIDScheme, ItemOriginCountry)
        InitMap()
        If IsNothing(_RechPos) Then
            _RechPos = New Collection
        End If
        ' The VAT rule and the current _PosDecimals setting are copied in before validation so
        ' that ValidateData checks against the present settings.
        position.VATRule = _VATRule
        position.PosDecimals = _PosDecimals
        position.ValidateData()
        _ErrCode = position.ErrCode
        If position.IsValid Then
            ' The limit counts the new position. With _MaxRechPos = 10 and ten already stored, 10
            ' + 1 > 10 rejects the eleventh, and _ErrCode changes from the validation code to
            ' ErrorXRPositionLimitExceeded.
            If IsDemoVersion AndAlso _RechPos.Count + 1 > _MaxRechPos Then
                _ErrCode = XRErrCode.ErrorXRPositionLimitExceeded
                Return False
            End If
            _RechPos.Add(position)
        End If
        Return position.IsValid
    End Function

    Public Function AddCharge(Data As ChargeAllowance) As Boolean
        With Data
            Return AddCharge(.Indicator, .Percentage, .BaseNet, .BaseGross, .AmountNet, .AmountGross, .ReasonText, .TaxCategoryCode, .TaxPercentage)
        End With
    End Function

    Public Function AddCharge(Indicator As Boolean, Optional Percentage As Double = 0, Optional BaseNet As Double = 0, Optional BaseGross As Double = 0, Optional AmountNet As Double = 0, Optional AmountGross As Double = 0, Optional ReasonText As String = "", Optional TaxCategoryCode As String = "", Optional TaxPercentage As Double = 0) As Boolean
        Dim charge As New ChargeAllowance(Indicator, Percentage, BaseNet, BaseGross, AmountNet, AmountGross, ReasonText, TaxCategoryCode, TaxPercentage)
        ' Valid entries are appended to _NachlassPos in call order with no count limit; invalid
        ' ones are dropped and only reported through the return value and _ErrCode.
        InitMap()
        If IsNothing(_NachlassPos) Then
            _NachlassPos = New Collection
        End If
        charge.VATRule = _VATRule
        charge.ValidateData()
        _ErrCode = charge.ErrCode
        If charge.IsValid Then
            _NachlassPos.Add(charge)
        End If
        Return charge.IsValid
    End Function

    Public Function AddAttachment(Data As Attachment) As Boolean
        With Data
            Return AddAttachment(.Filename, .ID, .Description, .ExternalURL)
        End With
    End Function

    Public Function AddAttachment(Optional Filename As String = "", Optional ID As String = "", Optional Description As String = "", Optional ExternalURL As String = "") As Boolean
        Dim newAttachment As New Attachment(Filename, ID, Description, ExternalURL)
        InitMap()
        If IsNothing(_Anlagen) Then
            _Anlagen = New Collection
        End If
        ' _MaxAttachSize is copied in before ValidateData, so changing the limit later does not
        ' affect attachments already added.
        newAttachment.MaxAttachSize = _MaxAttachSize
        newAttachment.ValidateData()
        _ErrCode = newAttachment.ErrCode
        If newAttachment.IsValid Then
            ' Collection is 1-based. A duplicate is found by comparing the File values of file
            ' attachments; the new attachment is then discarded and the existing one kept.
            For i As Integer = 1 To _Anlagen.Count
                If CType(_Anlagen(i), Attachment).File = newAttachment.File And modBasic.Len(newAttachment.File) > 0 Then
                    _ErrCode = XRErrCode.ErrorXRAttachmentDuplicateFilename
                    Exit For
                End If
            Next
            ' A duplicate returns False even though the new attachment passed its own validation,
            ' and it is not added.
            If _ErrCode <> 0 Then
                Return False
            End If
            _Anlagen.Add(newAttachment)
        End If
        Return newAttachment.IsValid
    End Function

    ''' <summary>
    ''' These Friend accessors return the stored field itself; for reference types such as
    ''' Collection and InvoiceData, the caller gets the same instance, so changes made through it
    ''' affect the next CreateFile. Each returns Nothing until the matching Set or Add call has
    ''' assigned the field.
    ''' </summary>
    Friend Function XRInvoiceData() As InvoiceData
        Return _RechData
    End Function

    Friend Function XRSellerData() As SellerData
        Return _RechOwner
    End Function

    Friend Function XRCustomerData() As CustomerData
        Return _RechCustomer
    End Function

    Friend Function XRDeliveryData() As DeliveryData
        Return _RechDelivery
    End Function

    Friend Function XRPaymentData() As PaymentData
        Return _RechZahlung
    End Function

    ''' <summary>
    ''' The returned collections are VB Collection objects, indexed from 1.
    ''' </summary>
    Friend Function XRPositions() As Collection
        Return _RechPos
    End Function

    Friend Function XRChargeAllowances() As Collection
        Return _NachlassPos
    End Function

    Friend Function XRAttachments() As Collection
        Return _Anlagen
    End Function

    ''' <summary>
    ''' Totals are computed here only when none exist yet. Otherwise the stored _RechSumme is
    ''' returned as it is, so positions added after the last computation are not reflected until
    ''' CreateFile recomputes the totals.
    ''' </summary>
    Public Function XRInvoiceSum() As InvoiceSum
        If IsNothing(_RechSumme) Then
            CreateMonetaryTotal()
        End If
        Return _RechSumme
    End Function

    ''' <summary>
    ''' Holds the invoice header. The setters trim text. InvDate and PrevInvDate are normalised
    ''' through modBasic.SetDate when assigned. The delivery, payment and billing dates keep the
    ''' trimmed raw text and are normalised only when read, which lets ValidateData detect raw text
    ''' that SetDate turns into an empty string.
    ''' </summary>
    Public Class InvoiceData
        ''' <summary>
        ''' -1 marks a header that has not been validated yet. IsValid also starts False, so a newly
        ''' constructed object never counts as valid before ValidateData runs.
        ''' </summary>
        Private _ErrCode As XRErrCode = CType(-1, XRErrCode)
        Private _InvNo As String = ""
        Private _InvDate As String = ""
        Private _InvType As XRInvoiceType = XRInvoiceType.Rechnung
        Private _CurrencyCode As String = "EUR"
        Private _OrderNo As String = ""
        Private _DeliveryDate As String = ""
        Private _PaymentDate As String = ""
        Private _BillingDateFrom As String = ""
        Private _BillingDateTo As String = ""
        Private _BuyerReference As String = ""
        Private _ProjectNo As String = ""
        Private _ContractNo As String = ""
        Private _Memo As String = ""
        Private _PrevInvNo As String = ""
        Private _PrevInvDate As String = ""
        Private _SalesOrderID As String = ""
        ''' <summary>
        ''' The tax, source and target currency codes and the conversion values are not constructor
        ''' parameters. They are set only from within the assembly and are stored without trimming.
        ''' </summary>
        Private _TaxCurrencyCode As String = ""
        Private _SourceCurrencyCode As String = ""
        Private _TargetCurrencyCode As String = ""
        Private _ConversionRate As String = ""
        Private _ConversionDate As String = ""
        Private _IsValid As Boolean = False

        Public Sub New(Optional InvNo As String = "", Optional InvDate As String = "", Optional InvType As XRInvoiceType = XRInvoiceType.Rechnung, Optional CurrencyCode As String = "EUR", Optional OrderNo As String = "", Optional DeliveryDate As String = "", Optional PaymentDate As String = "", Optional BillingDateFrom As String = "", Optional BillingDateTo As String = "", Optional BuyerReference As String = "", Optional ProjectNo As String = "", Optional ContractNo As String = "", Optional SalesOrderID As String = "", Optional Memo As String = "", Optional PrevInvNo As String = "", Optional PrevInvDate As String = "")
            Me.InvNo = InvNo
            Me.InvDate = InvDate
            Me.InvType = InvType
            Me.CurrencyCode = CurrencyCode
            Me.OrderNo = OrderNo
            Me.DeliveryDate = DeliveryDate
            Me.PaymentDate = PaymentDate
            Me.BillingDateFrom = BillingDateFrom
            Me.BillingDateTo = BillingDateTo
            Me.BuyerReference = BuyerReference
            Me.ProjectNo = ProjectNo
            Me.ContractNo = ContractNo
            Me.SalesOrderID = SalesOrderID
            Me.Memo = Memo
            Me.PrevInvNo = PrevInvNo
            Me.PrevInvDate = PrevInvDate
        End Sub

        ''' <summary>
        ''' Checks run in a fixed order and keep only the first failure: the date group first, then
        ''' the mandatory identifiers, then the type lookup. For example, a header with an empty
        ''' InvNo and a DeliveryDate that SetDate returns empty for reports
        ''' ErrorXRRechDataLieferDat, not the missing number.
        ''' </summary>
        Friend Function ValidateData() As Boolean
            _ErrCode = XRErrCode.ErrorNone
            ' _InvDate has already been normalised by its setter, so empty here means the date is
            ' either missing or was not convertible.
            If modBasic.Len(_InvDate) = 0 Then
                _ErrCode = XRErrCode.ErrorXRRechDataRechDat
            ElseIf modBasic.Len(DeliveryDate) = 0 AndAlso modBasic.Len(_DeliveryDate) > 0 Then
                _ErrCode = XRErrCode.ErrorXRRechDataLieferDat
            ElseIf modBasic.Len(PaymentDate) = 0 AndAlso modBasic.Len(_PaymentDate) > 0 Then
                _ErrCode = XRErrCode.ErrorXRRechDataFaelligkeit
            ElseIf modBasic.Len(BillingDateFrom) = 0 AndAlso modBasic.Len(_BillingDateFrom) > 0 Then
                _ErrCode = XRErrCode.ErrorXRRechDataZeitraumVon
            ElseIf modBasic.Len(BillingDateTo) = 0 AndAlso modBasic.Len(_BillingDateTo) > 0 Then
                _ErrCode = XRErrCode.ErrorXRRechDataZeitraumBis
            End If
            If _ErrCode = 0 Then
                If modBasic.Len(InvNo) = 0 Then
                    _ErrCode = XRErrCode.ErrorXRRechDataRechNr
                ElseIf InvType = 0 Then
                    _ErrCode = XRErrCode.ErrorXRRechDataRechTyp
                ElseIf modBasic.Len(CurrencyCode) = 0 Then
                    _ErrCode = XRErrCode.ErrorXRRechDataWaehrung
                ElseIf modBasic.Len(BuyerReference) = 0 Then
                    _ErrCode = XRErrCode.ErrorXRRechDataReferenzNr
                ElseIf InvType = XRInvoiceType.Gutschrift AndAlso modBasic.Len(PrevInvNo) = 0 Then
                    _ErrCode = XRErrCode.ErrorXRRechDataVorRechNr
                End If
            End If
            ' The type must also be a key of modBasic.MapRechTyp, looked up by its integer value
            ' as text: a type whose value is n passes only if the key CStr(n) is present.
            If _ErrCode = 0 AndAlso Not modBasic.IsInCollection(modBasic.MapRechTyp, CStr(CInt(InvType))) Then
                _ErrCode = XRErrCode.ErrorXRRechDataRechTyp
            End If
            ' IsValid caches this result. Changing a property afterwards does not reset it until
            ' ValidateData runs again.
            _IsValid = (_ErrCode = XRErrCode.ErrorNone)
            Return _IsValid
        End Function

        Friend ReadOnly Property IsValid As Boolean
            Get
                Return _IsValid
            End Get
        End Property

        Public ReadOnly Property ErrCode As XRErrCode
            Get
                Return _ErrCode
            End Get
        End Property

        Public Property InvNo As String
            Get
                Return _InvNo
            End Get
            Set(value As String)
                _InvNo = Trim(value)
            End Set
        End Property

        Public Property InvDate As String
            Get
                Return _InvDate
            End Get
            Set(value As String)
                _InvDate = modBasic.SetDate(value)
            End Set
        End Property

        Public Property InvType As XRInvoiceType
            Get
                Return _InvType
            End Get
            Set(value As XRInvoiceType)
                _InvType = value
            End Set
        End Property

        Public Property CurrencyCode As String
            Get
                Return _CurrencyCode
            End Get
            Set(value As String)
                _CurrencyCode = Trim(value)
            End Set
        End Property

        Public Property OrderNo As String
            Get
                Return _OrderNo
            End Get
            Set(value As String)
                _OrderNo = Trim(value)
            End Set
        End Property

        Public Property DeliveryDate As String
            Get
                ' Normalised on every read, so the stored text can differ from what the getter
                ' returns.
                Return modBasic.SetDate(_DeliveryDate)
            End Get
            Set(value As String)
                _DeliveryDate = Trim(value)
            End Set
        End Property

        Public Property PaymentDate As String
            Get
                Return modBasic.SetDate(_PaymentDate)
            End Get
            Set(value As String)
                _PaymentDate = Trim(value)
            End Set
        End Property

        Public Property BillingDateFrom As String
            Get
                Return modBasic.SetDate(_BillingDateFrom)
            End Get
            Set(value As String)
                _BillingDateFrom = Trim(value)
            End Set
        End Property

        Public Property BillingDateTo As String
            Get
                Return modBasic.SetDate(_BillingDateTo)
            End Get
            Set(value As String)
                _BillingDateTo = Trim(value)
            End Set
        End Property

        Public Property BuyerReference As String
            Get
                Return _BuyerReference
            End Get
            Set(value As String)
                _BuyerReference = Trim(value)
            End Set
        End Property

        Public Property ProjectNo As String
            Get
                Return _ProjectNo
            End Get
            Set(value As String)
                _ProjectNo = Trim(value)
            End Set
        End Property

        Public Property ContractNo As String
            Get
                Return _ContractNo
            End Get
            Set(value As String)
                _ContractNo = Trim(value)
            End Set
        End Property

        Public Property SalesOrderID As String
            Get
                Return _SalesOrderID
            End Get
            Set(value As String)
                _SalesOrderID = Trim(value)
            End Set
        End Property

        Public Property Memo As String
            Get
                Return _Memo
            End Get
            Set(value As String)
                ' Every character returned by modBasic.Chr(10) is removed before trimming, so the
                ' pieces around each removed character are joined with nothing in between.
                _Memo = Trim(Replace(value, modBasic.Chr(10), ""))
            End Set
        End Property

        Public Property PrevInvNo As String
            Get
                Return _PrevInvNo
            End Get
            Set(value As String)
                _PrevInvNo = Trim(value)
            End Set
        End Property

        Public Property PrevInvDate As String
            Get
                Return _PrevInvDate
            End Get
            Set(value As String)
                _PrevInvDate = modBasic.SetDate(value)
            End Set
        End Property

        Friend Property TaxCurrencyCode As String
            Get
                Return _TaxCurrencyCode
            End Get
            Set(value As String)
                ' Stored exactly as given, without trimming, and readable and writable only inside
                ' the assembly.
                _TaxCurrencyCode = value
            End Set
        End Property

        Public Property SourceCurrencyCode As String
            Get
                Return _SourceCurrencyCode
            End Get
            Friend Set(value As String)
                _SourceCurrencyCode = value
            End Set
        End Property

        Public Property TargetCurrencyCode As String
            Get
                Return _TargetCurrencyCode
            End Get
            Friend Set(value As String)
                _TargetCurrencyCode = value
            End Set
        End Property

        Public Property ConversionRate As String
            Get
                Return _ConversionRate
            End Get
            Friend Set(value As String)
                _ConversionRate = value
            End Set
        End Property

        Public Property ConversionDate As String
            Get
                ' Like the optional invoice dates, the conversion date is stored raw and
                ' normalised on each read.
                Return modBasic.SetDate(_ConversionDate)
            End Get
            Friend Set(value As String)
                _ConversionDate = value
            End Set
        End Property
    End Class

    Partial Public Class SellerData
        ''' <summary>
        ''' -1 marks seller data that has not been validated yet; IsValid starts False for the same
        ''' reason.
        ''' </summary>
        Private _ErrCode As XRErrCode = CType(-1, XRErrCode)
        Private _SellerName As String = ""
        Private _TradeName As String = ""
        Private _CreditorNo As String = ""
        Private _TradeNo As String = ""
        Private _VATRegistrationID As String = ""
        Private _TaxRegistrationNo As String = ""
        Private _TradeAgreement As String = ""
        Private _SellerEMail As String = ""
        Private _PostalLine1 As String = ""
        Private _PostalLine2 As String = ""
        Private _PostalLine3 As String = ""
        Private _PostalZipCode As String = ""
        Private _PostalCity As String = ""
        Private _PostalCountryCode As String = ""
        Private _ContactName As String = ""
        Private _ContactEMail As String = ""
        Private _ContactPhone As String = ""
        ''' <summary>
        ''' Filled by the owning XRechnung before validation; it is not a constructor parameter.
        ''' </summary>
        Private _VATRule As String = ""
        Private _IsValid As Boolean = False

        Public Sub New(Optional SellerName As String = "", Optional TradeName As String = "", Optional CreditorNo As String = "", Optional TradeNo As String = "", Optional VATRegistrationID As String = "", Optional TaxRegistrationNo As String = "", Optional TradeAgreement As String = "", Optional SellerEMail As String = "", Optional PostalLine1 As String = "", Optional PostalLine2 As String = "", Optional PostalLine3 As String = "", Optional PostalZipCode As String = "", Optional PostalCity As String = "", Optional PostalCountryCode As String = "", Optional ContactName As String = "", Optional ContactEMail As String = "", Optional ContactPhone As String = "")
            ' Each value is trimmed here before it reaches the property setter.
            Me.SellerName = Trim(SellerName)
            Me.TradeName = Trim(TradeName)
            Me.CreditorNo = Trim(CreditorNo)
            Me.TradeNo = Trim(TradeNo)
            Me.VATRegistrationID = Trim(VATRegistrationID)
            Me.TaxRegistrationNo = Trim(TaxRegistrationNo)
            Me.TradeAgreement = Trim(TradeAgreement)
            Me.SellerEMail = Trim(SellerEMail)
            Me.PostalLine1 = Trim(PostalLine1)
            Me.PostalLine2 = Trim(PostalLine2)
            Me.PostalLine3 = Trim(PostalLine3)
            Me.PostalZipCode = Trim(PostalZipCode)
            Me.PostalCity = Trim(PostalCity)
            Me.PostalCountryCode = Trim(PostalCountryCode)
            Me.ContactName = Trim(ContactName)
            Me.ContactEMail = Trim(ContactEMail)
            Me.ContactPhone = Trim(ContactPhone)
        End Sub

        ''' <summary>
        ''' Write-only and Friend. SetSellerData fills it from _VATRule just before calling
        ''' ValidateData.
        ''' </summary>
        Friend WriteOnly Property VATRule As String
            Set(value As String)
                _VATRule = value
            End Set
        End Property
    End Class

End Class
