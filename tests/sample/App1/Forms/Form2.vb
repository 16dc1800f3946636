Public Class Form2

    Public Sub New()
        InitializeComponent()
        TextBox1.Text = "Form2"
    End Sub
End Class
