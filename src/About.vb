''' <summary>
''' Shows the application's product name and version in the About box when it loads.
''' </summary>
Public Class About

    Private Sub About_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        LabelTitle.Text = Application.ProductName
        LabelVersion.Text = "Version " & Application.ProductVersion
    End Sub

End Class
