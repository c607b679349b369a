Imports System.Text
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO
Imports XR = norteRex.XRechnung

' ZUGFeRD jobs: D8/L9 (create), D9/L10 (check), through the DynaPDF stand-in on PDFsharp.
Public Class ZUGFeRDTests

    ''' <summary>
    ''' A fixed folder shared by all tests of the class and never deleted; each run overwrites the
    ''' files it names.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "zugferd-tests")).FullName

    ' An XRechnung (0 = UBL, 1 = CII) made by the demo library, filled as frmXRCreate does.
    Private Shared Function MakeXml(fmt As Integer) As String
        ' The name depends only on fmt, so calling MakeXml(1) again overwrites rech1.xml.
        Dim f = Path.Combine(Dir, "rech" & fmt & ".xml")
        ' MakeXml runs its own Dialogs.Run, which clears Dialogs.Seen, so the tests call it before
        ' their own Run.
        Dialogs.Run(Sub()
                        Dim x As New XR("DEMO")
                        x.SetProperty("XmlFormat", fmt)
                        ' The dates come from Now, so the XML content differs from day to day.
                        Assert.True(x.SetInvoiceData(New XR.InvoiceData With {.InvNo = "10056-24", .InvDate = Format(Now, "dd.MM.yyyy"),
                            .DeliveryDate = Format(Now, "dd.MM.yyyy"), .PaymentDate = Format(Now.AddDays(14), "dd.MM.yyyy"), .BuyerReference = "Leitweg-ID"}), x.ErrText)
                        Assert.True(x.SetSellerData(New XR.SellerData With {.SellerName = "Max Mustermann", .PostalLine1 = "Musterweg 1",
                            .PostalCountryCode = "DE", .PostalZipCode = "10115", .PostalCity = "Musterstadt", .VATRegistrationID = "DE 123 456 789",
                            .SellerEMail = "info@beispiel-software.example", .ContactName = "Max Mustermann",
                            .ContactEMail = "info@beispiel-software.example", .ContactPhone = "01234/567890"}), x.ErrText)
                        Assert.True(x.SetCustomerData(New XR.CustomerData With {.CustomerName = "Musterhandels AG", .PostalLine1 = "Hauptstraße 1",
                            .PostalCountryCode = "DE", .PostalZipCode = "10115", .PostalCity = "Musterstadt", .CustomerEMail = "info@musterhandels-ag.example"}), x.ErrText)
                        Assert.True(x.SetPaymentData(New XR.PaymentData With {.Code = "58", .IBAN = "DE00 0000 0000 0000 0000 00",
                            .BIC = "TESTDEFFXXX", .AccountName = "Max Mustermann", .PaymentTerm = "Zahlbar innerhalb 14 Tage netto, ohne Abzug."}), x.ErrText)
                        Assert.True(x.AddPosition(New XR.InvoicePos With {.Quantity = 1, .ArticleNo = "123.456", .ArticleName = "Standard",
                            .PricePerUnitNet = 100, .TaxPercentage = 19, .TaxCategoryCode = "S", .UnitCode = "C62"}), x.ErrText)
                        Assert.True(x.CreateFile(f), x.ErrText)
                    End Sub)
        Return f
    End Function

    ' A plain two-page PDF (A4, A5 landscape) drawn without text, so PDFsharp needs no font.
    Private Shared Function MakePdf(name As String) As String
        Dim f = Path.Combine(Dir, name)
        Using d As New PdfDocument()
            d.Options.CompressContentStreams = False ' PDFsharp's Flate streams lack their zlib end under Mono
            ' 595 × 842 and 595 × 420 points; CreateThroughFormEmbedsFacturXIntoPdfA3 expects
            ' exactly these sizes back.
            For Each sz In {New XSize(595, 842), New XSize(595, 420)}
                Dim p = d.AddPage()
                p.Width = PdfSharp.Drawing.XUnit.FromPoint(sz.Width) : p.Height = PdfSharp.Drawing.XUnit.FromPoint(sz.Height)
                Using g = XGraphics.FromPdfPage(p)
                    ' Only a filled rectangle, so each page has content without any font.
                    g.DrawRectangle(XBrushes.SteelBlue, 50, 50, 200, 100)
                End Using
            Next
            d.Save(f)
        End Using
        Return f
    End Function

    Private Shared Function Xmp(d As PdfDocument) As String
        ' Decodes the unfiltered bytes of the catalog's /Metadata stream as UTF-8 XMP text.
        Return Encoding.UTF8.GetString(d.Internals.Catalog.Elements.GetDictionary("/Metadata").Stream.UnfilteredValue)
    End Function

    <Fact>
    Public Sub CreateThroughFormEmbedsFacturXIntoPdfA3()
        Dim src = MakePdf("quelle.pdf"), xml = MakeXml(1), dest = Path.Combine(Dir, "zugferd.pdf")
        ' Deleting first keeps a file from an earlier run from passing the checks below.
        File.Delete(dest)
        Dialogs.Run(Sub()
                        Using f As New XRechnung.Demo.frmZUGFeRD
                            f.Show()
                            ' The fields are filled directly before Button1 is clicked; the
                            ' success box gets the default "OK".
                            f.txtPDFFile.Text = src : f.txtXmlFile.Text = xml : f.txtDestFile.Text = dest
                            f.Button1.PerformClick()
                        End Using
                    End Sub)
        ' The success message must name the destination file.
        Assert.Contains(Dialogs.Seen, Function(s) s.Contains("erfolgreich erstellt") AndAlso s.Contains(dest))
        Using d = PdfReader.Open(dest, PdfDocumentOpenMode.Import)
            Assert.Equal({"595x842", "595x420"}, d.Pages.Cast(Of PdfPage).Select(Function(p) p.Width.Point & "x" & p.Height.Point))
            ' The first entry of the catalog's /AF array is the embedded invoice's file
            ' specification.
            Dim fs = d.Internals.Catalog.Elements.GetArray("/AF").Elements.GetDictionary(0)
            Assert.Equal("factur-x.xml", fs.Elements.GetString("/UF"))
            Assert.Equal("/Alternative", fs.Elements.GetName("/AFRelationship"))
            ' The /EF /F stream must hold the XML file byte for byte.
            Assert.Equal(File.ReadAllBytes(xml), fs.Elements.GetDictionary("/EF").Elements.GetDictionary("/F").Stream.UnfilteredValue)
            Dim m = Xmp(d)
            For Each s In {"<pdfaid:part>3</pdfaid:part>", "<pdfaid:conformance>B</pdfaid:conformance>", "<fx:DocumentType>INVOICE</fx:DocumentType>",
                           "<fx:DocumentFileName>factur-x.xml</fx:DocumentFileName>", "<fx:ConformanceLevel>EN 16931</fx:ConformanceLevel>", "<pdfaSchema:prefix>fx</pdfaSchema:prefix>"}
                Assert.Contains(s, m)
            Next
            ' PDF/A needs an output intent, so its absence would break the PDF/A-3 claim in the
            ' XMP.
            Assert.NotNull(d.Internals.Catalog.Elements.GetArray("/OutputIntents"))
        End Using
        ' No target: after the question the source PDF itself is replaced.
        Dialogs.Run(Sub()
                        Using f As New XRechnung.Demo.frmZUGFeRD
                            f.Show()
                            f.txtPDFFile.Text = src : f.txtXmlFile.Text = xml
                            ' Without a target the form asks a question, which "Yes" answers so
                            ' the source PDF is overwritten.
                            f.Button1.PerformClick()
                        End Using
                    End Sub, "Yes")
        Assert.Contains(Dialogs.Seen, Function(s) s.Contains("keine Ziel-Datei"))
        ' The overwritten source keeps both pages and now carries the factur-x XMP.
        Using d = PdfReader.Open(src, PdfDocumentOpenMode.Import)
            Assert.Equal(2, d.PageCount)
            Assert.Contains("<fx:DocumentFileName>factur-x.xml</fx:DocumentFileName>", Xmp(d))
        End Using
    End Sub

    <Fact>
    Public Sub CheckThroughFormFindsEmbeddedInvoice()
        Dim plain = MakePdf("plain.pdf"), zf = Path.Combine(Dir, "check.pdf"), target = Path.Combine(Dir, "out.xml")
        Dim ok As Boolean
        Dim xml = MakeXml(1)
        ' This call builds the ZUGFeRD file directly, without the form, and its result leaves the
        ' thread through ok.
        Dialogs.Run(Sub() ok = New XR().CreateZUGFeRD(plain, xml, zf))
        Assert.True(ok)
        File.Delete(target)
        ' Seen is cleared by the next Run, so ToList keeps a copy of this call's message texts.
        Dim check = Function(pdf As String, xmlTarget As String) As List(Of String)
                        Dialogs.Run(Sub()
                                        Using f As New XRechnung.Demo.frmCheckZUGFeRD
                                            f.Show()
                                            f.txtPDFFile.Text = pdf : f.txtXmlFile.Text = xmlTarget
                                            f.Button1.PerformClick()
                                        End Using
                                    End Sub)
                        Return Dialogs.Seen.ToList()
                    End Function
        Dim seen = check(zf, "")
        ' The embedded invoice is found, and the message must not mention "CII-Syntax".
        Assert.Contains(seen, Function(s) s.Contains("ZUGFeRD-Datei mit eingebetteter XRechnung.") AndAlso Not s.Contains("CII-Syntax"))
        seen = check(plain, "")
        ' For a PDF without an invoice the message names the error code.
        Assert.Contains(seen, Function(s) s.Contains("NICHT um eine gültige ZUGFeRD") AndAlso s.Contains("ErrorXRZUGFeRDExtract"))
        ' With an XML target the demo licence refuses the extraction.
        seen = check(zf, target)
        Assert.Contains(seen, Function(s) s.Contains("Extrahieren der XRechnung allerdings nicht unterstützt"))
        Assert.Contains(seen, Function(s) s.Contains("NICHT") AndAlso s.Contains("ErrorLicense"))
        ' The refused extraction leaves no XML at the target.
        Assert.False(File.Exists(target))
        ' The invoice found cannot be written to a missing temp folder: not extracted.
        Dim code As XR.XRErrCode
        Dialogs.Run(Sub()
                        ' TempPath names a folder that does not exist.
                        Dim x As New XR() With {.TempPath = Path.Combine(Dir, "fehlt")}
                        x.ExtractXRechnung(zf) : code = x.ErrCode
                    End Sub)
        Assert.Equal(XR.XRErrCode.ErrorXRZUGFeRDExtract, code)
    End Sub

    <Fact>
    Public Sub CreateZUGFeRDRejectsBadInput()
        Dim src = MakePdf("src.pdf"), ubl = MakeXml(0), cii = MakeXml(1), out = Path.Combine(Dir, "bad.pdf")
        Dim codes As New List(Of XR.XRErrCode)
        Dialogs.Run(Sub()
                        Dim x As New XR()
                        ' A UBL XML must give BadFileXML, a missing PDF must give BadFilePDF, and
                        ' an XML passed as the PDF must give Convert, in that order.
                        For Each c In {({src, ubl}), ({Path.Combine(Dir, "fehlt.pdf"), cii}), ({cii, cii})}
                            Assert.False(x.CreateZUGFeRD(c(0), c(1), out))
                            codes.Add(x.ErrCode)
                        Next
                    End Sub)
        Assert.Equal({XR.XRErrCode.ErrorXRZUGFeRDBadFileXML, XR.XRErrCode.ErrorXRZUGFeRDBadFilePDF,
                      XR.XRErrCode.ErrorXRZUGFeRDConvert}, codes.ToArray())
        ' None of the three failing calls leaves the output file behind.
        Assert.False(File.Exists(out))
    End Sub

End Class
