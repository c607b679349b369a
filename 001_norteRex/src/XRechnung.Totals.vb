' Computes an invoice's money and tax totals from collection-based fields, turns cash-discount
' blocks in payment text into readable sentences or a list, and sorts an XML buffer into UBL, CII
' or neither. ClearData resets those fields and then calls CreateMonetaryTotal.
' CreateMonetaryTotal sums the position nets, then calls CreateTaxTotal to rebuild the tax groups
' and re-spread charges marked "*". It then sums charges, allowances and groups into _RechSumme,
' so _SteuerPos and _RechSumme reflect the data only as of the last call. The x-prefixed fields
' form a separate model that only xClearData resets here.
Partial Public Class XRechnung
    Implements IDisposable

#Region "Private Variables"
    ''' <summary>
    ''' CreateMonetaryTotal and CreateTaxTotal read and write the underscore fields. ClearData sets
    ''' the single objects to Nothing and gives every collection a new instance.
    ''' </summary>
    Private _RechData As InvoiceData
    Private _RechOwner As SellerData
    Private _RechCustomer As CustomerData
    Private _RechDelivery As DeliveryData
    Private _RechZahlung As PaymentData
    Private _RechSumme As InvoiceSum
    ''' <summary>
    ''' These Collections are 1-based and are read with Item(i), then assigned to InvoicePos,
    ''' ChargeAllowance or TaxPos variables, so each entry must hold the type it is read as.
    ''' </summary>
    Private _RechPos As Collection
    ''' <summary>
    ''' Holds caller entries together with auto-calculated ones. On every run CreateTaxTotal
    ''' discards each entry whose IsAutoCalc is set, then spreads the "*" entries again.
    ''' </summary>
    Private _NachlassPos As Collection
    ''' <summary>
    ''' Each CreateTaxTotal call rebuilds this from scratch. KeyValue is the category code and the
    ''' formatted percentage joined by "|".
    ''' </summary>
    Private _SteuerPos As Collection
    Private _Anlagen As Collection

    ' strukturiertes Datenmodell
    Private xRechData As InvoiceData
    Private xRechOwner As SellerData
    Private xRechCustomer As CustomerData
    Private xRechDelivery As DeliveryData
    Private xRechZahlung As PaymentData
    Private xRechSumme As InvoiceSum
    Private xRechPos As List(Of InvoicePos)
    Private xNachlassPos As List(Of ChargeAllowance)
    Private xSteuerPos As List(Of TaxPos)
    Private xAnlagen As List(Of Attachment)
    Private xZahlung As List(Of PaymentTerm)
