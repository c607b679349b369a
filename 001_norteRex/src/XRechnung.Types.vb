' Defines the data types of the XRechnung class: error codes, invoice types and formats, the
' invoice line, the charge/allowance entry, tax breakdown rows, invoice totals, attachments,
' payment terms and a helper that embeds or extracts invoice XML in PDF/A-3 files. Most record
' classes pair a public getter with a Friend setter, so callers supply inputs while code inside
' the assembly writes computed results. ChargeAllowance and Attachment are checked on demand: the
' assembly sets VATRule or MaxAttachSize first, then calls ValidateData, which fills in derived
' values and sets ErrCode and IsValid. CConvToPDFA keeps one CPDF object, and HaveEInvoice and
' ConvertFile each start a new document on it with CreateNewPDF, so calls on one instance share
' that state.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports System.Xml.Schema
Imports System.Xml
Imports System.Xml.Serialization
Imports norteRex.DynaPDF
Imports System.Xml.Xsl

Partial Public Class XRechnung
    Implements IDisposable

    ''' <summary>
    ''' Codes are grouped in blocks of ten by area. ChargeAllowance and Attachment hold -1 in
    ''' ErrCode until ValidateData runs, a value outside this list, so an unchecked entry is never
    ''' mistaken for ErrorNone.
    ''' </summary>
    Public Enum XRErrCode
        ErrorNone = 0 ' Kein Fehler
        ErrorLicense = 1 ' Lizenz ungültig
        ErrorLicenseVersion = 9 ' S-Version wird benötigt
        'Fehler bei der Eingabe von Rechnungsdaten
        ErrorXRCreateInvData = 10 ' Rechnungsdaten fehlen
        ErrorXRCreateSellerData = 11 ' Verkäuferdaten fehlen
        ErrorXRCreateCustomerData = 12 ' Käuferdaten fehlen
        ErrorXRCreatePaymentData = 13 ' Zahlungsdaten fehlen
        ErrorXRCreatePositionData = 14 ' Positionsdaten fehlen
        ErrorXRCreateError = 15 ' Fehler bei der Eingabe von Rechnungsdaten
        ErrorXRCreateTotalAmount = 16 ' Summenfehler
        'Fehler beim Einlesen von E-Rechnungen
        ErrorXRReadError = 17 ' Fehler beim Einlesen der XML-Datei
        ErrorXRReadWrongFormat = 18 ' Falsches Format beim Einlesen der XML-Datei (UBL wird erwartet)
        ErrorXRReadIOError = 19 ' I/O-Fehler beim Einlesen der XML-Datei
        'Rechnungskopfdaten
        ErrorXRRechDataRechDat = 20 ' Fehler im Feld Rechnungsdatum
        ErrorXRRechDataLieferDat = 21 ' Fehler im Feld Lieferdatum
        ErrorXRRechDataFaelligkeit = 22 ' Fehler im Feld Fälligkeitsdatum
        ErrorXRRechDataZeitraumVon = 23 ' Fehler im Feld "Abrechnungszeitraum von"
        ErrorXRRechDataZeitraumBis = 24 ' Fehler im Feld "Abrechnungszeitraum bis"
        ErrorXRRechDataRechNr = 25 ' Fehler im Feld Rechnungsnummer
        ErrorXRRechDataRechTyp = 26 ' Falscher Dokumententyp
        ErrorXRRechDataWaehrung = 27 ' Fehler im Feld Währung
        ErrorXRRechDataReferenzNr = 28 ' Fehler im Feld ReferenzNr
        ErrorXRRechDataVorRechNr = 29 ' Fehler im Feld VorherigeRechnungsNr.
        'Verkäufer
        ErrorXRSellerName = 30 ' Fehler im Feld Name (Verkäufer)
        ErrorXRSellerEMail = 31 ' Fehler im Feld E-Mail (Verkäufer)
        ErrorXRSellerVATTaxRegistration = 32 ' Fehler im Feld USt-IdNr.oder Steuernr.(Verkäufer)
        ErrorXRSellerPostalLine1 = 33 ' Fehler im Feld Straße (Verkäufer)
        ErrorXRSellerPostalCity = 34 ' Fehler im Feld Stadt (Verkäufer)
        ErrorXRSellerPostalCountry = 35 ' Fehler im Feld Land (Verkäufer)
        ErrorXRSellerKontakt = 36 ' Fehler im Feld Kontaktdaten
        'Käufer 
        ErrorXRCustomerName = 40 ' Fehler im Feld Name (Käufer)
        ErrorXRCustomerEMail = 41 ' Fehler im Feld E-Mail (Käufer)
        ErrorXRCustomerPostalLine1 = 42 ' Fehler im Feld Straße (Käufer)
        ErrorXRCustomerPostalCity = 43 ' Fehler im Feld Stadt (Käufer)
        ErrorXRCustomerPostalCountry = 44 ' Fehler im Feld Land (Käufer)
        ErrorXRCustomerVATTaxRegistration = 45 ' Fehler im Feld USt-IdNr.oder Steuernr.(Käufer)
        'Zahlung
        ErrorXRPaymentCode = 50 ' Fehler im Feld Zahlungsart
        ErrorXRPaymentIBAN = 51 ' Fehler im Feld IBAN
        ErrorXRPaymentMandat = 52 ' Fehler im Feld MandatsId 
        ErrorXRPaymentCdtrID = 53 ' Fehler im Feld CdtrId 
        ErrorXRPaymentKartenNr = 54 ' Fehler im Feld CardPAN 
        ErrorXRPaymentKartenInh = 55 ' Fehler im Feld CardHolderName
        'Rechnungspositionen
        ErrorXRPositionName = 60 ' Fehler im Feld Name
        ErrorXRPositionTaxPercent = 61 ' Fehler im Feld USt.-Prozentsatz
        ErrorXRPositionTaxCategory = 62 '  Fehler im Feld Steuerkategorie
        ErrorXRPositionDateFrom = 63 ' Fehler im Feld Zeitraum von 
        ErrorXRPositionDateTo = 64 ' Fehler im Feld Zeitraum bis
        ErrorXRPositionLimitExceeded = 65 ' Positionszahl überschritten
        ErrorXRPositionPrice = 66 ' Brutto- und Nettobetrag fehlt
        'Lieferdaten
        ErrorXRDeliveryName = 70 ' Fehler im Feld Name (Lieferdaten)
        ErrorXRDeliveryPostalLine1 = 71 ' Fehler im Feld Straße (Lieferdaten)
        ErrorXRDeliveryPostalCity = 72 ' Fehler im Feld Stadt (Lieferdaten)
        ErrorXRDeliveryPostalCountry = 73 ' Fehler im Feld Land (Lieferdaten)
        'Nachlass/Aufschlag
        ErrorXRChargePercentage = 80 ' Prozentwert im Nachlass/Aufschlag fehlerhaft
        ErrorXRChargeBaseAmount = 81 ' Basisbetrag fehlt
        ErrorXRChargeTaxPercent = 82 ' Umsatzsteuer fehlerhaft
        ErrorXRChargeTaxCategory = 83 ' Kat. fehlt
        ErrorXRChargeAmount = 84 ' Fehler im Feld Aufschlag / Nachlass
        'Rechnungsanhang
        ErrorXRAttachmentFileFormat = 90 ' Falsches Dateiformat
        ErrorXRAttachmentFileNotFound = 91 ' Datei nicht gefunden
        ErrorXRAttachmentDuplicateFilename = 92 ' Doppelter Dateiname
        ErrorXRAttachmentError = 93 ' Fehler beim Einlesen
        ErrorXRAttachmentNoID = 94 ' Fehler bei fehlender ID
        ErrorXRAttachmentMaxSize = 95 ' Dateigröße zu groß
        'ZUGFeRD
        ErrorXRZUGFeRDBadFilePDF = 100 ' Falsches PDF-Format
        ErrorXRZUGFeRDBadFileXML = 101 ' Falsches XML-Format
        ErrorXRZUGFeRDConvert = 102 ' Fehler bei der Konvertierung ins PDF-Format 
        ErrorXRZUGFeRDCreateOutputFile = 103 ' Fehler bei der Dateierstellung
        ErrorXRZUGFeRDExtract = 104 ' Fehler beim Extrahieren
        ErrorXRZUGFeRDCreateXmlFile = 105 ' Interner Fehler (Falsche Xml-Erstellung)
        ErrorXRZUGFeRDWarningXmlFormat = 106 ' Warning
        ErrorUnknown = 999 ' Unerwarteter Fehler (Text in ErrText)
    End Enum

    ''' <summary>
    ''' Members carry explicit numbers that do not form a sequence, so a new member needs its own
    ''' explicit value rather than the next integer.
    ''' </summary>
    Public Enum XRInvoiceType
        Teilrechnung = 326
        Rechnung = 380
        Gutschrift = 381
        Rechnungskorrektur = 384
        SelbstfakturierteRechnung = 389
        TeilrechnungBauleistungen = 875
        TeilschlussrechnungBauleistungen = 876
        SchlussrechnungBauleistungen = 877
    End Enum

    ''' <summary>
    ''' UBL is 0, so an XRXmlFormat variable that is never assigned means UBL.
    ''' </summary>
    Public Enum XRXmlFormat
        UBL = 0
        CII = 1
    End Enum

    ''' <summary>
    ''' Values for SetProperty("VATRule"), as the VATRule setter reads them.
    ''' </summary>
    Public Enum XRVATRules
        ''' <summary>
        ''' The letters in the trailing comments match the VATRule strings that
        ''' ChargeAllowance.ValidateData compares, which are "E" and "K"; that check also accepts
        ''' "G", which has no member here.
        ''' </summary>
        isVATsmallBusiness = 1 ' Kleinunternehmer nach § 19 UStG (E)
        isVATnotApplicable = 2 ' Innergemeinschaftliche Lieferung (K)
    End Enum


    Partial Public Class InvoicePos


        ''' <summary>
        ''' Stored exactly as given, with no rounding or range check on set.
        ''' </summary>
        Public Property DiscountPercentage As Double
            Set(value As Double)
                _DiscountPercentage = value
            End Set
            Get
                Return _DiscountPercentage
            End Get
        End Property
        Public Property DiscountAmountNet As Double
            Set(value As Double)
                _DiscountAmountNet = value
            End Set
            Get
                Return _DiscountAmountNet
            End Get
        End Property
        ''' <summary>
        ''' The setter is public but the getter is Friend, so callers can supply a gross discount
        ''' but only code inside the assembly can read it back.
        ''' </summary>
        Public Property DiscountAmountGross As Double
            Set(value As Double)
                _DiscountAmountGross = value
            End Set
            Friend Get
                Return _DiscountAmountGross
            End Get
        End Property
        ''' <summary>
        ''' String setters in this class trim leading and trailing blanks, and VB's Trim turns
        ''' Nothing into an empty string, so these getters never return Nothing after a set.
        ''' </summary>
        Public Property DiscountReason As String
            Set(value As String)
                _DiscountReason = Trim(value)
            End Set
            Get
                Return _DiscountReason
            End Get
        End Property
        Public Property ItemStdID As String
            Set(value As String)
                _ItemStdID = Trim(value)
            End Set
            Get
                Return _ItemStdID

            End Get
        End Property
        Public Property ItemStdIDScheme As String
            Set(value As String)
                _ItemStdIDScheme = Trim(value)
            End Set
            Get
                Return _ItemStdIDScheme

            End Get
        End Property


        Public Property ItemBuyersID As String
            Set(value As String)
                _ItemBuyersID = Trim(value)
            End Set
            Get
                Return _ItemBuyersID
            End Get
        End Property
        Public Property ItemClassID As String
            Set(value As String)
                _ItemClassID = Trim(value)
            End Set
            Get
                Return _ItemClassID
            End Get
        End Property
        Public Property ItemClassIDScheme As String
            Set(value As String)
                _ItemClassIDScheme = Trim(value)
            End Set
            Get
                Return _ItemClassIDScheme
            End Get
        End Property
        Public Property ItemOriginCountry As String
            Set(value As String)
                _ItemOriginCountry = Trim(value)
            End Set
            Get
                Return _ItemOriginCountry
            End Get
        End Property
        ''' <summary>
        ''' The Friend setter makes GrossPrice read-only for callers; only code inside the assembly
        ''' fills it in.
        ''' </summary>
        Public Property GrossPrice As Double
            Friend Set(value As Double)
                _GrossPrice = value
            End Set
            Get
                Return _GrossPrice
            End Get
        End Property
        ''' <summary>
        ''' TaxAmount, SumGross and SumTax are Friend on both accessors, so they are invisible
        ''' outside the assembly.
        ''' </summary>
        Friend Property TaxAmount As Double
            Set(value As Double)
                _TaxAmount = value
            End Set
            Get
                Return _TaxAmount
            End Get
        End Property
        Public Property BaseAmount As Double
            Friend Set(value As Double)
                _BaseAmount = value
            End Set
            Get
                Return _BaseAmount
            End Get
        End Property
        ''' <summary>
        ''' BaseAmountOrg and PricePerUnitOrg are strings stored without trimming, unlike the public
        ''' string properties of this class.
        ''' </summary>
        Friend Property BaseAmountOrg As String
            Set(value As String)
                _BaseAmountOrg = value
            End Set
            Get
                Return _BaseAmountOrg
            End Get
        End Property
        Friend Property PricePerUnitOrg As String
            Set(value As String)
                _PricePerUnitOrg = value
            End Set
            Get
                Return _PricePerUnitOrg
            End Get
        End Property
        Public Property SumNet As Double
            Friend Set(value As Double)
                _SumNet = value
            End Set
            Get
                Return _SumNet
            End Get
        End Property
        Friend Property SumGross As Double
            Set(value As Double)
                _SumGross = value
            End Set
            Get
                Return _SumGross
            End Get
        End Property
        Friend Property SumTax As Double
            Set(value As Double)
                _SumTax = value
            End Set
            Get
                Return _SumTax
            End Get
        End Property
        ''' <summary>
        ''' Callers can only read PosNr; the assembly assigns it, and the value is trimmed on set.
        ''' </summary>
        Public Property PosNr As String
            Friend Set(value As String)
                _PosNr = Trim(value)
            End Set
            Get
                Return _PosNr
            End Get
        End Property
        ''' <summary>
        ''' Indicator is backed by _RabattAufschlag, and its Friend setter means callers only read
        ''' it.
        ''' </summary>
        Public Property Indicator As Boolean
            Friend Set(value As Boolean)
                _RabattAufschlag = value
            End Set
            Get
                Return _RabattAufschlag
            End Get
        End Property

    End Class

    ''' <summary>
    ''' An invoice-level allowance (Indicator False) or charge (Indicator True), given either as a
    ''' percentage of a base amount or as a fixed amount. ValidateData derives the missing net,
    ''' gross and tax values and records the first rule the entry breaks.
    ''' </summary>
    Public Class ChargeAllowance

        ''' <summary>
        ''' -1 until ValidateData runs for the first time, after which it always holds an XRErrCode
        ''' member.
        ''' </summary>
        Private _ErrCode As XRErrCode = -1

        'Felder zur Berechnung
        Private _Indicator As Boolean = False   'Kennzeichnung Nachlass/Aufschlag 
        Private _Percentage As Double = 0  'Prozentsatz
        Private _BaseNet As Double = 0 'Basisbetrag ohne USt.
        Private _BaseGross As Double = 0 'Basisbetrag inkl. USt.
        Private _AmountNet As Double = 0   'Nachlaßbetrag ohne USt.
        Private _AmountGross As Double = 0 'Nachlaßbetrag inkl. USt.
        Private _ReasonText As String = "" 'Begründung 
        Private _TaxCategoryCode As String = "" 'Steuerkennzeichen
        Private _TaxPercentage As Double = 0    'Steuerprozentsatz 
        Private _TaxAmount As Double = 0    'Steuerbetrag 
        Private _VATRule As String = ""
        ''' <summary>
        ''' Only the constructor sets this flag; no property writes it.
        ''' </summary>
        Private _IsAutoCalc As Boolean = False
        Private _IsValid As Boolean = False

        ''' <summary>
        ''' All arguments pass through the property setters, so ReasonText and TaxCategoryCode are
        ''' trimmed here just as on a later assignment.
        ''' </summary>
        Public Sub New(Optional Indicator As Boolean = False,
                       Optional Percentage As Double = 0,
                       Optional BaseNet As Double = 0,
                       Optional BaseGross As Double = 0,
                       Optional AmountNet As Double = 0,
                       Optional AmountGross As Double = 0,
                       Optional ReasonText As String = "",
                       Optional TaxCategoryCode As String = "",
                       Optional TaxPercentage As Double = 0)

            ' BaseGross = -1 together with a non-zero BaseNet works as a marker: it sets
            ' IsAutoCalc and stores gross as 0. Example: New(BaseNet:=100, BaseGross:=-1) keeps
            ' BaseNet 100 and BaseGross 0, and ValidateData then derives the gross from the net.
            If BaseNet <> 0 And BaseGross = -1 Then
                _IsAutoCalc = True
                BaseGross = 0
            End If

            Me.Indicator = Indicator
            Me.Percentage = Percentage
            Me.BaseNet = BaseNet
            Me.BaseGross = BaseGross
            Me.AmountNet = AmountNet
            Me.AmountGross = AmountGross
            Me.ReasonText = ReasonText
            Me.TaxCategoryCode = TaxCategoryCode
            Me.TaxPercentage = TaxPercentage

        End Sub

        ''' <summary>
        ''' True only when the constructor received the BaseGross = -1 marker.
        ''' </summary>
        Friend ReadOnly Property IsAutoCalc As Boolean
            Get
                Return _IsAutoCalc
            End Get
        End Property
        ''' <summary>
        ''' Must be assigned before ValidateData. While it stays empty, the entry keeps its own tax
        ''' category and percentage.
        ''' </summary>
        Friend WriteOnly Property VATRule As String
            Set(value As String)
                _VATRule = value
            End Set
        End Property

        ''' <summary>
        ''' Runs in this order: apply the invoice VAT rule, derive amounts in percentage mode or
        ''' fixed-amount mode, default the reason text, check values, then check the category. The
        ''' VAT rule overwrites _TaxCategoryCode, so the category set by the caller is lost after
        ''' the first call; a repeated call recomputes from whatever the fields hold at that point.
        ''' </summary>
        Friend Function ValidateData() As Boolean

            _ErrCode = XRErrCode.ErrorNone

            ' An invoice-wide VAT rule of E, K or G replaces this entry's own category and forces
            ' 0 percent. Gross then equals net in every derivation. A "*" entry keeps its category
            ' so that CreateTaxTotal still spreads it; the spread entries get the rule here.
            If (_VATRule = "E" Or _VATRule = "K" Or _VATRule = "G") And _TaxCategoryCode <> "*" Then

                _TaxCategoryCode = _VATRule
                _TaxPercentage = 0

            Else

                ' Category Z always carries 0 percent, whatever percentage was supplied.
                If _TaxCategoryCode = "Z" Then
                    _TaxPercentage = 0
                End If

            End If

            ' Percentage mode. If only the gross base is set, the net base is derived from it;
            ' otherwise the gross base is always recomputed from the net base, so a gross base
            ' supplied together with a net base is replaced.
            If _Percentage > 0 Then

                If _BaseNet = 0 And _BaseGross <> 0 Then
                    _BaseNet = CalcNetto(_BaseGross, _TaxPercentage, 2)
                Else
                    _BaseGross = CalcBrutto(_BaseNet, _TaxPercentage, 2)
                End If

                ' Worked case: BaseNet 200 and Percentage 10 give AmountNet = round(200 / 100 *
                ' 10, 2) = 20.00. The gross comes from CalcBrutto at TaxPercentage, and the tax is
                ' gross minus net. A caller-supplied amount is overwritten here, and with both
                ' bases 0 it is left as it was.
                If _BaseNet <> 0 And _Percentage > 0 Then
                    _AmountNet = fnRound(_BaseNet / 100 * _Percentage, 2)
                    _AmountGross = CalcBrutto(_AmountNet, _TaxPercentage, 2)
                    _TaxAmount = fnRound(_AmountGross - _AmountNet, 2)
                End If

            Else

                ' Fixed-amount mode. Both bases are cleared so that a fixed entry never carries a
                ' base. When both net and gross are given, net wins and gross is recomputed from
                ' it.
                If _AmountNet <> 0 Or _AmountGross <> 0 Then

                    _BaseNet = 0
                    _BaseGross = 0

                    If _AmountNet = 0 Then
                        _AmountGross = fnRound(_AmountGross, 2)
                        _AmountNet = CalcNetto(_AmountGross, _TaxPercentage, 2)
                    Else
                        _AmountNet = fnRound(_AmountNet, 2)
                        _AmountGross = CalcBrutto(_AmountNet, _TaxPercentage, 2)
                    End If
                    ' The tax is taken as the rounded difference, so net plus tax matches gross to
                    ' the cent instead of being rounded on its own.
                    _TaxAmount = fnRound(_AmountGross - _AmountNet, 2)
                End If

            End If

            ' An empty reason gets a default that depends only on Indicator: "Aufschlag" for a
            ' charge, "Nachlass" for an allowance.
            If Len(_ReasonText) = 0 Then
                _ReasonText = IIf(_Indicator, "Aufschlag", "Nachlass")
            End If

            ' Only the first failing check sets the code: negative tax rate, category S at 0
            ' percent, negative percentage, then neither a net amount nor a percentage. A positive
            ' percentage passes this chain even when both bases were 0 and AmountNet stayed 0.
            If _TaxPercentage < 0 Then
                _ErrCode = XRErrCode.ErrorXRChargeTaxPercent
            ElseIf _TaxCategoryCode = "S" And _TaxPercentage = 0 Then
                _ErrCode = XRErrCode.ErrorXRChargeTaxPercent
            ElseIf _Percentage < 0 Then
                _ErrCode = XRErrCode.ErrorXRChargePercentage
            ElseIf _AmountNet = 0 And _Percentage = 0 Then
                _ErrCode = XRErrCode.ErrorXRChargeAmount
            End If

            ' The category lookup is skipped only for a "*" entry that has a percentage but no net
            ' amount yet. Every other entry, including an empty category that no VAT rule
            ' replaced, must be found in MapSteuerKat or it fails with ErrorXRChargeTaxCategory.
            If _ErrCode = 0 Then
                If Not (_Percentage > 0 And _AmountNet = 0 And _TaxCategoryCode = "*") Then
                    If Not IsInCollection(MapSteuerKat, TaxCategoryCode) Then
                        _ErrCode = XRErrCode.ErrorXRChargeTaxCategory
                    End If
                End If
            End If

            ' IsValid is only refreshed here, so it stays False until a call succeeds and keeps
            ' the result of the last call.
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

        Public Property Indicator As Boolean
            Set(value As Boolean)
                _Indicator = value
            End Set
            Get
                Return _Indicator
            End Get
        End Property
        Public Property Percentage As Double
            Set(value As Double)
                _Percentage = value
            End Set
            Get
                Return _Percentage
            End Get
        End Property
        Public Property BaseNet As Double
            Set(value As Double)
                _BaseNet = value
            End Set
            Get
                Return _BaseNet
            End Get
        End Property
        ''' <summary>
        ''' A Friend getter on a public setter, as on AmountGross: callers can supply gross values
        ''' but cannot read back the derived ones.
        ''' </summary>
        Public Property BaseGross As Double
            Set(value As Double)
                _BaseGross = value
            End Set
            Friend Get
                Return _BaseGross
            End Get
        End Property
        Public Property AmountNet As Double
            Set(value As Double)
                _AmountNet = value
            End Set
            Get
                Return _AmountNet
            End Get
        End Property
        Public Property AmountGross As Double
            Set(value As Double)
                _AmountGross = value
            End Set
            Friend Get
                Return _AmountGross
            End Get
        End Property
        Public Property ReasonText As String
            Set(value As String)
                _ReasonText = Trim(value)
            End Set
            Get
                Return _ReasonText
            End Get
        End Property
        Public Property TaxCategoryCode As String
            Set(value As String)
                _TaxCategoryCode = Trim(value)
            End Set
            Get
                Return _TaxCategoryCode
            End Get
        End Property
        Public Property TaxPercentage As Double
            Set(value As Double)
                _TaxPercentage = value
            End Set
            Get
                Return _TaxPercentage
            End Get
        End Property
        ''' <summary>
        ''' Written by ValidateData on each derivation; callers cannot see it.
        ''' </summary>
        Friend Property TaxAmount As Double
            Set(value As Double)
                _TaxAmount = value
            End Set
            Get
                Return _TaxAmount
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One row of the tax breakdown, keyed by KeyValue. The constructor and all setters are Friend,
    ''' so only the assembly creates and fills rows, while callers read category, percentage, net
    ''' and tax sums and the reason text.
    ''' </summary>
    Public Class TaxPos

        Private _KeyValue As String = ""           'Schlüsselfeld 
        Private _TaxCategoryCode As String = ""        'Steuerschlüssel
        Private _TaxPercentage As String = ""     'Steuersatz
        Private _SumNet As Double = 0          'Steuerbasisbetrag
        Private _SumGross As Double = 0        'Nettobetrag 
        Private _SumTax As Double = 0         'Umsatzsteuerbetrag
        Private _ReasonText As String = ""         'Grund der Steuerbefreiung

        Friend Sub New(Optional KeyValue As String = "",
                             Optional TaxCategoryCode As String = "",
                             Optional TaxPercentage As Double = 0,
                             Optional SumNet As Double = 0,
                             Optional SumGross As Double = 0,
                             Optional SumTax As Double = 0,
                             Optional ReasonText As String = "")

            Me.KeyValue = KeyValue
            Me.TaxCategoryCode = TaxCategoryCode
            Me.TaxPercentage = TaxPercentage
            Me.SumNet = SumNet
            Me.SumGross = SumGross
            Me.SumTax = SumTax
            Me.ReasonText = ReasonText

        End Sub

        ''' <summary>
        ''' Stored without trimming, unlike the trimmed inputs of the other classes.
        ''' </summary>
        Friend Property KeyValue As String
            Set(value As String)
                _KeyValue = value
            End Set
            Get
                Return _KeyValue
            End Get
        End Property

        Public Property TaxCategoryCode As String
            Friend Set(value As String)
                _TaxCategoryCode = value
            End Set
            Get
                Return _TaxCategoryCode
            End Get
        End Property
        Public Property TaxPercentage As Double
            Friend Set(value As Double)
                _TaxPercentage = value
            End Set
            Get
                Return _TaxPercentage
            End Get
        End Property
        Public Property SumNet As Double
            Friend Set(value As Double)
                _SumNet = value
            End Set
            Get
                Return _SumNet
            End Get
        End Property
        Friend Property SumGross As Double
            Set(value As Double)
                _SumGross = value
            End Set
            Get
                Return _SumGross
            End Get
        End Property
        Public Property SumTax As Double
            Friend Set(value As Double)
                _SumTax = value
            End Set
            Get
                Return _SumTax
            End Get
        End Property
        Public Property ReasonText As String
            Friend Set(value As String)
                _ReasonText = value
            End Set
            Get
                Return _ReasonText
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Invoice-level totals. Every setter is Friend, so callers see results only.
    ''' </summary>
    Public Class InvoiceSum

        Private _SumRechPosNetto As Double = 0    'Summe Rechnungspositionen ohne Umsatzsteuer (netto) 

        'Rechnungsgesamtbeträge 
        Private _SumRechGesNetto As Double = 0  'Gesamtbetrag aller Positionen ohne Umsatzsteuer
        Private _SumRechGesBrutto As Double = 0 'Gesamtbetrag inkl. Umsatzsteuer

        Private _SumNachlass As Double = 0       'Summe aller Nachlässe
        Private _SumAufschlag As Double = 0     'Summe aller Aufschläge
        Private _SumEndbetrag As Double = 0    'Zu zahlender Endbetrag
        Private _SumGezahlt As Double = 0    'Gezahlter Betrag (Vorauszahlung)
        Private _SumRundung As Double = 0    'Zuviel bezahlter Rundungsbetrag
        Private _SumSteuer As Double = 0     'Steuerbetrag 
        Private _SumSteuerTaxCurrency As Double = 0 'Summe in Währung

        ''' <summary>
        ''' The public names differ from the backing fields: SumInvPosNet uses _SumRechPosNetto,
        ''' SumAllowance _SumNachlass, SumCharge _SumAufschlag, SumPayable _SumEndbetrag, SumPrepaid
        ''' _SumGezahlt, SumRounding _SumRundung and SumInvoiceTax _SumSteuer.
        ''' </summary>
        Public Property SumInvPosNet As Double
            Friend Set(value As Double)
                _SumRechPosNetto = value
            End Set
            Get
                Return _SumRechPosNetto
            End Get
        End Property
        Public Property SumInvoiceNet As Double
            Friend Set(value As Double)
                _SumRechGesNetto = value
            End Set
            Get
                Return _SumRechGesNetto
            End Get
        End Property
        Public Property SumInvoiceGross As Double
            Friend Set(value As Double)
                _SumRechGesBrutto = value
            End Set
            Get
                Return _SumRechGesBrutto
            End Get
        End Property
        Public Property SumAllowance As Double
            Friend Set(value As Double)
                _SumNachlass = value
            End Set
            Get
                Return _SumNachlass
            End Get
        End Property
        Public Property SumCharge As Double
            Friend Set(value As Double)
                _SumAufschlag = value
            End Set
            Get
                Return _SumAufschlag
            End Get
        End Property
        Public Property SumPayable As Double
            Friend Set(value As Double)
                _SumEndbetrag = value
            End Set
            Get
                Return _SumEndbetrag
            End Get
        End Property
        Public Property SumPrepaid As Double
            Friend Set(value As Double)
                _SumGezahlt = value
            End Set
            Get
                Return _SumGezahlt
            End Get
        End Property
        Public Property SumRounding As Double
            Friend Set(value As Double)
                _SumRundung = value
            End Set
            Get
                Return _SumRundung
            End Get
        End Property
        Public Property SumInvoiceTax As Double
            Friend Set(value As Double)
                _SumSteuer = value
            End Set
            Get
                Return _SumSteuer
            End Get
        End Property
        Public Property SumTaxCurrency As Double
            Friend Set(value As Double)
                _SumSteuerTaxCurrency = value
            End Set
            Get
                Return _SumSteuerTaxCurrency
            End Get
        End Property

    End Class

    ''' <summary>
    ''' An invoice attachment given as a local file, an external reference, or both. ValidateData
    ''' reads the file, checks its extension and size, and keeps its content as Base64 in
    ''' BinaryData.
    ''' </summary>
    Public Class Attachment

        Private _ErrCode As XRErrCode = -1
        Private _Filename As String = ""
        Private _ID As String = ""
        Private _Description As String = ""
        Private _ExternalURL As String = ""
        Private _MimeCode As String = ""
        Private _file As String = ""

        Private _binaryData As String = ""
        Private _Extension As String = ""
        ''' <summary>
        ''' Size limit in kilobytes, compared against the file length divided by 1024.
        ''' </summary>
        Private _MaxAttachSize As Int32 = 0
        Private _IsValid As Boolean = False

        Public Sub New(Optional Filename As String = "",
                             Optional ID As String = "",
                             Optional Description As String = "",
                             Optional ExternalURL As String = "")
            Me.Filename = Filename
            Me.ID = ID
            Me.Description = Description
            Me.ExternalURL = ExternalURL

        End Sub

        ''' <summary>
        ''' Must be set before ValidateData. With the default of 0, every non-empty file fails with
        ''' ErrorXRAttachmentMaxSize, since even 1 byte gives 1 / 1024 &gt; 0.
        ''' </summary>
        Friend WriteOnly Property MaxAttachSize As Int32
            Set(value As Int32)
                _MaxAttachSize = value
            End Set
        End Property

        ''' <summary>
        ''' Runs file checks, then the external-reference check, then size and encoding, each stage
        ''' only while ErrCode is still ErrorNone. With no file name and no URL, nothing is checked
        ''' and the entry is valid.
        ''' </summary>
        Friend Function ValidateData() As Boolean

            Dim lLen As Int64 = 0

            _ErrCode = XRErrCode.ErrorNone

            ' Without a file name, the file stage is skipped entirely, so _MimeCode stays as it
            ' was and the size and encoding stage below does not run.
            If Len(_Filename) > 0 Then

                Try
                    ' FileLen throws for a missing or unreadable file; the Catch maps that to
                    ' ErrorXRAttachmentFileNotFound, the same code used for a zero-length file.
                    lLen = FileLen(_Filename)
                    If lLen > 0 Then
                        ' An empty ID defaults to the file-name part of the path, so the
                        ' external-reference check below can only fail for entries without a file.
                        If Len(ID) = 0 Then
                            ID = GetFileFromPath(_Filename)
                        End If
                        _Extension = GetFileExtension(_Filename)
                        ' The extension must be a key of MapExtension, whose value becomes
                        ' MimeCode.
                        If Not IsInCollection(MapExtension, _Extension) Then
                            _ErrCode = XRErrCode.ErrorXRAttachmentFileFormat
                        Else
                            _MimeCode = MapExtension.Item(_Extension)
                            _file = GetFileFromPath(_Filename)
                        End If
                    Else
                        _ErrCode = XRErrCode.ErrorXRAttachmentFileNotFound
                    End If
                Catch ex As Exception
                    _ErrCode = XRErrCode.ErrorXRAttachmentFileNotFound
                End Try

            End If

            If _ErrCode = 0 Then
                ' A URL needs an ID; this is the only rule applied to an entry given only as a
                ' URL.
                If Len(_ExternalURL) > 0 And Len(_ID) = 0 Then
                    _ErrCode = XRErrCode.ErrorXRAttachmentNoID
                End If
            End If

            If _ErrCode = 0 Then

                ' The code is preset to ErrorXRAttachmentError and cleared only when encoding
                ' yields text, so an empty Base64 result fails. Example: a 2,048,000-byte file is
                ' 2000 KB and passes when MaxAttachSize is 2000 or more, because the test is a
                ' strict greater-than.
                If Len(_MimeCode) > 0 Then

                    _ErrCode = XRErrCode.ErrorXRAttachmentError

                    If (lLen / 1024) > _MaxAttachSize Then
                        _ErrCode = XRErrCode.ErrorXRAttachmentMaxSize
                    Else
                        ' The whole file is read into one Base64 string held in memory.
                        _binaryData = FileToBase64(_Filename)
                        If Len(_binaryData) > 0 Then
                            _ErrCode = XRErrCode.ErrorNone
                        End If
                    End If

                End If

            End If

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
        Public Property Filename As String
            Set(value As String)
                _Filename = Trim(value)
            End Set
            Get
                Return _Filename
            End Get
        End Property
        Public Property ID As String
            Set(value As String)
                _ID = Trim(value)
            End Set
            Get
                Return _ID
            End Get
        End Property
        Public Property Description As String
            Set(value As String)
                _Description = Trim(value)
            End Set
            Get
                Return _Description
            End Get
        End Property
        Public Property ExternalURL As String
            Set(value As String)
                _ExternalURL = Trim(value)
            End Set
            Get
                Return _ExternalURL
            End Get
        End Property

        ''' <summary>
        ''' MimeCode and File are read-only for callers; ValidateData fills them from the extension
        ''' map and the path.
        ''' </summary>
        Public Property MimeCode As String
            Friend Set(value As String)
                _MimeCode = value
            End Set
            Get
                Return _MimeCode
            End Get
        End Property

        Public Property File As String
            Friend Set(value As String)
                _file = value
            End Set
            Get
                Return _file
            End Get
        End Property
        ''' <summary>
        ''' Holds the Base64 text produced by ValidateData, visible only inside the assembly.
        ''' </summary>
        Friend Property BinaryData As String
            Set(value As String)
                _binaryData = value
            End Set
            Get
                Return _binaryData
            End Get
        End Property

        Friend Property Extension As String
            Set(value As String)
                _Extension = value
            End Set
            Get
                Return _Extension
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Payment terms as read or built by the assembly. Only DiscountBaseAmount has a public setter;
    ''' the other values are set internally.
    ''' </summary>
    Public Class PaymentTerm

        Private _Description As String = ""       'Beschreibung
        ''' <summary>
        ''' Kept as String, with no date parsing or format check in this class.
        ''' </summary>
        Private _PaymentDate As String = ""
        Private _DiscountDays As Int32 = 0        'Anzahl Tage bei Zahlung
        Private _DiscountPercentage As Double = 0    'Prozentsatz des Abzugs
        Private _DiscountAmount As Double = 0    'Diskontbetrag
        Private _DiscountBaseAmount As Double = 0     'Basisbetrag (optional)

        Public Property Description As String
            Friend Set(value As String)
                _Description = value
            End Set
            Get
                Return _Description
            End Get
        End Property

        Public Property PaymentDate As String
            Friend Set(value As String)
                _PaymentDate = value
            End Set
            Get
                Return _PaymentDate
            End Get
        End Property

        Public Property DiscountDays As Int32
            Friend Set(value As Int32)
                _DiscountDays = value
            End Set
            Get
                Return _DiscountDays
            End Get
        End Property

        Public Property DiscountPercentage As Double
            Friend Set(value As Double)
                _DiscountPercentage = value
            End Set
            Get
                Return _DiscountPercentage
            End Get
        End Property

        Public Property DiscountAmount As Double
            Friend Set(value As Double)
                _DiscountAmount = value
            End Set
            Get
                Return _DiscountAmount
            End Get
        End Property

        Public Property DiscountBaseAmount As Double
            Set(value As Double)
                _DiscountBaseAmount = value
            End Set
            Get
                Return _DiscountBaseAmount
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Wraps one CPDF object that every method here reuses. The constructor sets the license key
    ''' before any other call on that object.
    ''' </summary>
    Friend Class CConvToPDFA

        Dim m_PDF As New CPDF

        Sub New()
            'Initialization - must be first
            Dim sLic As String = "YOUR-DYNAPDF-LICENSE-KEY" 'Hier den Lizenzcode eingeben
            m_PDF.SetLicenseKey(sLic)
        End Sub

        ''' <summary>
        ''' Hands out the held CPDF object with its license key already set.
        ''' </summary>
        Public Function GetPDFInstance() As CPDF
            GetPDFInstance = m_PDF
        End Function

        ''' <summary>
        ''' Returns True only when the input is a PDF/A-3 that names an embedded document which
        ''' exists and has content. When OutFile is non-empty, that content is also written to
        ''' OutFile, replacing any existing file. Open failures and exceptions, including write
        ''' errors, give False.
        ''' </summary>
        Public Function HaveEInvoice(ByVal InFileName As String,
                                     ByVal OutFile As String,
                                     Optional ByVal Password As String = Nothing) As Boolean

            Dim bRet As Boolean = False
            Dim tVersionInfoEx As New TPDFVersionInfo

            Try
                ' An empty password is turned into Nothing, so the file is opened as having no
                ' password.
                If Not IsNothing(Password) AndAlso Len(Password) = 0 Then Password = Nothing

                m_PDF.CreateNewPDF(Nothing)

                m_PDF.SetImportFlags(CType(&H208000, TImportFlags))

                m_PDF.SetImportFlags2(TImportFlags2.if2UseProxy)

                ' A negative result means the file could not be opened; Exit Try skips to FreePDF
                ' and returns False.
                If m_PDF.OpenImportFile(InFileName, TPwdType.ptOpen, Password) < 0 Then Exit Try

                m_PDF.ImportCatalogObjects()

                ' Both conditions are required: PDF/A version 3, and a name for the embedded
                ' invoice document (FXDocName).
                If m_PDF.GetPDFVersionEx(tVersionInfoEx) AndAlso _
