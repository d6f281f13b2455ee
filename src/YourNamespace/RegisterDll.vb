Imports System.Runtime.InteropServices
Namespace YourNamespace
Public Class RegisterDll
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand)>
    Sub Commit1()
        Dim RegasmPath As String = IO.Path.Combine(RuntimeEnvironment.GetRuntimeDirectory(), "regasm.exe")
        Dim DLLName As String = DLL_A_REGISTRAR
        ' Neither regasm run is awaited. The relative .dll name resolves against the current
        ' working directory.
        Process.Start(RegasmPath, DLLName + ".dll /codebase")
        Process.Start(RegasmPath, DLLName + ".dll /tlb:" & DLLName + ".tlb")
    End Sub

End Class
End Namespace
