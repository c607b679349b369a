''' <summary>
''' Drives the demo's invoice-creation window on a Dialogs.Run thread, so its message boxes and
''' dialogs are answered while the form is open. Each test calls Module1.DoInit, opens frmXRCreate
''' and lets queued window messages run with Application.DoEvents. It then reads, types into or
''' clicks controls found by name through Box. Values are copied into locals inside the action and
''' asserted only after Run has joined the thread, and amounts carry a comma as decimal separator.
''' </summary>
Public Class DemoStartTests

    ''' <summary>
    ''' Searches nested containers as well; taking the first match throws when no control has that
    ''' name, so a renamed control fails the test at once.
    ''' </summary>
    Private Shared Function Box(f As Form, name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    <Fact>
    Public Sub StartShowsLicenceThenSampleInvoiceWithTotals()
        Dim sums As String() = Nothing
        Dialogs.Run(Sub()
                        XRechnung.Demo.Module1.DoInit()
                        Using f As New XRechnung.Demo.frmXRCreate
                            f.Show()
                            Application.DoEvents()
                            sums = {Box(f, "txtSumme_0").Text, Box(f, "txtSumme_1").Text, Box(f, "txtSumme_2").Text}
                        End Using
                    End Sub)
        ' The licence notice is recorded in Dialogs.Seen when Run answers it with the default
        ' "OK".
        Assert.Contains(Dialogs.Seen, Function(s) s.Contains("Unregistrierte Testversion"))
        Assert.True(Directory.Exists(Path.Combine(XRechnung.Demo.Module1.StartPath, "data")))
        Assert.Equal({"188,32", "35,78", "224,10"}, sums)
    End Sub

    <Fact>
    Public Sub LeavingPriceRecomputesLineSumsAndUpdateRecomputesTotals()
        Dim line = "", sums As String() = Nothing
        Dialogs.Run(Sub()
                        XRechnung.Demo.Module1.DoInit()
                        Using f As New XRechnung.Demo.frmXRCreate
                            f.Show()
                            Application.DoEvents()
                            Box(f, "txtPreis_0").Focus()
                            Box(f, "txtPreis_0").Text = "100"
                            ' Moving focus to the quantity field makes the price field lose focus,
                            ' and DoEvents lets that update the line sum before lblSum_2 is read.
                            Box(f, "txtMenge_0").Focus()
                            Application.DoEvents()
                            line = Box(f, "lblSum_2").Text
                            CType(Box(f, "Button5"), Button).PerformClick()
                            sums = {Box(f, "txtSumme_0").Text, Box(f, "txtSumme_1").Text, Box(f, "txtSumme_2").Text}
                        End Using
                    End Sub)
        Assert.Equal("100,00", line)
        ' 10 % "*" allowance: net 90,00, 19 % tax 17,10.
        Assert.Equal({"90,00", "17,10", "107,10"}, sums)
    End Sub

    <Fact>
    Public Sub MasterDataOkTakesEditsAndPaymentFieldsFollowCancelKeepsThem()
        Dim afterOk = "", afterCancel = "", usable = False
        Dim edit = Function(ok As String) CType(Sub(d As Form)
                                                     d.Controls.Find("txtData_14", True)(0).Text = "DE02120300000000202051"
                                                     CType(d.Controls.Find(ok, True)(0), Button).PerformClick()
                                                 End Sub, Action(Of Form))
        ' Answers are taken in order: "OK" goes to the first modal window, then the first
        ' master-data dialog gets the IBAN typed into txtData_14 and confirmed with Button1, and
        ' the second gets the same text but closes with Button2, so only the first edit reaches
        ' txtZahlung_0.
        Dialogs.Run(Sub()
                        XRechnung.Demo.Module1.DoInit()
                        Using f As New XRechnung.Demo.frmXRCreate
                            f.Show()
                            Application.DoEvents()
                            CType(Box(f, "Button1"), Button).PerformClick()
                            afterOk = Box(f, "txtZahlung_0").Text
                            usable = f.Enabled
                            Box(f, "txtZahlung_0").Text = "edited"
                            CType(Box(f, "Button1"), Button).PerformClick()
                            afterCancel = Box(f, "txtZahlung_0").Text
                        End Using
                    End Sub, "OK", edit("Button1"), edit("Button2"))
        Assert.Equal("DE02120300000000202051", afterOk)
        Assert.True(usable, "main window stays disabled after the dialog")
        Assert.Equal("edited", afterCancel)
    End Sub

End Class
