' Test helper: answers the program's modal windows (message boxes, file dialogs) as a person
' would, from a WinForms timer on the thread that shows them.
Imports System.Threading

Public Module Dialogs

    ''' <summary>Texts of the message boxes answered during the last Run.</summary>
    Public Seen As New List(Of String)

    Private ReadOnly Answers As New Queue(Of Object)

    ''' <summary>
    ''' Runs the action on its own STA thread with a timer that answers each modal window in turn:
    ''' a message box gets the button whose text is the next answer ("OK" when none is queued),
    ''' a file dialog gets the next answer typed as its file name ("" cancels it), and an
    ''' Action(Of Form) answer does with the window what a person would (fill in, click).
    ''' </summary>
    Public Sub Run(action As Action, ParamArray answersInOrder() As Object)
        Seen.Clear()
        Answers.Clear()
        For Each a In answersInOrder : Answers.Enqueue(a) : Next
        Dim err As Exception = Nothing
        Dim t As New Thread(Sub()
                                Dim tm As New System.Windows.Forms.Timer With {.Interval = 300}
                                AddHandler tm.Tick, AddressOf Answer
                                tm.Start()
                                Try
                                    action()
                                Catch ex As Exception
                                    err = ex
                                End Try
                                tm.Stop()
                                tm.Dispose()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        If Not t.Join(120000) Then Throw New TimeoutException("a window stayed open")
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        Dim f As Form = Nothing
        For Each o As Form In Application.OpenForms
            If o.Visible AndAlso o.Modal Then f = o
        Next
        If f Is Nothing Then Exit Sub
        Dim want As Object = If(Answers.Count > 0, Answers.Dequeue(), "OK")
        If TypeOf want Is Action(Of Form) Then CType(want, Action(Of Form))(f) : Exit Sub
        ' Mono's message box draws its text itself and keeps it in a private field.
        Dim texts = f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
            Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) CStr(fi.GetValue(f)))
        ' Mono's file dialog is a form whose "owner" is the FileDialog; its file name box is a private field.
        Const NP = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Dim fd = TryCast(f.GetType().GetField("owner", NP)?.GetValue(f), FileDialog)
        If fd IsNot Nothing Then
            If want.Length = 0 Then
                f.DialogResult = DialogResult.Cancel
            Else
                CType(GetType(FileDialog).GetField("fileNameComboBox", NP).GetValue(fd), ComboBox).Text = want
                ClickButton(f, "Open", "Save")
            End If
            Exit Sub
        End If
        Seen.Add(f.Text & vbLf & String.Join(vbLf, texts))
        If Not ClickButton(f, want) Then f.Close()
    End Sub

    Private Function ClickButton(f As Form, ParamArray names() As String) As Boolean
        For Each b In AllControls(f).OfType(Of Button)()
            If names.Any(Function(n) b.Text.Replace("&", "").Equals(n, StringComparison.OrdinalIgnoreCase)) Then
                b.PerformClick()
                Return True
            End If
        Next
        Return False
    End Function

    Public Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

End Module
