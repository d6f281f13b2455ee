Imports WindowsApplication1
Imports Xunit

Public Class RegisterDllTests

    <Fact>
    Public Sub Commit1LeavesTheTypeLibraryInTheWorkingFolder()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "RegisterDllTests_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        IO.File.Copy(GetType(CReg).Assembly.Location, IO.Path.Combine(folder, "RegisterDllTest.dll"))
        Dim previous As String = Environment.CurrentDirectory
        Try
            Environment.CurrentDirectory = folder
            DLL_A_REGISTRAR = "RegisterDllTest"
            Call New YourNamespace.RegisterDll().Commit1()
            Dim tlb As String = IO.Path.Combine(folder, "RegisterDllTest.tlb")
            Dim deadline As Date = Date.Now.AddSeconds(30)
            While Not IO.File.Exists(tlb) AndAlso Date.Now < deadline
                Threading.Thread.Sleep(100)
            End While
            Assert.True(IO.File.Exists(tlb))
        Finally
            Environment.CurrentDirectory = previous
        End Try
    End Sub

End Class
