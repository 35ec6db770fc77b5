''' <summary>
''' Answers the modal dialogs that a tested path shows, as a user would: each queued answer acts on
''' the next modal window that opens, from a timer that ticks inside the dialog's message loop.
''' </summary>
Module Answer
    Private ReadOnly answers As New Queue(Of Action(Of Form))
    Private ReadOnly answered As New List(Of Form)
    Private WithEvents AnswerTimer As New Timer With {.Interval = 50}
    Public Shown As New List(Of String)

    ''' <summary>Clicks the button whose text is sButton, after noting the dialog's caption and message.</summary>
    Public Sub Click(ByVal sButton As String)
        answers.Enqueue(Sub(dialog) ButtonOf(dialog, sButton).PerformClick())
        AnswerTimer.Start()
    End Sub

    ''' <summary>Types sFileName into the file dialog's name box and clicks Save.</summary>
    Public Sub SaveAs(ByVal sFileName As String)
        answers.Enqueue(Sub(dialog)
                            ControlsOf(dialog).OfType(Of ComboBox).First(Function(box) box.DropDownStyle = ComboBoxStyle.DropDown).Text = sFileName
                            ButtonOf(dialog, "Save").PerformClick()
                        End Sub)
        AnswerTimer.Start()
    End Sub

    ''' <summary>Drops the answers that no dialog took, so that they act on no later test's dialog.</summary>
    Public Sub Forget()
        answers.Clear()
        AnswerTimer.Stop()
    End Sub

    Private Sub AnswerTimer_Tick(sender As Object, e As EventArgs) Handles AnswerTimer.Tick
        For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList()
            If dialog.Modal And Not answered.Contains(dialog) And answers.Count > 0 Then
                answered.Add(dialog)
                ' A closed dialog may be shown again, as the save dialog is after a cancel.
                AddHandler dialog.VisibleChanged, Sub() answered.Remove(dialog)
                ' The message that the user reads; Mono's message box paints it instead of a Label.
                Dim message = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Shown.Add(dialog.Text & ":" & If(message Is Nothing, "", CStr(message.GetValue(dialog))))
                ' Acts after this tick, so that a dialog that the answer opens can be answered too.
                dialog.BeginInvoke(answers.Dequeue(), dialog)
            End If
        Next
        If answers.Count = 0 Then AnswerTimer.Stop()
    End Sub

    Private Function ButtonOf(ByVal dialog As Form, ByVal sButton As String) As Button
        Return ControlsOf(dialog).OfType(Of Button).First(Function(button) button.Text.Replace("&", "") = sButton)
    End Function

    Private Function ControlsOf(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(control) ControlsOf(control).Prepend(control))
    End Function
End Module
