' Stand-in for .NET Framework's regasm, which Mono lacks; it is not a rebuilt regasm. It takes the
' two command lines RegisterDll.Commit1 passes, NAME.dll /codebase and NAME.dll /tlb:NAME.tlb,
' resolves the assembly against the working folder, reports the /codebase registration and writes
' a placeholder type library for /tlb. No COM registration happens.
Module Regasm

    Function Main(ByVal args() As String) As Integer
        Dim dllPath As String = IO.Path.Combine(Environment.CurrentDirectory, args(0))
        Dim fullName As String
        If Not IO.File.Exists(dllPath) Then
            Console.Error.WriteLine("RegAsm : error RA0000 : Input assembly '" & dllPath & "' not found")
            Return 100
        End If
        Try
            fullName = Reflection.AssemblyName.GetAssemblyName(dllPath).FullName
        Catch ex As BadImageFormatException
            Console.Error.WriteLine("RegAsm : error RA0000 : '" & dllPath & "' is not a .NET assembly")
            Return 100
        End Try

        If args(1) = "/codebase" Then
            Console.WriteLine("Types of " & fullName & " (" & dllPath & ") registered.")
        ElseIf args(1).StartsWith("/tlb:") Then
            Dim tlbPath As String = IO.Path.Combine(Environment.CurrentDirectory, args(1).Substring(5))
            IO.File.WriteAllText(tlbPath, "Placeholder type library for " & fullName & vbLf)
            Console.WriteLine("Type library for " & fullName & " written to " & tlbPath)
        End If
        Return 0
    End Function

End Module
