Imports System.Reflection

''' <summary>
''' Schließt im Test jede Meldung (MsgBox) selbst, sobald sie offen ist, und merkt sich
''' "Titel: Text". Ein WinForms-Timer läuft in der Nachrichtenschleife der Meldung mit.
''' </summary>
Friend Class MsgBoxCloser
    Implements IDisposable

    Friend ReadOnly Messages As New List(Of String)
    Private WithEvents Tmr As New Timer With {.Interval = 50}

    Friend Sub New()
        Tmr.Start()
    End Sub

    Private Sub Tmr_Tick(sender As Object, e As EventArgs) Handles Tmr.Tick
        For Each Frm As Form In Application.OpenForms.Cast(Of Form).ToList
            If Frm.GetType.Name = "MessageBoxForm" Then
                ' Mono hält den Meldungstext im Feld msgbox_text.
                Dim Feld As FieldInfo = Frm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Messages.Add(Frm.Text & ": " & If(Feld Is Nothing, "", CStr(Feld.GetValue(Frm))))
                Frm.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Tmr.Stop()
        Tmr.Dispose()
    End Sub
End Class
