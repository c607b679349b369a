' Provides the shared helpers that the XRechnung partial class uses to report errors and to build
' XML and HTML text. The per-instance fields hold output options and invoice settings, and
' _CompressXml switches AddXml, AddSpace and AddCrLf between compact single-line output and
' indented output with line breaks. GetErrorText turns the error code held in _ErrCode into a
' German message. htmlCrLf, AddHtml and htmlText turn plain text into HTML fragments. The
' constructors pass license setup to DoInit, and CheckXmlDemo searches a written XML file for
' fixed marker texts.
Imports System.Text

Partial Public Class XRechnung

#Region "  I n t e r n   -   D e f i n i t i o n e n   "

  ' I n t e r n   -   D e f i n i t i o n e n 
  Private _MaxAttachSize As Integer = 2048      ' max. Attachment size = 2 MB

  ''' <summary>
  ''' Last error code; it starts at ErrorNone and is the only input GetErrorText reads.
  ''' </summary>
  Private _ErrCode As XRErrCode = XRErrCode.ErrorNone
  Private _ErrText As String = ""
  ''' <summary>
  ''' Read by AddCrLf and AddSpace on every call. With the default True, generated elements carry no
  ''' indentation and no line breaks.
  ''' </summary>
  Private _CompressXml As Boolean = True        ' False=Generierte XML-Datei ist formatiert (CrLf)
  ''' <summary>
  ''' Default tax scheme identifier. Any other value must be set before output is built.
  ''' </summary>
  Private _TaxScheme As String = "VAT"          ' BT-6 Steuerschema
  Private _VATRule As String = ""               ' Umsatzsteuerregelung
  Private _PaidAmount As Double = 0             ' Vorauszahlung
  Private _InvTotalAmount As Double = 0         ' Endbetrag
  Private _PosDecimals As Integer = 2           ' Dezimalstellen Mengen Rechnungsposition (1 oder 2)
  Private _ReasonTaxCategoryE As String = ""    ' Grund bei Steuerkategorie E
  ''' <summary>
  ''' Output schema selector; new instances start with UBL.
  ''' </summary>
  Private _XmlFormat As XRXmlFormat = XRXmlFormat.UBL  ' xml Format (UBL oder CII)
  Private _TempPath As String = ""

  ' Rechnungsstruktur



#End Region

  ''' <summary>
  ''' Runs DoInit only while the shared bInit flag is False. After any instance in the process has
  ''' initialised, parameterless construction keeps the existing license state and does not show the
  ''' notice again.
  ''' </summary>
  Public Sub New()
    If Not bInit Then
      DoInit("")
    End If
  End Sub

  ''' <summary>
  ''' Always runs DoInit, so every keyed construction re-evaluates the shared license flags and can
  ''' show the trial notice again.
  ''' </summary>
  Public Sub New(Key As String)
    DoInit(Key)
  End Sub

  ''' <summary>
  ''' Reads the file as text and returns True if it contains a fixed generator comment, or if it
  ''' contains both of two fixed placeholder texts. If the text read is empty, nothing is searched
  ''' and the result is False.
  ''' </summary>
  Private Function CheckXmlDemo(sXmlFile As String) As Boolean
    Dim sXml As String
    Dim bDemo As Boolean = False
    sXml = modBasic.ReadFileA(sXmlFile)
    If modBasic.Len(sXml) > 0 Then
      If modBasic.FindString(sXml, "<!--XRechnung created by renvefenXRechnung powered by Max Mustermann, Software-Entwicklung -->", 1, True) > 0 Then
        bDemo = True
      ElseIf modBasic.FindString(sXml, "Max Mustermann") > 0 And modBasic.FindString(sXml, "Musterstadt") > 0 Then
        bDemo = True
      End If
    End If
    Return bDemo
  End Function

  ''' <summary>
  ''' Maps _ErrCode to a fixed German message for display. Any code without its own Case falls
  ''' through to Case Else and returns the enum member name. For example, ErrorNone yields
  ''' "ErrorNone" rather than an empty string.
  ''' </summary>
  Private Function GetErrorText() As String
    Dim sText As String = ""
    Select Case _ErrCode
      Case XRErrCode.ErrorLicense
        sText = "DLL wurde noch nicht initialisiert oder ein falscher LizenzKey übergeben."
      Case XRErrCode.ErrorLicenseVersion
        sText = "Funktion steht nur in der Pro-Version zur Verfügung."
      Case XRErrCode.ErrorXRCreateInvData
        sText = "Keine/unvollständige Rechnungsdaten."
      Case XRErrCode.ErrorXRCreateSellerData
        sText = "Kein/unvollständiger Rechnungsersteller (Verkäufer-Stammdaten)."
      Case XRErrCode.ErrorXRCreateCustomerData
        sText = "Kein/unvollständiger Rechnungsempfänger."
      Case XRErrCode.ErrorXRCreatePaymentData
        sText = "Keine/unvollständige Zahlungsdetails."
      Case XRErrCode.ErrorXRCreatePositionData
        sText = "Keine/unvollständige Rechnungspositionen."
      Case XRErrCode.ErrorXRCreateError
        sText = "Fehler I/O beim Erstellen der xml-Datei."
      Case XRErrCode.ErrorXRCreateTotalAmount
        sText = "Der Rechnungsbetrag überschreitet den zulässigen max. Betrag in der Testversion."
      Case XRErrCode.ErrorXRReadError
        sText = "Xml-Datei konnte nicht eingelesen werden."
      Case XRErrCode.ErrorXRReadWrongFormat
        sText = "Xml-Datei hat nicht das erwartete XRechnung-Format."
      Case XRErrCode.ErrorXRReadIOError
        sText = "HTML-Datei für die Ansicht der XRechnung konnte nicht erstellt werden."
      Case XRErrCode.ErrorXRRechDataRechDat
        sText = "Fehlendes/Ungültiges Rechnunsgdatum (Rechnungsdaten)"
      Case XRErrCode.ErrorXRRechDataLieferDat
        sText = "Ungültiges Lieferdatum (Rechnungsdaten)"
      Case XRErrCode.ErrorXRRechDataFaelligkeit
        sText = "Ungültiges Fälligkeitsdatum (Rechnungsdaten)"
      Case XRErrCode.ErrorXRRechDataZeitraumVon
        sText = "Ungültiger Rechnunsgzeitraum (Von) (Rechnungsdaten)"
      Case XRErrCode.ErrorXRRechDataZeitraumBis
        sText = "Ungültiger Rechnunsgzeitraum (Bis) (Rechnungsdaten)"
      Case XRErrCode.ErrorXRRechDataRechNr
        sText = "Fehlende Rechnungsnummer (Rechnungsdaten)"
      Case XRErrCode.ErrorXRRechDataRechTyp
        sText = "Fehlender/Ungütliger Rechnungstyp (Rechnungsdaten)"
      Case XRErrCode.ErrorXRRechDataWaehrung
        sText = "Fehlende Rechnungswährung (Rechnungsdaten)"
      Case XRErrCode.ErrorXRRechDataReferenzNr
        sText = "Fehlende Käuferreferenz (Rechnungsdaten)"
      Case XRErrCode.ErrorXRRechDataVorRechNr
        sText = "Fehlende Vorgänger Rechnungsnummer (Rechnungsdaten)"
      Case XRErrCode.ErrorXRSellerName
        sText = "Fehlender Name/Firma (Verkäufer)"
      Case XRErrCode.ErrorXRSellerEMail
        sText = "Fehlende/Ungültige E-Mail Adresse (Verkäufer)"
      Case XRErrCode.ErrorXRSellerVATTaxRegistration
        sText = "Fehlende USt.Id.Nr / Steuernummer (Verkäufer)"
      Case XRErrCode.ErrorXRSellerPostalLine1
        sText = "Fehlende Straßenangabe (Verkäufer Postanschrift)"
      Case XRErrCode.ErrorXRSellerPostalCity
        sText = "Fehlende Plz/Ortsangabe (Verkäufer Postanschrift)"
      Case XRErrCode.ErrorXRSellerPostalCountry
        sText = "Fehlende/ungültige Länderangabe (Verkäufer Postanschrift)"
      Case XRErrCode.ErrorXRSellerKontakt
        sText = "Fehlende/Unvollständige Kontaktangaben (Name/Telefon/E-Mail) (Verkäufer)"
      Case XRErrCode.ErrorXRCustomerName
        sText = "Fehlender Name/Firma (Käufer)"
      Case XRErrCode.ErrorXRCustomerEMail
        sText = "Fehlende/Ungültige E-Mail Adresse (Käufer)"
      Case XRErrCode.ErrorXRCustomerPostalLine1
        sText = "Fehlende Straßenangabe (Käufer Postanschrift)"
      Case XRErrCode.ErrorXRCustomerPostalCity
        sText = "Fehlende Plz/Ortsangabe (Käufer Postanschrift)"
      Case XRErrCode.ErrorXRCustomerPostalCountry
        sText = "Fehlende/ungültige Länderangabe (Käufer Postanschrift)"
      Case XRErrCode.ErrorXRCustomerVATTaxRegistration
        sText = "Fehlende USt.-Ident-Nr. (Käufer)"
      Case XRErrCode.ErrorXRPaymentCode
        sText = "Fehlende/ungültige Zahlungsart (Zahlungsdetails)"
      Case XRErrCode.ErrorXRPaymentIBAN
        sText = "Fehlende/ungültige IBAN-Kontonummer (Zahlungsdetails)"
      Case XRErrCode.ErrorXRPaymentMandat
        sText = "Fehlende Mandatsreferenz (Zahlungsdetails)"
      Case XRErrCode.ErrorXRPaymentCdtrID
        sText = "Fehlende Gläubiger-ID (Zahlungsdetails)"
      Case XRErrCode.ErrorXRPaymentKartenNr
        sText = "Fehlende Karten-Nr. (Zahlungsdetails)"
      Case XRErrCode.ErrorXRPaymentKartenInh
        sText = "Fehlender Karten-Inhaber (Zahlungsdetails)"
      Case XRErrCode.ErrorXRPositionName
        sText = "Fehlende Artikelbezeichnung (Rechnungsposition)"
      Case XRErrCode.ErrorXRPositionTaxPercent
        sText = "Ungültiger Steuersatz (Rechnungsposition)"
      Case XRErrCode.ErrorXRPositionTaxCategory
        sText = "Fehlende/ungültige Steuerkategorie (Rechnungsposition)"
      Case XRErrCode.ErrorXRPositionDateFrom
        sText = "Ungültiges Startdatum (Rechnungsposition)"
      Case XRErrCode.ErrorXRPositionDateTo
        sText = "Ungültiges Enddatum (Rechnungsposition)"
      Case XRErrCode.ErrorXRPositionLimitExceeded
        sText = "Es können keine weiteren Positionen in der Testversion übergeben werden (Rechnungsposition)"
      Case XRErrCode.ErrorXRPositionPrice
        sText = "Ungültiger Einzelpreis (negativ) (Rechnungsposition)"
      Case XRErrCode.ErrorXRDeliveryName
        sText = "Fehlender Name/Firma (Lieferanschrift)"
      Case XRErrCode.ErrorXRDeliveryPostalLine1
        sText = "Fehlende Straßenangabe (Lieferanschrift)"
      Case XRErrCode.ErrorXRDeliveryPostalCity
        sText = "Fehlende Plz/Ortsangabe (Lieferanschrift)"
      Case XRErrCode.ErrorXRDeliveryPostalCountry
        sText = "Fehlender Länderangabe (Lieferanschrift)"
      Case XRErrCode.ErrorXRChargePercentage
        sText = "Ungütliger Prozentwert (Nachlass/Aufschlag)"
      Case XRErrCode.ErrorXRChargeBaseAmount
        sText = "Fehlender Basis-Betrag (Nachlass/Aufschlag)"
      Case XRErrCode.ErrorXRChargeTaxPercent
        sText = "Ungültiger Steuersatz (Nachlass/Aufschlag)"
      Case XRErrCode.ErrorXRChargeTaxCategory
        sText = "Fehlende/ungültige Steuerkategorie (Nachlass/Aufschlag)"
      Case XRErrCode.ErrorXRChargeAmount
        sText = "Fehlender/Ungültiger Betrag (Nachlass/Aufschlag)"
      Case XRErrCode.ErrorXRAttachmentFileFormat
        sText = "Unzulässiges Dateiformat (Anlagen)"
      Case XRErrCode.ErrorXRAttachmentFileNotFound
        sText = "Datei existiert nicht (Anlagen)"
      Case XRErrCode.ErrorXRAttachmentDuplicateFilename
        sText = "Doppelter Dateiname (Anlagen)"
      Case XRErrCode.ErrorXRAttachmentError
        sText = "Fehler beim Einlesen/Codieren der Datei (Anlagen)"
      Case XRErrCode.ErrorXRAttachmentNoID
        sText = "Fehlende Anlagen-Kennung (Anlagen)"
      Case XRErrCode.ErrorXRAttachmentMaxSize
        ' The size quoted here is literal text and does not change if _MaxAttachSize is changed.
        sText = "Datei überschreitet max. Dateigröße (2 MB)"
      Case XRErrCode.ErrorXRZUGFeRDBadFilePDF
        sText = "Ungültige PDF-Datei (Quelle)"
      Case XRErrCode.ErrorXRZUGFeRDBadFileXML
        sText = "Ungütlige XRechnung XML-Datei (nicht vorhanden, oder kein CII Schema)"
      Case XRErrCode.ErrorXRZUGFeRDConvert
        sText = "Fehler beim Einbetten der XRechnung in die PDF-Quelldatei (ggf. ist die Original PDF-Datei verschlüsselt)"
      Case XRErrCode.ErrorXRZUGFeRDCreateOutputFile
        sText = "Zieldatei (ZUGFeRD PDF) konnte nicht erstellt werden (I/O Fehler)"
      Case XRErrCode.ErrorXRZUGFeRDExtract
        sText = "XRechnung (XML-Datei) konnte nicht aus der PDF extrahiert werden"
      Case XRErrCode.ErrorXRZUGFeRDCreateXmlFile
        sText = "XRechnung (XML-Datei) konnte nicht erstellt werden (I/O Fehler)"
      Case XRErrCode.ErrorXRZUGFeRDWarningXmlFormat
        sText = "Die XRechnung besitzt nicht das geforderte CII Schema"
      Case Else
        sText = _ErrCode.ToString
    End Select
    Return sText
  End Function

  ''' <summary>
  ''' Line break used after generated elements. It is an empty string while _CompressXml is True, so
  ''' the XML then forms one continuous line.
  ''' </summary>
  Private Function AddCrLf() As String
    Dim sRet As String = ""
    If Not _CompressXml Then
      sRet = vbCrLf
    End If
    Return sRet
  End Function

  ''' <summary>
  ''' Indentation for formatted output. A Count of zero or less, or compressed mode, gives an empty
  ''' string.
  ''' </summary>
  Private Function AddSpace(Count As Integer) As String
    Dim sRet As String = ""
    If Not _CompressXml AndAlso Count > 0 Then
      sRet = modBasic.Space(Count)
    End If
    Return sRet
  End Function

  ''' <summary>
  ''' Builds one complete element as a string. When xmlSetValue is empty the whole element is
  ''' omitted and "" is returned, so callers can pass optional fields without checking them first.
  ''' For example, AddXml("cbc:ID", "42", 4) gives "    &lt;cbc:ID&gt;42&lt;/cbc:ID&gt;" plus CrLf
  ''' in formatted mode, and "&lt;cbc:ID&gt;42&lt;/cbc:ID&gt;" in compressed mode.
  ''' </summary>
  Private Function AddXml(xmlTag As String, xmlSetValue As String, Optional SpaceCount As Integer = 0, Optional AddLineFeed As Boolean = True, Optional xmlAttr As String = "") As String
    Dim sRet As String = ""
    If modBasic.Len(xmlSetValue) > 0 Then
      If modBasic.Len(xmlAttr) > 0 Then
        ' Tabs become spaces. The value must already be escaped (modBasic.xmlSetValue), and
        ' xmlAttr is inserted as given and must already be valid attribute markup.
        sRet = AddSpace(SpaceCount) & "<" & xmlTag & " " & Trim(xmlAttr) & ">" & Replace(xmlSetValue, modBasic.Chr(9), " ") & "</" & xmlTag & ">"
      Else
        sRet = AddSpace(SpaceCount) & "<" & xmlTag & ">" & Replace(xmlSetValue, modBasic.Chr(9), " ") & "</" & xmlTag & ">"
      End If
      ' Set AddLineFeed False when more markup must follow on the same line, for example when
      ' elements are nested inline.
      If AddLineFeed Then
        sRet &= AddCrLf()
      End If
    End If
    Return sRet
  End Function

  ''' <summary>
  ''' Turns every line-break form into &lt;br&gt; and removes trailing breaks. CRLF is first folded
  ''' to CR so that it yields one &lt;br&gt; instead of two. For example, "A" CR LF "B" LF CR LF
  ''' becomes "A" CR "B" LF CR, then "A&lt;br&gt;B&lt;br&gt;&lt;br&gt;", and finally "A&lt;br&gt;B".
  ''' </summary>
  Private Function htmlCrLf(sText As String) As String
    sText = Replace(sText, modBasic.Chr(13) & modBasic.Chr(10), modBasic.Chr(13))
    sText = Replace(sText, modBasic.Chr(13), "<br>")
    sText = Replace(sText, modBasic.Chr(10), "<br>")
    ' The loop strips any number of trailing <br> tags, not just one, so text ending in blank
    ' lines leaves no empty space at the end.
    Do While modBasic.Right(sText, 4) = "<br>"
      sText = modBasic.Left(sText, modBasic.Len(sText) - 4)
    Loop
    Return sText
  End Function

  ''' <summary>
  ''' Line breaks inside the text become &lt;br&gt;, and a real CrLf is appended so that each
  ''' fragment starts a new line in the HTML source.
  ''' </summary>
  Private Function AddHtml(sHtml As String) As String
    Return htmlCrLf(sHtml) & vbCrLf
  End Function

  ''' <summary>
  ''' Prefixes non-empty text with the separator and then the prefix. Empty text is returned
  ''' unchanged, so absent values add no stray separators. For example, htmlText("Text",
  ''' "&lt;br&gt;", "Tel: ") gives "&lt;br&gt;Tel: Text".
  ''' </summary>
  Private Function htmlText(sText As String, sSeperator As String, Optional sPraefix As String = "") As String
    If modBasic.Len(sText) > 0 Then
      sText = sSeperator & sPraefix & sText
    End If
    Return sText
  End Function

End Class
