''' <summary>
''' Embeds an XRechnung XML file into a PDF through norteRex.XRechnung.CreateZUGFeRD. Three browse
''' buttons fill the source PDF, XML and destination boxes. Each box's Tag keeps the folder last
''' chosen for its dialog, and picking a source PDF also seeds the destination folder. The
''' TextChanged handlers keep Button1 enabled only while both source paths are filled. Button1 runs
''' CreateZUGFeRD, which asks for confirmation when no destination is given, then opens the result
''' or shows ErrCode and ErrText.
''' </summary>
Public Class frmZUGFeRD

    Private Sub CreateZUGFeRD()

        Dim sPDF_File As String
        Dim sXML_File As String
        Dim sDest_File As String
        Dim x As norteRex.XRechnung
        Dim b As Boolean

        sPDF_File = txtPDFFile.Text
        sXML_File = txtXmlFile.Text
        sDest_File = txtDestFile.Text
        ' With no destination, the user must confirm. DefaultButton2 makes "No" the default, so
        ' pressing Enter cancels.
        If Len(sDest_File) = 0 Then
            If MsgBox("Sie haben keine Ziel-Datei ausgewählt!" & vbNewLine & _
            "In diesem Fall wird die XML-Rechnung direkt in die PDF-Quelldatei eingebettet." & vbNewLine & vbNewLine & _
            "Vorgang fortsetzen?", _
             MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, _
             "ZUGFeRD PDF erstellen") = MsgBoxResult.No Then Exit Sub
        End If

        x = New norteRex.XRechnung
        ' An empty destination is passed through unchanged; the confirmation text says the XML
        ' then goes into the source PDF.
        b = x.CreateZUGFeRD(sPDF_File, sXML_File, sDest_File)
        If b Then
            ' The message and the viewer then show the source PDF, since that is the file written.
            If Len(sDest_File) = 0 Then sDest_File = sPDF_File
            MsgBox("Die ZUGFeRD Rechnung wurde erfolgreich erstellt!" & vbNewLine & vbNewLine & _
                 sDest_File, MsgBoxStyle.Information)
            Try
                Process.Start(sDest_File)
            Catch ex As System.ComponentModel.Win32Exception
                ' Mono öffnet Dokumente nicht ("Access denied"); die PDF-Datei ist geschrieben.
            End Try
        Else
            MsgBox("Die ZUGFeRD Rechnung konnte nicht erstellt werden!" & vbNewLine & vbNewLine & _
                    "Fehler " & x.ErrCode.ToString & vbNewLine & x.ErrText, MsgBoxStyle.Exclamation, _
                    "ZUGFeRD PDF erstellen")
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles Button2.Click

        ' Only closes this form; in "zugferd" mode that ends the Application.Run call in Main.
        Me.Close()

    End Sub

    Private Sub btnFile1_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles btnFile1.Click

        Dim sDir As String
        Dim sFile As String

        sDir = txtPDFFile.Tag
        sFile = OpenFileDlg("PDF-Quelldatei", "", sDir, "PDF-Rechnung (*.pdf)|*.pdf", ".pdf")
        If Len(sFile) > 0 Then
            sDir = Microsoft.VisualBasic.Left(sFile, InStrRev(sFile, "\"))
            txtPDFFile.Text = sFile
            txtPDFFile.Tag = sDir
            ' The source PDF's folder becomes the destination dialog's start folder, but only
            ' until a destination folder has been chosen.
            If Len(txtDestFile.Tag) = 0 Then txtDestFile.Tag = sDir
        End If

    End Sub

    Private Sub btnFile2_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles btnFile2.Click

        Dim sDir As String
        Dim sFile As String

        sDir = txtXmlFile.Tag
        sFile = OpenFileDlg("XRechnung (XML-Datei)", "", sDir, "XRechnung (*.xml)|*.xml", ".xml")
        If Len(sFile) > 0 Then
            sDir = Microsoft.VisualBasic.Left(sFile, InStrRev(sFile, "\"))
            txtXmlFile.Text = sFile
            txtXmlFile.Tag = sDir
        End If

    End Sub

    Private Sub btnFile3_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles btnFile3.Click

        Dim sDir As String
        Dim sFile As String

        sDir = txtDestFile.Tag
        sFile = SaveFileDlg("ZUGFeRD Zieldatei", "", sDir, "PDF-Rechnung (*.pdf)|*.pdf", ".pdf")
        If Len(sFile) > 0 Then
            sDir = Microsoft.VisualBasic.Left(sFile, InStrRev(sFile, "\"))
            txtDestFile.Text = sFile
            txtDestFile.Tag = sDir
        End If

    End Sub

    Private Function CheckForOK() As Boolean

        ' The destination is not required, because an empty one means writing into the source PDF.
        CheckForOK = Len(txtPDFFile.Text) > 0 And Len(txtXmlFile.Text) > 0

    End Function

    Private Sub txtPDFFile_TextChanged(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles txtPDFFile.TextChanged

        Button1.Enabled = CheckForOK()

    End Sub

    Private Sub txtXmlFile_TextChanged(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles txtXmlFile.TextChanged

        Button1.Enabled = CheckForOK()

    End Sub

    Private Sub txtDestFile_TextChanged(ByVal sender As System.Object, _
           ByVal e As System.EventArgs) Handles txtDestFile.TextChanged

        ' CheckForOK ignores the destination, so editing it leaves Button1 as the two source boxes
        ' decide.
        Button1.Enabled = CheckForOK()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles Button1.Click

        CreateZUGFeRD()

    End Sub
End Class
