''' <summary>
''' Shows the image at the path or URL held in Tag, restoring and saving its window bounds through
''' the registry.
''' </summary>
Public Class frmPicture

    Private Sub frmPicture_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        RegSave(Me)
    End Sub

    Private Sub frmPicture_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        RegLoad(Me)

        PictureBox1.ImageLocation = Me.Tag
    End Sub
End Class
