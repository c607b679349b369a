' Event handlers of the invoice-creation form. Quantity, price, discount, tax and total boxes are
' rewritten by FormatValue when they get focus and again after validation, with different flag
' arguments each time. Changes to quantity, price or discount then call CalcSummen so the totals
' follow. One handler serves all five rows of a column through its Handles list and a cast of
' sender. The buttons hand off to DataSave, DataRead and DoCreateXRechnung; when the last
' succeeds, m_XmlFile goes to the module's ShowXRechnung.
Partial Public Class frmXRCreate
    Inherits System.Windows.Forms.Form

    Private Sub Button4_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles Button4.Click

        ' The viewer opens only when DoCreateXRechnung returns True. It gets whatever path
        ' m_XmlFile holds after that call.
        If DoCreateXRechnung(False) Then ShowXRechnung(m_XmlFile)

    End Sub

    Private Sub txtMenge_0_GotFocus(ByVal sender As Object, _
               ByVal e As System.EventArgs) Handles txtMenge_0.GotFocus, txtMenge_4.GotFocus, txtMenge_3.GotFocus, txtMenge_2.GotFocus, txtMenge_1.GotFocus
        ' Casting sender lets one handler reformat whichever quantity box fired. Quantities pass 3
        ' as the second argument, where money fields pass 2.
        With CType(sender, TextBox)
            .Text = FormatValue(.Text, 3, False, True, False)
        End With
    End Sub

    Private Sub txtMenge_0_Validated(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles txtMenge_0.Validated, txtMenge_4.Validated, txtMenge_3.Validated, txtMenge_2.Validated, txtMenge_1.Validated

        With CType(sender, TextBox)
            .Text = FormatValue(.Text, 3, True, False, False)
        End With
        ' Totals are recomputed only after validation, never on focus, so they track the committed
        ' value.
        CalcSummen()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles Button2.Click

        DataSave()

    End Sub

    Private Sub txtAnlage_0_Validated(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles txtAnlage_0.Validated

        ' An emptied ID box also clears the value kept in cmdAttach_0.Tag, so a blank row
        ' keeps nothing from an earlier attach.
        If Len(txtAnlage_0.Text) = 0 Then cmdAttach_0.Tag = ""

    End Sub

    Private Sub txtAnlage_1_Validated(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles txtAnlage_1.Validated

        ' Same rule for the second row: an empty ID box clears cmdAttach_1.Tag.
        If Len(txtAnlage_1.Text) = 0 Then cmdAttach_1.Tag = ""

    End Sub

    Private Sub txtNachlassUSt_0_GotFocus(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles txtNachlassUSt_1.GotFocus, txtNachlassUSt_0.GotFocus

        With CType(sender, TextBox)
            ' A "*" placeholder is left untouched on focus, so FormatValue never sees it.
            If .Text <> "*" Then .Text = FormatValue(.Text, 2, False, True, True)
        End With

    End Sub

    Private Sub txtNachlassUSt_0_Validated(ByVal sender As Object, _
           ByVal e As System.EventArgs) Handles txtNachlassUSt_1.Validated, txtNachlassUSt_0.Validated

        With CType(sender, TextBox)
            .Text = Trim(.Text)
            ' A blank or whitespace-only box becomes "*". For example, "  " trims to "" and is
            ' then set to "*". Only other text is formatted.
            If Len(.Text) = 0 Then .Text = "*"
            If .Text <> "*" Then .Text = FormatValue(.Text, 2, True, True, True)
        End With

    End Sub

    Private Sub txtPreis_0_GotFocus(ByVal sender As Object, _
               ByVal e As System.EventArgs) Handles txtPreis_0.GotFocus, txtPreis_4.GotFocus, txtPreis_3.GotFocus, txtPreis_2.GotFocus, txtPreis_1.GotFocus

        With CType(sender, TextBox)
            .Text = FormatValue(.Text, 2, False, False, True)
        End With

    End Sub

    Private Sub txtPreis_0_Validated(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles txtPreis_0.Validated, txtPreis_4.Validated, txtPreis_3.Validated, txtPreis_2.Validated, txtPreis_1.Validated

        With CType(sender, TextBox)
            .Text = FormatValue(.Text, 2, True, False, False)
        End With
        ' A price change changes line and invoice totals, so they are recalculated at once.
        CalcSummen()

    End Sub

    Private Sub txtRabatt_0_GotFocus(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles txtRabatt_0.GotFocus, txtRabatt_4.GotFocus, txtRabatt_3.GotFocus, txtRabatt_2.GotFocus, txtRabatt_1.GotFocus

        With CType(sender, TextBox)
            .Text = FormatValue(.Text, 2, False, False, False)
        End With

    End Sub

    Private Sub txtRabatt_0_Validated(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles txtRabatt_0.Validated, txtRabatt_4.Validated, txtRabatt_3.Validated, txtRabatt_2.Validated, txtRabatt_1.Validated

        With CType(sender, TextBox)
            ' Discount boxes use the same flags on focus and on validation, unlike the quantity
            ' and price boxes.
            .Text = FormatValue(.Text, 2, False, False, False)
        End With
        CalcSummen()

    End Sub

    Private Sub txtSteuer_0_GotFocus(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles txtSteuer_0.GotFocus, txtSteuer_4.GotFocus, txtSteuer_3.GotFocus, txtSteuer_2.GotFocus, txtSteuer_1.GotFocus

        With CType(sender, TextBox)
            .Text = FormatValue(.Text, 2, False, True, True)
        End With

    End Sub

    Private Sub txtSteuer_0_Validated(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles txtSteuer_0.Validated, txtSteuer_4.Validated, txtSteuer_3.Validated, txtSteuer_2.Validated, txtSteuer_1.Validated

        ' No CalcSummen call follows, so a tax-rate change alone does not refresh the totals in
        ' this handler.
        With CType(sender, TextBox)
            .Text = FormatValue(.Text, 2, False, True, True)
        End With

    End Sub

    Private Sub txtSumme_3_GotFocus(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles txtSumme_3.GotFocus

        txtSumme_3.Text = FormatValue(txtSumme_3.Text, 2, False, False, True)

    End Sub

    Private Sub txtSumme_3_Validated(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles txtSumme_3.Validated

        ' This total box is only reformatted; no recalculation is triggered from it.
        txtSumme_3.Text = FormatValue(txtSumme_3.Text, 2, True, False, False)

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, _
           ByVal e As System.EventArgs) Handles Button3.Click

        DataRead()

    End Sub

End Class
