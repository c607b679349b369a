' Jobs D4-D7 of the demo program, run through frmXRCreate and Sub Main; file dialogs and message
' boxes are answered by Dialogs.Run in the order they come up (first: the licence box of DoInit).
Imports System.Xml.Linq
Imports XRechnung.Demo

Public Class DemoDataTests

    Private Shared Function Folder(name As String) As String
        ' CreateDirectory returns the existing folder unchanged if it is already there, so
        ' repeated calls are harmless.
        Return Directory.CreateDirectory(Path.Combine(Application.StartupPath, name)).FullName
    End Function

    ''' <summary>Full path of a file in data/, xml/ or html/ beside the exe, deleted first.</summary>
    Private Shared Function Fresh(sub_ As String, name As String) As String
        Dim p = Path.Combine(Folder(sub_), name)
        ' File.Delete does nothing when the file is missing, so the first run needs no special
        ' case.
        File.Delete(p)
        Return p
    End Function

    Private Shared Function Pdf(name As String) As String
        Dim p = Path.Combine(Path.GetTempPath(), name)
        ' Writes only a PDF header and end marker, enough for a file picked as a .pdf attachment.
        File.WriteAllText(p, "%PDF-1.4" & vbLf & "%%EOF" & vbLf)
        Return p
    End Function

    ''' <summary>Shows the main form with its sample invoice and hands it to the body.</summary>
    Private Shared Sub WithForm(body As Action(Of frmXRCreate), ParamArray answers() As String)
        Dialogs.Run(Sub()
                        Module1.DoInit()
                        Using f As New frmXRCreate
                            f.Show()
                            Application.DoEvents()
                            body(f)
                        End Using
                    End Sub, {"OK"}.Concat(answers).ToArray())
    End Sub

    ''' <summary>Moves the focus into the box, sets its text and leaves it, as a user would.</summary>
    Private Shared Sub Edit(f As Form, box As TextBox, text As String, nextBox As Control)
        f.ActiveControl = box
        box.Text = text
        f.ActiveControl = nextBox       ' Mono validates on this change of the active control
    End Sub

    ''' <summary>Name=value of every named box, check box, combo box and attachment button.</summary>
    Private Shared Function Fields(f As Form) As String()
        ' Controls with an empty name are skipped, and any other control type maps to Nothing and
        ' is filtered out; the order follows AllControls, so two forms can be compared as arrays.
        Return Dialogs.AllControls(f).Where(Function(c) c.Name.Length > 0).Select(Function(c) As String
            If TypeOf c Is CheckBox Then Return c.Name & "=" & CType(c, CheckBox).Checked
            If TypeOf c Is ComboBox Then Return c.Name & "=" & CType(c, ComboBox).SelectedIndex
            If TypeOf c Is TextBox Then Return c.Name & "=" & c.Text
            ' For attachment buttons the Tag, not the text, is recorded, since the attached file's
            ' path is kept there.
            If c.Name.StartsWith("cmdAttach") Then Return c.Name & "=" & CStr(c.Tag)
            Return Nothing
        End Function).Where(Function(s) s IsNot Nothing).ToArray()
    End Function

    Private Shared Function Values(xmlFile As String, localName As String) As String()
        ' Matches on the local name only, so one query covers both UBL and CII namespaces; results
        ' come in document order.
        Return XDocument.Load(xmlFile).Descendants().Where(Function(e) e.Name.LocalName = localName).
            Select(Function(e) e.Value).ToArray()
    End Function

    <Fact>
    Public Sub SaveThenLoadDataFile_EveryFieldComesBack_TwoLineFileGivesFormatMessage()
        Dim saved As String() = Nothing, loaded As String() = Nothing
        ' The sample invoice's own name "10056-24.dat" is removed both in data/ and in the working
        ' directory, so the check below proves no dialog saved under it.
        Fresh("data", "d45.dat") : Fresh("data", "10056-24.dat") : File.Delete("10056-24.dat")
        ' A file of just two lines serves as the unreadable input for the last load.
        File.WriteAllText(Fresh("data", "zwei.dat"), "nur" & vbCrLf & "zwei Zeilen")
        WithForm(Sub(f)
                     f.txtCustomer_1.Text = "Test & Partner"
                     f.CheckBox1.Checked = True
                     f.txtRechData_6.Text = "B-77"
                     ' Quantities and amounts are typed in the German form with a comma decimal,
                     ' as a user would enter them.
                     f.txtMenge_1.Text = "2,000" : f.txtArtNr_1.Text = "A-2" : f.txtArtBez_1.Text = "Handbuch"
                     f.txtSteuer_1.Text = "7" : f.txtRabatt_1.Text = "3" : f.cmbEinheit_1.SelectedIndex = 2
                     Edit(f, f.txtPreis_1, "5", f.txtSteuer_1)      ' leaving the price box sums the rows
                     f.chkNetto.Checked = False
                     f.txtNachlassProz_1.Text = "2" : f.txtNachlassGrund_1.Text = "Skonto" : f.txtNachlassUSt_1.Text = "19" : f.Check2_1.Checked = True
                     f.cmdAttach_0.Tag = "C:\Belege\lieferschein.pdf" : f.txtAnlage_0.Text = "lieferschein.pdf" : f.txtAnlageText_0.Text = "Lieferschein"
                     f.chkZW_1.Checked = True : f.txtZahlung_8.Text = "DE02120300000000202051" : f.txtZahlung_7.Text = "BYLADEM1001"
                     f.txtSumme_3.Text = "229,00"
                     f.cmdAttach_0.PerformClick()                    ' both dialogs cancelled over a proposed name
                     f.Button2.PerformClick()
                     f.Button5.PerformClick()
                     ' Captured after the earlier clicks, and before the final save, so the later
                     ' comparison covers exactly what that save writes.
                     saved = Fields(f)
                     f.Button2.PerformClick()                        ' Daten speichern
                     ' A second, fresh form loads the file, so every value in loaded has come from
                     ' the file and not from the first form.
                     Using g As New frmXRCreate
                         g.Show()
                         g.Button3.PerformClick()                    ' Daten laden
                         loaded = Fields(g)
                         g.Button3.PerformClick()                    ' a file not in the format
                     End Using
                 End Sub, "", "", "d45.dat", "d45.dat", "zwei.dat", "OK")
        Assert.Contains("txtCustomer_1=Test & Partner", saved)
        Assert.Contains("cmdAttach_0=C:\Belege\lieferschein.pdf", saved)
        Assert.False(File.Exists(Path.Combine(Folder("data"), "10056-24.dat")) OrElse File.Exists("10056-24.dat"))
        Assert.Equal(saved, loaded)
        Assert.Contains(Dialogs.Seen, Function(s) s.Contains("nicht erkennbares Datenformat"))
    End Sub

    <Fact>
    Public Sub CreateUbl_DirectDebitAndAttachmentReachXml_IdBoxDecidesOverAttachment()
        Dim xml = Fresh("xml", "d6ubl.xml"), html = Fresh("html", "d6ubl.html")
        Dim a0 = Pdf("beleg0.pdf"), a1 = Pdf("beleg1.pdf")
        WithForm(Sub(f)
                     f.txtCustomer_0.Text = "Kunde Nord GmbH"
                     f.cmdAttach_0.PerformClick()
                     ' The ID box takes a new ID while its description is still empty, and the
                     ' attachment must remain.
                     Edit(f, f.txtAnlage_0, "Beleg-0", f.txtAnlageText_0)      ' new ID, no description yet: stays
                     f.cmdAttach_1.PerformClick()
                     f.txtAnlageText_1.Text = "Kopie"
                     ' Emptying the ID box drops the second attachment even though a description
                     ' was just entered.
                     Edit(f, f.txtAnlage_1, "", f.txtAnlageText_1)             ' ID box emptied: attachment dropped
                     f.chkZW_1.Checked = True
                     f.txtZahlung_8.Text = "DE02120300000000202051"
                     f.Button4.PerformClick()                                  ' XRechnung erstellen
                 End Sub, a0, a1, "d6ubl.xml")
        Assert.Equal("10056-24", Values(xml, "ID")(0))
        Assert.Contains("Kunde Nord GmbH", Values(xml, "RegistrationName"))
        ' With chkZW_1 checked, exactly one payment means code is written, and it is "59".
        Assert.Equal({"59"}, Values(xml, "PaymentMeansCode"))
        Assert.Contains("DE02120300000000202051", Values(xml, "ID"))
        Dim att = XDocument.Load(xml).Descendants().Where(Function(e) e.Name.LocalName = "EmbeddedDocumentBinaryObject")
        ' Only beleg0.pdf is embedded; beleg1.pdf was dropped with its ID.
        Assert.Equal({"beleg0.pdf"}, att.Select(Function(e) e.Attribute("filename").Value))
        Assert.Contains("Beleg-0", Values(xml, "ID"))
        ' Creating the XML also writes an HTML file of the same base name into html/.
        Assert.True(File.Exists(html))
    End Sub

    <Fact>
    Public Sub CreateCii_WritesXml_EmptyInvoiceNumberGivesLibraryErrorAndNoFile()
        Dim empty = Fresh("xml", "d6leer.xml"), xml = Fresh("xml", "d6cii.xml")
        WithForm(Sub(f)
                     f.CmbFormat.SelectedIndex = 1
                     f.txtRechData_0.Text = ""
                     f.Button4.PerformClick()
                     f.txtRechData_0.Text = "R-2024-7"
                     f.Button4.PerformClick()
                 End Sub, "d6leer.xml", "OK", "d6cii.xml")
        Assert.Contains(Dialogs.Seen, Function(s) s.Contains("SetInvoiceData") AndAlso s.Contains("Fehlende Rechnungsnummer"))
        ' The library refused the empty invoice number, so no file exists under the name chosen in
        ' the dialog.
        Assert.False(File.Exists(empty))
        Assert.Equal("CrossIndustryInvoice", XDocument.Load(xml).Root.Name.LocalName)
        Assert.Equal("R-2024-7", Values(xml, "ID").First(Function(v) v.StartsWith("R-")))
        Assert.Contains("Musterhandels AG", Values(xml, "Name"))
        Assert.Equal({"58"}, XDocument.Load(xml).Descendants().Where(Function(e) e.Name.LocalName = "SpecifiedTradeSettlementPaymentMeans").
                     Elements().Where(Function(e) e.Name.LocalName = "TypeCode").Select(Function(e) e.Value))
        ' The IBAN is written with the spaces it has in the form.
        Assert.Contains("DE00 0000 0000 0000 0000 00", Values(xml, "IBANID"))
    End Sub

    <Fact>
    Public Sub LoadedMasterDataSetsSmallBusinessRule_PaymentFieldsOfTheFileWin()
        Dim dat = Fresh("data", "d5klein.dat"), xml = Fresh("xml", "d5klein.xml")
        Dim iban = ""
        WithForm(Sub(f)
                     f.Button2.PerformClick()
                     ' Master data line: small-business flag on, another IBAN than the payment line.
                     Dim lines = File.ReadAllText(dat).Split({vbCrLf}, StringSplitOptions.None)
                     ' Fields of a data line are tab-separated; splitting on vbCrLf with
                     ' StringSplitOptions.None keeps empty lines, so rejoining keeps the file's
                     ' layout.
                     Dim m = lines(0).Split(vbTab(0))
                     m(0) = "1" : m(15) = "DE11 STAMM"
                     lines(0) = String.Join(vbTab, m)
                     File.WriteAllText(dat, String.Join(vbCrLf, lines))
                     f.Button3.PerformClick()
                     ' The IBAN box still shows the payment line's value after loading, not the
                     ' "DE11 STAMM" put into the master data line.
                     iban = f.txtZahlung_0.Text
                     f.Button4.PerformClick()
                 End Sub, "d5klein.dat", "d5klein.dat", "d5klein.xml")
        Assert.Equal("DE00 0000 0000 0000 0000 00", iban)
        Dim cat = XDocument.Load(xml).Descendants().Where(Function(e) e.Name.LocalName = "ClassifiedTaxCategory").
            Select(Function(e) e.Elements().First().Value)
        ' Every position of the created invoice carries the tax category "E" once the flag is set.
        Assert.Equal({"E"}, cat)
    End Sub

    <Fact>
    Public Sub ShowArgument_RendersXmlToHtmlWithAttachment_OtherXmlGivesCodeAndText()
        ' The HTML and the extracted attachment are both expected in html/, so both are deleted
        ' before the "show" run to prove it writes them.
        Dim xml = Fresh("xml", "d7.xml"), html = Fresh("html", "d7.html"), att = Fresh("html", "beleg7.pdf")
        Dim bad = Fresh("xml", "d7kein.xml")
        File.WriteAllText(bad, "<?xml version=""1.0""?><Liste><Eintrag/></Liste>")
        Dim a = Pdf("beleg7.pdf")
        WithForm(Sub(f)
                     f.cmdAttach_0.PerformClick()
                     f.Button4.PerformClick()
                 End Sub, a, "d7.xml")
        File.Delete(html) : File.Delete(att)
        ' Main is called with "show" and a path, as from the command line, and is given no
        ' answers.
        Dialogs.Run(Sub() Module1.Main({"show", xml}))
        Assert.True(File.Exists(html))
        Assert.Contains("10056-24", File.ReadAllText(html))
        Assert.True(File.Exists(att))
        Dialogs.Run(Sub() Module1.Main({"show", bad}))
        ' An XML file that is not an invoice gives a message with the error code, and no HTML is
        ' written for it.
        Assert.Contains(Dialogs.Seen, Function(s) s.Contains("Fehler beim Visualisieren") AndAlso s.Contains("ErrCode: "))
        Assert.False(File.Exists(Path.Combine(Folder("html"), "d7kein.html")))
    End Sub

End Class
