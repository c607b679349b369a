' Moves invoice data between a tab-separated .dat file, the indexed controls of this form, and a
' norteRex.XRechnung object that writes the XML. DataRead parses the file section by section into
' the controls, then calls CalcSummen and ShowKontrollSummen. DoCreateXRechnung reads the controls
' back and feeds the XRechnung object in a fixed order, stopping at the first call that returns
' False. Controls that form an array are reached by name plus "_" and index through the Get/Set
' helpers, so names such as txtMenge_0 to txtMenge_4 must exist on the form. Shared state lives in
' m_XmlFile, m_Stammdaten, sPath_Attach, the attachment button tags and oXRechnung, which every
' DoCreateXRechnung call replaces.
Imports norteRex

Partial Public Class frmXRCreate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the whole form from a .dat file the user chooses, where each line holds one section,
    ''' fields are separated by tabs and sub-fields by "~". Cancelling the dialog returns without
    ''' changes. Any exception after the file is chosen is shown in a message box, and controls
    ''' filled before the failure keep their new values.
    ''' </summary>
    Private Sub DataRead()
        '-----------------------------------------------------------------
        '   XRechnung-Daten einlesen
        '-----------------------------------------------------------------
        Dim sPath As String
        Dim aData() As String
        Dim aPos() As String
        Dim sFilePath As String
        Dim sText As String

        'Pfad ermitteln:
        sPath = StartPath & "data\"


        'Datei auswählen:
        sFilePath = OpenFileDlg("Daten laden", "", sPath, "XRechnung Daten (*.dat)|*.dat", ".dat")
        If Len(sFilePath) = 0 Then Exit Sub

        ' The XML name proposed for a later save comes from the chosen file name alone, so
        ' "...\data\R-100.dat" becomes "R-100.xml". Replace compares case-sensitively here, so an
        ' upper-case ".DAT" stays in the name.
        m_XmlFile = Replace(Mid(sFilePath, InStrRev(sFilePath, "\") + 1), ".dat", ".xml")

        Try

            'Datei öffnen:
            sText = System.IO.File.ReadAllText(sFilePath)

            'Zeilenumbrüche entfernen:
            Dim aFile() As String
            Dim j As Integer                    'Debug-Anpassung
            Dim i As Integer

            aFile = Split(sText, vbCrLf)

            'Zeilenumbrüche bereinigen:   KRITERIUM NEU
            If UBound(aFile) < 6 Then
                MsgBox("Die Datei kann nicht eingelesen werden, da diese ein nicht erkennbares Datenformat aufweist!", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            For j = 0 To aFile.Length - 1
                aFile(j) = Replace(aFile(j), vbLf, "")
            Next

            'Stammdaten:
            m_Stammdaten = aFile(0)
            ShowBankverbindung()                 'wie OK im Stammdaten-Dialog; Zahlungsfelder der Datei folgen unten


            'Rechnungsempfänger:
            aData = aFile(1).Split(vbTab)
            ' Padding with ReDim Preserve lets short lines load, because missing fields become
            ' Nothing and a TextBox shows Nothing as empty text. Field 0 is the flag for
            ' CheckBox1, and fields 1 to 9 go to txtCustomer_0 to txtCustomer_8.
            If UBound(aData) < 9 Then ReDim Preserve aData(9)
            ' Setting CheckBox1.Checked raises CheckBox1_CheckedChanged when the value changes,
            ' and that handler already runs ShowKontrollSummen on positions not yet loaded. The
            ' call at the end of this method then recomputes with the full data.
            CheckBox1.Checked = (aData(0) = "1")            'Kleinunternehmer
            For i = 0 To 8
                SetText("txtCustomer", aData(i + 1), i)
            Next

            'Rechnungsdaten:
            aData = aFile(2).Split(vbTab)
            ' Invoice fields map one to one, so field n goes to txtRechData_n for n from 0 to 9.
            If UBound(aData) < 9 Then ReDim Preserve aData(9)
            For i = 0 To 9
                SetText("txtRechData", aData(i), i)
            Next

            'Positionen:
            aData = aFile(3).Split(vbTab)
            ' Field 0 is the chkNetto flag, and fields 1 to 5 are the five position rows. Each row
            ' holds eight "~"-separated sub-fields in the order of txtMenge, txtArtNr, txtArtBez,
            ' txtPreis, txtSteuer, txtRabatt, txtArtText and cmbEinheit.
            If UBound(aData) < 5 Then ReDim Preserve aData(5)

            chkNetto.Checked = (aData(0) = "1")
            For i = 0 To 4
                Debug.Print(aData(i + 1))
                aPos = aData(i + 1).Split("~"c)
                If UBound(aPos) < 7 Then ReDim Preserve aPos(7)
                SetText("txtMenge", aPos(0), i)
                SetText("txtArtNr", aPos(1), i)
                SetText("txtArtBez", aPos(2), i)
                SetText("txtPreis", aPos(3), i)
                SetText("txtSteuer", aPos(4), i)
                SetText("txtRabatt", aPos(5), i)
                SetText("txtArtText", aPos(6), i)
                ' The unit is stored one-based, so "2" selects index 1, which DoCreateXRechnung
                ' turns into "HUR". An empty or non-numeric sub-field gives Val = 0 and index -1,
                ' which leaves the combo without a selection.
                SetSelectedIndex("cmbEinheit", CInt(Val(aPos(7)) - 1), i)
            Next
            'Zu- und Abschläge:
            aData = aFile(4).Split(vbTab)
            ' Two charge entries follow, each with four sub-fields. The first sub-field goes
            ' through Val, so "", "0" or plain text leave Check2 unchecked and any non-zero number
            ' checks it.
            If UBound(aData) < 1 Then ReDim Preserve aData(1)

            For i = 0 To 1
                aPos = aData(i).Split("~"c)
                If UBound(aPos) < 3 Then ReDim Preserve aPos(3)
                SetChecked("Check2", Val(aPos(0)) <> 0, i)
                SetText("txtNachlassProz", aPos(1), i)
                SetText("txtNachlassGrund", aPos(2), i)
                SetText("txtNachlassUSt", aPos(3), i)
            Next

            'Attachments:
            aData = aFile(5).Split(vbTab)
            ' Each of the two attachment entries puts the full file path into the button's Tag,
            ' which cmdAttach_n_Click and DoCreateXRechnung read back, plus the ID and description
            ' texts.
            If UBound(aData) < 1 Then ReDim Preserve aData(1)

            For i = 0 To 1
                aPos = aData(i).Split("~"c)
                If UBound(aPos) < 2 Then ReDim Preserve aPos(2)
                SetTag("cmdAttach", aPos(0), i)
                SetText("txtAnlage", aPos(1), i)
                SetText("txtAnlageText", aPos(2), i)
            Next

            'Zahlungsdaten:
            aData = aFile(6).Split(vbTab)
            ' Fields 0 and 1 are the flags for chkZW_0 and chkZW_1, and fields 2 to 10 fill
            ' txtZahlung_0 to txtZahlung_8. When neither flag is "1", field 0 is forced so that
            ' chkZW_0 is chosen. When both are "1", chkZW_0 wins.
            If UBound(aData) < 10 Then ReDim Preserve aData(10)
            If aData(0) <> "1" And aData(1) <> "1" Then
                aData(0) = "1"
            End If
            If (aData(0) = "1") Then
                chkZW_0.Checked = True
            Else
                chkZW_1.Checked = True
            End If
            For i = 0 To 8
                SetText("txtZahlung", aData(i + 2), i)
            Next

            For i = 0 To 3
                SetText("txtSumme", "", i)
            Next

            If UBound(aFile) >= 7 Then
                If InStr(aFile(7), vbTab) > 0 Then
                    aData = aFile(7).Split(vbTab)
                    txtSumme_3.Text = aData(0)       'Zu Überprüfungszwecken!
                End If
            End If

            ' CalcSummen has to run before ShowKontrollSummen because DoCreateXRechnung reads the
            ' charge base from lblSum_2, and CalcSummen sets that label.
            CalcSummen()
            ShowKontrollSummen()

        Catch ex As Exception
            MsgBox("Beim Öffnen / Einlesen der Daten ist ein unerwarteter Fehler aufgetreten!" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)

        End Try

    End Sub
    ''' <summary>
    ''' Formats a numeric string with the current culture's separators. In a German culture "1234,5"
    ''' becomes "1.234,50", or "1.234,5" with SkipDecimals. TriState.False makes negative values
    ''' carry a minus sign instead of parentheses.
    ''' </summary>
    Private Function FormatValue(ByVal sValue As String,
                         Optional ByVal Decimals As Integer = 2,
                         Optional ByVal GroupDigits As Boolean = True,
                         Optional ByVal SkipDecimals As Boolean = False,
                         Optional AllowNull As Boolean = False) As String
        '-------------------------------------------------------------------
        ' Beträge zur Anzeige formatieren
        ' sValue:           Zu formatierender Wert
        ' Decimals:         Anzahl der Nachkommastellen
        ' GroupDigits:      Tausenderpunkte einfügen
        ' SkipDecimals:     Abschließende Nullen in den Nachkommastellen streichen
        ' AllowNull:        Nullwerte ausgeben (sonst Leerstring)
        '-------------------------------------------------------------------
        Dim dValue As Double

        ' If CDbl cannot convert the string, dValue stays 0. The result is then an empty string,
        ' or a formatted zero when AllowNull is set.
        On Error Resume Next
        dValue = CDbl(sValue)
        On Error GoTo 0

        If dValue = 0 And Not AllowNull Then
            sValue = ""
        Else
            sValue = FormatNumber(dValue, Decimals, TriState.True, TriState.False, GroupDigits)
            If SkipDecimals And Decimals > 0 Then
                ' Trailing zeros are cut first, then a leftover comma, so "12,50" gives "12,5" and
                ' "3,00" gives "3". The Decimals > 0 guard keeps a whole number such as "100" from
                ' being cut to "1".
                Do While Strings.Right(sValue, 1) = "0"
                    sValue = Strings.Left(sValue, Len(sValue) - 1)
                Loop
                If Strings.Right(sValue, 1) = "," Then
                    sValue = Strings.Left(sValue, Len(sValue) - 1)
                End If
            End If
        End If
        FormatValue = sValue

    End Function
    ''' <summary>
    ''' Returns 0 for anything CDbl rejects, including empty text, so empty form fields count as
    ''' zero in every calculation. CDbl follows the current culture, so in a German culture
    ''' "1.234,56" reads as 1234.56.
    ''' </summary>
    Private Function GetValue(ByVal sValue As String) As Double
        '-------------------------------------------------------------------
        ' Wert aus einem String in eine Double-Variable überführen
        ' sValue:           Zu konvertierender Wert
        '-------------------------------------------------------------------
        Dim dValue As Double = 0

        Try
            dValue = CDbl(sValue)

        Catch ex As Exception

        End Try

        GetValue = dValue

    End Function
    ''' <summary>
    ''' Adds up the five position rows into lblSum_0 (before discounts), lblSum_1 (discounts) and
    ''' lblSum_2 (after discounts). The code never reads chkNetto, so the sums are net or gross only
    ''' according to how the prices were typed in.
    ''' </summary>
    Private Sub CalcSummen()
        '-----------------------------------------------------------------
        '   Netto-/Rabatt- und Brutto-Summen berechnen
        '-----------------------------------------------------------------
        Dim dBrutto As Double
        Dim dPosValue As Double
        Dim dRabatt As Double
        Dim dMenge As Double
        Dim dPrice As Double
        Dim dDiscount As Double
        Dim i As Integer

        For i = 0 To 4
            dMenge = GetValue(GetText("txtMenge", i))
            ' A row counts only when both quantity and price are non-zero. For example, quantity
            ' 3, price 19,99 and discount 10 give 59,97, a discount of 5,997 rounded to 6,00, and
            ' 53,97 after the discount. Math.Round rounds half to even by default, so a discount
            ' of exactly 0,125 becomes 0,12.
            If dMenge <> 0 Then
                dPrice = GetValue(GetText("txtPreis", i))
                dDiscount = GetValue(GetText("txtRabatt", i))
                If dPrice <> 0 Then
                    dPosValue = Math.Round(dMenge * dPrice, 2)
                    dBrutto += dPosValue
                    If dDiscount <> 0 Then
                        dDiscount = Math.Round(dPosValue / 100 * dDiscount, 2)
                        dPosValue -= dDiscount
                        dRabatt += dDiscount
                    End If
                End If
            End If
        Next
        ' AllowNull is passed so that a zero total shows as a formatted zero instead of an empty
        ' label.
        lblSum_0.Text = FormatValue(CStr(dBrutto), 2, True, False, True)
        lblSum_1.Text = FormatValue(CStr(dRabatt), 2, True, False, True)
        lblSum_2.Text = FormatValue(CStr(dBrutto - dRabatt), 2, True, False, True)

    End Sub
    ''' <summary>
    ''' Builds a norteRex.XRechnung from the form. With bOnlyKontrolle False it asks for a target
    ''' path, sends invoice, seller, customer, delivery, payment, positions, charges, attachments
    ''' and the total, and writes the file. With True it skips the dialog and all header data and
    ''' loads only the VAT rule, format, positions and charges for ShowKontrollSummen. It returns
    ''' False on cancel or at the first rejected call, after showing ErrCode and ErrText.
    ''' </summary>
    Private Function DoCreateXRechnung(Optional bOnlyKontrolle As Boolean = False) As Boolean
        '-----------------------------------------------------------------
        '   XRechnung erstellen
        '-----------------------------------------------------------------
        Dim bResult As Boolean
        Dim sFileName As String
        Dim sPath As String
        Dim aValue() As String
        Dim InvoiceData As norteRex.XRechnung.InvoiceData
        Dim SellerData As norteRex.XRechnung.SellerData
        Dim CustomerData As norteRex.XRechnung.CustomerData
        Dim DeliveryData As norteRex.XRechnung.DeliveryData
        Dim PaymentData As norteRex.XRechnung.PaymentData
        Dim ChargeData As norteRex.XRechnung.ChargeAllowance
        Dim AttData As norteRex.XRechnung.Attachment
        Dim Pos As norteRex.XRechnung.InvoicePos
        Dim i As Integer

        sFileName = ""

        If Not bOnlyKontrolle Then
            'Pfad ermitteln:
            sPath = StartPath & "xml\"

            'Datei auswählen:
            If Len(m_XmlFile) = 0 Then
                ' With no .dat file loaded, the proposed name comes from the invoice number in
                ' txtRechData_0. After saving, m_XmlFile holds the full chosen path, and the next
                ' save offers that path again.
                m_XmlFile = CleanFilename(txtRechData_0.Text & ".xml")
            End If
            sFileName = SaveFileDlg("XRechnung erstellen", m_XmlFile, sPath, "XRechnung (*.xml)|*.xml", ".xml")
            If Len(sFileName) = 0 Then Exit Function
            m_XmlFile = sFileName
        End If

        ' A new object on each call drops the positions and charges of earlier runs, so repeated
        ' control runs do not pile up.
        oXRechnung = New norteRex.XRechnung
        With oXRechnung
            ' m_Kleinunternehmer takes precedence, so CheckBox1 is ignored when it is set. When
            ' neither is set, VATRule is not touched.
            If m_Kleinunternehmer Then
                .SetProperty("VATRule", norteRex.XRechnung.XRVATRules.isVATsmallBusiness)
            Else
                If CheckBox1.Checked Then
                    .SetProperty("VATRule", norteRex.XRechnung.XRVATRules.isVATnotApplicable)
                End If
            End If

            'Format:
            .SetProperty("XmlFormat", CmbFormat.SelectedIndex)

            'Rechnungsdaten:
            If Not bOnlyKontrolle Then
                InvoiceData = New norteRex.XRechnung.InvoiceData
                With InvoiceData
                    .InvNo = txtRechData_0.Text
                    .InvDate = txtRechData_1.Text
                    .InvType = norteRex.XRechnung.XRInvoiceType.Rechnung
                    .CurrencyCode = "EUR"
                    .PaymentDate = txtRechData_7.Text
                    .DeliveryDate = txtRechData_2.Text
                    .BillingDateFrom = txtRechData_3.Text           'KRITERIUM NEU!!!
                    .BillingDateTo = txtRechData_4.Text                  'KRITERIUM NEU!!!
                    .OrderNo = txtRechData_6.Text
                    .BuyerReference = txtRechData_5.Text
                    .ProjectNo = txtRechData_8.Text
                    .SalesOrderID = txtRechData_9.Text
                End With
                bResult = .SetInvoiceData(InvoiceData)
                If Not bResult Then
                    MsgBox("SetInvoiceData" & vbCrLf &
                           "Rechnungsdaten - Fehler " & .ErrCode & vbCrLf &
                           .ErrText, MsgBoxStyle.Exclamation)
                    DoCreateXRechnung = False
                    Exit Function
                End If
            End If

            'Stammdaten (Absender):
            If Not bOnlyKontrolle Then

                SellerData = New norteRex.XRechnung.SellerData
                With SellerData
                    ' The master-data line kept by DataRead is split by tab and padded to 19
                    ' fields. Field 0 is not read here, and fields 1 to 14 map in order onto the
                    ' seller properties.
                    aValue = m_Stammdaten.Split(vbTab)
                    If UBound(aValue) < 18 Then ReDim Preserve aValue(18)
                    .SellerName = aValue(1)
                    .TradeName = aValue(2)
                    .PostalLine1 = aValue(3)
                    .PostalLine2 = aValue(4)
                    .PostalCountryCode = aValue(5)
                    .PostalZipCode = aValue(6)
                    .PostalCity = aValue(7)
                    .TradeNo = aValue(8)
                    .VATRegistrationID = aValue(9)
                    .TaxRegistrationNo = aValue(10)
                    .SellerEMail = aValue(11)
                    .ContactName = aValue(12)
                    .ContactEMail = aValue(13)
                    .ContactPhone = aValue(14)
                End With
                bResult = .SetSellerData(SellerData)
                If Not bResult Then
                    MsgBox("SetSellerData" & vbCrLf &
                           "Rechnungssteller - Fehler " & .ErrCode & vbCrLf &
                           .ErrText, MsgBoxStyle.Exclamation)
                    DoCreateXRechnung = False
                    Exit Function
                End If
            End If

            'Rechnungsempfänger:
            If Not bOnlyKontrolle Then

                CustomerData = New norteRex.XRechnung.CustomerData
                With CustomerData
                    .CustomerName = txtCustomer_0.Text
                    .TradeName = txtCustomer_1.Text
                    .DebitorNo = txtCustomer_3.Text
                    .VATRegistrationID = txtCustomer_2.Text
                    .CustomerEMail = txtCustomer_4.Text
                    .PostalLine1 = txtCustomer_5.Text
                    .PostalCountryCode = txtCustomer_6.Text
                    .PostalZipCode = txtCustomer_7.Text
                    .PostalCity = txtCustomer_8.Text
                End With
                bResult = .SetCustomerData(CustomerData)
                If Not bResult Then
                    MsgBox("SetCustomerData" & vbCrLf &
                           "Rechnungsempfänger - Fehler " & .ErrCode & vbCrLf &
                           .ErrText, MsgBoxStyle.Exclamation)
                    DoCreateXRechnung = False
                    Exit Function
                End If
            End If

            'Lieferanschrift:
            If Not bOnlyKontrolle Then

                ' Delivery data is sent only when CheckBox1 is checked. It copies the customer's
                ' name and postal fields, so the delivery address always equals the billing
                ' address.
                If CheckBox1.Checked Then
                    DeliveryData = New norteRex.XRechnung.DeliveryData()
                    With DeliveryData
                        .RecipientName = txtCustomer_0.Text
                        .PostalLine1 = txtCustomer_5.Text
                        .PostalCountryCode = txtCustomer_6.Text
                        .PostalZipCode = txtCustomer_7.Text
                        .PostalCity = txtCustomer_8.Text
                    End With
                    bResult = .SetDeliveryData(DeliveryData)
                    If Not bResult Then
                        MsgBox("SetDeliveryData" & vbCrLf &
                               "Lieferanschrift - Fehler " & .ErrCode & vbCrLf &
                               .ErrText, MsgBoxStyle.Exclamation)
                        DoCreateXRechnung = False
                        Exit Function
                    End If
                End If
            End If

            'Zahlungsdetails:
            If Not bOnlyKontrolle Then

                PaymentData = New norteRex.XRechnung.PaymentData
                With PaymentData
                    ' chkZW_0 selects payment means code 58, SEPA credit transfer, with account
                    ' name, IBAN, BIC and usage text from txtZahlung_0 to 3. Otherwise the code is
                    ' 59, SEPA direct debit, with IBAN, BIC, mandate reference and creditor ID
                    ' from txtZahlung_5 to 8. txtZahlung_4 is the payment term in both cases.
                    If chkZW_0.Checked Then
                        .Code = "58"
                        .AccountName = txtZahlung_2.Text
                        .IBAN = txtZahlung_0.Text
                        .BIC = txtZahlung_1.Text
                        .UsageDescr = txtZahlung_3.Text
                    Else
                        .Code = "59"
                        .IBAN = txtZahlung_8.Text
                        .BIC = txtZahlung_7.Text
                        .MandateRef = txtZahlung_6.Text
                        .CdtrId = txtZahlung_5.Text
                    End If
                    .PaymentTerm = txtZahlung_4.Text
                End With
                bResult = .SetPaymentData(PaymentData)
                If Not bResult Then
                    MsgBox("SetPaymentData" & vbCrLf &
                           "Zahlungsdetails - Fehler " & .ErrCode & vbCrLf &
                           .ErrText, MsgBoxStyle.Exclamation)
                    DoCreateXRechnung = False
                    Exit Function
                End If
            End If


            '-Positionen-----------------------------------------------------------------
            For i = 0 To 4
                ' A position object is filled for every row, but only rows with a non-zero
                ' quantity and a non-empty article name reach AddPosition. Empty rows are skipped
                ' without error.
                Pos = New norteRex.XRechnung.InvoicePos
                With Pos
                    .Quantity = GetValue(GetText("txtMenge", i))
                    .ArticleNo = GetText("txtArtNr", i)
                    .ArticleName = GetText("txtArtBez", i)
                    ' chkNetto decides whether the price goes in as net or gross per unit, and the
                    ' other price property is left unset.
                    If chkNetto.Checked Then
                        .PricePerUnitNet = GetValue(GetText("txtPreis", i))  'Preis netto
                    Else
                        .PricePerUnitGross = GetValue(GetText("txtPreis", i))  'Preis brutto
                    End If
                    .TaxPercentage = GetValue(GetText("txtSteuer", i))
                    ' A tax rate of 0 selects category "Z", and any other rate selects "S".
                    .TaxCategoryCode = IIf(.TaxPercentage = 0, "Z", "S")
                    .DiscountPercentage = GetValue(GetText("txtRabatt", i))
                    .ArticleDescr = GetText("txtArtText", i)
                    ' Choose counts from 1, hence the +2. No selection (-1) gives "", index 0
                    ' gives "C62", 1 gives "HUR" and 2 gives "XPK". Any higher index makes Choose
                    ' return Nothing.
                    .UnitCode = Choose(GetSelectedIndex("cmbEinheit", i) + 2, "", "C62", "HUR", "XPK")
                End With
                If Pos.Quantity <> 0 And Len(Pos.ArticleName) > 0 Then
                    bResult = .AddPosition(Pos)
                    If Not bResult Then
                        MsgBox("AddPosition" & vbCrLf &
                               "Position " & i + 1 & " - Fehler " & .ErrCode & vbCrLf &
                               .ErrText, MsgBoxStyle.Exclamation)
                        Exit For
                    End If
                End If
            Next
            '-----------------------------------------------------------------------------

            'Nachlass/Aufschlag:
            If bResult Then
                ' Charges and every later step depend on bResult. In a full run it is True from
                ' SetPaymentData unless an AddPosition failed. In a control run it starts False
                ' and becomes True only when at least one position was added, so with no positions
                ' no charge is sent.
                For i = 0 To 1
                    ' Only a positive percentage creates a charge, and the state of Check2 goes in
                    ' as the Indicator.
                    If GetValue(GetText("txtNachlassProz", i)) > 0 Then
                        ChargeData = New norteRex.XRechnung.ChargeAllowance
                        With ChargeData
                            .Indicator = GetChecked("Check2", i)                        'KRITERIUM NEU
                            .ReasonText = GetText("txtNachlassGrund", i)
                            .Percentage = GetValue(GetText("txtNachlassProz", i))     'KRITERIUM NEU
                            ' An "*" in the tax field sends category "*" with no base and no rate.
                            ' Otherwise the base is lblSum_2 from CalcSummen, parsed back by
                            ' GetValue and passed as net or gross to match the position prices.
                            If GetText("txtNachlassUSt", i) = "*" Then
                                .TaxCategoryCode = "*"
                            Else
                                If chkNetto.Checked Then
                                    .BaseNet = GetValue(lblSum_2.Text)
                                Else
                                    .BaseGross = GetValue(lblSum_2.Text)        'Aus auslösendem Betrag oder Basis
                                End If
                                .TaxPercentage = GetValue(GetText("txtNachlassUSt", i))
                                .TaxCategoryCode = IIf(.TaxPercentage = 0, "Z", "S")
                            End If
                        End With
                        bResult = .AddCharge(ChargeData)
                        If Not bResult Then
                            MsgBox("AddCharge" & vbCrLf &
                                   "Nachlass/Aufschlag " & i + 1 & " - Fehler " & .ErrCode & vbCrLf &
                                   .ErrText, MsgBoxStyle.Exclamation)
                            Exit For
                        End If
                    End If
                Next

                'Attachments:
                If Not bOnlyKontrolle Then
                    For i = 0 To 1
                        ' A slot whose Tag is empty or unset is skipped. Len of Nothing is 0, so a
                        ' button that was never used causes no error here.
                        If Len(GetTag("cmdAttach", i)) > 0 Then
                            AttData = New norteRex.XRechnung.Attachment()
                            With AttData
                                .Filename = GetTag("cmdAttach", i)
                                .ID = GetText("txtAnlage", i)
                                .Description = GetText("txtAnlageText", i)
                            End With
                            bResult = .AddAttachment(AttData)
                            If Not bResult Then
                                MsgBox("AddAttachment" & vbCrLf &
                                       "Anlagen " & i + 1 & " - Fehler " & .ErrCode & vbCrLf &
                                       .ErrText, MsgBoxStyle.Exclamation)
                                Exit For
                            End If
                        End If
                    Next
                End If

                'Rechnungssumme:
                If Not bOnlyKontrolle Then
                    'Bei der Konvertierung in das UN/CEFACT-Format wird zunächst die Rechnungs-Bruttosumme
                    'berechnet. Aufgrund von Differenzbeträgen bei der Berechnung von Rabatten und Zu-oder
                    'Abschlägen mit Steuersätzen kann es partiell zu leichten Abweichungen in der Summie-
                    'rung mit den Detailposten kommen.
                    'Aufgrund dieser Abweichungen wird die Bruttosumme aber zurückgewiesen. Es muss dann
                    'durch den Anwender geprüft werden, ob der als Bruttosumme von sev.XRechnung berech-
                    'nete Betrag rundungsbedingt abweicht.
                    'Neuberechnung, falls von Existenzprüfung zurückgewiesen, im Fehlerfall!
                    .SetProperty("InvTotalAmount", GetValue(txtSumme_3.Text))

                    'XRechnung anlegen:
                    bResult = .CreateFile(sFileName)
                    ' By this point CreateFile has written to the path from the save dialog and
                    ' has received txtSumme_3 as InvTotalAmount, which is 0 when that field is
                    ' empty. Its result becomes the return value.
                    If Not bResult Then
                        MsgBox("CreateFile" & vbCrLf &
                               "Fehler " & .ErrCode & vbCrLf &
                               .ErrText, MsgBoxStyle.Exclamation)
                    End If

                End If
            End If
        End With

        ' ShowKontrollSummen ignores this return value and calls DoCalc either way.
        DoCreateXRechnung = bResult

    End Function
    ''' <summary>
    ''' Reads a TextBox by name, and an Index of 0 or more turns the name into, for example,
    ''' "txtMenge_2". Controls.Find also searches nested containers. A missing name makes the (0)
    ''' index throw, and a control of another type fails the cast to TextBox. The other Get and Set
    ''' helpers use the same lookup.
    ''' </summary>
    Private Function GetText(ByVal ControlName As String,
                         Optional ByVal Index As Integer = -1) As String
        Dim oControl As TextBox

        'Index auswerten, falls Textbox Member eines Control-Arrays ist:
        If Index >= 0 Then
            ControlName = ControlName & "_" & Index
        End If

        'TextBox initialisieren:
        oControl = Controls.Find(ControlName, True)(0)

        'Text auslesen:
        GetText = oControl.Text

    End Function
    ''' <summary>
    ''' Returns the Tag converted to String, and an unset Tag gives Nothing, which Len treats as 0.
    ''' </summary>
    Private Function GetTag(ByVal ControlName As String,
                         Optional ByVal Index As Integer = -1) As String
        Dim oControl As Control

        'Index auswerten, falls Textbox Member eines Control-Arrays ist:
        If Index >= 0 Then
            ControlName = ControlName & "_" & Index
        End If

        'Control initialisieren:
        oControl = Controls.Find(ControlName, True)(0)

        'Tag auslesen:
        GetTag = oControl.Tag

    End Function
    ''' <summary>
    ''' Returns -1 when the ComboBox has no selection, which DoCreateXRechnung maps to an empty unit
    ''' code.
    ''' </summary>
    Private Function GetSelectedIndex(ByVal ControlName As String,
                         Optional ByVal Index As Integer = -1) As Integer
        Dim oControl As ComboBox

        'Index auswerten, falls Control Member eines Control-Arrays ist:
        If Index >= 0 Then
            ControlName = ControlName & "_" & Index
        End If

        'Control initialisieren:
        oControl = Controls.Find(ControlName, True)(0)

        'Index auslesen:
        GetSelectedIndex = oControl.SelectedIndex

    End Function
    ''' <summary>
    ''' Used for the Check2_n charge flags, and the cast requires a CheckBox.
    ''' </summary>
    Private Function GetChecked(ByVal ControlName As String,
                         Optional ByVal Index As Integer = -1) As Boolean
        Dim oControl As CheckBox

        'Index auswerten, falls Control Member eines Control-Arrays ist:
        If Index >= 0 Then
            ControlName = ControlName & "_" & Index
        End If

        'Control initialisieren:
        oControl = Controls.Find(ControlName, True)(0)

        'Status auslesen:
        GetChecked = oControl.Checked

    End Function
    ''' <summary>
    ''' Assigning Nothing, as padded fields from DataRead do, leaves the TextBox empty.
    ''' </summary>
    Private Sub SetText(ByVal ControlName As String,
                        ByVal Value As String,
                         Optional ByVal Index As Integer = -1)
        Dim oControl As TextBox

        'Index auswerten, falls Control Member eines Control-Arrays ist:
        If Index >= 0 Then
            ControlName = ControlName & "_" & Index
        End If

        'Control initialisieren:
        oControl = Controls.Find(ControlName, True)(0)

        'Text setzen:
        oControl.Text = Value

    End Sub
    ''' <summary>
    ''' Stores the attachment path as a String in Tag, and GetTag reads it back.
    ''' </summary>
    Private Sub SetTag(ByVal ControlName As String,
                        ByVal Value As String,
                         Optional ByVal Index As Integer = -1)
        Dim oControl As Control

        'Index auswerten, falls Control Member eines Control-Arrays ist:
        If Index >= 0 Then
            ControlName = ControlName & "_" & Index
        End If

        'Control initialisieren:
        oControl = Controls.Find(ControlName, True)(0)

        'Tag setzen:
        oControl.Tag = Value

    End Sub
    ''' <summary>
    ''' A value of -1 clears the selection. A value at or past the item count throws, which
    ''' DataRead's handler reports.
    ''' </summary>
    Private Function SetSelectedIndex(ByVal ControlName As String,
                        ByVal Value As Integer,
                         Optional ByVal Index As Integer = -1) As Integer
        Dim oControl As ComboBox

        'Index auswerten, falls Control Member eines Control-Arrays ist:
        If Index >= 0 Then
            ControlName = ControlName & "_" & Index
        End If

        'Control initialisieren:
        oControl = Controls.Find(ControlName, True)(0)

        'Index setzen:
        oControl.SelectedIndex = Value

    End Function
    ''' <summary>
    ''' DataRead uses this for the Check2_n charge flags it reads from the file.
    ''' </summary>
    Private Sub SetChecked(ByVal ControlName As String,
                        ByVal Value As Boolean,
                         Optional ByVal Index As Integer = -1)
        Dim oControl As CheckBox

        'Index auswerten, falls Control Member eines Control-Arrays ist:
        If Index >= 0 Then
            ControlName = ControlName & "_" & Index
        End If

        'Control initialisieren:
        oControl = Controls.Find(ControlName, True)(0)

        'Status setzen:
        oControl.Checked = Value

    End Sub
    ''' <summary>
    ''' Rebuilds the invoice in control mode so that the library's own calculation supplies the net,
    ''' tax and gross totals in txtSumme_0 to 2. txtSumme_3, the expected total, is left as it is.
    ''' Runs after loading, on CheckBox1 changes and from Button5.
    ''' </summary>
    Private Sub ShowKontrollSummen()
        '-----------------------------------------------------------------
        '   Hilfsfunktion: Ausgabe der Summen zur Kontrolle
        '-----------------------------------------------------------------

        'Rechnungskalkulation:
        DoCreateXRechnung(True)
        ' DoCalc works on the object DoCreateXRechnung has just created, which holds only the
        ' positions and charges it accepted.
        oXRechnung.DoCalc()

        'Summen anzeigen:
        txtSumme_0.Text = FormatValue(CStr(oXRechnung.XRInvoiceSum().SumInvoiceNet), 2, True, False, True)
        txtSumme_1.Text = FormatValue(CStr(oXRechnung.XRInvoiceSum().SumInvoiceTax), 2, True, False, True)
        txtSumme_2.Text = FormatValue(CStr(oXRechnung.XRInvoiceSum().SumInvoiceGross), 2, True, False, True)

    End Sub

    ''' <summary>
    ''' Only the column caption changes. Prices already entered are not converted, and totals are
    ''' not recalculated until the next ShowKontrollSummen.
    ''' </summary>
    Private Sub chkNetto_CheckedChanged(sender As Object, e As EventArgs) Handles chkNetto.CheckedChanged
        Label20.Text = IIf(chkNetto.Checked, "Preis Netto", "Preis Brutto")
    End Sub

    ''' <summary>
    ''' Checking the box disables the tax-rate fields of all five positions and both charges. Their
    ''' values stay and DoCreateXRechnung still reads them. Totals are refreshed because the VAT
    ''' rule depends on CheckBox1.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        '-----------------------------------------------------------------
        '   Steuerfelder nur freigeben, falls keine Kleinunternehmerregelung
        '-----------------------------------------------------------------
        txtSteuer_0.Enabled = Not CheckBox1.Checked
        txtSteuer_1.Enabled = Not CheckBox1.Checked
        txtSteuer_2.Enabled = Not CheckBox1.Checked
        txtSteuer_3.Enabled = Not CheckBox1.Checked
        txtSteuer_4.Enabled = Not CheckBox1.Checked

        txtNachlassUSt_0.Enabled = Not CheckBox1.Checked
        txtNachlassUSt_1.Enabled = Not CheckBox1.Checked

        'Summen bereinigen:
        ShowKontrollSummen()
    End Sub

    ''' <summary>
    ''' The Tag holds the full path of the last chosen file, and its folder and name preselect the
    ''' dialog. sPath_Attach is shared with cmdAttach_1_Click, so both buttons open the folder last
    ''' used by either one. After a choice only the name is shown in txtAnlage_0, while
    ''' AddAttachment gets the full path from the Tag.
    ''' </summary>
    Private Sub cmdAttach_0_Click(sender As Object, e As EventArgs) Handles cmdAttach_0.Click
        '-----------------------------------------------------------------
        '   Attachment auswählen
        '-----------------------------------------------------------------
        Dim sAtt As String
        Dim sFilter As String

        sFilter = "PDF-Datei (*.pdf)|*.pdf|Bilddatei (*.jpg;*.jpeg;*.png)|*.jpg;*.jpeg;*.png|Excel-Datei (*.xlsx)|*.xlsx"

        sAtt = CStr(cmdAttach_0.Tag)
        If Len(sAtt) > 0 Then
            sPath_Attach = Strings.Left(sAtt, InStrRev(sAtt, "\") - 1)
            sAtt = Mid(sAtt, InStrRev(sAtt, "\") + 1)
        End If

        sAtt = OpenFileDlg("Anhang auswählen", sAtt, sPath_Attach, sFilter, "")

        If Len(sAtt) > 0 Then
            sPath_Attach = Strings.Left(sAtt, InStrRev(sAtt, "\") - 1)
            cmdAttach_0.Tag = sAtt
            txtAnlage_0.Text = Mid(sAtt, InStrRev(sAtt, "\") + 1)
        End If
    End Sub

    ''' <summary>
    ''' Same as cmdAttach_0_Click, but for slot 1, with its Tag and txtAnlage_1.
    ''' </summary>
    Private Sub cmdAttach_1_Click(sender As Object, e As EventArgs) Handles cmdAttach_1.Click
        '-----------------------------------------------------------------
        '   Attachment auswählen
        '-----------------------------------------------------------------
        Dim sAtt As String
        Dim sFilter As String

        sFilter = "PDF-Datei (*.pdf)|*.pdf|Bilddatei (*.jpg;*.jpeg;*.png)|*.jpg;*.jpeg;*.png|Excel-Datei (*.xlsx)|*.xlsx"

        sAtt = CStr(cmdAttach_1.Tag)
        If Len(sAtt) > 0 Then
            sPath_Attach = Strings.Left(sAtt, InStrRev(sAtt, "\") - 1)
            sAtt = Mid(sAtt, InStrRev(sAtt, "\") + 1)
        End If

        sAtt = OpenFileDlg("Anhang auswählen", sAtt, sPath_Attach, sFilter, "")

        If Len(sAtt) > 0 Then
            sPath_Attach = Strings.Left(sAtt, InStrRev(sAtt, "\") - 1)
            cmdAttach_1.Tag = sAtt
            txtAnlage_1.Text = Mid(sAtt, InStrRev(sAtt, "\") + 1)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the control totals on demand from the current field values.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ShowKontrollSummen()
    End Sub


End Class
