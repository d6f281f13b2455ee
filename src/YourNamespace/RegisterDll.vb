Imports System.Runtime.InteropServices
Namespace YourNamespace
Public Class RegisterDll
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand)>
    Sub Commit1()
        Dim RegasmPath As String = IO.Path.Combine(RuntimeEnvironment.GetRuntimeDirectory(), "regasm.exe")
        Dim DLLName As String = DLL_A_REGISTRAR
        ' Each regasm run is awaited, one after the other, and a failed run raises. The relative
        ' .dll name resolves against the current working directory.
        Using p As Process = Process.Start(RegasmPath, DLLName + ".dll /codebase")
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New ApplicationException("regasm " & DLLName & ".dll /codebase failed with exit code " & p.ExitCode)
        End Using
        Using p As Process = Process.Start(RegasmPath, DLLName + ".dll /tlb:" & DLLName + ".tlb")
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New ApplicationException("regasm " & DLLName & ".dll /tlb failed with exit code " & p.ExitCode)
        End Using
    End Sub

End Class
End Namespace
