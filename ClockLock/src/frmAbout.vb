Public Class frmAbout

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim program As Reflection.AssemblyName = GetType(frmAbout).Assembly.GetName()
        lblProduct.Text = String.Format("{0}, version {1}", program.Name, program.Version)
    End Sub

End Class
