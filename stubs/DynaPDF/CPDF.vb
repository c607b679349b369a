' Stand-in for the commercial DynaPDF library (native DLL plus VB wrapper), written from its
' callers (CConvToPDFA in XRechnung.Types.vb), not from the maker's API. Only the members those
' callers use exist; the PDF work is handed to PDFsharp (NuGet, MIT). No fonts are needed:
' pages are imported as they are, so PDFsharp needs no font resolver under Mono.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO
Imports <xmlns:rdf="http://www.w3.org/1999/02/22-rdf-syntax-ns#">

Namespace DynaPDF

    Friend Enum TImportFlags As Integer
        ifNone = 0
    End Enum

    Friend Enum TImportFlags2 As Integer
        if2UseProxy = 1
    End Enum

    Friend Enum TPwdType
        ptOpen = 0
    End Enum

    Friend Enum TDocumentInfo
        diAuthor = 0
        diProducer = 5
    End Enum

    Friend Enum TConformanceType
        ctFacturX_Comfort = 1
        ctFacturX_XRechnung = 2
    End Enum

    ''' <summary>Font style bits in the low four bits; the font weight lies in the bits above them.</summary>
    <Flags>
    Friend Enum TFStyle
        fsRegular = 0
    End Enum

    Friend Class TPDFVersionInfo
        Public PDFAVersion As Integer   ' pdfaid:part of the XMP metadata, 0 = no PDF/A
        Public FXDocName As String      ' fx:DocumentFileName (Factur-X/ZUGFeRD), Nothing if none
    End Class

    Friend Class TPDFFileSpec
        Public Buffer As Byte()
    End Class

    Friend Delegate Function TOnFontNotFoundProc(ByVal Data As IntPtr, ByVal PDFFont As IntPtr, ByVal FontName As IntPtr, ByVal Style As TFStyle, ByVal StdFontIndex As Integer, ByVal IsSymbolFont As Integer) As Integer

    Friend Class CPDF

        Private m_Key As String
        Private m_Doc As PdfDocument            ' document in work
        Private m_Import As PdfDocument         ' open import file
        Private m_OutFile As String
        Private m_Flags As TImportFlags, m_Flags2 As TImportFlags2
        Private m_Xmp As String                 ' XMP metadata taken over by ImportCatalogObjects
        Private m_FxLevel As String             ' Factur-X conformance level set by CheckConformance
        ' Embedded files of the document in work: name and file specification
        Private m_Files As New List(Of KeyValuePair(Of String, PdfDictionary))

        ''' <summary>Keeps the key; the stand-in grants and checks nothing.</summary>
        Public Sub SetLicenseKey(ByVal Key As String)
            m_Key = Key
        End Sub

        Public Function CreateNewPDF(ByVal OutPDF As String) As Boolean
            FreePDF()
            m_Doc = New PdfDocument()
            m_OutFile = OutPDF
            Return True
        End Function

        Public Sub FreePDF()
            CloseImportFile()
            m_Doc = Nothing
            m_OutFile = Nothing
            m_Xmp = Nothing
            m_FxLevel = Nothing
            m_Files.Clear()
        End Sub

        Public Function HaveOpenDoc() As Boolean
            Return m_Doc IsNot Nothing
        End Function

        ' The flags are kept only: PDFsharp imports whole pages anyway.
        Public Sub SetImportFlags(ByVal Flags As TImportFlags)
            m_Flags = Flags
        End Sub

        Public Sub SetImportFlags2(ByVal Flags As TImportFlags2)
            m_Flags2 = Flags
        End Sub

        ''' <summary>Opens a PDF for import; -1 if it is missing, no PDF or the password is wrong.</summary>
        Public Function OpenImportFile(ByVal FileName As String, ByVal PwdType As TPwdType, ByVal Password As String) As Integer
            CloseImportFile()
            Try
                m_Import = PdfReader.Open(FileName, Password, PdfDocumentOpenMode.Import)
                Return 0
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ''' <summary>Takes all pages of the import file into the document in work from page DestPage on, unscaled.</summary>
        Public Function ImportPDFFile(ByVal DestPage As Integer, ByVal ScaleX As Double, ByVal ScaleY As Double) As Integer
            m_Doc.Pages.InsertRange(DestPage - 1, m_Import)
            Return m_Import.PageCount
        End Function

        Public Sub CloseImportFile()
            If m_Import IsNot Nothing Then m_Import.Dispose()
            m_Import = Nothing
        End Sub

        ''' <summary>Takes the import file's embedded files and XMP metadata over into the document in work.</summary>
        Public Sub ImportCatalogObjects()
            Dim cat As PdfDictionary = m_Import.Internals.Catalog
            Dim md As PdfDictionary = cat.Elements.GetDictionary("/Metadata")
            If md IsNot Nothing AndAlso md.Stream IsNot Nothing Then m_Xmp = Encoding.UTF8.GetString(md.Stream.UnfilteredValue)
            m_Files = EmbeddedFiles(cat)
        End Sub

        Public Sub SetDocInfo(ByVal DInfo As TDocumentInfo, ByVal Value As String)
            ' PDFsharp always names itself as producer when it writes ("Original:" the value given).
            m_Doc.Info.Elements.SetString(If(DInfo = TDocumentInfo.diAuthor, "/Author", "/Producer"), If(Value, ""))
        End Sub

        ''' <summary>
        ''' Embeds the file under its own name; returns its handle. It is stored unfiltered whatever
        ''' Compress says, as PDFsharp's Flate streams lack their zlib end under Mono.
        ''' </summary>
        Public Function AttachFile(ByVal FilePath As String, ByVal Description As String, ByVal Compress As Boolean) As Integer
            Dim sName As String = Path.GetFileName(FilePath)
            m_Doc.AddEmbeddedFile(sName, New MemoryStream(File.ReadAllBytes(FilePath)))
            m_Files = EmbeddedFiles(m_Doc.Internals.Catalog)
            Dim fs As PdfDictionary = m_Files.Last().Value
            fs.Elements.SetString("/Desc", Description)
            Dim ef As PdfDictionary = fs.Elements.GetDictionary("/EF").Elements.GetDictionary("/F")
            ef.Elements.SetName("/Subtype", If(LCase(Path.GetExtension(sName)) = ".xml", "/text/xml", "/application/octet-stream"))
            Return m_Files.Count - 1
        End Function

        ''' <summary>Links an embedded file to the catalog (/AF) with its /AFRelationship; only the catalog is served.</summary>
        Public Function AssociateEmbFile(ByVal DestObject As TAFDestObject, ByVal DestHandle As Integer, ByVal Relationship As TAFRelationship, ByVal Handle As Integer) As Boolean
            If DestObject <> TAFDestObject.adCatalog Then Return False
            Dim fs As PdfDictionary = m_Files(Handle).Value
            fs.Elements.SetName("/AFRelationship", "/" & Relationship.ToString().Substring(2))
            Dim af As PdfArray = m_Doc.Internals.Catalog.Elements.GetArray("/AF")
            If af Is Nothing Then
                af = New PdfArray(m_Doc)
                m_Doc.Internals.Catalog.Elements("/AF") = af
            End If
            af.Elements.Add(fs.Reference)
            Return True
        End Function

        ''' <summary>
        ''' Makes the document PDF/A-3b: PDF 1.7, sRGB output intent and (on writing) the XMP with the
        ''' Factur-X schema for the first embedded file. Pages are taken as they are: fonts are neither
        ''' checked nor embedded, so OnFontNotFound is never called.
        ''' </summary>
        Public Function CheckConformance(ByVal Type As TConformanceType, ByVal Options As Integer, ByVal UserData As IntPtr, ByVal OnFontNotFound As TOnFontNotFoundProc, ByVal OnReplaceICCProfile As Object) As Integer
            ' PDFsharp's own sRGB profile, stored unfiltered (PDFsharp's SetPdfA would flate it).
            Dim icc As New PdfDictionary(m_Doc)
            Using rs As Stream = GetType(PdfDocument).Assembly.GetManifestResourceStream("PdfSharp.Resources.sRGB2014.icc"), ms As New MemoryStream
                rs.CopyTo(ms)
                icc.CreateStream(ms.ToArray())
            End Using
            icc.Elements.SetInteger("/N", 3)
            m_Doc.Internals.AddObject(icc)
            Dim oi As New PdfDictionary(m_Doc)
            oi.Elements.SetName("/Type", "/OutputIntent")
            oi.Elements.SetName("/S", "/GTS_PDFA1")
            oi.Elements.SetString("/OutputConditionIdentifier", "sRGB IEC61966-2.1")
            oi.Elements("/DestOutputProfile") = icc.Reference
            m_Doc.Internals.Catalog.Elements("/OutputIntents") = New PdfArray(m_Doc, oi)
            If m_Doc.Version < 17 Then m_Doc.Version = 17
            m_FxLevel = If(Type = TConformanceType.ctFacturX_XRechnung, "XRECHNUNG", "EN 16931")
            Return 0
        End Function

        Public Function OpenOutputFile(ByVal OutPDF As String) As Boolean
            Try
                File.Create(OutPDF).Dispose()
                m_OutFile = OutPDF
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Writes the document in work to the output file and frees it.</summary>
        Public Function CloseFile() As Boolean
            Try
                Dim ms As New MemoryStream
                m_Doc.Save(ms, False)
                File.WriteAllBytes(m_OutFile, If(m_FxLevel Is Nothing, ms.ToArray(), SetXmp(ms.ToArray())))
                Return True
            Catch ex As Exception
                Return False
            Finally
                FreePDF()
            End Try
        End Function

        Public Function GetPDFVersionEx(ByRef Value As TPDFVersionInfo) As Boolean
            If m_Doc Is Nothing Then Return False
            Value.PDFAVersion = 0
            Value.FXDocName = Nothing
            If m_Xmp Is Nothing Then Return True
            ' XMP writes a property as element or as attribute.
            Dim xd As XDocument = XDocument.Parse(m_Xmp.Trim(ChrW(&HFEFF), " "c, vbCr, vbLf, vbTab))
            For Each p In xd.Descendants().Select(Function(e) Tuple.Create(e.Name, e.Value)).
                          Concat(xd.Descendants().Attributes().Select(Function(a) Tuple.Create(a.Name, a.Value)))
                If p.Item1 = XName.Get("part", "http://www.aiim.org/pdfa/ns/id/") Then Value.PDFAVersion = Val(p.Item2)
                ' The fx namespace differs between the ZUGFeRD and Factur-X versions.
                If p.Item1.LocalName = "DocumentFileName" Then Value.FXDocName = p.Item2
            Next
            Return True
        End Function

        ''' <summary>Index of the embedded file with this name, or -1.</summary>
        Public Function FindEmbeddedFile(ByVal Name As String) As Integer
            Return m_Files.FindIndex(Function(f) f.Key = Name)
        End Function

        ''' <summary>Returns the embedded file's bytes in FileSpec.Buffer, decoded.</summary>
        Public Function GetEmbeddedFile(ByVal Handle As Integer, ByRef FileSpec As TPDFFileSpec, ByVal Decompress As Boolean) As Boolean
            Dim ef As PdfDictionary = m_Files(Handle).Value.Elements.GetDictionary("/EF")
            Dim st As PdfDictionary = If(ef.Elements.GetDictionary("/UF"), ef.Elements.GetDictionary("/F"))
            FileSpec.Buffer = If(Decompress, st.Stream.UnfilteredValue, st.Stream.Value)
            Return True
        End Function

        ''' <summary>The weight kept in the bits above the low four style bits.</summary>
        Public Function WeightFromStyle(ByVal Style As TFStyle) As Integer
            Return CInt(Style) >> 4
        End Function

        ''' <summary>The stand-in embeds no fonts, so there is never a font to replace: -1.</summary>
        Public Function ReplaceFont(ByVal PDFFont As IntPtr, ByVal Name As String, ByVal Style As TFStyle, ByVal NameIsFamilyName As Boolean) As Integer
            Return -1
        End Function

        ' Name tree /Names/EmbeddedFiles of a catalog, its /Kids included.
        Private Shared Function EmbeddedFiles(cat As PdfDictionary) As List(Of KeyValuePair(Of String, PdfDictionary))
            Dim list As New List(Of KeyValuePair(Of String, PdfDictionary))
            Dim names As PdfDictionary = cat.Elements.GetDictionary("/Names")
            If names IsNot Nothing Then AddNames(names.Elements.GetDictionary("/EmbeddedFiles"), list)
            Return list
        End Function

        Private Shared Sub AddNames(node As PdfDictionary, list As List(Of KeyValuePair(Of String, PdfDictionary)))
            If node Is Nothing Then Return
            Dim a As PdfArray = node.Elements.GetArray("/Names")
            If a IsNot Nothing Then
                For i As Integer = 1 To a.Elements.Count - 1 Step 2
                    list.Add(New KeyValuePair(Of String, PdfDictionary)(a.Elements.GetString(i - 1), a.Elements.GetDictionary(i)))
                Next
            End If
            a = node.Elements.GetArray("/Kids")
            If a IsNot Nothing Then
                For i As Integer = 0 To a.Elements.Count - 1
                    AddNames(a.Elements.GetDictionary(i), list)
                Next
            End If
        End Sub

        ' PDFsharp writes its own XMP packet as the last object, right before the xref table. The
        ' PDF/A-3 and Factur-X parts are added to it; /Length and startxref move with it, the
        ' offsets of all other objects stay.
        Private Function SetXmp(pdf As Byte()) As Byte()
            Dim s As String = Encoding.GetEncoding(28591).GetString(pdf)
            Dim a As Integer = s.LastIndexOf("<?xpacket begin")
            Dim b As Integer = s.IndexOf("?>", s.IndexOf("<?xpacket end", a)) + 2
            Dim l As Integer = s.LastIndexOf("/Length ", a) + 8
            Dim le As Integer = s.IndexOf(">>", l)
            Dim sx As Integer = s.LastIndexOf("startxref")
            Dim xmp As String = Encoding.UTF8.GetString(pdf, a, b - a)
            xmp = xmp.Replace("</rdf:RDF>", FxXmp() & "</rdf:RDF>")
            Dim x As Byte() = Encoding.UTF8.GetBytes(xmp)
            Dim d As Integer = x.Length - (b - a) + x.Length.ToString().Length - (le - l)
            Dim xref As Long = CLng(Regex.Match(s.Substring(sx), "\d+").Value) + d
            Dim ms As New MemoryStream
            ms.Write(pdf, 0, l)
            ms.Write(Encoding.ASCII.GetBytes(x.Length.ToString()), 0, x.Length.ToString().Length)
            ms.Write(pdf, le, a - le)
            ms.Write(x, 0, x.Length)
            ms.Write(pdf, b, sx - b)
            Dim t As Byte() = Encoding.ASCII.GetBytes("startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            ms.Write(t, 0, t.Length)
            Return ms.ToArray()
        End Function

        ' XMP for PDF/A-3b and Factur-X (fx schema and its PDF/A extension schema description).
        Private Function FxXmp() As String
            Dim x As XElement =
                <x>
                    <rdf:Description rdf:about="" xmlns:pdfaid="http://www.aiim.org/pdfa/ns/id/">
                        <pdfaid:part>3</pdfaid:part>
                        <pdfaid:conformance>B</pdfaid:conformance>
                    </rdf:Description>
                    <rdf:Description rdf:about="" xmlns:fx="urn:factur-x:pdfa:CrossIndustryDocument:invoice:1p0#">
                        <fx:DocumentType>INVOICE</fx:DocumentType>
                        <fx:DocumentFileName><%= m_Files.First().Key %></fx:DocumentFileName>
                        <fx:Version>1.0</fx:Version>
                        <fx:ConformanceLevel><%= m_FxLevel %></fx:ConformanceLevel>
                    </rdf:Description>
                    <rdf:Description rdf:about="" xmlns:pdfaExtension="http://www.aiim.org/pdfa/ns/extension/"
                        xmlns:pdfaSchema="http://www.aiim.org/pdfa/ns/schema#" xmlns:pdfaProperty="http://www.aiim.org/pdfa/ns/property#">
                        <pdfaExtension:schemas>
                            <rdf:Bag>
                                <rdf:li rdf:parseType="Resource">
                                    <pdfaSchema:schema>Factur-X PDFA Extension Schema</pdfaSchema:schema>
                                    <pdfaSchema:namespaceURI>urn:factur-x:pdfa:CrossIndustryDocument:invoice:1p0#</pdfaSchema:namespaceURI>
                                    <pdfaSchema:prefix>fx</pdfaSchema:prefix>
                                    <pdfaSchema:property>
                                        <rdf:Seq>
                                            <%= From p In {"DocumentFileName", "DocumentType", "Version", "ConformanceLevel"} Select
                                                <rdf:li rdf:parseType="Resource" xmlns:pdfaProperty="http://www.aiim.org/pdfa/ns/property#">
                                                    <pdfaProperty:name><%= p %></pdfaProperty:name>
                                                    <pdfaProperty:valueType>Text</pdfaProperty:valueType>
                                                    <pdfaProperty:category>external</pdfaProperty:category>
                                                    <pdfaProperty:description><%= p %> of the Factur-X invoice</pdfaProperty:description>
                                                </rdf:li> %>
                                        </rdf:Seq>
                                    </pdfaSchema:property>
                                </rdf:li>
                            </rdf:Bag>
                        </pdfaExtension:schemas>
                    </rdf:Description>
                </x>
            Return String.Concat(x.Elements().Select(Function(e) e.ToString() & vbCrLf))
        End Function

    End Class

End Namespace
