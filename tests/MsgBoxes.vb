Imports System.Reflection
Imports System.Windows.Forms

' The forms and message boxes share one X display: no two tests run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' While it lives, closes every message box that opens on this thread, as a user pressing OK, and
''' keeps the texts they showed.
''' </summary>
Public Class MsgBoxes
    Implements IDisposable

    Public ReadOnly Textos As New List(Of String)
    Private WithEvents relogio As New Timer With {.Interval = 100, .Enabled = True}

    Private Sub relogio_Tick(sender As Object, e As EventArgs) Handles relogio.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Textos.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                f.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        relogio.Dispose()
    End Sub
End Class
