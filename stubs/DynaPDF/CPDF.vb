' Stand-in for the DynaPDF PDF library (compile skeleton; filled in by the ZUGFeRD work).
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

    <Flags>
    Friend Enum TFStyle
        fsRegular = 0
    End Enum

    Friend Class TPDFVersionInfo
        Public PDFAVersion As Integer
        Public FXDocName As String
    End Class

    Friend Class TPDFFileSpec
        Public Buffer As Byte()
    End Class

    Friend Delegate Function TOnFontNotFoundProc(ByVal Data As IntPtr, ByVal PDFFont As IntPtr, ByVal FontName As IntPtr, ByVal Style As TFStyle, ByVal StdFontIndex As Integer, ByVal IsSymbolFont As Integer) As Integer

    Friend Class CPDF
        Public Sub SetLicenseKey(ByVal Key As String)
        End Sub
        Public Function CreateNewPDF(ByVal OutPDF As String) As Boolean
        End Function
        Public Sub FreePDF()
        End Sub
        Public Function HaveOpenDoc() As Boolean
        End Function
        Public Function SetImportFlags(ByVal Flags As TImportFlags) As Integer
        End Function
        Public Function SetImportFlags2(ByVal Flags As TImportFlags2) As Integer
        End Function
        Public Function OpenImportFile(ByVal FileName As String, ByVal PwdType As TPwdType, ByVal Password As String) As Integer
        End Function
        Public Function ImportPDFFile(ByVal DestPage As Integer, ByVal ScaleX As Double, ByVal ScaleY As Double) As Integer
        End Function
        Public Function CloseImportFile() As Boolean
        End Function
        Public Function ImportCatalogObjects() As Boolean
        End Function
        Public Function SetDocInfo(ByVal DInfo As TDocumentInfo, ByVal Value As String) As Boolean
        End Function
        Public Function AttachFile(ByVal FilePath As String, ByVal Description As String, ByVal Compress As Boolean) As Integer
        End Function
        Public Function AssociateEmbFile(ByVal DestObject As TAFDestObject, ByVal DestHandle As Integer, ByVal Relationship As TAFRelationship, ByVal Handle As Integer) As Boolean
        End Function
        Public Function CheckConformance(ByVal Type As TConformanceType, ByVal Options As Integer, ByVal UserData As IntPtr, ByVal OnFontNotFound As TOnFontNotFoundProc, ByVal OnReplaceICCProfile As Object) As Integer
        End Function
        Public Function OpenOutputFile(ByVal OutPDF As String) As Boolean
        End Function
        Public Function CloseFile() As Boolean
        End Function
        Public Function GetPDFVersionEx(ByRef Value As TPDFVersionInfo) As Boolean
        End Function
        Public Function FindEmbeddedFile(ByVal Name As String) As Integer
        End Function
        Public Function GetEmbeddedFile(ByVal Handle As Integer, ByRef FileSpec As TPDFFileSpec, ByVal Decompress As Boolean) As Boolean
        End Function
        Public Function WeightFromStyle(ByVal Style As TFStyle) As Integer
        End Function
        Public Function ReplaceFont(ByVal PDFFont As IntPtr, ByVal Name As String, ByVal Style As TFStyle, ByVal NameIsFamilyName As Boolean) As Integer
        End Function
    End Class

End Namespace
