' Fills the invoice entry form with sample data on load, keeps the two payment-method checkboxes
' mutually exclusive, and writes the form contents to a .dat text file. The tab-separated
' master-data string m_Stammdaten is shared state. The load handler seeds it, the Button1 dialog
' may replace it, ShowBankverbindung reads bank fields and the small-business flag from it, and
' DataSave stores it as the first record. ShowBankverbindung must be called again whenever the
' string changes so that the payment fields match it.
Imports norteRex.XRechnung

Partial Public Class frmXRCreate
    Inherits System.Windows.Forms.Form

    Private Sub frmXRCreate_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' ### Handling wegen Designänderungen

        Panel2.Location = Panel1.Location

        With CmbFormat
            .Items.Add("UBL")
            .Items.Add("CII")
            .SelectedIndex = 0

        End With

        Dim i As Integer
        Dim cmb As ComboBox

        For i = 0 To 4
            ' Find with True also searches nested containers; the (0) index throws if any of
            ' cmbEinheit_0 to cmbEinheit_4 is missing.
            cmb = Me.Controls.Find("cmbEinheit_" & i, True)(0)
            With cmb
                .Items.Add("Stck.")
                .Items.Add("Std.")
                .Items.Add("Paket")
            End With
        Next i

        '### Testdaten

        ' Stammdaten Testdaten 
        m_Stammdaten = "0" & vbTab & _
            "Max Mustermann" & vbTab & _
            "Beispiel Software" & vbTab & _
            "Musterweg 1" & vbTab & _
            "" & vbTab & _
            "DE" & vbTab & _
            "10115" & vbTab & _
            "Musterstadt" & vbTab & _
            "" & vbTab & _
            "DE 123 456 789" & vbTab & _
            "123/456/78901" & vbTab & _
            "info@beispiel-software.example" & vbTab & _
            "Max Mustermann" & vbTab & _
            "info@beispiel-software.example" & vbTab & _
            "01234/567890" & vbTab & _
            "DE00 0000 0000 0000 0000 00" & vbTab & _
            "TESTDEFFXXX" & vbTab & _
            "Max Mustermann" & vbTab & _
            "DE98ZZZ09999999999" & vbTab

        ' If the box was not already checked, this raises chkZW_0_CheckedChanged, which shows
        ' Panel1 and sets the payment-terms text.
        chkZW_0.Checked = True
        ShowBankverbindung()

        ' Checks / Zahlungsbedingungen
        txtZahlung_3.Text = "RechNr. 10056-24, KdNr. 12345"
        txtZahlung_6.Text = "12345-10056"

        ' Kunde
        txtCustomer_0.Text = "Musterhandels AG"
        txtCustomer_3.Text = "12345"
        txtCustomer_4.Text = "info@musterhandels-ag.example"
        txtCustomer_5.Text = "Hauptstraße 1"
        txtCustomer_6.Text = "DE"
        txtCustomer_7.Text = "10115"
        txtCustomer_8.Text = "Musterstadt OT Beispieldorf"

        ' Rechnungsdaten
        txtRechData_0.Text = "10056-24" ' Rechnungs-Nr.
        txtRechData_1.Text = Format(Now, "dd.MM.yyyy")
        txtRechData_2.Text = Format(Now, "dd.MM.yyyy")
        txtRechData_5.Text = "Leitweg-ID"
        ' The due date is 14 days after today, matching the 14-day text that chkZW_0 writes.
        txtRechData_7.Text = Format(DateAdd("d", 14, Now), "dd.MM.yyyy")

        ' Positionen
        txtMenge_0.Text = FormatValue(1, 3, True, False, False)
        txtArtNr_0.Text = "123.456"
        txtArtBez_0.Text = "sevXRechnung 1.0 Standard"
        txtPreis_0.Text = FormatValue(209.24R, 2, True, False, False)
        txtSteuer_0.Text = FormatValue(19, 2, False, True, False)
        txtArtText_0.Text = "Entwicklerkomponente für VB.NET"
        cmbEinheit_0.SelectedIndex = 0
        ' Nachlass / Nachschlag
        txtNachlassProz_0.Text = FormatValue(10, 2, False, False, False)
        txtNachlassGrund_0.Text = "Einführungspreis"
        txtNachlassUSt_0.Text = "*"

        ' These run after the sample rows are filled so that they see those values.
        Call CalcSummen()
        Call ShowKontrollSummen()

    End Sub

    ''' <summary>
    ''' The dialog gets the current string; only a dialog that was not cancelled replaces it and
    ''' refreshes the bank fields. ShowDialog hides the form rather than closing it, hence the
    ''' explicit Close.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim frm As New frmStammdaten

        frm.Data = m_Stammdaten

        frm.ShowDialog()

        If frm.Cancel = False Then
            m_Stammdaten = frm.Data
            ShowBankverbindung()
        End If

        frm.Close()
        frm = Nothing

    End Sub

    ''' <summary>
    ''' The two handlers mirror each other and keep exactly one payment way checked. Example:
    ''' unchecking chkZW_0 hides Panel1 and sets chkZW_1, which re-enters chkZW_1_CheckedChanged;
    ''' that call shows Panel2, takes neither branch, and writes the direct-debit text.
    ''' </summary>
    Private Sub chkZW_0_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkZW_0.CheckedChanged

        Panel1.Visible = chkZW_0.Checked

        If (chkZW_0.Checked = False And chkZW_1.Checked = False) Then
            chkZW_1.Checked = True
        ElseIf (chkZW_0.Checked = True And chkZW_1.Checked = True) Then
            chkZW_1.Checked = False
        End If

        ' Only the box that is checked writes txtZahlung_4, so the text follows the current
        ' payment way.
        If chkZW_0.Checked Then
            txtZahlung_4.Text = "Zahlbar innerhalb 14 Tage netto, ohne Abzug."
        End If

    End Sub

    Private Sub chkZW_1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkZW_1.CheckedChanged

        Panel2.Visible = chkZW_1.Checked

        If (chkZW_1.Checked = False And chkZW_0.Checked = False) Then
            chkZW_0.Checked = True
        ElseIf (chkZW_1.Checked = True And chkZW_0.Checked = True) Then
            chkZW_0.Checked = False
        End If

        If chkZW_1.Checked Then
            txtZahlung_4.Text = "Der Rechnungsbetrag wird per SEPA-Lastschrift eingezogen."
        End If

    End Sub

    Private Sub ShowBankverbindung()

        Dim data As String()

        If Len(m_Stammdaten) > 0 Then
            data = m_Stammdaten.Split(vbTab)

            ' Padding to 19 elements keeps indexes 15 to 18 in range for shorter strings; padded
            ' elements are Nothing and give empty text boxes. The sample string has 19
            ' tab-terminated fields, so Split gives 20 elements and no padding is needed.
            If UBound(data) < 18 Then
                ReDim Preserve data(18)
            End If

            Me.txtZahlung_0.Text = data(15) ' IBAN
            Me.txtZahlung_1.Text = data(16)
            Me.txtZahlung_2.Text = data(17)
            Me.txtZahlung_5.Text = data(18)

            ' Field 0 equal to "1" sets the flag; the sample "0" leaves it False.
            m_Kleinunternehmer = (data(0) = "1")

        End If

    End Sub

    ''' <summary>
    ''' Writes eight CRLF-separated lines: master data, customer, invoice data, positions,
    ''' discounts, attachments, payment terms and a sum. Fields are tab-terminated, and position,
    ''' discount and attachment subfields are joined with "~". Tabs inside free text become spaces
    ''' so that splitting on tabs keeps the field count.
    ''' </summary>
    Private Sub DataSave()

        Dim str As String
        Dim data() As String ' Array
        Dim path As String ' Verzeichnis
        Dim file As String ' Dateiname
        Dim val As String ' Wert

        file = ""
        data = New String(7) {}
        path = StartPath & "data\"

        If Len(m_XmlFile) > 0 Then
            ' Derives the proposed name from the XML file name, e.g. "...\10056-24.xml" becomes
            ' "10056-24.dat".
            file = Replace$(Mid$(m_XmlFile, InStrRev(m_XmlFile, "\") + 1), ".xml", ".dat")
        End If

        If Len(file) = 0 Then
            file = CleanFilename(txtRechData_0.Text & ".dat")
        End If

        file = SaveFileDlg("Daten speichern", file, path, "XRechnung Daten (*.dat)|*.dat", ".dat")

        ' Len used as a condition: an empty returned name skips saving.
        If Len(file) Then
            data(0) = m_Stammdaten ' Stammdaten
            ' Checks / Zahlung
            data(1) = IIf(Me.CheckBox1.Checked, "1", "0") & vbTab
            Dim i As Integer
            For i = 0 To 8

                val = GetText("txtCustomer", i)
                data(1) = data(1) & Replace(val, vbTab, " ") & vbTab
            Next i
            ' data(2) starts as Nothing, which the & operator treats as an empty string.
            For i = 0 To 9

                val = GetText("txtRechData", i)
                data(2) = data(2) & Replace(val, vbTab, " ") & vbTab
            Next i

            data(3) = IIf(Me.chkNetto.Checked, "1", "0") & vbTab
            For i = 0 To 4

                data(3) = data(3) & GetText("txtMenge", i) & "~"
                data(3) = data(3) & Replace(GetText("txtArtNr", i), vbTab, " ") & "~"
                data(3) = data(3) & Replace(GetText("txtArtBez", i), vbTab, " ") & "~"
                data(3) = data(3) & GetText("txtPreis", i) & "~"
                data(3) = data(3) & GetText("txtSteuer", i) & "~"
                data(3) = data(3) & GetText("txtRabatt", i) & "~"
                data(3) = data(3) & Replace(GetText("txtArtText", i), vbTab, " ") & "~"
                ' The stored index is shifted by one, so the first unit is saved as 1 and a
                ' returned -1 as 0.
                data(3) = data(3) & (GetSelectedIndex("cmbEinheit", i) + 1) & vbTab
            Next i

            data(4) = IIf(Me.Check2_0.Checked, "1", "0") & "~" & Replace(Me.txtNachlassProz_0.Text & "~" & Me.txtNachlassGrund_0.Text & "~" & Me.txtNachlassUSt_0.Text, vbTab, " ") & vbTab
            data(4) = data(4) & IIf(Me.Check2_1.Checked, "1", "0") & "~" & Replace(Me.txtNachlassProz_1.Text & "~" & Me.txtNachlassGrund_1.Text & "~" & Me.txtNachlassUSt_1.Text, vbTab, " ") & vbTab
            ' The button Tag is written without tab replacement.
            data(5) = Me.cmdAttach_0.Tag & "~" & Replace(Me.txtAnlage_0.Text & "~" & Me.txtAnlageText_0.Text, vbTab, " ") & vbTab
            data(5) = data(5) & Me.cmdAttach_1.Tag & "~" & Replace(Me.txtAnlage_1.Text & "~" & Me.txtAnlageText_1.Text, vbTab, " ") & vbTab

            ' Zahlungsbedingungen
            data(6) = IIf(Me.chkZW_0.Checked, "1", "0") & vbTab & IIf(Me.chkZW_1.Checked, "1", "0") & vbTab
            For i = 0 To 8

                val = GetText("txtZahlung", i)
                data(6) = data(6) & Replace(val, vbTab, " ") & vbTab
            Next i
            data(7) = Me.txtSumme_3.Text & vbTab

            str = Join(data, vbCrLf)
            Try
                ' WriteAllText overwrites an existing file. Write errors are shown in a message
                ' box and not passed on to the caller.
                System.IO.File.WriteAllText(file, str)
            Catch ex As Exception
                MsgBox("Beim Speichern der Daten ist ein unerwarteter Fehler aufgetreten!" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End If

    End Sub
End Class
