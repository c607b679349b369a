''' <summary>
''' Checks whether a chosen PDF is a ZUGFeRD invoice with an embedded XRechnung and can write the
''' extracted XML to a chosen path. Each path box's Tag keeps the folder of its last chosen file, so
''' the next dialog opens there. The check button works only while a PDF path is entered.
''' </summary>
Public Class frmCheckZUGFeRD

    Private Sub CheckZUGFeRD()

        Dim pdfFile As String = txtPDFFile.Text
        Dim xmlFile As String = txtXmlFile.Text

        Dim ap As New norteRex.XRechnung()

        With ap
            If .ExtractXRechnung(pdfFile, xmlFile, Nothing) Then
                Dim msg As String = "Bei der PDF-Datei handelt es sich um eine ZUGFeRD-Datei mit eingebetteter XRechnung."
                ' A successful extraction can still carry this ErrCode as a warning, so the
                ' message gets an extra note.
                If .ErrCode = norteRex.XRechnung.XRErrCode.ErrorXRZUGFeRDWarningXmlFormat Then msg &= vbNewLine & "Allerdings entspricht die XRechnung nicht der CII-Syntax."
                MsgBox(msg, MsgBoxStyle.Information)
                ' The XRechnung is shown only when an output path was entered.
                If Len(xmlFile) > 0 Then
                    ShowXRechnung(xmlFile)
                End If
            Else
                ' On failure the enum name of ErrCode and ErrText are shown.
                MsgBox("Bei der PDF-Datei handelt es sich NICHT um eine gültige ZUGFeRD Rechnung!" & vbNewLine & vbNewLine &
                       "Fehler " & .ErrCode.ToString() & vbNewLine & .ErrText, MsgBoxStyle.Exclamation)
            End If
        End With

    End Sub

    Private Sub btnFile1_Click_1(sender As Object, e As EventArgs) Handles btnFile1.Click
        Dim dir As String = txtPDFFile.Tag
        Dim fil As String = OpenFileDlg("PDF-Quelldatei", "", dir, "PDF-Rechnung (*.pdf)|*.pdf", ".pdf")
        If Len(fil) > 0 Then
            ' This keeps the text up to and including the last backslash, so "C:\a\b.pdf" gives
            ' "C:\a\". With no backslash InStrRev returns 0 and the folder becomes "".
            dir = Microsoft.VisualBasic.Left(fil, InStrRev(fil, "\"))
            txtPDFFile.Text = fil
            txtPDFFile.Tag = dir
        End If
    End Sub

    Private Sub btnFile2_Click(sender As Object, e As EventArgs) Handles btnFile2.Click
        Dim dir As String = txtXmlFile.Tag
        Dim fil As String = SaveFileDlg("XRechnung Datei", "", dir, "XRechnung (*.xml)|*.xml", ".xml")
        If Len(fil) > 0 Then
            dir = Microsoft.VisualBasic.Left(fil, InStrRev(fil, "\"))
            txtXmlFile.Text = fil
            txtXmlFile.Tag = dir
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        CheckZUGFeRD()
    End Sub

    Private Sub txtPDFFile_TextChanged(sender As Object, e As EventArgs) Handles txtPDFFile.TextChanged
        ' This stays disabled while the PDF path is empty.
        Button1.Enabled = Len(txtPDFFile.Text) > 0
    End Sub
End Class
