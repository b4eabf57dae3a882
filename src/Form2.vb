''' <summary>
''' Shows the form's Tag text in TextBox1 on load, and selects all of it when Ctrl+A is pressed.
''' </summary>
Public Class Form2
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The caller must set Tag before the form loads, because it is read only here.
        Me.TextBox1.Text = CStr(Me.Tag)
    End Sub

    Private Sub Form2_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Ctrl+Shift+A also matches, because e.Control only checks that Ctrl is held.
        If e.KeyCode = Keys.A AndAlso e.Control = True Then
            '押されているキーは Ctrl + A
            Me.TextBox1.SelectAll()
        End If
    End Sub
End Class
