Public Class FrmSplash

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        lblTitle.Text = String.Format("{0} {1}", My.Application.Info.ProductName, My.Application.Info.Version.ToString(2))
    End Sub

End Class
