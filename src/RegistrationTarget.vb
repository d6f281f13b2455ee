''' <summary>
''' Holds the assembly base name that RegisterDll.Commit1 passes to regasm.
''' </summary>
Module RegistrationTarget

    Public DLL_A_REGISTRAR As String

End Module
