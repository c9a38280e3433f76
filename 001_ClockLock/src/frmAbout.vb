Public Class frmAbout

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        lblProduct.Text = String.Format("{0}, version {1}", My.Application.Info.ProductName, My.Application.Info.Version)
    End Sub

End Class
