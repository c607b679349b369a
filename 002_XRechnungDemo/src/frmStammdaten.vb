''' <summary>
''' Dialog that edits a checkbox and 18 text boxes and passes them to and from the caller as one
''' tab-separated string through Data. The string holds the checkbox as "1" or "0", then boxes
''' txtData_0 to txtData_17 in order, each followed by a tab. The two buttons set Cancel and end the
''' dialog.
''' </summary>
Public Class frmStammdaten

    Private m_Cancel As Boolean
    Public ReadOnly Property Cancel() As Boolean
        Get
            Return m_Cancel
        End Get
    End Property

    Public Property Data() As String
        Get
            Return GetData()
        End Get
        Set(ByVal value As String)
            SetData(value)
        End Set
    End Property

    Private Function GetData() As String
        Dim s As String = IIf(CheckBox1.Checked, "1", "0") & vbTab
        Dim n As Integer
        For n = 0 To 17
            Dim txt As TextBox = Me.Controls.Find("txtData_" & n, True)(0)
            ' Tabs inside a box become spaces so that a typed value cannot shift the field
            ' positions when the string is read back.
            s &= Replace(txt.Text, vbTab, " ") &
                vbTab
        Next n
        Return s
    End Function

    Private Sub SetData(ByVal Value As String)
        If Len(Value) > 0 Then
            Dim fields() As String = Value.Split(vbTab)
            ' A shorter string, such as one holding only the flag, is padded to 19 elements, so
            ' the missing fields are Nothing and clear their boxes.
            If UBound(fields) < 18 Then
                ReDim Preserve fields(18)
            End If
            CheckBox1.Checked = Val(fields(0)) <> 0
            Dim n As Integer
            For n = 0 To 17
                Dim txt As TextBox = Me.Controls.Find("txtData_" & n, True)(0)
                txt.Text = fields(n + 1)
            Next
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        m_Cancel = False
        ' Setting DialogResult ends ShowDialog and hides the form without disposing it, so the
        ' caller can still read Data.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        m_Cancel = True
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
