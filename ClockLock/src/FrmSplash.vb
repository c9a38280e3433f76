Public Class FrmSplash

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim program As Reflection.AssemblyName = GetType(FrmSplash).Assembly.GetName()
        lblTitle.Text = String.Format("{0} {1}", program.Name, program.Version.ToString(2))
    End Sub

End Class
