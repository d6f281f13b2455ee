Public Class Form1

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Must be set before Commit1 reads it. The form closes once both regasm runs have ended.
        DLL_A_REGISTRAR = "MYEXCELTOOLS_QCF"
        Dim registrar As New WindowsApplication1.YourNamespace.RegisterDll
        registrar.Commit1()
        Me.Close()
    End Sub
End Class
