''' <summary>
''' Modal chooser shown by Form1_Load: the first button closes it with OK, which the caller maps to
''' device 2.8, and the second closes it with Yes, mapped to 3.5.
''' </summary>
Public Class selectDevice

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub OK_Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub selectDevice_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