tVersionInfoEx.PDFAVersion = 3 And tVersionInfoEx.FXDocName <> Nothing Then

                    Dim idx As Integer
                    Dim fsp As New TPDFFileSpec

                    idx = m_PDF.FindEmbeddedFile(tVersionInfoEx.FXDocName)

                    If idx >= 0 Then
                        ' The result is True only if the embedded file was read and its buffer is
                        ' non-empty.
                        bRet = m_PDF.GetEmbeddedFile(idx, fsp, True) And fsp.Buffer.Length > 0
                        If fsp.Buffer.Length > 0 AndAlso Len(OutFile) > 0 Then
                            File.WriteAllBytes(OutFile, fsp.Buffer)
                        End If
                    End If

                End If

            Catch ex As Exception
                bRet = False
            End Try

            ' Placed after the Try block, so the document is freed on success, on an open failure
            ' and after an exception alike.
            m_PDF.FreePDF()

            Return bRet

        End Function

        ''' <summary>
        ''' Callback passed to CheckConformance for fonts that cannot be found: the font is replaced
        ''' with Arial, and styles lighter than weight 500 are turned into regular first.
        ''' </summary>
        Public Function FontNotFoundProc(ByVal Data As IntPtr, _
                                             ByVal PDFFont As IntPtr, _
                                             ByVal FontName As IntPtr, _
                                             ByVal Style As TFStyle, _
                                             ByVal StdFontIndex As Integer, _
                                             ByVal IsSymbolFont As Integer) As Integer

            If m_PDF.WeightFromStyle(Style) < 500 Then
                'Add regular style
                Style = Style And CType(15, TFStyle)
                Style = Style Or TFStyle.fsRegular
            End If

            ' The result of ReplaceFont is passed straight back to the library as the callback
            ' result.
            FontNotFoundProc = m_PDF.ReplaceFont(PDFFont, "Arial", Style, True)

        End Function

        ''' <summary>
        ''' Builds a PDF/A file from InFile: imports it into a new document, attaches the Invoice
        ''' file, associates it with the catalog, runs the conformance conversion for Type, and
        ''' writes OutFile. Returns False if the input cannot be opened, no document remains after
        ''' conversion, or the output file cannot be opened; otherwise it returns the result of
        ''' CloseFile.
        ''' </summary>
        Public Function ConvertFile(ByVal Type As TConformanceType, _
                                   ByVal InFile As String, _
                                   ByVal Invoice As String, _
                                   ByVal OutFile As String, _
                                   ByVal sAuthor As String) As Boolean

            ' Starts from the default PDF/A-3 checks, then adds image checking and repair of
            ' damaged images.
            Dim lChkOpt As Int32 = TCheckOptions.coDefault_PDFA_3

            m_PDF.CreateNewPDF(Nothing)

            'No Producer for PDF/A
            m_PDF.SetDocInfo(TDocumentInfo.diProducer, Nothing)

            m_PDF.SetDocInfo(TDocumentInfo.diAuthor, sAuthor)

            lChkOpt = lChkOpt Or TCheckOptions.coCheckImages Or TCheckOptions.coRepairDamagedImages

            m_PDF.SetImportFlags(CType(&H9FFFFFFE, TImportFlags))

            m_PDF.SetImportFlags2(TImportFlags2.if2UseProxy)

            ' On an open failure the new document is freed before returning, so the shared CPDF is
            ' not left holding it.
            If m_PDF.OpenImportFile(InFile, TPwdType.ptOpen, Nothing) < 0 Then m_PDF.FreePDF() : Return False

            m_PDF.ImportPDFFile(1, 1, 1)
            ' The import file is closed before attaching, so the attachment goes into the new
            ' document.
            m_PDF.CloseImportFile()

            ' Invoice is a path to the file being embedded; the description is the same fixed text
            ' for every call.
            Dim idAttach As Integer = m_PDF.AttachFile(Invoice, _
                                                      "EN 16931 compliant invoice", _
                                                      False)

            ' The relationship depends on Type: ctFacturX_XRechnung uses arSource, and every other
            ' conformance type uses arAlternative.
            If Type <> TConformanceType.ctFacturX_XRechnung Then
                m_PDF.AssociateEmbFile(TAFDestObject.adCatalog, _
                                        -1, _
                                        TAFRelationship.arAlternative, idAttach)
            Else
                'ZUGFeRD
                m_PDF.AssociateEmbFile(TAFDestObject.adCatalog, -1, TAFRelationship.arSource, idAttach)
            End If

            ' The return value of CheckConformance is not used; the HaveOpenDoc test below decides
            ' whether anything is written.
            m_PDF.CheckConformance(Type, _
                                   lChkOpt, _
                                   IntPtr.Zero, _
                                   AddressOf FontNotFoundProc, _
                                   Nothing)

            If m_PDF.HaveOpenDoc() Then

                ' CloseFile writes the document to the output file opened here, and its result
                ' becomes the result of the method.
                If Not m_PDF.OpenOutputFile(OutFile) Then m_PDF.FreePDF() : Return False

                Return m_PDF.CloseFile()

            Else

                ' Reached when no document is open after the conformance run.
                Return False

            End If

        End Function

    End Class


End Class
