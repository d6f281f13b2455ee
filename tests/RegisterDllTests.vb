Imports WindowsApplication1
Imports Xunit

Public Class RegisterDllTests

    <Fact>
    Public Sub Commit1LeavesTheTypeLibraryInTheWorkingFolder()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "RegisterDllTests_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        ' Copies the test's own assembly, which holds CReg, under a new name so that a real .NET
        ' assembly sits in the working folder for regasm to resolve.
        IO.File.Copy(GetType(CReg).Assembly.Location, IO.Path.Combine(folder, "RegisterDllTest.dll"))
        Dim previous As String = Environment.CurrentDirectory
        Try
            ' Commit1 uses names relative to the working folder, so the folder is switched here
            ' and restored in Finally.
            Environment.CurrentDirectory = folder
            DLL_A_REGISTRAR = "RegisterDllTest"
            Call New YourNamespace.RegisterDll().Commit1()
            Assert.True(IO.File.Exists(IO.Path.Combine(folder, "RegisterDllTest.tlb")))

            ' A failed regasm run is not passed over as done.
            DLL_A_REGISTRAR = "MissingRegisterDllTest"
            ' No MissingRegisterDllTest.dll exists, so the regasm run fails and Commit1 is
            ' expected to throw and leave no type library.
            Assert.Throws(Of ApplicationException)(Sub() Call New YourNamespace.RegisterDll().Commit1())
            Assert.False(IO.File.Exists(IO.Path.Combine(folder, "MissingRegisterDllTest.tlb")))
        Finally
            Environment.CurrentDirectory = previous
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

End Class
