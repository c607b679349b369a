Public Class DemoStartTests

    <Fact>
    Public Sub StartShowsLicenceThenSampleInvoiceWithTotals()
        Dim net = "", tax = "", gross = ""
        Dialogs.Run(Sub()
                        XRechnung.Demo.Module1.DoInit()
                        Using f As New XRechnung.Demo.frmXRCreate
                            f.Show()
                            Application.DoEvents()
                            net = f.Controls.Find("txtSumme_0", True)(0).Text
                            tax = f.Controls.Find("txtSumme_1", True)(0).Text
                            gross = f.Controls.Find("txtSumme_2", True)(0).Text
                        End Using
                    End Sub)
        Assert.Contains(Dialogs.Seen, Function(s) s.Contains("Unregistrierte Testversion"))
        Assert.True(Directory.Exists(Path.Combine(XRechnung.Demo.Module1.StartPath, "data")))
        Assert.Equal({"188,32", "35,78", "224,10"}, {net, tax, gross})
    End Sub

End Class
