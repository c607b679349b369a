' Holds the data blocks for an invoice: seller, customer, delivery address, payment and line
' positions. Each block has a ValidateData function that resets its error code, tests required
' fields in a fixed order and keeps the first failing check as ErrCode. The result is cached in
' IsValid until the next call. The caller must fill in the properties and set the Friend inputs
' (VATRule, PosDecimals) before calling ValidateData, because the checks read those values.
' InvoicePos.ValidateData also derives net and gross unit prices, discounts, line sums and the tax
' amount, and it writes them back into the object.
Partial Public Class XRechnung

#Region "Datenblöcke"

    Partial Public Class SellerData

        ''' <summary>
        ''' Checks run as one ElseIf chain, so only the first failing field is reported. Reordering
        ''' the branches changes which error a caller sees when several fields are missing. Len
        ''' treats Nothing and an empty string alike as length 0.
        ''' </summary>
        Friend Function ValidateData() As Boolean

            _ErrCode = XRErrCode.ErrorNone

            If Len(Me.SellerName) = 0 Then
                _ErrCode = XRErrCode.ErrorXRSellerName
            ElseIf Len(Me.VATRegistrationID) = 0 And Len(Me.TaxRegistrationNo) = 0 Then
                _ErrCode = XRErrCode.ErrorXRSellerVATTaxRegistration
            ElseIf Len(Me.VATRegistrationID) = 0 And _VATRule = "K" Then
                _ErrCode = XRErrCode.ErrorXRSellerVATTaxRegistration
            ElseIf Not CheckEMail(Me.SellerEMail) Then
                _ErrCode = XRErrCode.ErrorXRSellerEMail
            ElseIf Len(Me.PostalLine1) = 0 Then
                _ErrCode = XRErrCode.ErrorXRSellerPostalLine1
            ElseIf Len(Me.PostalZipCode) = 0 Or Len(Me.PostalCity) = 0 Then
                _ErrCode = XRErrCode.ErrorXRSellerPostalCity
            ElseIf Len(Me.PostalCountryCode) <> 2 Then
                _ErrCode = XRErrCode.ErrorXRSellerPostalCountry
            ElseIf Len(Me.ContactName) = 0 Or Len(Me.ContactPhone) = 0 Or Len(Me.ContactEMail) = 0 Then
                _ErrCode = XRErrCode.ErrorXRSellerKontakt
            End If

            ' IsValid is only refreshed here. Changing a property afterwards leaves IsValid and
            ' ErrCode showing the result of the last validation until ValidateData is called
            ' again.
            _IsValid = (_ErrCode = XRErrCode.ErrorNone)
            Return _IsValid
        End Function

        ''' <summary>
        ''' IsValid is Friend while ErrCode is Public, so outside code sees the error code but not
        ''' the flag.
        ''' </summary>
        Friend ReadOnly Property IsValid() As Boolean
            Get
                Return _IsValid
            End Get
        End Property
        Public ReadOnly Property ErrCode() As XRErrCode
            Get
                Return _ErrCode
            End Get
        End Property
        ''' <summary>
        ''' The seller setters store values as given, without Trim, so a name of only spaces has a
        ''' non-zero Len and passes the empty check.
        ''' </summary>
        Public Property SellerName() As String
            Get
                Return _SellerName
            End Get
            Set(ByVal Value As String)
                _SellerName = Value
            End Set
        End Property
        Public Property TradeName() As String
            Get
                Return _TradeName
            End Get
            Set(ByVal Value As String)
                _TradeName = Value
            End Set
        End Property
        Public Property CreditorNo() As String
            Get
                Return _CreditorNo
            End Get
            Set(ByVal Value As String)
                _CreditorNo = Value
            End Set
        End Property
        Public Property TradeNo() As String
            Get
                Return _TradeNo
            End Get
            Set(ByVal Value As String)
                _TradeNo = Value
            End Set
        End Property
        Public Property VATRegistrationID() As String
            Get
                Return _VATRegistrationID
            End Get
            Set(ByVal Value As String)
                _VATRegistrationID = Value
            End Set
        End Property
        Public Property TaxRegistrationNo() As String
            Get
                Return _TaxRegistrationNo
            End Get
            Set(ByVal Value As String)
                _TaxRegistrationNo = Value
            End Set
        End Property
        Public Property TradeAgreement() As String
            Get
                Return _TradeAgreement
            End Get
            Set(value As String)
                _TradeAgreement = value
            End Set
        End Property
        Public Property SellerEMail() As String
            Get
                Return _SellerEMail
            End Get
            Set(ByVal Value As String)
                _SellerEMail = Value
            End Set
        End Property
        Public Property PostalLine1() As String
            Get
                Return _PostalLine1
            End Get
            Set(ByVal Value As String)
                _PostalLine1 = Value
            End Set
        End Property
        Public Property PostalLine2() As String
            Get
                Return _PostalLine2
            End Get
            Set(ByVal Value As String)
                _PostalLine2 = Value
            End Set
        End Property
        Public Property PostalLine3() As String
            Get
                Return _PostalLine3
            End Get
            Set(value As String)
                _PostalLine3 = value
            End Set
        End Property
        Public Property PostalZipCode() As String
            Get
                Return _PostalZipCode
            End Get
            Set(ByVal Value As String)
                _PostalZipCode = Value
            End Set
        End Property
        Public Property PostalCity() As String
            Get
                Return _PostalCity
            End Get
            Set(ByVal Value As String)
                _PostalCity = Value
            End Set
        End Property
        Public Property PostalCountryCode() As String
            Get
                Return _PostalCountryCode
            End Get
            Set(ByVal Value As String)
                _PostalCountryCode = Value
            End Set
        End Property
        Public Property ContactName() As String
            Get
                Return _ContactName
            End Get
            Set(ByVal Value As String)
                _ContactName = Value
            End Set
        End Property
        Public Property ContactEMail() As String
            Get
                Return _ContactEMail
            End Get
            Set(value As String)
                _ContactEMail = value
            End Set
        End Property
        Public Property ContactPhone() As String
            Get
                Return _ContactPhone
            End Get
            Set(value As String)
                _ContactPhone = value
            End Set
        End Property
    End Class

    Public Class CustomerData
        ''' <summary>
        ''' Starts at -1 cast to XRErrCode, so ErrCode reads -1 until ValidateData has run at least
        ''' once.
        ''' </summary>
        Private _ErrCode As XRErrCode = -1

        Private _CustomerName As String = ""
        Private _TradeName As String = ""
        Private _DebitorNo As String = ""
        Private _TradeNo As String = ""
        Private _VATRegistrationID As String = ""

        Private _CustomerEMail As String = ""
        Private _PostalLine1 As String = ""
        Private _PostalLine2 As String = ""
        Private _PostalLine3 As String = ""
        Private _PostalZipCode As String = ""
        Private _PostalCity As String = ""
        Private _PostalCountryCode As String = ""

        Private _ContactName As String = ""
        Private _ContactEMail As String = ""
        Private _ContactPhone As String = ""

        Private _VATRule As String = ""
        Private _IsValid As Boolean = False

        ''' <summary>
        ''' The constructor trims every argument before it assigns it. The property setters below do
        ''' not trim, so values set later keep their surrounding spaces.
        ''' </summary>
        Public Sub New(Optional ByVal CustomerName As String = "", Optional ByVal TradeName As String = "", _
                       Optional ByVal DebitorNo As String = "", Optional ByVal TradeNo As String = "", Optional ByVal VATRegistrationID As String = "", _
                       Optional ByVal CustomerEMail As String = "", Optional ByVal PostalLine1 As String = "", Optional ByVal PostalLine2 As String = "", Optional ByVal PostalLine3 As String = "", Optional ByVal PostalZipCode As String = "", Optional ByVal PostalCity As String = "", Optional ByVal PostalCountryCode As String = "", _
                       Optional ByVal ContactName As String = "", Optional ByVal ContactEMail As String = "", Optional ByVal ContactPhone As String = "")
            ' Assigning through the properties rather than the fields keeps any future setter
            ' logic in one place; currently the setters only store the value.
            Me.CustomerName = Trim(CustomerName)
            Me.TradeName = Trim(TradeName)
            Me.DebitorNo = Trim(DebitorNo)
            Me.TradeNo = Trim(TradeNo)
            Me.VATRegistrationID = Trim(VATRegistrationID)
            Me.CustomerEMail = Trim(CustomerEMail)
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
        ''' The VATRule is write-only and Friend. The invoice code sets it before validation so that
        ''' the customer checks can depend on the invoice-wide VAT rule.
        ''' </summary>
        Friend WriteOnly Property VATRule() As String
            Set(ByVal Value As String)
                _VATRule = Value
            End Set
        End Property

        ''' <summary>
        ''' ValidateData mutates CustomerEMail as well as validating it, so calling it changes what
        ''' the getter returns afterwards.
        ''' </summary>
        Friend Function ValidateData() As Boolean

            _ErrCode = XRErrCode.ErrorNone

            ' A missing or "n/a" e-mail in any letter case is normalised to the exact text "N/A".
            ' This makes the customer e-mail optional, and the placeholder is stable across
            ' repeated validations.
            If Len(Me.CustomerEMail) = 0 Or UCase(Me.CustomerEMail) = "N/A" Then
                Me.CustomerEMail = "N/A"
            End If

            If Len(Me.CustomerName) = 0 Then
                _ErrCode = XRErrCode.ErrorXRCustomerName
            ElseIf Len(Me.VATRegistrationID) = 0 And _VATRule = "K" Then
                _ErrCode = XRErrCode.ErrorXRCustomerVATTaxRegistration
            ElseIf Me.CustomerEMail <> "N/A" AndAlso Not CheckEMail(Me.CustomerEMail) Then
                _ErrCode = XRErrCode.ErrorXRCustomerEMail
            ElseIf Len(Me.PostalLine1) = 0 Then
                _ErrCode = XRErrCode.ErrorXRCustomerPostalLine1
            ElseIf Len(Me.PostalZipCode) = 0 Or Len(Me.PostalCity) = 0 Then
                _ErrCode = XRErrCode.ErrorXRCustomerPostalCity
            ElseIf Len(Me.PostalCountryCode) <> 2 Then
                _ErrCode = XRErrCode.ErrorXRCustomerPostalCountry
            End If

            ' Contact fields are stored for the customer but are not part of the validation,
            ' unlike for the seller.
            _IsValid = (_ErrCode = XRErrCode.ErrorNone)
            Return _IsValid
        End Function

        Friend ReadOnly Property IsValid() As Boolean
            Get
                Return _IsValid
            End Get
        End Property
        Public ReadOnly Property ErrCode() As XRErrCode
            Get
                Return _ErrCode
            End Get
        End Property
        Public Property CustomerName() As String
            Get
                Return _CustomerName
            End Get
            Set(ByVal Value As String)
                _CustomerName = Value
            End Set
        End Property
        Public Property TradeName() As String
            Get
                Return _TradeName
            End Get
            Set(ByVal Value As String)
                _TradeName = Value
            End Set
        End Property
        Public Property DebitorNo() As String
            Get
                Return _DebitorNo
            End Get
            Set(ByVal Value As String)
                _DebitorNo = Value
            End Set
        End Property
        Public Property TradeNo() As String
            Get
                Return _TradeNo
            End Get
            Set(ByVal Value As String)
                _TradeNo = Value
            End Set
        End Property
        Public Property VATRegistrationID() As String
            Get
                Return _VATRegistrationID
            End Get
            Set(ByVal Value As String)
                _VATRegistrationID = Value
            End Set
        End Property
        Public Property CustomerEMail() As String
            Get
                Return _CustomerEMail
            End Get
            Set(ByVal Value As String)
                _CustomerEMail = Value
            End Set
        End Property
        Public Property PostalLine1() As String
            Get
                Return _PostalLine1
            End Get
            Set(ByVal Value As String)
                _PostalLine1 = Value
            End Set
        End Property
        Public Property PostalLine2() As String
            Get
                Return _PostalLine2
            End Get
            Set(value As String)
                _PostalLine2 = value
            End Set
        End Property
        Public Property PostalLine3() As String
            Get
                Return _PostalLine3
            End Get
            Set(value As String)
                _PostalLine3 = value
            End Set
        End Property
        Public Property PostalZipCode() As String
            Get
                Return _PostalZipCode
            End Get
            Set(ByVal Value As String)
                _PostalZipCode = Value
            End Set
        End Property
        Public Property PostalCity() As String
            Get
                Return _PostalCity
            End Get
            Set(ByVal Value As String)
                _PostalCity = Value
            End Set
        End Property
        Public Property PostalCountryCode() As String
            Get
                Return _PostalCountryCode
            End Get
            Set(ByVal Value As String)
                _PostalCountryCode = Value
            End Set
        End Property
        Public Property ContactName() As String
            Get
                Return _ContactName
            End Get
            Set(ByVal Value As String)
                _ContactName = Value
            End Set
        End Property
        Public Property ContactEMail() As String
            Get
                Return _ContactEMail
            End Get
            Set(value As String)
                _ContactEMail = value
            End Set
        End Property
        Public Property ContactPhone() As String
            Get
                Return _ContactPhone
            End Get
            Set(value As String)
                _ContactPhone = value
            End Set
        End Property
    End Class

    Public Class DeliveryData
        ''' <summary>
        ''' Same -1 starting value as the other blocks, so ErrCode is -1 before the first
        ''' ValidateData call.
        ''' </summary>
        Private _ErrCode As XRErrCode = -1

        Private _RecipientName As String = ""
        Private _PostalLine1 As String = ""
        Private _PostalLine2 As String = ""
        Private _PostalZipCode As String = ""
        Private _PostalCity As String = ""
        Private _PostalCountryCode As String = ""

        Private _DeliveryLocation As String = ""

        Private _IsValid As Boolean = False

        ''' <summary>
        ''' Every argument goes through a trimming setter, so construction and later assignment both
        ''' normalise whitespace.
        ''' </summary>
        Sub New(Optional ByVal RecipientName As String = "", Optional ByVal PostalLine1 As String = "", Optional ByVal PostalLine2 As String = "", Optional ByVal PostalZipCode As String = "", Optional ByVal PostalCity As String = "", Optional ByVal PostalCountryCode As String = "", Optional ByVal DeliveryLocation As String = "")
            Me.RecipientName = RecipientName
            Me.PostalLine1 = PostalLine1
            Me.PostalLine2 = PostalLine2
            Me.PostalZipCode = PostalZipCode
            Me.PostalCity = PostalCity
            Me.PostalCountryCode = PostalCountryCode
            Me.DeliveryLocation = DeliveryLocation
        End Sub

        ''' <summary>
        ''' Uses the same first-failure ElseIf chain as the party blocks. PostalLine2 and
        ''' DeliveryLocation are never checked.
        ''' </summary>
        Friend Function ValidateData() As Boolean

            _ErrCode = XRErrCode.ErrorNone

            ' Because the setters trim, a name of only spaces becomes "" and fails here, unlike
            ' the seller's untrimmed name.
            If Len(Me.RecipientName) = 0 Then
                _ErrCode = XRErrCode.ErrorXRDeliveryName
            ElseIf Len(Me.PostalLine1) = 0 Then
                _ErrCode = XRErrCode.ErrorXRDeliveryPostalLine1
            ElseIf Len(Me.PostalZipCode) = 0 Or Len(Me.PostalCity) = 0 Then
                _ErrCode = XRErrCode.ErrorXRDeliveryPostalCity
            ElseIf Len(Me.PostalCountryCode) <> 2 Then
                _ErrCode = XRErrCode.ErrorXRDeliveryPostalCountry
            End If

            _IsValid = (_ErrCode = XRErrCode.ErrorNone)
            Return _IsValid
        End Function

        Friend ReadOnly Property IsValid() As Boolean
            Get
                Return _IsValid
            End Get
        End Property
        Public ReadOnly Property ErrCode() As XRErrCode
            Get
                Return _ErrCode
            End Get
        End Property
        Public Property RecipientName() As String
            Get
                Return _RecipientName
            End Get
            Set(ByVal Value As String)
                ' Trimming in the setter means every later Len check in ValidateData sees the
                ' trimmed value.
                _RecipientName = Trim(Value)
            End Set
        End Property
        Public Property PostalLine1() As String
            Get
                Return _PostalLine1
            End Get
            Set(ByVal Value As String)
                _PostalLine1 = Trim(Value)
            End Set
        End Property
        Public Property PostalLine2() As String
            Get
                Return _PostalLine2
            End Get
            Set(ByVal Value As String)
                _PostalLine2 = Trim(Value)
            End Set
        End Property
        Public Property PostalZipCode() As String
            Get
                Return _PostalZipCode
            End Get
            Set(ByVal Value As String)
                _PostalZipCode = Trim(Value)
            End Set
        End Property
        Public Property PostalCity() As String
            Get
                Return _PostalCity
            End Get
            Set(ByVal Value As String)
                _PostalCity = Trim(Value)
            End Set
        End Property
        Public Property PostalCountryCode() As String
            Get
                Return _PostalCountryCode
            End Get
            Set(ByVal Value As String)
                _PostalCountryCode = Trim(Value)
            End Set
        End Property
        Public Property DeliveryLocation() As String
            Get
                Return _DeliveryLocation
            End Get
            Set(ByVal Value As String)
                _DeliveryLocation = Trim(Value)
            End Set
        End Property
    End Class

    Public Class PaymentData
        ''' <summary>
        ''' Initialised to -1, so ErrCode stays -1 until ValidateData runs.
        ''' </summary>
        Private _ErrCode As XRErrCode = -1

        Private _Code As String = ""
        Private _AccountName As String = ""
        Private _IBAN As String = ""
        Private _BIC As String = ""
        Private _UsageDescr As String = ""
        Private _PaymentTerm As String = ""

        Private _MandateRef As String = ""
        Private _CdtrId As String = ""

        Private _CardAccountNo As String = ""
        Private _CardAccountName As String = ""
        Private _NetworkID As String = ""

        Private _IsValid As Boolean = False

        ''' <summary>
        ''' NetworkID is not a constructor argument; it can only be set through its Friend setter.
        ''' </summary>
        Sub New(Optional ByVal Code As String = "", Optional ByVal AccountName As String = "", _
                Optional ByVal IBAN As String = "", Optional ByVal BIC As String = "", Optional ByVal UsageDescr As String = "", Optional ByVal PaymentTerm As String = "", _
                Optional ByVal MandateRef As String = "", Optional ByVal CdtrId As String = "", _
                Optional ByVal CardAccountNo As String = "", Optional ByVal CardAccountname As String = "")
            Me.Code = Code
            Me.AccountName = AccountName
            Me.IBAN = IBAN
            Me.BIC = BIC
            Me.UsageDescr = UsageDescr
            Me.PaymentTerm = PaymentTerm
            Me.MandateRef = MandateRef
            Me.CdtrId = CdtrId
            Me.CardAccountNo = CardAccountNo
            Me.CardAccountName = CardAccountname
        End Sub

        ''' <summary>
        ''' Requirements depend on the payment Code: only the listed codes have extra checks. Any
        ''' other non-empty code passes with no further tests, and AccountName, BIC and UsageDescr
        ''' are never validated.
        ''' </summary>
        Friend Function ValidateData() As Boolean

            _ErrCode = XRErrCode.ErrorNone

            ' A payment term ending in "#" gets a carriage return appended through the setter. VB
            ' Trim removes only spaces, so the Chr(13) survives the setter. On a second run the
            ' term ends in Chr(13), not "#", so nothing is appended twice. Example: "30 Tage#"
            ' becomes "30 Tage#" followed by Chr(13).
            If Right(Me.PaymentTerm, 1) = "#" Then Me.PaymentTerm += Chr(13)

            ' An empty code fails before any code-specific rule is looked at.
            If Len(Me.Code) = 0 Then
                _ErrCode = XRErrCode.ErrorXRPaymentCode
            ElseIf Me.Code = "58" Then
                If Len(Me.IBAN) = 0 Then
                    _ErrCode = XRErrCode.ErrorXRPaymentIBAN
                End If
            ElseIf Me.Code = "59" Then
                If Len(Me.IBAN) = 0 Then
                    _ErrCode = XRErrCode.ErrorXRPaymentIBAN
                ElseIf Len(Me.MandateRef) = 0 Then
                    _ErrCode = XRErrCode.ErrorXRPaymentMandat
                ElseIf Len(Me.CdtrId) = 0 Then
                    _ErrCode = XRErrCode.ErrorXRPaymentCdtrID
                End If
            ElseIf Me.Code = "48" Or Me.Code = "54" Or Me.Code = "55" Then
                If Len(Me.CardAccountNo) = 0 Then
                    _ErrCode = XRErrCode.ErrorXRPaymentKartenNr
                ElseIf Len(Me.CardAccountName) = 0 Then
                    _ErrCode = XRErrCode.ErrorXRPaymentKartenInh
                End If
            End If

            ' The nested Ifs all write the same _ErrCode, so IsValid is True only when no branch
            ' set an error.
            _IsValid = (_ErrCode = XRErrCode.ErrorNone)
            Return _IsValid
        End Function

        Friend ReadOnly Property IsValid() As Boolean
            Get
                Return _IsValid
            End Get
        End Property
        Public ReadOnly Property ErrCode() As XRErrCode
            Get
                Return _ErrCode
            End Get
        End Property
        Public Property Code() As String
            Get
                Return _Code
            End Get
            Set(ByVal Value As String)
                _Code = Trim(Value)
            End Set
        End Property
        Public Property AccountName() As String
            Get
                Return _AccountName
            End Get
            Set(ByVal Value As String)
                _AccountName = Trim(Value)
            End Set
        End Property
        Public Property IBAN() As String
            Get
                Return _IBAN
            End Get
            Set(ByVal Value As String)
                _IBAN = Trim(Value)
            End Set
        End Property
        Public Property BIC() As String
            Get
                Return _BIC
            End Get
            Set(ByVal Value As String)
                _BIC = Trim(Value)
            End Set
        End Property
        Public Property UsageDescr() As String
            Get
                Return _UsageDescr
            End Get
            Set(ByVal Value As String)
                _UsageDescr = Trim(Value)
            End Set
        End Property
        Public Property PaymentTerm() As String
            Get
                Return _PaymentTerm
            End Get
            Set(ByVal Value As String)
                _PaymentTerm = Trim(Value)
            End Set
        End Property
        Public Property MandateRef() As String
            Get
                Return _MandateRef
            End Get
            Set(ByVal Value As String)
                _MandateRef = Trim(Value)
            End Set
        End Property
        Public Property CdtrId() As String
            Get
                Return _CdtrId
            End Get
            Set(ByVal Value As String)
                _CdtrId = Trim(Value)
            End Set
        End Property
        Public Property CardAccountNo() As String
            Get
                Return _CardAccountNo
            End Get
            Set(ByVal Value As String)
                _CardAccountNo = Trim(Value)
            End Set
        End Property
        Public Property CardAccountName() As String
            Get
                Return _CardAccountName
            End Get
            Set(ByVal Value As String)
                _CardAccountName = Trim(Value)
            End Set
        End Property
        Public Property NetworkID() As String
            Get
                Return _NetworkID
            End Get
            Friend Set(ByVal Value As String)
                _NetworkID = Trim(Value)
            End Set
        End Property
    End Class

    Partial Public Class InvoicePos
        ''' <summary>
        ''' Starts at -1 and holds the last validation error for this line position.
        ''' </summary>
        Private _ErrCode As XRErrCode = -1

        Private _ArticleName As String = ""
        Private _ArticleNo As String = ""
        Private _ArticlePos As String = ""
        Private _ArticleDescr As String = ""
        Private _ArticleText As String = ""

        Private _Quantity As Double = 0
        Private _UnitCode As String = ""
        Private _PricePerUnitNet As Double = 0
        Private _PricePerUnitGross As Double = 0

        Private _TaxCategoryCode As String = ""
        Private _TaxPercentage As Double = 0

        Private _DateFrom As String = ""
        Private _DateTo As String = ""

        Private _DiscountPercentage As Double = 0
        Private _DiscountAmountNet As Double = 0
        Private _DiscountAmountGross As Double = 0
        Private _DiscountReason As String = ""

        Private _ItemStdID As String = ""
        Private _ItemStdIDScheme As String = ""
        Private _ItemBuyersID As String = ""
        Private _ItemClassID As String = ""
        Private _ItemClassIDScheme As String = ""
        Private _ItemOriginCountry As String = ""

        Private _PosNr As String = ""
        ''' <summary>
        ''' SumNet, SumGross and TaxAmount are outputs computed by ValidateData. Their values are
        ''' stale until it runs again after any input change.
        ''' </summary>
        Private _SumNet As Double = 0
        Private _SumGross As Double = 0
        Private _SumTax As Double = 0
        Private _GrossPrice As Double = 0
        Private _TaxAmount As Double = 0
        ''' <summary>
        ''' True only when a positive percentage discount is applied. The fixed-amount branch and
        ''' percentage surcharges leave it False.
        ''' </summary>
        Private _RabattAufschlag As Boolean = False
        Private _BaseAmount As Double = 0
        Private _BaseAmountOrg As String = ""
        ''' <summary>
        ''' Holds the undiscounted unit price as formatted text with PosDecimals digits. It is
        ''' filled once by the fixed-discount branch and cleared by the PricePerUnitNet setter.
        ''' </summary>
        Private _PricePerUnitOrg As String = ""
        Private _VATRule As String = ""
        ''' <summary>
        ''' Number of decimals for all rounding in this position. It defaults to 2 and can be
        ''' overridden through the Friend PosDecimals property before validation.
        ''' </summary>
        Private _PosDecimals As Integer = 2
        Private _IsValid As Boolean = False

        ''' <summary>
        ''' All arguments go through the property setters, so strings are trimmed and the
        ''' PricePerUnitNet setter also clears _PricePerUnitOrg for a fresh object.
        ''' </summary>
        Public Sub New(Optional ByVal ArticleName As String = "", Optional ByVal ArticleNo As String = "", Optional ByVal ArticlePos As String = "", Optional ByVal ArticleDescr As String = "", Optional ByVal ArticleText As String = "", Optional ByVal Quantity As Double = 0, Optional ByVal UnitCode As String = "", Optional ByVal PricePerUnitNet As Double = 0, Optional ByVal PricePerUnitGross As Double = 0, Optional ByVal TaxCategoryCode As String = "", Optional ByVal TaxPercentage As Double = 0, Optional ByVal DateFrom As String = "", Optional ByVal DateTo As String = "", Optional ByVal DiscountPercentage As Double = 0, Optional ByVal DiscountAmountNet As Double = 0, Optional ByVal DiscountAmountGross As Double = 0, Optional ByVal DiscountReason As String = "", Optional ByVal ItemStdID As String = "", Optional ByVal ItemStdIDScheme As String = "", Optional ByVal ItemBuyersID As String = "", Optional ByVal ItemClassID As String = "", Optional ByVal ItemClassIDScheme As String = "", Optional ByVal ItemOriginCountry As String = "")
            Me.ArticleName = ArticleName
            Me.ArticleNo = ArticleNo
            Me.ArticlePos = ArticlePos
            Me.ArticleDescr = ArticleDescr
            Me.ArticleText = ArticleText

            Me.Quantity = Quantity
            Me.UnitCode = UnitCode
            Me.PricePerUnitNet = PricePerUnitNet
            Me.PricePerUnitGross = PricePerUnitGross

            Me.TaxCategoryCode = TaxCategoryCode
            Me.TaxPercentage = TaxPercentage

            Me.DateFrom = DateFrom
            Me.DateTo = DateTo

            Me.DiscountPercentage = DiscountPercentage
            Me.DiscountAmountNet = DiscountAmountNet
            Me.DiscountAmountGross = DiscountAmountGross
            Me.DiscountReason = DiscountReason

            Me.ItemStdID = ItemStdID
            Me.ItemStdIDScheme = ItemStdIDScheme
            Me.ItemBuyersID = ItemBuyersID
            Me.ItemClassID = ItemClassID
            Me.ItemClassIDScheme = ItemClassIDScheme

            Me.ItemOriginCountry = ItemOriginCountry
        End Sub

        ''' <summary>
        ''' Set by the invoice before validation. The rules "E", "K" and "G" override the position's
        ''' own tax category and rate.
        ''' </summary>
        Friend WriteOnly Property VATRule() As String
            Set(ByVal Value As String)
                _VATRule = Value
            End Set
        End Property
        Friend WriteOnly Property PosDecimals() As Integer
            Set(ByVal Value As Integer)
                _PosDecimals = Value
            End Set
        End Property

        ''' <summary>
        ''' ValidateData first computes all amounts and only then runs the checks. The checks
        ''' therefore see derived values, such as the unit price after a fixed discount, not the raw
        ''' input. Calling it twice must give the same result, which is why the original unit price
        ''' is kept separately.
        ''' </summary>
        Friend Function ValidateData() As Boolean

            _ErrCode = XRErrCode.ErrorNone

            ' to avoid rounding problems with Einzelpreis
            Me._PricePerUnitNet = fnRound(Me._PricePerUnitNet, Me._PosDecimals)

            ' Under VAT rule "E", "K" or "G", the rule itself becomes the tax category and the
            ' rate is forced to 0, discarding whatever the caller set. Category "Z" also forces 0
            ' %. This happens before any gross amount is derived, so later gross values equal net
            ' values at 0 %.
            If Me._VATRule = "E" Or Me._VATRule = "K" Or Me._VATRule = "G" Then
                Me._TaxCategoryCode = Me._VATRule
                Me._TaxPercentage = 0.0
            ElseIf Me._TaxCategoryCode = "Z" Then
                Me._TaxPercentage = 0.0
            End If

            ' Net price wins. Gross is used to derive net only when net is exactly 0 and gross is
            ' non-zero. Otherwise gross is recomputed from net, overwriting any gross value the
            ' caller set. With both at 0, gross is recomputed from 0.
            If Me._PricePerUnitNet = 0.0 And Me._PricePerUnitGross <> 0.0 Then
                Me._PricePerUnitNet = CalcNetto(Me._PricePerUnitGross, Me._TaxPercentage, Me._PosDecimals)
            Else
                Me._PricePerUnitGross = CalcBrutto(Me._PricePerUnitNet, Me._TaxPercentage, Me._PosDecimals)
            End If

            ' Without a percentage, a fixed discount can be given as net or gross, and the missing
            ' side is derived. If both are non-zero, net wins and gross is recalculated.
            If Me._DiscountPercentage = 0.0 And Me._DiscountAmountNet <> 0.0 Then
                Me._DiscountAmountGross = CalcBrutto(Me._DiscountAmountNet, Me._TaxPercentage, Me._PosDecimals)

            ElseIf Me._DiscountPercentage = 0.0 And Me._DiscountAmountGross <> 0.0 Then
                Me._DiscountAmountNet = CalcNetto(Me._DiscountAmountGross, Me._TaxPercentage, Me._PosDecimals)
            End If

            ' A positive fixed discount without a percentage is taken off each unit and folded
            ' into the unit price. In this branch BaseAmount keeps the undiscounted unit price,
            ' not a line amount as in the other branch. PricePerUnitNet is reduced in place; the
            ' undiscounted price is kept in _PricePerUnitOrg, so a second run does not take the
            ' discount off again. Example at 2 decimals: price 10.00, discount 1.50, quantity 3
            ' gives unit price 8.50 and SumNet 25.50.
            If Me._DiscountPercentage = 0.0 And Me._DiscountAmountNet > 0.0 Then
                '--- Rabatt in Position
                If Len(Me._PricePerUnitOrg) = 0 Then Me._PricePerUnitOrg = strD(Me._PricePerUnitNet, Me._PosDecimals)
                ' ValD turns the stored text back into a number. On later runs the base is the
                ' original price, not the already reduced PricePerUnitNet.
                Me._BaseAmount = ValD(Me._PricePerUnitOrg)
                Me._PricePerUnitNet = fnRound(Me._BaseAmount - Me._DiscountAmountNet, Me._PosDecimals)
                Me._PricePerUnitGross = CalcBrutto(Me._PricePerUnitNet, Me._TaxPercentage, Me._PosDecimals)
                ' The sum is rounded on the absolute quantity and the sign is applied afterwards.
                ' This way a negative quantity rounds the same as its positive counterpart, for
                ' example quantity -3 at 8.50 gives -25.50.
                If Me._Quantity < 0.0 Then
                    Me._SumNet = -fnRound(Me._PricePerUnitNet * Math.Abs(Me._Quantity), Me._PosDecimals)
                Else
                    Me._SumNet = fnRound(Me._PricePerUnitNet * Math.Abs(Me._Quantity), Me._PosDecimals)
                End If

                ' No separate allowance is reported for this branch, since the discount is already
                ' inside the unit price.
                Me._RabattAufschlag = False

            Else
                ' This branch covers percentage discounts, negative fixed amounts (surcharges) and
                ' no discount at all. Here BaseAmount is the whole line amount, rounded on the
                ' absolute quantity and then signed. Example: quantity -2 at 5.00 gives -10.00.
                If Me._Quantity < 0 Then
                    Me._BaseAmount = -fnRound(Me._PricePerUnitNet * Math.Abs(Me._Quantity), Me._PosDecimals)
                Else
                    Me._BaseAmount = fnRound(Me._PricePerUnitNet * Math.Abs(Me._Quantity), Me._PosDecimals)
                End If

                ' A percentage always overrides any fixed amount that was given. Example: base
                ' 30.00 at 10 % gives discount 3.00 and SumNet 27.00; at -5 % it gives -1.50 and
                ' SumNet 31.50.
                If Me._DiscountPercentage <> 0.0 Then
                    Me._DiscountAmountNet = fnRound(Me._BaseAmount / 100.0 * Me._DiscountPercentage, Me._PosDecimals)
                    Me._DiscountAmountGross = CalcBrutto(Me._DiscountAmountNet, Me._TaxPercentage, Me._PosDecimals)
                End If

                ' Only a positive percentage sets the flag. A negative percentage or a negative
                ' fixed amount leaves it False even though the line amount changes.
                Me._RabattAufschlag = (Me._DiscountPercentage > 0.0)
                ' The default reason is the first text for a positive percentage and the second
                ' text otherwise. This includes a percentage of 0, so a line with no discount at
                ' all also gets the second text when no reason was set.
                If Len(Me._DiscountReason) = 0 Then Me._DiscountReason = IIf(Me._DiscountPercentage > 0.0, "Nachlass", "Zuschlag")

                ' With a negative fixed amount and no percentage, the amount is applied once per
                ' line, not per unit. Example: 10.00 x 3 with DiscountAmountNet -2.00 gives SumNet
                ' 32.00.
                Me._SumNet = fnRound(Me._BaseAmount - Me._DiscountAmountNet, Me._PosDecimals)
            End If

            ' Gross is derived from the rounded net sum, not summed from unit gross prices. This
            ' keeps SumNet, SumGross and TaxAmount consistent with each other.
            Me._SumGross = CalcBrutto(Me._SumNet, Me._TaxPercentage, Me._PosDecimals)
            ' The tax amount is the rounded difference of the two sums, so it carries the same
            ' decimals as the position.
            Me._TaxAmount = fnRound(Me._SumGross - Me._SumNet, Me._PosDecimals)

            ' An empty unit code is filled with the default "C62" before the checks, so the unit
            ' never causes a validation error.
            If Len(Me._UnitCode) = 0 Then Me._UnitCode = "C62"

            If Len(Me.ArticleName) = 0 Then
                _ErrCode = XRErrCode.ErrorXRPositionName
            ElseIf Me.PricePerUnitNet < 0.0 Then
                _ErrCode = XRErrCode.ErrorXRPositionPrice
            ElseIf Me.TaxPercentage < 0.0 Then
                _ErrCode = XRErrCode.ErrorXRPositionTaxPercent
            ElseIf Me.TaxCategoryCode = "S" And Me.TaxPercentage = 0.0 Then
                _ErrCode = XRErrCode.ErrorXRPositionTaxPercent
            End If

            If _ErrCode = 0 Then
                ' The category, possibly replaced by the VAT rule, must be a member of
                ' MapSteuerKat as tested by IsInCollection. This runs only when the earlier checks
                ' left _ErrCode at 0.
                If Not IsInCollection(MapSteuerKat, Me.TaxCategoryCode) Then
                    _ErrCode = XRErrCode.ErrorXRPositionTaxCategory
                End If
            End If
            If _ErrCode = 0 Then
                ' DateFrom returns SetDate applied to the stored text. An error is raised only
                ' when text was stored but SetDate produced an empty result. An empty period date
                ' is allowed.
                If Len(Me.DateFrom) = 0 AndAlso Len(Me._DateFrom) > 0 Then
                    _ErrCode = XRErrCode.ErrorXRPositionDateFrom
                ElseIf Len(Me.DateTo) = 0 AndAlso Len(Me._DateTo) > 0 Then
                    _ErrCode = XRErrCode.ErrorXRPositionDateTo
                End If
            End If

            _IsValid = (_ErrCode = XRErrCode.ErrorNone)
            Return _IsValid
        End Function

        Friend ReadOnly Property IsValid() As Boolean
            Get
                Return _IsValid
            End Get
        End Property
        Public ReadOnly Property ErrCode() As XRErrCode
            Get
                Return _ErrCode
            End Get
        End Property
        Public Property ArticleName() As String
            Get
                Return _ArticleName
            End Get
            Set(ByVal Value As String)
                _ArticleName = Trim(Value)
            End Set
        End Property
        Public Property ArticleNo() As String
            Get
                Return _ArticleNo
            End Get
            Set(ByVal Value As String)
                _ArticleNo = Trim(Value)
            End Set
        End Property
        Public Property ArticlePos() As String
            Get
                Return _ArticlePos
            End Get
            Set(ByVal Value As String)
                _ArticlePos = Trim(Value)
            End Set
        End Property
        Public Property ArticleDescr() As String
            Get
                Return _ArticleDescr
            End Get
            Set(ByVal Value As String)
                _ArticleDescr = Trim(Value)
            End Set
        End Property
        Public Property ArticleText() As String
            Get
                Return _ArticleText
            End Get
            Set(ByVal Value As String)
                _ArticleText = Trim(Value)
            End Set
        End Property

        Public Property Quantity() As Double
            Get
                Return _Quantity
            End Get
            Set(ByVal Value As Double)
                _Quantity = Value
            End Set
        End Property
        Public Property UnitCode() As String
            Get
                Return _UnitCode
            End Get
            Set(ByVal Value As String)
                _UnitCode = Trim(Value)
            End Set
        End Property
        Public Property PricePerUnitNet() As Double
            Get
                Return _PricePerUnitNet
            End Get
            Set(ByVal Value As Double)
                ' Setting a new net price clears the stored original. The next validation then
                ' re-captures it instead of discounting from the old price.
                _PricePerUnitNet = Value
                _PricePerUnitOrg = ""
            End Set
        End Property
        Public Property PricePerUnitGross() As Double
            Friend Get
                Return _PricePerUnitGross
            End Get
            Set(ByVal Value As Double)
                _PricePerUnitGross = Value
            End Set
        End Property

        Public Property TaxCategoryCode() As String
            Get
                Return _TaxCategoryCode
            End Get
            Set(ByVal Value As String)
                _TaxCategoryCode = Trim(Value)
            End Set
        End Property
        Public Property TaxPercentage() As Double
            Get
                Return _TaxPercentage
            End Get
            Set(ByVal Value As Double)
                _TaxPercentage = Value
            End Set
        End Property

        Public Property DateFrom() As String
            Get
                ' The stored text is passed through SetDate on every read, while the setter keeps
                ' the trimmed raw input in _DateFrom. ValidateData compares these two forms.
                Return SetDate(Me._DateFrom)
            End Get
            Set(ByVal value As String)
                Me._DateFrom = Trim(value)
            End Set
        End Property
        Public Property DateTo() As String
            Get
                Return SetDate(Me._DateTo)
            End Get
            Set(ByVal value As String)
                Me._DateTo = Trim(value)
            End Set
        End Property
    End Class

#End Region


End Class
