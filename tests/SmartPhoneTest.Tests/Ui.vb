' Test helper: acts on the next form that opens over those open now (a dialog, a message box or
' the main form) from a timer that the new form's own message loop ticks.
Module Ui
    Public Failure As Exception

    Sub OnNext(act As Action(Of Form))
        Dim n = Application.OpenForms.Count, ticks = 0, failed = False
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick,
            Sub()
                ticks += 1
                Dim count = Application.OpenForms.Count
                If failed Then
                    ' After a failure every form above the old ones is closed, so no dialog waits forever.
                    If count > n Then Application.OpenForms(count - 1).Close() Else t.Stop()
                ElseIf count > n AndAlso Application.OpenForms(count - 1).Visible Then
                    t.Stop()
                    Try
                        act(Application.OpenForms(count - 1))
                    Catch ex As Exception
                        If Failure Is Nothing Then Failure = ex
                        failed = True
                        t.Start()
                    End Try
                ElseIf ticks > 200 Then
                    t.Stop()
                End If
            End Sub
        t.Start()
    End Sub

    Function Names(c As ComboBox) As String()
        Return c.Items.Cast(Of Object).Select(Function(i) c.GetItemText(i)).ToArray()
    End Function
End Module