#End Region

    ''' <summary>
    ''' Finds each "#SKONTO#TAGE=" block and reads days, percent and an optional base amount. With
    ''' ReturnType 1 it returns "days;percent;base;discount" entries joined by "|". Otherwise it
    ''' returns sText with each valid block replaced by a German sentence. A missing BASISBETRAG
    ''' falls back to RechSumme. Blocks with zero days or a zero base are neither listed nor
    ''' replaced.
    ''' </summary>
    Private Function DecodeSkonto(ByVal sText As String, ByVal RechSumme As Double, ByVal Waehrung As String, Optional ByVal ReturnType As Integer = 0) As String
        ' Zahlungsbedingung: "#1.Tage=14#1.Prozent=2#1.Basisbetrag=1,000#31.Tage=300#31.Prozent=2,00#31.basisbetrag=7.500#"
        '                    "#SKONTO#TAGE=14#Prozent=2.00#BASISBETRAG=7,000.00"
        Dim sTemp As String, sT1 As String
        Dim i As Integer, k As Integer
        Dim Skonto As String
        Dim TP As Integer
        Dim TR As Double
        Dim TA As Double

        Skonto = ""
        Do
            ' Each search starts after the previous match. A match rewrites sText, so the next
            ' search runs on the rewritten text, and the loop ends once InStr returns 0.
            k = InStr(k + 1, sText, "#SKONTO#TAGE=")
            If k > 0 Then
                ' Adding 13 skips the marker's length, so sTemp starts at the day value.
                sTemp = Mid(sText, k + 13)

                i = InStr(sTemp, "#PROZENT=")
                If i > 0 Then
                    ' Searches past the 9 characters of "#PROZENT=" for the "#" that ends the
                    ' percent value. If BASISBETRAG follows (compared in upper case), the end
                    ' moves to the "#" after its value. Without a closing "#" the block is
                    ' skipped.
                    i = InStr(i + 9, sTemp, "#")
                    If i > 0 Then
                        If UCase(Mid(sTemp, i, 13)) = "#BASISBETRAG=" Then
                            i = InStr(i + 13, sTemp, "#")
                        End If
                    End If
                    If i > 0 Then
                        ' Rebuilds the whole block, including its closing "#", in upper case so
                        ' the field prefixes below match whatever their original case.
                        sTemp = UCase("#SKONTO#TAGE=" & Left(sTemp, i))
                        ' The base defaults to the invoice sum and is overwritten only when the
                        ' block carries BASISBETRAG.
                        TA = RechSumme
                        For Each sT1 In Split(sTemp, "#")
                            If Left(sT1, 5) = "TAGE=" Then
                                TP = Val(Mid(sT1, 6))
                            ElseIf Left(sT1, 8) = "PROZENT=" Then
                                TR = ValD(Mid(sT1, 9))
                            ElseIf Left(sT1, 12) = "BASISBETRAG=" Then
                                TA = ValD(Mid(sT1, 13))
                            End If
                        Next
                        If TP > 0 And TA <> 0 Then
                            ' The discount is TA/100*TR. For example, TAGE=14, PROZENT=2 and base
                            ' 7000 give 7000/100*2 = 140, so the entry holds 14, 2, 7000 and 140,
                            ' with the last three formatted to two decimals.
                            Skonto = Skonto & TP & ";" & FormatNumberA(TR, 2, ".", "") & ";" & FormatNumberA(TA, 2, ".", "") & ";" & FormatNumberA(TA / 100 * TR, 2, ".", "") & "|"
                            sT1 = TP & " Tag(e), " & FormatValue(TR, 2, False, ",", ".") & "% Skonto auf " & FormatValue(TA, 2, False, ",", ".") & " " & Waehrung & " (= " & FormatValue(TA / 100 * TR, 2, False, ",", ".") & " " & Waehrung & ")"
                            ' The sentence carries the same values, formatted with "," as decimal
                            ' sign and followed by the currency.
                            sText = Replace(sText, sTemp, sT1)
                        End If
                    End If
                End If
            End If

        Loop While k <> 0
        If ReturnType = 1 Then
            ' The trailing "|" is dropped so splitting the list yields no empty last element.
            If Right(Skonto, 1) = "|" Then Skonto = Left(Skonto, Len(Skonto) - 1)
            sText = Skonto
        End If

        Return sText
    End Function

    ''' <summary>
    ''' The invoice type Rechnung and currency "EUR" are the only non-empty values passed; every
    ''' other field starts as an empty string, and every list starts empty.
    ''' </summary>
    Private Sub xClearData()
        xRechData = New InvoiceData("", "", XRInvoiceType.Rechnung, "EUR", "", "", "", "", "", "", "", "", "", "", "", "")
        xRechOwner = New SellerData("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
        xRechCustomer = New CustomerData("", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
        xRechDelivery = New DeliveryData("", "", "", "", "", "", "")
        xRechZahlung = New PaymentData("", "", "", "", "", "", "", "", "", "")
        xRechSumme = New InvoiceSum()
        xRechPos = New List(Of InvoicePos)
        xNachlassPos = New List(Of ChargeAllowance)
        xSteuerPos = New List(Of TaxPos)
        xAnlagen = New List(Of Attachment)
        xZahlung = New List(Of PaymentTerm)
    End Sub

    Private Sub ClearData()
        _RechData = Nothing
        _RechOwner = Nothing
        _RechCustomer = Nothing
        _RechDelivery = Nothing
        _RechZahlung = Nothing
        _RechSumme = Nothing
        _RechPos = New Collection
        _NachlassPos = New Collection
        _SteuerPos = New Collection
        _Anlagen = New Collection
        ' The tax scheme defaults to "VAT" and positions to 2 decimals.
        _PaidAmount = 0
        _InvTotalAmount = 0
        _VATRule = ""
        _TaxScheme = "VAT"
        _PosDecimals = 2
        ' Summen- und Steuerinformationen löschen
        CreateMonetaryTotal()
    End Sub

    Private Sub CreateMonetaryTotal()
        ' Summen- und Steuerinformationen löschen
        _RechSumme = New InvoiceSum()
        ' Prepaid is set first because the payable amount subtracts it at the end.
        _RechSumme.SumPrepaid = _PaidAmount
        Dim Anz As Integer, i As Integer, P As InvoicePos
        If Not IsNothing(_RechPos) Then
            Anz = _RechPos.Count
            For i = 1 To Anz
                P = _RechPos.Item(i)
                ' CBool of a number is True for any non-zero value, so zero-net positions add
                ' nothing. SumInvPosNet stays separate from SumInvoiceNet, which comes from the
                ' tax groups.
                If CBool(P.SumNet) Then _RechSumme.SumInvPosNet += P.SumNet
            Next
        End If
        ' The tax groups must be rebuilt before charges and groups are summed, because
        ' CreateTaxTotal replaces _SteuerPos and the spread entries in _NachlassPos.
        CreateTaxTotal()
        If Not IsNothing(_NachlassPos) Then
            Anz = _NachlassPos.Count
            For i = 1 To Anz
                Dim AC As ChargeAllowance = _NachlassPos.Item(i)
                If CBool(AC.AmountNet) Then
                    ' Indicator True counts as a charge and False as an allowance. Amounts are
                    ' added as stored, including the auto-spread entries just regenerated.
                    If AC.Indicator Then
                        _RechSumme.SumCharge += AC.AmountNet
                    Else
                        _RechSumme.SumAllowance += AC.AmountNet
                    End If
                End If
            Next
        End If
        If Not IsNothing(_SteuerPos) Then
            Anz = _SteuerPos.Count
            For i = 1 To Anz
                Dim st As TaxPos = _SteuerPos.Item(i)
                ' Invoice net and gross come from the tax groups, which already hold positions
                ' plus charges minus allowances.
                _RechSumme.SumInvoiceNet += st.SumNet
                _RechSumme.SumInvoiceGross += st.SumGross
            Next
        End If
        _RechSumme.SumInvoiceNet = fnRound(_RechSumme.SumInvoiceNet, 2)
        _RechSumme.SumInvoiceGross = fnRound(_RechSumme.SumInvoiceGross, 2)
        ' Tax is the difference of the rounded gross and net, so the three totals agree to the
        ' cent.
        _RechSumme.SumInvoiceTax = fnRound(_RechSumme.SumInvoiceGross - _RechSumme.SumInvoiceNet, 2)
        ' A rounding amount is set only when an expected total was given and differs from gross.
        ' For example, gross 119.00 with _InvTotalAmount 119.02 gives 0.02; with 50 prepaid,
        ' payable is 119.00 - 50 + 0.02 = 69.02.
        If (_InvTotalAmount <> 0) And (_InvTotalAmount <> _RechSumme.SumInvoiceGross) Then
            _RechSumme.SumRounding = (_InvTotalAmount - _RechSumme.SumInvoiceGross)
        End If
        _RechSumme.SumPayable = fnRound(_RechSumme.SumInvoiceGross - _RechSumme.SumPrepaid + _RechSumme.SumRounding, 2)
    End Sub

    ''' <summary>
    ''' Builds tax groups in three passes: position nets by key, then regenerated "*" spreads, then
    ''' every non-zero charge or allowance. Each group is then rounded and its gross and tax
    ''' derived.
    ''' </summary>
    Private Sub CreateTaxTotal()
        Dim sSteuer As String = "", found As Boolean = False
        ' Steuerinformationen löschen
        _SteuerPos = New Collection
        If Not IsNothing(_RechPos) Then
            For i As Integer = 1 To _RechPos.Count
                Dim p As InvoicePos = _RechPos.Item(i)
                found = False
                ' Modus: Kategorie und Prozentsatz kommen aus jeder Position
                sSteuer = p.TaxCategoryCode & "|" & strD(p.TaxPercentage, 3)
                For ii As Integer = 1 To _SteuerPos.Count
                    Dim st As TaxPos = _SteuerPos.Item(ii)
                    If (st.KeyValue = sSteuer) Then
                        found = True
                        st.SumNet += p.SumNet
                        Exit For
                    End If
                Next
                If Not found Then
                    Dim st2 As New TaxPos("", "", 0, 0, 0, 0, "")
                    st2.KeyValue = sSteuer
                    st2.TaxCategoryCode = p.TaxCategoryCode
                    st2.TaxPercentage = p.TaxPercentage
                    st2.SumNet = p.SumNet
                    _SteuerPos.Add(st2)
                End If
            Next
        End If
        If Not IsNothing(_NachlassPos) Then 'Gleichverteilung der automatischen Charge/Allowances (TaxCategorCode = *)
            Dim i As Integer = 1
            ' i advances only when nothing was removed, because Collection shifts the later items
            ' down after Remove.
            Do While i <= _NachlassPos.Count
                If DirectCast(_NachlassPos.Item(i), ChargeAllowance).IsAutoCalc Then
                    _NachlassPos.Remove(i)
                Else
                    i += 1
                End If
            Loop
            ' For evaluates its bound once, so entries added through AddCharge during this loop
            ' are not visited again here.
            For ii As Integer = 1 To _NachlassPos.Count
                Dim acAuto As ChargeAllowance = _NachlassPos.Item(ii)
                If acAuto.TaxCategoryCode = "*" Then
                    For iii As Integer = 1 To _SteuerPos.Count
                        Dim st As TaxPos = _SteuerPos.Item(iii)
                        ' Each group's net at this point holds only position amounts, so a "*"
                        ' percentage applies to position nets per group. Groups with zero net get
                        ' no share.
                        If st.SumNet <> 0 Then
                            With acAuto
                                AddCharge(.Indicator, .Percentage, st.SumNet, -1, 0, 0, .ReasonText, st.TaxCategoryCode, st.TaxPercentage)
                            End With
                        End If
                    Next
                End If
            Next
        End If
        If Not IsNothing(_NachlassPos) Then
            For i As Integer = 1 To _NachlassPos.Count
                Dim ac As ChargeAllowance = _NachlassPos.Item(i)
                found = False
                ' Zero amounts are skipped. When no group matches, a new group starts with the
                ' amount, negated for an allowance.
                If CBool(ac.AmountNet) Then
                    ' Modus: Kategorie und Prozentsatz kommen aus jeder Position
                    sSteuer = ac.TaxCategoryCode & "|" & strD(ac.TaxPercentage, 3)
                    For ii As Integer = 1 To _SteuerPos.Count
                        Dim st As TaxPos = _SteuerPos.Item(ii)
                        If (st.KeyValue = sSteuer) Then
                            found = True
                            If ac.Indicator Then
                                st.SumNet += ac.AmountNet
                            Else
                                st.SumNet -= ac.AmountNet
                            End If
                            Exit For
                        End If
                    Next
                    If Not found Then
                        Dim st2 As New TaxPos("", "", 0, 0, 0, 0, "")
                        st2.KeyValue = sSteuer
                        st2.TaxCategoryCode = ac.TaxCategoryCode
                        st2.TaxPercentage = ac.TaxPercentage
                        If ac.Indicator Then
                            st2.SumNet = ac.AmountNet
                        Else
                            st2.SumNet = -ac.AmountNet
                        End If
                        _SteuerPos.Add(st2)
                    End If
                End If
            Next
        End If
        For ii As Integer = 1 To _SteuerPos.Count
            Dim st As TaxPos = _SteuerPos.Item(ii)
            ' Net is rounded before gross is derived, and tax is gross minus net, so each group's
            ' three values agree.
            st.SumNet = fnRound(st.SumNet, 2)
            st.SumGross = CalcBrutto(st.SumNet, st.TaxPercentage, 2)
            st.SumTax = fnRound(st.SumGross - st.SumNet, 2)
        Next
    End Sub

    ''' <summary>
    ''' Returns 2 for a CII root with any non-empty guideline ID. Returns 1 for a UBL Invoice or
    ''' CreditNote whose CustomizationID holds either listed identifier, or, for an unprefixed root,
    ''' whose UBLVersionID is "2.1". Returns 0 otherwise.
    ''' </summary>
    Private Function IsValidXRechnung(ByVal sXmlBuffer As String) As Integer
        ' Return-Wert:  0 = Sonstiges
        '               1 = XRechnung auf Basis v2.1.0 mit UBL-Schnittstelle
        '               2 = XRechnung auf Basis v3.0.0 mit CII (Cross-Industry-Invoice)-Schnittstelle
        Dim r As Integer = 0
        Dim s As String
        Dim bValid As Boolean
        If Len(sXmlBuffer) > 0 Then
            ' Line breaks are removed so that the checks below run on a single-line buffer.
            sXmlBuffer = ReplaceString(ReplaceString(sXmlBuffer, Chr(10), ""), Chr(13), "")
            If Len(sXmlBuffer) > 0 Then
                If FindString(sXmlBuffer, "<rsm:CrossIndustryInvoice ", 1, True) > 0 Then
                    ' For CII the ID is only checked for being non-empty, not compared with any
                    ' identifier.
                    s = LCase(xmlGetValue(xmlExtractBlock(sXmlBuffer, "ram:GuidelineSpecifiedDocumentContextParameter", True), "ram:ID", ""))
                    bValid = Len(s) > 0
                    If bValid Then r = 2
                ElseIf FindString(sXmlBuffer, "<ubl:Invoice ", 1, True) > 0 Or FindString(sXmlBuffer, "<ubl:CreditNote ", 1, True) > 0 Then
                    ' CustomizationID is lowercased before it is compared with the two
                    ' identifiers.
                    s = LCase(xmlGetValue(sXmlBuffer, "cbc:CustomizationID", ""))
                    bValid = FindString(s, "urn:cen.eu:en16931:2017#compliant#urn:fdc:peppol.eu:2017:poacc:billing:3.0", 1, True) > 0 Or FindString(s, "urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0", 1, True) > 0
                    If bValid Then r = 1
                ElseIf (FindString(sXmlBuffer, "<Invoice ", 1, True) > 0 Or FindString(sXmlBuffer, "<CreditNote ", 1, True) > 0) And (FindString(sXmlBuffer, "urn:oasis:names:specification:ubl:schema:xsd:Invoice-2", 1, True) > 0 Or FindString(sXmlBuffer, "urn:oasis:names:specification:ubl:schema:xsd:CreditNote-2", 1, True) > 0) Then
                    s = LCase(xmlGetValue(sXmlBuffer, "cbc:CustomizationID", ""))
                    If FindString(s, "urn:cen.eu:en16931:2017#compliant#urn:fdc:peppol.eu:2017:poacc:billing:3.0", 1, True) > 0 Or FindString(s, "urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0", 1, True) > 0 Then
                        r = 1
                    Else
                        ' Fallback for documents without a matching CustomizationID: version "2.1"
                        ' alone is accepted as UBL.
                        s = LCase(xmlGetValue(sXmlBuffer, "cbc:UBLVersionID", ""))
                        If s = "2.1" Then
                            r = 1
                        End If
                    End If
                End If
            End If
        End If

        Return r
    End Function

End Class
