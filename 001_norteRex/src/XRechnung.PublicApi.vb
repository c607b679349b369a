' Builds and reads XRechnung e-invoices through one partial class that shares error state,
' settings and invoice data across its members. Every public operation first resets _ErrCode and
' _ErrText, then stores a status code that ErrCode and ErrText report afterwards. Settings arrive
' as named strings or typed values through the SetProperty overloads, which route to write-only
' properties; the amount setters recompute monetary totals at once. CreateZUGFeRD embeds a CII XML
' file into a PDF, and ExtractXRechnung pulls one back out; both work on temporary files under
' TempPath.
Imports norteRex.DynaPDF
Imports System.IO
Imports System.Xml

Partial Public Class XRechnung
  Implements IDisposable

  ''' <summary>
  ''' Holds the generated XML as text; XMLDoc parses it on demand and returns Nothing while it is
  ''' unset.
  ''' </summary>
  Private _XMLData As Text.StringBuilder

  ''' <summary>
  ''' Error code of library functions
  ''' </summary>
  Public ReadOnly Property ErrCode As XRErrCode
    Get
      Return _ErrCode
    End Get
  End Property

  ''' <summary>
  ''' Error description of library functions.
  ''' </summary>
  Public ReadOnly Property ErrText As String
    Get
      ' A stored message, such as an exception text, takes priority; otherwise a non-negative code
      ' is turned into text by GetErrorText.
      If Len(_ErrText) = 0 And _ErrCode >= 0 Then
        Return GetErrorText()
      End If
      Return _ErrText
    End Get
  End Property

  ''' <summary>
  ''' Temporary path.
  ''' </summary>
  Public Property TempPath() As String
    Get
      ' Path.GetTempPath already ends with a separator, and callers append file names directly,
      ' such as TempPath & "factur-x.xml".
      If Len(_TempPath) = 0 Then
        _TempPath = Path.GetTempPath
      End If
      Return _TempPath
    End Get
    Set(value As String)
      _TempPath = value
      _TempPath = AppendSlash(_TempPath)
    End Set
  End Property

  ''' <summary>
  ''' Each call parses the buffer into a new XmlDocument, so edits to the result never reach
  ''' _XMLData, and malformed text makes LoadXml throw.
  ''' </summary>
  Public ReadOnly Property XMLDoc() As XmlDocument
    Get
      If Not IsNothing(_XMLData) Then
        Dim x As New XmlDocument()
        x.LoadXml(_XMLData.ToString())
        Return x
      End If
      Return Nothing
    End Get
  End Property

  Friend WriteOnly Property CompressXml() As Boolean
    Set(value As Boolean)
      _CompressXml = value
    End Set
  End Property

  Friend WriteOnly Property TaxScheme() As String
    Set(value As String)
      ' An empty value falls back to "VAT" rather than leaving the scheme blank.
      If Len(value) = 0 Then value = "VAT"
      _TaxScheme = value
    End Set
  End Property

  Friend WriteOnly Property VATRule() As Integer
    Set(value As Integer)
      ' 1=Kleinunternehmer nach § 19 UstG, 2=Innergemeinschaftlich, 3=Export, 4=Differenzbesteuerung
      Select Case value
        Case 1
          _VATRule = "E"
          _ReasonTaxCategoryE = "Kein Ausweis von Umsatzsteuer, da Kleinunternehmer gemäß §19 UStG"
        Case 2
          _VATRule = "K"
          _ReasonTaxCategoryE = ""
        Case 3
          _VATRule = "G"
          _ReasonTaxCategoryE = ""
        Case 4
          _VATRule = "E"
          _ReasonTaxCategoryE = "Differenzbesteuerung nach § 25a UstG"
        Case Else
          _VATRule = ""
      End Select
    End Set
  End Property

  Friend WriteOnly Property PrepaidAmount() As Double
    Set(value As Double)
      _PaidAmount = value
      ' Totals are rebuilt on every assignment, so setting both amounts runs the calculation
      ' twice.
      CreateMonetaryTotal()
    End Set
  End Property

  Friend WriteOnly Property InvTotalAmount() As Double
    Set(value As Double)
      _InvTotalAmount = value
      CreateMonetaryTotal()
    End Set
  End Property

  Friend WriteOnly Property XmlFormat() As XRXmlFormat
    Set(value As XRXmlFormat)
      _XmlFormat = value
    End Set
  End Property

  Friend WriteOnly Property InvPosDecimals() As Integer
    Set(value As Integer)
      _PosDecimals = value
      ' Clamped to 2..7, so 0 becomes 2 and 9 becomes 7.
      If _PosDecimals < 2 Then _PosDecimals = 2
      If _PosDecimals > 7 Then _PosDecimals = 7
    End Set
  End Property

  Friend WriteOnly Property ReasonTaxCategoryE() As String
    Set(value As String)
      _ReasonTaxCategoryE = Trim(value)
    End Set
  End Property

  Public ReadOnly Property GetInvoiceData() As InvoiceData
    Get
      Return xRechData
    End Get
  End Property

  Public ReadOnly Property GetSellerData() As SellerData
    Get
      Return xRechOwner
    End Get
  End Property

  Public ReadOnly Property GetCustomerData() As CustomerData
    Get
      Return xRechCustomer
    End Get
  End Property

  Public ReadOnly Property GetDeliveryData() As DeliveryData
    Get
      Return xRechDelivery
    End Get
  End Property

  Public ReadOnly Property GetPaymentData() As PaymentData
    Get
      Return xRechZahlung
    End Get
  End Property

  Public ReadOnly Property GetInvoiceSum() As InvoiceSum
    Get
      Return xRechSumme
    End Get
  End Property

  ''' <summary>
  ''' Lists are returned by reference, so callers adding or removing entries change this instance's
  ''' data directly.
  ''' </summary>
  Public ReadOnly Property GetTaxPos() As List(Of TaxPos)
    Get
      Return xSteuerPos
    End Get
  End Property

  Public ReadOnly Property GetChargeAllowance() As List(Of ChargeAllowance)
    Get
      Return xNachlassPos
    End Get
  End Property

  Public ReadOnly Property GetInvoicePos() As List(Of InvoicePos)
    Get
      Return xRechPos
    End Get
  End Property

  Public ReadOnly Property GetAttachment() As List(Of Attachment)
    Get
      Return xAnlagen
    End Get
  End Property

  Public ReadOnly Property GetPaymentTerm() As List(Of PaymentTerm)
    Get
      Return xZahlung
    End Get
  End Property

  Public Function CreateZUGFeRD(sInFile As String, sXmlFile As String, Optional sOutFile As String = "") As Boolean

    Dim bRes As Boolean

    _ErrCode = XRErrCode.ErrorNone
    _ErrText = ""

    If NoLicense Then
      _ErrCode = XRErrCode.ErrorLicense
      Return False
    End If

    ' In the demo edition only XML files that pass CheckXmlDemo are accepted, and the user gets a
    ' message box before the method fails.
    If IsDemoVersion AndAlso Not CheckXmlDemo(sXmlFile) Then
      MsgBox("In der Testversion ist die ZUGFeRD-Funktion nur in Verbindung mit XRechnungen möglich, die auch mit der Testversion erstellt wurden!", MsgBoxStyle.Exclamation, "renvefen.XRechnung Testversion")
      _ErrCode = XRErrCode.ErrorLicense
      Return False
    End If

    Try

      ' Check license
      If Not IsProVersion Then
        _ErrCode = XRErrCode.ErrorLicenseVersion
      ElseIf Not FileExists(sInFile) Then
        _ErrCode = XRErrCode.ErrorXRZUGFeRDBadFilePDF
      End If

      If _ErrCode = XRErrCode.ErrorNone Then
        ' Check XML file
        _ErrCode = XRErrCode.ErrorXRZUGFeRDBadFileXML
        ' CR and LF are removed before searching; a FindString result above zero counts as a
        ' match.
        Dim sXML As String = Replace(Replace(ReadFileA(sXmlFile), Chr(13), ""), Chr(10), "")
        If (FindString(sXML, "<rsm:CrossIndustryInvoice ", 1, True) > 0) AndAlso
           (FindString(sXML, "ram:GuidelineSpecifiedDocumentContextParameter", 1, True) > 0) AndAlso
           ((FindString(sXML, "<ram:ID>urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0</ram:ID>", 1, True) > 0) Or
           (FindString(sXML, "<ram:ID>urn:cen.eu:en16931:2017#compliant#urn:factur-x.eu:1p0:basic</ram:ID>", 1, True) > 0)) Then
          _ErrCode = XRErrCode.ErrorNone
        End If
      End If

      If _ErrCode = XRErrCode.ErrorNone Then

        Dim Conv As New CConvToPDFA()
        ' The XML is copied under the fixed name factur-x.xml before conversion, while the output
        ' gets a unique name from the current UTC file time.
        Dim sfName = TempPath & "factur-x.xml"
        FileCopy(sXmlFile, sfName)
        Dim sOutfile2 = TempPath & "zugferd-" & DateTime.UtcNow.ToFileTimeUtc() & ".pdf"

        ' Stays a conversion error unless ConvertFile succeeds with the Factur-X Comfort
        ' conformance type and the copy to the target works.
        _ErrCode = XRErrCode.ErrorXRZUGFeRDConvert
        If Conv.ConvertFile(DynaPDF.TConformanceType.ctFacturX_Comfort, sInFile, sfName, sOutfile2, "renvefenXRechnung - ZUGFeRD") Then
          ' export sOutfile2 -> sOutfile
          If Len(sOutFile) = 0 Then sOutFile = sInFile
          If CopyFile(sOutfile2, sOutFile) Then
            bRes = True
            _ErrCode = XRErrCode.ErrorNone
          Else
            _ErrCode = XRErrCode.ErrorXRZUGFeRDCreateOutputFile
          End If
        End If

        ' Both temporary files are deleted whether or not conversion succeeded, but not when an
        ' exception jumps to the Catch.
        KillFile(sfName)
        KillFile(sOutfile2)
      End If

    Catch ex As Exception

      _ErrCode = XRErrCode.ErrorUnknown
      _ErrText = ex.Message

    End Try

    Return bRes

  End Function

  Public Function ExtractXRechnung(sPDFFile As String, Optional sXmlFile As String = "", Optional sPassword As String = Nothing) As Boolean

    Dim bRes As Boolean = False
    Dim sXmlFileName, sXmlFileContent As String

    _ErrCode = XRErrCode.ErrorNone
    _ErrText = ""

    If NoLicense Then
      _ErrCode = XRErrCode.ErrorLicense
      Return False
    Else
      ' The demo edition shows a license message first but still runs the extraction.
      If IsDemoVersion Then ShowLicenseMsg()
    End If

    Try

      ' Check license
      If Not IsProVersion Then
        _ErrCode = XRErrCode.ErrorLicenseVersion
      ElseIf Not FileExists(sPDFFile) Then
        _ErrCode = XRErrCode.ErrorXRZUGFeRDBadFilePDF
      End If

      If _ErrCode = XRErrCode.ErrorNone Then

        Dim c As New CConvToPDFA()
        sXmlFileName = TempPath & "factur-" & DateTime.UtcNow.ToFileTimeUtc() & ".xml"

        ' HaveEInvoice writes the embedded XML to a timestamped temp file; if it returns False,
        ' the code stays at the extract error.
        _ErrCode = XRErrCode.ErrorXRZUGFeRDExtract
        If c.HaveEInvoice(sPDFFile, sXmlFileName, sPassword) Then

          ' A missing CII root or guideline context element only sets a warning code; the file is
          ' still copied out below, but the method then returns False.
          _ErrCode = XRErrCode.ErrorXRZUGFeRDWarningXmlFormat
          sXmlFileContent = Replace(Replace(ReadFileA(sXmlFileName), Chr(13), ""), Chr(10), "")
          If (FindString(sXmlFileContent, "<rsm:CrossIndustryInvoice ", 1, True) > 0) AndAlso
             (FindString(sXmlFileContent, "ram:GuidelineSpecifiedDocumentContextParameter", 1, True) > 0) Then
            _ErrCode = XRErrCode.ErrorNone
          End If

          ' An empty target path turns the call into a check that leaves no file behind.
          If Len(sXmlFile) > 0 Then
            If IsDemoVersion Then
              KillFile(sXmlFileName)
              MsgBox("Es handelt sich um eine ZUGFeRD PDF-Datei mit eingebetteter XRechnung." & vbCrLf & "In der Testversion wird das Extrahieren der XRechnung allerdings nicht unterstützt!",
                     MsgBoxStyle.Exclamation, "renvefen.XRechnung Testversion")
              _ErrCode = XRErrCode.ErrorLicense
              Return False
            End If
            If Not CopyFile(sXmlFileName, sXmlFile) Then
              _ErrCode = XRErrCode.ErrorXRZUGFeRDCreateOutputFile
            End If
          End If
          ' True only when both the format check and any copy left the code at ErrorNone.
          bRes = (_ErrCode = XRErrCode.ErrorNone)

        End If

        KillFile(sXmlFileName)

      End If

    Catch ex As Exception

      _ErrCode = XRErrCode.ErrorUnknown
      _ErrText = ex.Message

    End Try

    Return bRes

  End Function

  ''' <summary>
  ''' Property setzen (String)
  ''' </summary>
  ''' <param name="Prop">Property tec. Name</param>
  ''' <param name="Value">Wert (String)</param>
  Public Sub SetProperty(Prop As String, Value As String)

    Const PROP_COMPRESSXML = "COMPRESSXML",
      PROP_XMLFORMAT = "XMLFORMAT",
      PROP_TAXSCHEME = "TAXSCHEME",
      PROP_VATRULE = "VATRULE",
      PROP_PREPAIDAMOUNT = "PREPAIDAMOUNT",
      PROP_INVTOTALAMOUNT = "INVTOTALAMOUNT",
      PROP_INVPOSDECIMALS = "INVPOSDECIMALS",
      PROP_REASONTAXCATEGORYE = "REASONTAXCATEGORYE"

    ' Names are matched without regard to case and unknown names are ignored; numeric text goes
    ' through Val, so "2.6" for VATRULE becomes CInt(2.6) = 3, which gives tax category "G".
    Value = Trim(Value)
    Select Case UCase(Prop)
      Case PROP_COMPRESSXML
        If Len(Value) = 0 Then Value = "0"
        CompressXml = Val(Value) <> "0"
      Case PROP_XMLFORMAT
        If Len(Value) = 0 Then Value = "0"
        ' Only 1 selects CII; every other number, including an empty value taken as 0, selects
        ' UBL.
        If Val(Value) = 1 Then
          XmlFormat = XRXmlFormat.CII
        Else
          XmlFormat = XRXmlFormat.UBL
        End If
      Case PROP_TAXSCHEME
        TaxScheme = Value
      Case PROP_VATRULE
        If Len(Value) = 0 Then Value = "0"
        VATRule = CInt(Val(Value))
      Case PROP_PREPAIDAMOUNT
        If Len(Value) = 0 Then Value = "0"
        PrepaidAmount = Val(Value)
      Case PROP_INVTOTALAMOUNT
        If Len(Value) = 0 Then Value = "0"
        InvTotalAmount = Val(Value)
      Case PROP_INVPOSDECIMALS
        If Len(Value) = 0 Then Value = "0"
        InvPosDecimals = CInt(Val(Value))
      Case PROP_REASONTAXCATEGORYE
        ReasonTaxCategoryE = Value
    End Select

  End Sub

  ''' <summary>
  ''' Property setzen (Double)
  ''' </summary>
  ''' <param name="Prop">Property tec. Name</param>
  ''' <param name="Value">Wert (Double)</param>
  Public Sub SetProperty(Prop As String, Value As Double)

    Const PROP_PREPAIDAMOUNT = "PREPAIDAMOUNT",
        PROP_INVTOTALAMOUNT = "INVTOTALAMOUNT"

    ' Only the two amount settings accept a Double; other names are ignored.
    Select Case UCase(Prop)
      Case PROP_PREPAIDAMOUNT
        PrepaidAmount = Value
      Case PROP_INVTOTALAMOUNT
        InvTotalAmount = Value
    End Select

  End Sub

  ''' <summary>
  ''' Property setzen (Integer)
  ''' </summary>
  ''' <param name="Prop">Property tec. Name</param>
  ''' <param name="Value">Wert (Int)</param>
  Public Sub SetProperty(Prop As String, Value As Integer)

    Const PROP_COMPRESSXML = "COMPRESSXML",
        PROP_XMLFORMAT = "XMLFORMAT",
        PROP_VATRULE = "VATRULE",
        PROP_INVPOSDECIMALS = "INVPOSDECIMALS"

    Select Case UCase(Prop)
      Case PROP_COMPRESSXML
        ' Any nonzero number enables compression.
        CompressXml = (Value <> 0)
      Case PROP_XMLFORMAT
        If Value = 1 Then
          XmlFormat = XRXmlFormat.CII
        Else
          XmlFormat = XRXmlFormat.UBL
        End If
      Case PROP_VATRULE
        VATRule = Value
      Case PROP_INVPOSDECIMALS
        InvPosDecimals = Value
    End Select

  End Sub

  ''' <summary>
  ''' Property setzen (Boolean)
  ''' </summary>
  ''' <param name="Prop">Property tec. Name</param>
  ''' <param name="Value">Wert (Boolean)</param>
  Public Sub SetProperty(Prop As String, Value As Boolean)

    Const PROP_COMPRESSXML = "COMPRESSXML"

    Select Case UCase(Prop)
      Case PROP_COMPRESSXML
        CompressXml = Value
    End Select

  End Sub

  ''' <summary>
  ''' Returns the IsValidXRechnung result, where 0 means not recognised; a missing file or a read
  ''' failure also returns 0, with its own error code.
  ''' </summary>
  Public Function IsXRechnung(Filename As String) As Integer

    Dim xml As String = ""
    Dim result As Integer = 0

    _ErrCode = XRErrCode.ErrorNone
    If Not File.Exists(Filename) Then
      _ErrCode = XRErrCode.ErrorXRReadError
      Return result
    End If

    Try
      xml = File.ReadAllText(Filename)
      result = IsValidXRechnung(xml)
      If result = 0 Then _ErrCode = XRErrCode.ErrorXRReadWrongFormat
    Catch ex As Exception
      _ErrCode = XRErrCode.ErrorXRReadIOError
    End Try

    Return result

  End Function

  ''' <summary>
  ''' Run calculation
  ''' </summary>
  Public Sub DoCalc()
    ' Tax totals are rebuilt before the monetary totals.
    CreateTaxTotal()
    CreateMonetaryTotal()
  End Sub

  ''' <summary>
  ''' Reset values
  ''' </summary>
  Public Sub Reset()
    ClearData()
  End Sub

End Class
