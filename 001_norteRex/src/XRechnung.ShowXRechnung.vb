' Reads an XRechnung XML file into the class's shared invoice holders and renders them as a
' standalone German HTML page. ShowXRechnung checks the license state, resets the lookup maps and
' data through InitMap and xClearData, and detects UBL or CII. It then hands the XML to
' ReadXml_UBL or ReadXml_CII, which fill xRechData, xRechOwner, xRechCustomer, xRechPos,
' xSteuerPos and the other holders. The HTML part only reads those holders and builds the page by
' string concatenation before writing it once at the end. Invoice values go through EncodeHtml,
' while texts taken from MapRechTyp, MapEinheit and MapZahlCode are inserted as they are.
Imports System.IO
Imports System.Text
Imports System.Xml

Partial Public Class XRechnung
    Implements IDisposable


    ''' <summary>
    ''' Returns True only when the XML was read and the HTML file was written; on any False result
    ''' _ErrCode tells which stage stopped. Filename is the XRechnung source, HtmlFilename the page
    ''' to create, and AttachmentPath with ExtractAttachments is passed on to the format reader. No
    ''' HTML is written when reading fails, so an older file at HtmlFilename is left as it was in
    ''' that case.
    ''' </summary>
    Public Function ShowXRechnung(ByVal Filename As String, ByVal HtmlFilename As String, ByVal AttachmentPath As String, ByVal ExtractAttachments As Boolean) As Boolean

        ' Success first records the outcome of reading, then is reset and reused for the outcome
        ' of writing the HTML file.
        Dim Success As Boolean = False

        Dim xml As String
        ' Stays "Invoice" for CII input and for UBL input that has no CreditNote root element;
        ' only the UBL branch below can change it.
        Dim InvType As String = "Invoice"
        ' Format code from IsValidXRechnung: 0 means unrecognised, 1 selects the UBL reader and
        ' any other positive value selects the CII reader.
        Dim Rech As Integer
        Dim htmlPage As String
        Dim html As String
        ' Flag with values 0 or 1 that picks the position table layout: 0 gives seven columns, 1
        ' gives eight columns with separate gross and net prices.
        Dim SumIncluded As Integer = 0

        ' Resetting first keeps a code left by an earlier call from being reported for this one.
        _ErrCode = XRErrCode.ErrorNone

        ' Without a license nothing is read or written and the method returns at once.
        If NoLicense Then
            _ErrCode = XRErrCode.ErrorLicense
            Return False
        End If

        ' The demo notice is shown but processing continues; only the checks that follow can stop
        ' it.
        If IsDemoVersion Then
            ShowLicenseMsg()
        End If

        ' Each failing check only sets _ErrCode, so Success stays False and the method returns
        ' False at the check after this block. A missing source file is reported as a read error
        ' before any parsing starts.
        If Not IsProVersion Then
            _ErrCode = XRErrCode.ErrorLicenseVersion
        ElseIf Not File.Exists(Filename) Then
            _ErrCode = XRErrCode.ErrorXRReadError
        Else

            ' Both calls must run before a reader fills the holders; otherwise map entries or
            ' positions from an earlier invoice could end up in this page.
            InitMap()
            xClearData()

            Try
                ' Any exception thrown here, in the format check or inside the readers lands in
                ' the Catch below and is reported as ErrorXRReadIOError.
                xml = File.ReadAllText(Filename)
                Rech = IsValidXRechnung(xml)
                ' An unrecognised format sets the error here, and the branch below is skipped
                ' because Rech is not positive.
                If Rech = 0 Then _ErrCode = XRErrCode.ErrorXRReadWrongFormat

                If Rech > 0 Then

                    Select Case Rech
                        Case 1  ' ubl
                            ' A UBL credit note is detected with or without the "ubl:" prefix on
                            ' its root element. The trailing space in each search string matches
                            ' only the opening tag followed by attributes, so a closing tag alone
                            ' does not count. Because VB's Or is not short-circuiting, both
                            ' searches always run.
                            If FindString(xml, "<ubl:CreditNote ", 1, True) > 0 Or FindString(xml, "<CreditNote ", 1, True) > 0 Then
                                InvType = "CreditNote"
                            End If
                    End Select
                    ' An empty attachment path defaults to the folder of HtmlFilename, including
                    ' its trailing backslash. For example, "C:\out\inv.html" gives "C:\out\". If
                    ' HtmlFilename has no backslash, InStrRev returns 0 and the path stays empty,
                    ' so attachments go to the current folder beside the HTML file.
                    If Len(AttachmentPath) = 0 Then
                        AttachmentPath = Left(HtmlFilename, InStrRev(HtmlFilename, "\"))
                    End If
                    ' This guarantees a trailing backslash on a non-empty path, so the readers can
                    ' append a file name directly.
                    If Len(AttachmentPath) > 0 And Right(AttachmentPath, 1) <> "\" Then
                        AttachmentPath = AttachmentPath + "\"
                    End If
                    ' This repeats the earlier Select on Rech. Here each format goes to its own
                    ' reader, with InvType and the normalised AttachmentPath passed in.
                    Select Case Rech
                        Case 1  ' ubl
                            Success = ReadXml_UBL(xml, InvType, ExtractAttachments, AttachmentPath)
                        Case Else ' cii
                            Success = ReadXml_CII(xml, InvType, ExtractAttachments, AttachmentPath)
                    End Select
                End If

            Catch ex As Exception
                ' The exception is discarded; only the error code remains for the caller.
                _ErrCode = XRErrCode.ErrorXRReadIOError
            End Try

        End If

        ' From here on the holders are filled. Success is set back to False so that it becomes
        ' True only after WriteAllText succeeds.
        If Not Success Then
            Return False
        Else
            Success = False
        End If


        htmlPage = ""
        ' The page is built as one string. Each fragment goes through AddHtml, and attribute
        ' values are quoted through QuoteString with an empty second argument.
        htmlPage = AddHtml("<!DOCTYPE HTML>") & AddHtml("<html lang=" & QuoteString("de-DE", "") & ">") & AddHtml("<head>")
        htmlPage = htmlPage & AddHtml("<meta name=" & QuoteString("viewport", "") & " content=" & QuoteString("width=device-width, initial-scale=1", "") & ">")
        htmlPage = htmlPage & AddHtml("<meta http-equiv=" & QuoteString("Content-type", "") & " content=" & QuoteString("text/html;charset=utf-8", "") & " />")
        ' The title shows invoice number and date as they were read, encoded but not reformatted.
        htmlPage = htmlPage & AddHtml("<title>XRechnung " & EncodeHtml(xRechData.InvNo) & " vom " & EncodeHtml(xRechData.InvDate) & "</title>")

        htmlPage = htmlPage & AddHtml("<style>")
        htmlPage = htmlPage & AddHtml("* { box-sizing: border-box; }")
        htmlPage = htmlPage & AddHtml("* { margin: 0; padding:0; border: 0; }")
        htmlPage = htmlPage & AddHtml("html { margin:0; padding:0; height:100.0%; }")
        ' The body has a fixed width of 960px, and the col- widths below are percentages of that
        ' width.
        htmlPage = htmlPage & AddHtml("body { overflow-x: hidden; margin: 0; padding:15px; background: white; font-family:" & QuoteString("Segoe UI", "") & ", Verdana, Arial, Helvetica, sans-serif; font-size: 0.9em; color: #000; line-height: 1.40em; width:960px;}")
        htmlPage = htmlPage & AddHtml("table { font-size: 1.0em; border:none; padding:0px;}")
        htmlPage = htmlPage & AddHtml(".highlight { font-weight: bold; font-size: 1.1em; padding-bottom:7px }")
        htmlPage = htmlPage & AddHtml(".title { font-weight: bold; font-size: 1.4em; margin-bottom:20px; }")
        htmlPage = htmlPage & AddHtml(".small { text-decoration: none; font-weight: normal; color:#404040; font-size:0.8em; line-height:1.00em;}")
        htmlPage = htmlPage & AddHtml(".medium { text-decoration: none; font-weight: normal; color:#404040; font-size:0.9em; line-height:1.00em;}")
        htmlPage = htmlPage & AddHtml(".row { margin-bottom:15px; line-height: 1.30em; }")
        htmlPage = htmlPage & AddHtml(".row::after { content: ''; display: table; clear: both; }")
        ' Every class containing "col-" floats left. The .row::after rule clears these floats, so
        ' each row starts below the columns of the row before.
        htmlPage = htmlPage & AddHtml("[class*=" & QuoteString("col-", "") & "] { float: left; }")
        htmlPage = htmlPage & AddHtml(".col-1 { width: 55%; padding: 0px 5px 0px 0px; }")
        htmlPage = htmlPage & AddHtml(".col-2 { width: 45%; padding: 0px 0px 0px 5px; }")
        htmlPage = htmlPage & AddHtml(".col-3 { width: 65%; padding: 0px 5px 0px 0px; }")
        htmlPage = htmlPage & AddHtml(".col-4 { width: 35%; padding: 0px 0px 0px 5px; }")
        htmlPage = htmlPage & AddHtml(".col-5 { width: 20%; }")
        htmlPage = htmlPage & AddHtml(".line { border-bottom: 1px #C0C0C0 solid; margin-top:15px; margin-bottom:25px; font-size:1px;line-height:1px;}")
        htmlPage = htmlPage & AddHtml(".line1 { border-bottom: 1px #C0C0C0 solid; margin-top:5px; margin-bottom:5px; font-size:1px;line-height:1px;}")
        htmlPage = htmlPage & AddHtml(".pos-header { width:100%; height:20px; font-weight:bold; border-bottom: 1px #808080 solid; background-color:#DDDDDD; padding: 0px 5px 0px 5px }")
        htmlPage = htmlPage & AddHtml("th {  font-weight:bold; border-bottom: 1px #808080 solid; background-color:#EDEBEB; }")
        htmlPage = htmlPage & AddHtml("</style>")

        htmlPage = htmlPage & AddHtml("<style type=" & QuoteString("text/css", "") & ">")
        ' The separate @page rule sets an A4 sheet of 21.0 by 29.7 cm and print margins for
        ' printing the page.
        htmlPage = htmlPage & AddHtml("@page { size:21.0cm 29.7cm; margin-top:1cm; margin-bottom:1cm; margin-left:2cm; margin-right:1cm }")
        htmlPage = htmlPage & AddHtml("</style>")

        htmlPage = htmlPage & AddHtml("</head>")
        htmlPage = htmlPage & AddHtml("<body>")
        htmlPage = htmlPage & AddHtml("<div style='padding-right:15px;padding-bottom:20px;'>")


        ' Seller block: name and address fill the wider left column, and registration and contact
        ' details sit in a table in the right column.
        htmlPage = htmlPage & AddHtml("<div class='row'>")
        htmlPage = htmlPage & AddHtml("  <div class='col-1'>")
        html = EncodeHtml(xRechOwner.SellerName)
        ' The trade name is added under the seller name only when it is set and differs from the
        ' name, so a repeated name is not printed twice.
        If xRechOwner.SellerName <> xRechOwner.TradeName And Len(xRechOwner.TradeName) > 0 Then html = html & htmlText(EncodeHtml(xRechOwner.TradeName), "<br />", "")
        htmlPage = htmlPage & AddHtml("    <p class='highlight'>" & html & "</p>")
        htmlPage = htmlPage & AddHtml("    <p>" & EncodeHtml(xRechOwner.PostalLine1) & htmlText(EncodeHtml(xRechOwner.PostalLine2), "<br />", "") & htmlText(EncodeHtml(xRechOwner.PostalLine3), "<br />", "") & "<br />" & EncodeHtml(xRechOwner.PostalCountryCode) & " " & EncodeHtml(xRechOwner.PostalZipCode) & " " & EncodeHtml(xRechOwner.PostalCity) & "</p>")
        htmlPage = htmlPage & AddHtml("  </div>")
        htmlPage = htmlPage & AddHtml("  <div class='col-2'>")
        htmlPage = htmlPage & AddHtml("    <table border='0' cellpadding='2' cellspacing='0' width='100%'>")
        ' Register number and legal form rows appear only when set, while the VAT ID, tax number
        ' and e-mail rows below are always printed, even when their values are empty.
        If Len(xRechOwner.TradeNo) > 0 Then htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Registernummer:</td><td>" & EncodeHtml(xRechOwner.TradeNo) & " </td></tr>")
        If Len(xRechOwner.TradeAgreement) > 0 Then htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Rechtsform:</td><td>" & EncodeHtml(xRechOwner.TradeAgreement) & " </td></tr>")
        htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Umsatzsteuer-ID:</td><td>" & EncodeHtml(xRechOwner.VATRegistrationID) & "</td></tr>")
        htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Steuernummer:</td><td>" & EncodeHtml(xRechOwner.TaxRegistrationNo) & "</td></tr>")
        htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>E-Mail:</td><td>" & EncodeHtml(xRechOwner.SellerEMail) & "</td></tr>")
        ' The contact heading and all three contact rows appear when any one of name, phone or
        ' e-mail is set, so unset fields show as empty rows.
        If Len(xRechOwner.ContactName) > 0 Or Len(xRechOwner.ContactPhone) > 0 Or Len(xRechOwner.ContactEMail) > 0 Then
            htmlPage = htmlPage & AddHtml("    <tr><td colspan='2' style='padding-top:10px'><b>Kontakt/Ansprechpartner</b>")
            htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Name:</td><td>" & EncodeHtml(xRechOwner.ContactName) & "</td></tr>")
            htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Telefon:</td><td>" & EncodeHtml(xRechOwner.ContactPhone) & "</td></tr>")
            htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>E-Mail:</td><td>" & EncodeHtml(xRechOwner.ContactEMail) & "</td></tr>")
        End If
        htmlPage = htmlPage & AddHtml("    </table>")
        htmlPage = htmlPage & AddHtml("  </div>")
        htmlPage = htmlPage & AddHtml("</div>")

        htmlPage = htmlPage & AddHtml("<div class='line' style='clear:both'>&nbsp;</div>")

        htmlPage = htmlPage & AddHtml("<div class='row'>")
        htmlPage = htmlPage & AddHtml("  <div class='col-1'>")
        html = EncodeHtml(xRechCustomer.CustomerName)
        If xRechCustomer.CustomerName <> xRechCustomer.TradeName And Len(xRechCustomer.TradeName) > 0 Then html = html & htmlText(EncodeHtml(xRechCustomer.TradeName), "<br />", "")
        ' The buyer paragraph adds register number, VAT ID and e-mail through htmlText, each with
        ' its own label as the third argument.
        htmlPage = htmlPage & AddHtml("    <p><b>Empfänger:</b><br />" & html & "<br />" & EncodeHtml(xRechCustomer.PostalLine1) & htmlText(EncodeHtml(xRechCustomer.PostalLine2), " <br />", "") & htmlText(EncodeHtml(xRechCustomer.PostalLine3), " <br />", "") & " <br />" & EncodeHtml(xRechCustomer.PostalCountryCode) & " " & EncodeHtml(xRechCustomer.PostalZipCode) & " " & EncodeHtml(xRechCustomer.PostalCity) & htmlText(EncodeHtml(xRechCustomer.TradeNo), "<br />", "Registernummer: ") & htmlText(EncodeHtml(xRechCustomer.VATRegistrationID), "<br />", "Umsatzsteuer-ID: ") & htmlText(EncodeHtml(xRechCustomer.CustomerEMail), "<br />", "E-Mail: ") & "</p>")
        If Len(xRechCustomer.ContactName) > 0 Or Len(xRechCustomer.ContactPhone) > 0 Or Len(xRechCustomer.ContactEMail) > 0 Then
            ' When ContactName is empty, the joined text starts with the phone or e-mail
            ' separator. The result is passed through TrimAll with "," and then with " ", the
            ' outer call working on the inner result.
            htmlPage = htmlPage & AddHtml("    <p class='medium'><br />Kontakt:<br />" & TrimAll(TrimAll(EncodeHtml(xRechCustomer.ContactName) & htmlText(EncodeHtml(xRechCustomer.ContactPhone), ", Tel. ", "") & htmlText(EncodeHtml(xRechCustomer.ContactEMail), ", E-Mail: ", ""), ","), " ") & "</p>")
        End If
        ' A delivery address block appears only when a recipient name exists, and it is written on
        ' one comma-separated line. PostalLine3 of the delivery address is not printed.
        If Len(xRechDelivery.RecipientName) > 0 Then
            htmlPage = htmlPage & AddHtml("    <p class='medium'><br />Lieferanschrift:<br />" & EncodeHtml(xRechDelivery.RecipientName) & ", " & EncodeHtml(xRechDelivery.PostalLine1) & htmlText(EncodeHtml(xRechDelivery.PostalLine2), ", ", "") & ", " & EncodeHtml(xRechDelivery.PostalCountryCode) & " " & EncodeHtml(xRechDelivery.PostalZipCode) & " " & EncodeHtml(xRechDelivery.PostalCity) & "</p>")
        End If
        htmlPage = htmlPage & AddHtml("  </div>")
        htmlPage = htmlPage & AddHtml("  <div class='col-2'>")
        htmlPage = htmlPage & AddHtml("    <table border='0' cellpadding='2' cellspacing='0' width='100%'>")
        ' Invoice data table for the right column. Invoice number and date are always shown; the
        ' rows after them appear only when their value is set.
        htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Rechnungsnummer:</td><td>" & EncodeHtml(xRechData.InvNo) & "</td></tr>")
        htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Rechnungsdatum:</td><td>" & EncodeHtml(xRechData.InvDate) & "</td></tr>")
        If Len(xRechData.DeliveryDate) > 0 Then
            htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Lieferdatum:</td><td>" & EncodeHtml(xRechData.DeliveryDate) & "</td></tr>")
        End If
        ' The period row appears when either end is set, so an open end prints as empty, for
        ' example "01.03.2024 - ".
        If Len(xRechData.BillingDateFrom) > 0 Or Len(xRechData.BillingDateTo) > 0 Then
            htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Abrechnungszeitraum:</td><td>" & EncodeHtml(xRechData.BillingDateFrom) & " - " & EncodeHtml(xRechData.BillingDateTo) & "</td></tr>")
        End If
        If Len(xRechCustomer.DebitorNo) > 0 Then
            htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Debitorennummer:</td><td>" & EncodeHtml(xRechCustomer.DebitorNo) & "</td></tr>")
        End If
        ' The creditor number is hidden when the payment code is "59", the same code that makes
        ' the payment section print a creditor ID row.
        If Len(xRechOwner.CreditorNo) > 0 And xRechZahlung.Code <> "59" Then
            htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Kreditorennummer:</td><td>" & EncodeHtml(xRechOwner.CreditorNo) & "</td></tr>")
        End If
        If Len(xRechData.BuyerReference) > 0 Then
            htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Käuferreferenz /<br />Leitweg-ID:</td><td>" & EncodeHtml(xRechData.BuyerReference) & "</td></tr>")
        End If
        If Len(xRechData.ProjectNo) > 0 Then
            htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Projektnummer:</td><td>" & EncodeHtml(xRechData.ProjectNo) & "</td></tr>")
        End If
        If Len(xRechData.ContractNo) > 0 Then
            htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Vertragsnummer:</td><td>" & EncodeHtml(xRechData.ContractNo) & "</td></tr>")
        End If
        ' An order number of exactly "NA" is treated like an empty one and hidden.
        If Len(xRechData.OrderNo) > 0 And xRechData.OrderNo <> "NA" Then
            htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Bestellnummer:</td><td>" & EncodeHtml(xRechData.OrderNo) & "</td></tr>")
        End If
        If Len(xRechData.SalesOrderID) > 0 Then
            htmlPage = htmlPage & AddHtml("    <tr><td width='37%' valign='top'>Auftragsnummer:</td><td>" & EncodeHtml(xRechData.SalesOrderID) & "</td></tr>")
        End If
        htmlPage = htmlPage & AddHtml("    </table>")
        htmlPage = htmlPage & AddHtml("  </div>")
        htmlPage = htmlPage & AddHtml("</div>")

        html = "Rechnung"
        ' InvType is converted with CStr and used as the key into MapRechTyp. An unknown type
        ' keeps the default heading "Rechnung". The mapped text is inserted without encoding.
        If IsInCollection(MapRechTyp, CStr(xRechData.InvType)) Then html = MapRechTyp(CStr(xRechData.InvType))
        ' The reference to a previous invoice is placed in a small paragraph inside the title div.
        ' The " vom" date part is added only when that date is set.
        If Len(xRechData.PrevInvNo) > 0 Then
            html = html & "<p class='small' style='clear:both'>Referenz Rechnung Nr. " & EncodeHtml(xRechData.PrevInvNo)
            If Len(xRechData.PrevInvDate) > 0 Then html = html & " vom " & EncodeHtml(xRechData.PrevInvDate)
            html = html & "</p>"
        End If

        htmlPage = htmlPage & AddHtml("<div class='title' style='clear:both'>" & html & "</div>")

        ' The loop stops at the first position with a non-zero quantity, no discount percentage, a
        ' non-zero net discount amount and a non-zero base amount. For example, Quantity 2,
        ' DiscountPercentage 0, DiscountAmountNet 5 and BaseAmount 100 sets SumIncluded to 1. That
        ' one position switches the whole table, all other positions included, to the eight-column
        ' layout. xRechPos is zero-based, hence the i - 1.
        For i = 1 To xRechPos.Count
            Dim p As InvoicePos = xRechPos.Item(i - 1)
            If p.Quantity <> 0 And p.DiscountPercentage = 0 And p.DiscountAmountNet <> 0 And p.BaseAmount <> 0 Then
                SumIncluded = 1
                Exit For
            End If
        Next i

        ' Seven-column layout: number, text, quantity, price, tax, discount and total. The
        ' separator rows below span exactly these seven columns.
        If SumIncluded = 0 Then

            htmlPage = htmlPage & AddHtml("<p><table cellpadding='2px' cellspacing='0' width='100%' style='line-height:1.20em;'>")
            htmlPage = htmlPage & AddHtml("  <tr>")
            htmlPage = htmlPage & AddHtml("  <th width='40px' style='padding-left:5px;'>&nbsp;</th>")
            htmlPage = htmlPage & AddHtml("  <th align='left'>Position</th>")
            htmlPage = htmlPage & AddHtml("  <th width='70px' align='right'>Menge</th>")
            htmlPage = htmlPage & AddHtml("  <th width='90px' align='right'>Preis</th>")
            htmlPage = htmlPage & AddHtml("  <th width='70px' align='right'>Steuer</th>")
            htmlPage = htmlPage & AddHtml("  <th width='80px' align='right'>Rabatt</th>")
            htmlPage = htmlPage & AddHtml("  <th width='130px' align='right'>Gesamt</th>")
            htmlPage = htmlPage & AddHtml("</tr>")

            For i = 1 To xRechPos.Count
                Dim p As InvoicePos = xRechPos.Item(i - 1)
                htmlPage = htmlPage & AddHtml("<tr>")
                ' Str adds a leading space for positive numbers, so position 1 prints as " 1"; i
                ' is the one-based display number.
                htmlPage = htmlPage & AddHtml("<td width='40px' style='padding-left:5px;'>" & Str(i) & "</td>")
                html = EncodeHtml(p.ArticleName)
                ' The small detail block under the article name is opened only when at least one
                ' of the six detail fields is set, so a plain position adds no empty span.
                If Len(p.ArticleDescr) > 0 Or Len(p.ArticleText) > 0 Or Len(p.ArticleNo) > 0 Or Len(p.ArticlePos) > 0 Or Len(p.DateFrom) > 0 Or Len(p.DateTo) > 0 Then
                    html = html & "<br /><span class='small'>"
                    If Len(p.ArticleDescr) > 0 Then html = html & EncodeHtml(p.ArticleDescr) & "<br />"
                    If Len(p.ArticleText) > 0 Then html = html & EncodeHtml(p.ArticleText) & "<br />"
                    If Len(p.ArticleNo) > 0 Or Len(p.ArticlePos) > 0 Then
                        ' Article number and position are joined with ", ". The joined text is
                        ' passed through Trim and then TrimAll with ",", so that an empty part
                        ' does not leave a separator at either edge.
                        html = html & TrimAll(Trim(htmlText(EncodeHtml(p.ArticleNo), "", "Art.Nr. ") & ", " & htmlText(EncodeHtml(p.ArticlePos), "", "Pos. ")), ",")
                        html = html & "<br />"
                    End If
                    If Len(p.DateFrom) > 0 Or Len(p.DateTo) > 0 Then
                        html = html & "Zeitraum: " & EncodeHtml(p.DateFrom) & " - " & EncodeHtml(p.DateTo)
                    End If
                    html = html & "</span>"
                End If
                htmlPage = htmlPage & AddHtml("  <td>" & html & "</td>")

                ' A position with zero quantity prints only its number and text. Its value cells
                ' stay blank, which suits pure text lines.
                If p.Quantity <> 0 Then
                    ' A known unit code shows its mapped text without encoding; an unknown code is
                    ' shown as it is, encoded.
                    If IsInCollection(MapEinheit, p.UnitCode) Then
                        html = MapEinheit(p.UnitCode)
                    Else
                        html = EncodeHtml(p.UnitCode)
                    End If
                    ' Quantity, tax rate and discount percentage are formatted with FormatValue(…,
                    ' 3, True, ",", "."), while money amounts use 2 and False. Unit prices go
                    ' through xmlFormatBetrag instead.
                    htmlPage = htmlPage & AddHtml("  <td width='70px' align='right'>" & FormatValue(p.Quantity, 3, True, ",", ".") & " <span class='small'>" & html & "</span></td>")
                    htmlPage = htmlPage & AddHtml("  <td width='90px' align='right'>" & EncodeHtml(xmlFormatBetrag(p.PricePerUnitOrg)) & "</td>")
                    htmlPage = htmlPage & AddHtml("  <td width='70px' align='right'>" & FormatValue(p.TaxPercentage, 3, True, ",", ".") & "%</td>")
                    ' A discount percentage takes precedence over a net discount amount. Only one
                    ' of them appears in the discount column, the percentage with a "%" suffix.
                    If p.DiscountPercentage <> 0 Then
                        htmlPage = htmlPage & AddHtml("  <td width='80px' align='right'>" & FormatValue(p.DiscountPercentage, 3, True, ",", ".") & "%</td>")
                    ElseIf p.DiscountAmountNet <> 0 Then
                        htmlPage = htmlPage & AddHtml("  <td width='80px' align='right'>" & FormatValue(p.DiscountAmountNet, 2, False, ",", ".") & "</td>")
                    Else
                        htmlPage = htmlPage & AddHtml("  <td width='80px' align='right'>&nbsp;</td>")
                    End If
                    htmlPage = htmlPage & AddHtml("  <td width='130px' align='right'>" & FormatValue(p.SumNet, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td>")
                Else
                    htmlPage = htmlPage & AddHtml("  <td width='70px' align='right'>&nbsp;</td>")
                    htmlPage = htmlPage & AddHtml("  <td width='90px' align='right'>&nbsp;</td>")
                    htmlPage = htmlPage & AddHtml("  <td width='70px' align='right'>&nbsp;</td>")
                    htmlPage = htmlPage & AddHtml("  <td width='80px' align='right'>&nbsp;</td>")
                    htmlPage = htmlPage & AddHtml("  <td width='130px' align='right'>&nbsp;</td>")
                End If

                htmlPage = htmlPage & AddHtml("</tr>")
                ' The colspan must match the column count of the header, which is 7 here and 8 in
                ' the other layout. Adding a column needs changes in the header, both value
                ' branches and this separator.
                htmlPage = htmlPage & AddHtml("<tr><td colspan='7'><div class='line1'>&nbsp;</div></td></tr>")
            Next i

            htmlPage = htmlPage & AddHtml("</table></p>")

        Else

            ' Eight-column layout chosen by SumIncluded. The position text code below mirrors the
            ' seven-column loop, so a change to position text must be made in both loops.
            htmlPage = htmlPage & AddHtml("<p><table cellpadding='2px' cellspacing='0' width='100%' style='line-height:1.20em;'>")
            htmlPage = htmlPage & AddHtml("  <tr>")
            htmlPage = htmlPage & AddHtml("  <th width='40px' style='padding-left:5px;'>&nbsp;</th>")
            htmlPage = htmlPage & AddHtml("  <th align='left'>Position</th>")
            htmlPage = htmlPage & AddHtml("  <th width='70px' align='right'>Menge</th>")
            htmlPage = htmlPage & AddHtml("  <th width='90px' align='right'>Preis<span class='small'> Brutto</span></th>")
            htmlPage = htmlPage & AddHtml("  <th width='70px' align='right'>Rabatt</th>")
            htmlPage = htmlPage & AddHtml("  <th width='90px' align='right'>Preis<span class='small'> Netto</span></th>")
            htmlPage = htmlPage & AddHtml("  <th width='70px' align='right'>Steuer</th>")
            htmlPage = htmlPage & AddHtml("  <th width='130px' align='right'>Gesamt</th>")
            htmlPage = htmlPage & AddHtml("</tr>")

            For i = 1 To xRechPos.Count
                Dim p As InvoicePos = xRechPos.Item(i - 1)
                htmlPage = htmlPage & AddHtml("<tr>")
                htmlPage = htmlPage & AddHtml("<td width='40px' style='padding-left:5px;'>" & Str(i) & "</td>")
                html = EncodeHtml(p.ArticleName)
                If Len(p.ArticleDescr) > 0 Or Len(p.ArticleText) > 0 Or Len(p.ArticleNo) > 0 Or Len(p.ArticlePos) > 0 Or Len(p.DateFrom) > 0 Or Len(p.DateTo) > 0 Then
                    html = html & "<br /><span class='small'>"
                    If Len(p.ArticleDescr) > 0 Then html = html & EncodeHtml(p.ArticleDescr) & "<br />"
                    If Len(p.ArticleText) > 0 Then html = html & EncodeHtml(p.ArticleText) & "<br />"
                    If Len(p.ArticleNo) > 0 Or Len(p.ArticlePos) > 0 Then
                        html = html & TrimAll(Trim(htmlText(EncodeHtml(p.ArticleNo), "", "Art.Nr. ") & ", " & htmlText(EncodeHtml(p.ArticlePos), "", "Pos. ")), ",")
                        html = html & "<br />"
                    End If
                    If Len(p.DateFrom) > 0 Or Len(p.DateTo) > 0 Then
                        html = html & "Zeitraum: " & EncodeHtml(p.DateFrom) & " - " & EncodeHtml(p.DateTo)
                    End If
                    html = html & "</span>"
                End If
                htmlPage = htmlPage & AddHtml("  <td>" & html & "</td>")

                If p.Quantity <> 0 Then
                    If IsInCollection(MapEinheit, p.UnitCode) Then
                        html = MapEinheit(p.UnitCode)
                    Else
                        html = EncodeHtml(p.UnitCode)
                    End If
                    htmlPage = htmlPage & AddHtml("  <td width='70px' align='right'>" & FormatValue(p.Quantity, 3, True, ",", ".") & " <span class='small'>" & html & "</span></td>")
                    ' There are three discount cases. A percentage leaves the gross cell blank and
                    ' shows the percentage, an amount shows BaseAmountOrg as the gross price and
                    ' the amount, and no discount leaves both blank. The net price column always
                    ' shows PricePerUnitOrg.
                    If p.DiscountPercentage <> 0 Then
                        htmlPage = htmlPage & AddHtml("  <td width='90px' align='right'>&nbsp;</td>")
                        htmlPage = htmlPage & AddHtml("  <td width='70px' align='right'>" & FormatValue(p.DiscountPercentage, 3, True, ",", ".") & "%</td>")
                        htmlPage = htmlPage & AddHtml("  <td width='90px' align='right'>" & EncodeHtml(xmlFormatBetrag(p.PricePerUnitOrg)) & "</td>")
                    ElseIf p.DiscountAmountNet <> 0 Then
                        htmlPage = htmlPage & AddHtml("  <td width='90px' align='right'>" & EncodeHtml(xmlFormatBetrag(p.BaseAmountOrg)) & "</td>")
                        htmlPage = htmlPage & AddHtml("  <td width='70px' align='right'>" & FormatValue(p.DiscountAmountNet, 2, False, ",", ".") & "</td>")
                        htmlPage = htmlPage & AddHtml("  <td width='90px' align='right'>" & EncodeHtml(xmlFormatBetrag(p.PricePerUnitOrg)) & "</td>")
                    Else
                        htmlPage = htmlPage & AddHtml("  <td width='90px' align='right'>&nbsp;</td>")
                        htmlPage = htmlPage & AddHtml("  <td width='70px' align='right'>&nbsp;</td>")
                        htmlPage = htmlPage & AddHtml("  <td width='90px' align='right'>" & EncodeHtml(xmlFormatBetrag(p.PricePerUnitOrg)) & "</td>")
                    End If
                    htmlPage = htmlPage & AddHtml("  <td width='70px' align='right'>" & FormatValue(p.TaxPercentage, 3, True, ",", ".") & "%</td>")
                    htmlPage = htmlPage & AddHtml("  <td width='130px' align='right'>" & FormatValue(p.SumNet, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td>")
                Else
                    ' Six blank cells fill every column after the position text, keeping the row
                    ' aligned with the eight-column header.
                    htmlPage = htmlPage & AddHtml("  <td width='70px' align='right'>&nbsp;</td>")
                    htmlPage = htmlPage & AddHtml("  <td width='90px' align='right'>&nbsp;</td>")
                    htmlPage = htmlPage & AddHtml("  <td width='70px' align='right'>&nbsp;</td>")
                    htmlPage = htmlPage & AddHtml("  <td width='90px' align='right'>&nbsp;</td>")
                    htmlPage = htmlPage & AddHtml("  <td width='70px' align='right'>&nbsp;</td>")
                    htmlPage = htmlPage & AddHtml("  <td width='130px' align='right'>&nbsp;</td>")
                End If
                htmlPage = htmlPage & AddHtml("</tr>")
                htmlPage = htmlPage & AddHtml("<tr><td colspan='8'><div class='line1'>&nbsp;</div></td></tr>")
            Next i

            htmlPage = htmlPage & AddHtml("</table></p>")

        End If

        htmlPage = htmlPage & AddHtml("  <div align='right'>")
        htmlPage = htmlPage & AddHtml("    <table border='0' cellpadding='0' cellspacing='0'>")
        ' The subtotal of positions and the allowance and charge rows appear only when
        ' document-level allowances or charges exist. Otherwise the net total follows directly.
        If xRechSumme.SumAllowance <> 0 Or xRechSumme.SumCharge <> 0 Then
            htmlPage = htmlPage & AddHtml("    <tr height='23'><td width='170px' align='left'>Summe Positionen:</td><td width='140px' align='right'>" & FormatValue(xRechSumme.SumInvPosNet, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td></tr>")
            If xRechSumme.SumAllowance <> 0 Then
                htmlPage = htmlPage & AddHtml("    <tr height='23'><td width='170px' align='left'>Summe Nachlässe:</td><td width='140px' align='right'>" & FormatValue(xRechSumme.SumAllowance, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td></tr>")
            End If
            If xRechSumme.SumCharge <> 0 Then
                htmlPage = htmlPage & AddHtml("    <tr height='23'><td width='170px' align='left'>Summe Zuschläge:</td><td width='140px' align='right'>" & FormatValue(xRechSumme.SumCharge, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td></tr>")
            End If
            htmlPage = htmlPage & AddHtml("    <tr><td colspan='2'><div class='line1'>&nbsp;</div></td></tr>")
        End If

        htmlPage = htmlPage & AddHtml("    <tr height='23'><td width='170px' align='left'>Gesamt (Netto):</td><td width='140px' align='right'>" & FormatValue(xRechSumme.SumInvoiceNet, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td></tr>")
        htmlPage = htmlPage & AddHtml("    <tr height='23'><td width='170px' align='left'>Summe Umsatzsteuer:</td><td width='140px' align='right'>" & FormatValue(xRechSumme.SumInvoiceTax, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td></tr>")
        ' A second tax total, in the tax currency, is shown only when a tax currency is set and
        ' differs from the invoice currency. It reuses the same label and differs only in its
        ' currency code and amount.
        If Len(xRechData.TaxCurrencyCode) > 0 And xRechData.TaxCurrencyCode <> xRechData.CurrencyCode Then
            htmlPage = htmlPage & AddHtml("    <tr height='23'><td width='170px' align='left'>Summe Umsatzsteuer:</td><td width='140px' align='right'>" & FormatValue(xRechSumme.SumTaxCurrency, 2, False, ",", ".") & " " & EncodeHtml(xRechData.TaxCurrencyCode) & "</td></tr>")
        End If

        ' The separator before the gross total is drawn only when a prepaid or rounding row will
        ' follow it.
        If xRechSumme.SumPrepaid <> 0 Or xRechSumme.SumRounding <> 0 Then
            htmlPage = htmlPage & AddHtml("    <tr><td colspan='2'><div class='line1'>&nbsp;</div></td></tr>")
        End If

        htmlPage = htmlPage & AddHtml("    <tr height='23'><td width='170px' align='left'>Gesamt (Brutto):</td><td width='140px' align='right'>" & FormatValue(xRechSumme.SumInvoiceGross, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td></tr>")

        If xRechSumme.SumPrepaid <> 0 Or xRechSumme.SumRounding <> 0 Then
            If xRechSumme.SumPrepaid <> 0 Then
                htmlPage = htmlPage & AddHtml("    <tr height='23'><td width='170px' align='left'>Gezahlter Betrag:</td><td width='140px' align='right'>" & FormatValue(xRechSumme.SumPrepaid, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td></tr>")
            End If
            If xRechSumme.SumRounding <> 0 Then
                htmlPage = htmlPage & AddHtml("    <tr height='23'><td width='170px' align='left'>Rundungsbetrag:</td><td width='140px' align='right'>" & FormatValue(xRechSumme.SumRounding, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td></tr>")
            End If
        End If

        htmlPage = htmlPage & AddHtml("    <tr><td colspan='2'><div class='line1'>&nbsp;</div></td></tr>")

        ' The payable amount is the highlighted final row. It is also the amount passed to
        ' DecodeSkonto for the payment terms further down.
        htmlPage = htmlPage & AddHtml("    <tr height='23' style='background-color:#EDEBEB; font-weight:bold;'><td width='170px' align='left'>Fälliger Betrag:</td><td width='140px' align='right'>" & FormatValue(xRechSumme.SumPayable, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td></tr>")
        htmlPage = htmlPage & AddHtml("    <tr><td colspan='2'><div class='line1'>&nbsp;</div></td></tr>")
        htmlPage = htmlPage & AddHtml("    </table>")
        htmlPage = htmlPage & AddHtml("  </div>")

        If xRechSumme.SumAllowance <> 0 Or xRechSumme.SumCharge <> 0 Then

            htmlPage = htmlPage & AddHtml("<div class='medium' style='clear:both'>")
            htmlPage = htmlPage & AddHtml("  <p style='margin-top:15px;margin-bottom:5px;'><b>Nachlässe/Zuschläge auf Rechnungsebene <span class='small'>(netto)</span></b></p>")
            htmlPage = htmlPage & AddHtml("  <p><table border='0' cellpadding='0' cellspacing='0'>")

            ' Two passes list all allowances (Indicator False) before all charges (Indicator
            ' True). html holds the group label, which is printed only in the first row of each
            ' group and then replaced by "&nbsp;". Two allowances and one charge give the labels
            ' "Nachlass", blank, "Zuschlag".
            For i = 1 To 2
                If (i = 1 And xRechSumme.SumAllowance <> 0) Or (i = 2 And xRechSumme.SumCharge <> 0) Then
                    html = ""
                    For k = 1 To xNachlassPos.Count
                        Dim c As ChargeAllowance = xNachlassPos(k - 1)
                        If (i = 1 And c.Indicator = False) Or (i = 2 And c.Indicator = True) Then
                            If i = 1 Then
                                If Len(html) = 0 Then html = "Nachlass"
                            ElseIf i = 2 Then
                                If Len(html) = 0 Then html = "Zuschlag"
                            End If
                            ' The "x% von base = amount" form needs both a percentage and a base.
                            ' For example, 10% of 200,00 gives an AmountNet of 20,00. If either is
                            ' zero, only the amount is printed and the two middle cells stay
                            ' blank.
                            If c.Percentage <> 0 And c.BaseNet <> 0 Then
                                htmlPage = htmlPage & AddHtml("  <tr><td width='70px'>" & html & "</td><td width='70px;' align='right'>" & FormatValue(c.Percentage, 3, True, ",", ".") & "% von</td><td width='100px' align='right'>" & FormatValue(c.BaseNet, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & " =</td><td width='90px' align='right'>" & FormatValue(c.AmountNet, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td><td width='95px'>&nbsp;&nbsp;(USt. " & FormatValue(c.TaxPercentage, 3, True, ",", ".") & " %)</td><td>" & htmlText(EncodeHtml(c.ReasonText), "&nbsp;&nbsp;Grund: ", "") & "</td></tr>")
                            Else
                                htmlPage = htmlPage & AddHtml("  <tr><td width='70px'>" & html & "</td><td width='70px;' align='right'>&nbsp;</td><td width='100px' align='right'>&nbsp;</td><td width='90px' align='right'>" & FormatValue(c.AmountNet, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</td><td width='95px'>&nbsp;&nbsp;(USt. " & FormatValue(c.TaxPercentage, 3, True, ",", ".") & " %)</td><td>" & htmlText(EncodeHtml(c.ReasonText), "&nbsp;&nbsp;Grund: ", "") & "</td></tr>")
                            End If
                            html = "&nbsp;"
                        End If
                    Next k
                End If
            Next i

            htmlPage = htmlPage & AddHtml("  </table></p>")
            htmlPage = htmlPage & AddHtml("</div>")

        End If

        ' Each tax category becomes a floated block of 20% width, so five blocks fit on one line
        ' before wrapping.
        htmlPage = htmlPage & AddHtml("<div class='medium' style='clear:both'>")
        htmlPage = htmlPage & AddHtml("  <p style='margin-top:15px;margin-bottom:5px;'><b>Aufschlüsselung der Umsatzsteuer</b></p>")
        htmlPage = htmlPage & AddHtml("  <div class='row'>")
        For i = 1 To xSteuerPos.Count
            Dim p As TaxPos = xSteuerPos.Item(i - 1)
            ' Categories with a net sum of zero are skipped unless there is only one tax entry, so
            ' a single-category invoice always shows its breakdown.
            If p.SumNet <> 0 Or xSteuerPos.Count = 1 Then
                htmlPage = htmlPage & AddHtml("    <div class='col-5'>")
                htmlPage = htmlPage & AddHtml("    <p>Kategorie " & EncodeHtml(p.TaxCategoryCode) & "<br />" & FormatValue(p.TaxPercentage, 3, True, ",", ".") & "% von " & FormatValue(p.SumNet, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "<br />USt: " & FormatValue(p.SumTax, 2, False, ",", ".") & " " & EncodeHtml(xRechData.CurrencyCode) & "</p>")
                htmlPage = htmlPage & AddHtml("    </div>")
            End If
        Next i
        htmlPage = htmlPage & AddHtml("  </div>")
        htmlPage = htmlPage & AddHtml("</div>")

        html = ""
        For i = 1 To xSteuerPos.Count
            Dim p As TaxPos = xSteuerPos.Item(i - 1)
            ' Reasons are collected only for categories other than "S" and "Z" that carry a reason
            ' text. They are joined with "<br />", and the section below appears only if at least
            ' one was found.
            If p.TaxCategoryCode <> "S" And p.TaxCategoryCode <> "Z" Then
                If Len(p.ReasonText) > 0 Then
                    If Len(html) > 0 Then html = html & "<br />"
                    html = html & "Kategorie " & EncodeHtml(p.TaxCategoryCode) & ": " & EncodeHtml(p.ReasonText)
                End If
            End If
        Next i
        If Len(html) > 0 Then
            htmlPage = htmlPage & AddHtml("<div class='medium' style='clear:both'>")
            htmlPage = htmlPage & AddHtml("<p style='margin-top:15px;margin-bottom:5px;'><b>Grund für die Steuerbefreiung</b></p>")
            htmlPage = htmlPage & AddHtml("<p>" & html & "</p>")
            htmlPage = htmlPage & AddHtml("</div>")
        End If

        ' The conversion details need a distinct tax currency and a target currency code. Chr(160)
        ' adds a non-breaking space after each value.
        If Len(xRechData.TaxCurrencyCode) > 0 And xRechData.TaxCurrencyCode <> xRechData.CurrencyCode And Len(xRechData.TargetCurrencyCode) > 0 Then
            htmlPage = htmlPage & AddHtml("<div class='medium' style='clear:both'>")
            htmlPage = htmlPage & AddHtml("  <p style='margin-top:15px;margin-bottom:5px;'><b>Währungsumrechnung Umsatzsteuer</b></p>")
            htmlPage = htmlPage & AddHtml("  <p><table border='0' cellpadding='0' cellspacing='0'><tr style='line-height: 1.30em'>")
            htmlPage = htmlPage & AddHtml("  <td width='150px'>Ausgangswährung<br />Zielwährung<br />Umrechnungsfaktor<br />Umrechnungsdatum</td>")
            htmlPage = htmlPage & AddHtml("  <td>" & EncodeHtml(xRechData.SourceCurrencyCode) & Chr(160) & "<br />" & EncodeHtml(xRechData.TargetCurrencyCode) & Chr(160) & "<br />" & EncodeHtml(xRechData.ConversionRate) & Chr(160) & "<br />" & EncodeHtml(xRechData.ConversionDate) & "</td>")
            htmlPage = htmlPage & AddHtml("  </tr></table></p>")
            htmlPage = htmlPage & AddHtml("</div>")
        End If

        If Len(xRechData.Memo) > 0 Then
            htmlPage = htmlPage & AddHtml("<p style='margin-top:15px;clear:both'><b>Hinweise und Bemerkungen</b><br />")
            ' After encoding, the two-character sequence backslash plus "n" in the memo is turned
            ' into a paragraph break. Backslashes are unchanged by HtmlEncode, so the sequence is
            ' still found.
            htmlPage = htmlPage & AddHtml(ReplaceString(EncodeHtml(xRechData.Memo), "\n", "</p><p style='margin-top:5px;'>") & "</p>")
        End If


        htmlPage = htmlPage & AddHtml("<p style='margin-top:15px;clear:both'><b>Zahlungsdetails</b><br />")

        htmlPage = htmlPage & AddHtml("<table border='0' cellpadding='0' cellspacing='0'>")
        html = ""
        ' A known payment code gets its map description after " - " through htmlText. The mapped
        ' text is not encoded, while the code itself is.
        If IsInCollection(MapZahlCode, xRechZahlung.Code) Then html = MapZahlCode(xRechZahlung.Code)
        htmlPage = htmlPage & AddHtml("<tr><td width='200px'>Zahlungsart:</td><td>" & EncodeHtml(xRechZahlung.Code) & htmlText(html, " - ", "") & "</td></tr>")
        ' Code "59" always prints IBAN, mandate reference and creditor ID, even when they are
        ' empty. Codes "48", "54" and "55" print card details. Codes other than "10", "31" and
        ' "68" print bank fields only when set, and those three codes print no account rows.
        If xRechZahlung.Code = "59" Then
            htmlPage = htmlPage & AddHtml("<tr><td width='200px'>IBAN:</td><td>" & EncodeHtml(xRechZahlung.IBAN) & "</td></tr>")
            htmlPage = htmlPage & AddHtml("<tr><td width='200px'>Mandatsreferenz:</td><td>" & EncodeHtml(xRechZahlung.MandateRef) & "</td></tr>")
            htmlPage = htmlPage & AddHtml("<tr><td width='200px'>Gläubiger ID:</td><td>" & EncodeHtml(xRechZahlung.CdtrId) & "</td></tr>")
        ElseIf xRechZahlung.Code = "48" Or xRechZahlung.Code = "54" Or xRechZahlung.Code = "55" Then
            ' Only the last four characters of the card number are shown after "***". A shorter
            ' number is shown whole, because Right returns the full string in that case.
            htmlPage = htmlPage & AddHtml("<tr><td width='200px'>Karten-Nr:</td><td>***" & EncodeHtml(Right(xRechZahlung.CardAccountNo, 4)) & "</td></tr>")
            htmlPage = htmlPage & AddHtml("<tr><td width='200px'>Karten-Inhaber:</td><td>" & EncodeHtml(xRechZahlung.CardAccountName) & "</td></tr>")
        ElseIf xRechZahlung.Code <> "10" And xRechZahlung.Code <> "31" And xRechZahlung.Code <> "68" Then
            If Len(xRechZahlung.IBAN) > 0 Then
                htmlPage = htmlPage & AddHtml("<tr><td width='200px'>IBAN:</td><td>" & EncodeHtml(xRechZahlung.IBAN) & "</td></tr>")
            End If
            If Len(xRechZahlung.BIC) > 0 Then
                htmlPage = htmlPage & AddHtml("<tr><td width='200px'>BIC:</td><td>" & EncodeHtml(xRechZahlung.BIC) & "</td></tr>")
            End If
            If Len(xRechZahlung.AccountName) > 0 Then
                htmlPage = htmlPage & AddHtml("<tr><td width='200px'>Konto-Inhaber:</td><td>" & EncodeHtml(xRechZahlung.AccountName) & "</td></tr>")
            End If
        End If
        If Len(xRechZahlung.UsageDescr) > 0 Then
            htmlPage = htmlPage & AddHtml("<tr><td width='200px'>Verwendungszweck:</td><td>" & EncodeHtml(xRechZahlung.UsageDescr) & "</td></tr>")
        End If

        ' Every payment term adds up to two rows. The description goes through DecodeSkonto
        ' together with the payable total and the encoded currency code, and the due date row
        ' appears only when a date is set.
        For i = 1 To xZahlung.Count
            Dim p As PaymentTerm = xZahlung.Item(i - 1)
            If Len(p.Description) > 0 Then
                htmlPage = htmlPage & AddHtml("<tr><td width='200px'>Zahlungsbedingung:</td><td>" & DecodeSkonto(EncodeHtml(p.Description), xRechSumme.SumPayable, EncodeHtml(xRechData.CurrencyCode), 0) & "</td></tr>")
            End If
            If Len(p.PaymentDate) > 0 Then
                htmlPage = htmlPage & AddHtml("<tr><td width='200px'>Fälligkeitsdatum:</td><td>" & EncodeHtml(p.PaymentDate) & "</td></tr>")
            End If
        Next i

        htmlPage = htmlPage & AddHtml("</table></p>")


        ' The attachment section is skipped when the list was never created or is empty.
        If Not IsNothing(xAnlagen) Then
            If xAnlagen.Count > 0 Then
                htmlPage = htmlPage & AddHtml("<div class='medium' style='clear:both'>")
                htmlPage = htmlPage & AddHtml("<p style='margin-top:15px; margin-bottom:5px;'><b>Rechnungsbegründende Anlagen</b><br />")
                For i = 1 To xAnlagen.Count
                    Dim p As Attachment = xAnlagen.Item(i - 1)
                    htmlPage = htmlPage & AddHtml("<div style='margin-bottom:8px;'>")
                    htmlPage = htmlPage & AddHtml("<table border='0' cellpadding='0' cellspacing='0' style='line-height:1.2em'>")
                    htmlPage = htmlPage & AddHtml("<tr><td width='150px' valign='top'>Kennung:</td><td>" & EncodeHtml(p.ID) & "</td></tr>")
                    htmlPage = htmlPage & AddHtml("<tr><td width='150px' valign='top'>Beschreibung:</td><td>" & EncodeHtml(p.Description) & "</td></tr>")
                    If Len(p.ExternalURL) > 0 Then
                        htmlPage = htmlPage & AddHtml("<tr><td width='150px' valign='top'>Verweis (URL):</td><td>" & EncodeHtml(p.ExternalURL) & "</td></tr>")
                    End If
                    If Len(p.MimeCode) > 0 Then
                        htmlPage = htmlPage & AddHtml("<tr><td width='150px' valign='top'>Format:</td><td>" & EncodeHtml(p.MimeCode) & "</td></tr>")
                    End If
                    ' When p.Filename is set, it becomes the encoded and quoted link target and
                    ' p.File is the visible text. Otherwise p.File is printed without a link.
                    If Len(p.Filename) > 0 Then
                        htmlPage = htmlPage & AddHtml("<tr><td width='150px' valign='top'>Dateiname:</td><td><a href=" & QuoteString(EncodeHtml(p.Filename), "") & " target='_blank'>" & EncodeHtml(p.File) & "</a></td></tr>")
                    ElseIf Len(p.File) > 0 Then
                        htmlPage = htmlPage & AddHtml("<tr><td width='150px' valign='top'>Dateiname:</td><td>" & EncodeHtml(p.File) & "</td></tr>")
                    End If
                    htmlPage = htmlPage & AddHtml("</table>")
                    htmlPage = htmlPage & AddHtml("</div>")
                Next i
                htmlPage = htmlPage & AddHtml("</p></div>")
            End If
        End If

        htmlPage = htmlPage & AddHtml("</div>")
        htmlPage = htmlPage & AddHtml("</body>")
        htmlPage = htmlPage & AddHtml("</html>")

        Try
            ' UTF8Encoding(False) writes no byte order mark, matching the charset declared in the
            ' head. WriteAllText replaces an existing file at HtmlFilename.
            File.WriteAllText(HtmlFilename, htmlPage, New System.Text.UTF8Encoding(False))
            Success = True
        Catch ex As Exception
            ' A write failure leaves Success False, so the method returns False with
            ' ErrorXRCreateError.
            _ErrCode = XRErrCode.ErrorXRCreateError
        End Try

        Return Success

    End Function

    ''' <summary>
    ''' Shared because it uses no instance state. CStr turns non-string values such as numbers into
    ''' text, and HtmlEncode escapes characters such as &lt;, &gt;, &amp; and quotes so invoice text
    ''' cannot change the page structure.
    ''' </summary>
    Private Shared Function EncodeHtml(ByVal Value As Object) As String
        Return System.Net.WebUtility.HtmlEncode(CStr(Value))
    End Function


End Class
