''' <summary>
''' Tracks a trial period for an Excel add-in by keeping dates and markers as values under the
''' HKEY_CLASSES_ROOT subkey named by CKey. IslicensedVersion1 and ExpireTimeTri each store today's
''' date in their value ("L" and "T") when it is empty, then measure later runs against it in whole
''' days. Enabledx1 combines these with the "Sec" marker read by FinishedTri. The shared helpers
''' open, create, read and write registry values and turn any exception into False or an empty
''' string. SetMgWin7WinV1 chooses the user message by whether "T" was ever stored.
''' </summary>
Public Class CReg

    Public Const NAMEADDIN = "QUICK CONDITIONAL FORMATTING FOR EXCEL"

    Public clave As String = "NOSEUSA"
    ''' <summary>
    ''' CKey is the subkey that holds L, T and Sec; an "L" value equal to clave counts as a full
    ''' license.
    ''' </summary>
    Public CKey As String = "NOSEUSA"

    Private Const REGKEY_REFUND_1 As String = "QCF.S-4-8-12-754837842006"
    Private Const REGKEY_REFUND_2 As String = "QCF.S-4-8-12-754837842006"
    Private Const REGKEY_REFUND_11 As String = "QCF_RFD_01"
    Private Const REGKEY_REFUND_21 As String = "QCF_RFD_02"
    Private Const REFUND_VALUE_RETURN As String = "QCF.S4812754837842006.QCF"

    ''' <summary>
    ''' Opens SubKey for writing and returns the value through Value; a missing subkey or any error
    ''' gives False. An absent value name makes GetValue return Nothing, which still gives True.
    ''' </summary>
    Public Shared Function ReadValue(ByVal ParentKey As Microsoft.Win32.RegistryKey, ByVal SubKey As String, ByVal ValueName As String, ByRef Value As Object) As Boolean
        Try
            Dim mkey As Microsoft.Win32.RegistryKey
            mkey = ParentKey.OpenSubKey(SubKey, True)
            If mkey Is Nothing Then Throw New Exception("La Key del registro no existe")

            Value = mkey.GetValue(ValueName)
            Return (True)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any hive outside the listed cases leaves mkey Nothing, so the call below fails into False.
    ''' </summary>
    Public Shared Function WriteToRegistry(ByVal ParentKeyHive As Microsoft.Win32.RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
        'Write the value to the registry
        Try
            Dim mkey As Microsoft.Win32.RegistryKey = Nothing
            Dim child As Microsoft.Win32.RegistryKey
            Select Case ParentKeyHive
                Case Microsoft.Win32.RegistryHive.ClassesRoot
                    mkey = Microsoft.Win32.Registry.ClassesRoot
                Case Microsoft.Win32.RegistryHive.CurrentConfig
                    mkey = Microsoft.Win32.Registry.CurrentConfig
                Case Microsoft.Win32.RegistryHive.CurrentUser
                    mkey = Microsoft.Win32.Registry.CurrentUser
                Case Microsoft.Win32.RegistryHive.DynData
                    mkey = Microsoft.Win32.Registry.DynData
                Case Microsoft.Win32.RegistryHive.LocalMachine
                    mkey = Microsoft.Win32.Registry.LocalMachine
                Case Microsoft.Win32.RegistryHive.PerformanceData
                    mkey = Microsoft.Win32.Registry.PerformanceData
                Case Microsoft.Win32.RegistryHive.Users
                    mkey = Microsoft.Win32.Registry.Users
            End Select

            child = mkey.OpenSubKey(SubKeyName, True)
            ' An existing subkey is reused; it is created only when the open returns Nothing.
            If child Is Nothing Then child = mkey.CreateSubKey(SubKeyName)

            child.SetValue(ValueName, Value)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#Region " -- GET VALUE FROM THE REGISTRY --- "
    ''' <summary>
    ''' When the value is absent, Value becomes Nothing, ToString throws, and the result is "".
    ''' </summary>
    Public Shared Function GetValueRegistrox(ByVal ParentKey As Microsoft.Win32.RegistryKey, ByVal SubKey As String, ByVal ValueName As String, ByRef Value As Object) As String
        Try
            Dim mkey As Microsoft.Win32.RegistryKey
            mkey = ParentKey.OpenSubKey(SubKey, True)
            If mkey Is Nothing Then Throw New Exception("La Key del registro no existe")

            Value = mkey.GetValue(ValueName)
            Return (Value.ToString)
        Catch ex As Exception
            Return ""
        End Try

    End Function
#End Region
#Region " -- VECTOR MULTIPLE APPROACH ( USING THE REGISTRY FOR NOW )-- "

    ''' <summary>
    ''' True means use should be blocked: the license check failed and either Sec is set or the
    ''' trial period ran out. A passing check gives False, and a failed check with neither condition
    ''' reaches the end and also yields False.
    ''' </summary>
    Function Enabledx1() As Boolean

        If Not IslicensedVersion1() Then
            If FinishedTri Then
                Return True
            Else
                If ExpireTimeTri Then
                    Return True
                Else
                End If
            End If
        Else
            Return False
        End If

    End Function


    Function IslicensedVersion1() As Boolean
        On Error Resume Next

        Dim mystatus As Boolean
        Dim Split_res() As String
        Dim Fechader As DateTime
        Dim vservant As String = Nothing
        Dim vservnow As String
        Dim myval As Object = Nothing

        Dim strSave As Boolean
        Dim DateServant As Date
        Dim DateNow As Date
        On Error Resume Next
        Fechader = DateAndTime.Now.ToString
        ' Fechader is turned back into text, and the first space-separated token is the date
        ' without the time, in the current culture's format.
        Split_res = Split(Fechader, " ")

        ' A missing key or value returns Nothing, and VB compares Nothing equal to "", so a first
        ' run takes the branch that writes the date.
        vservnow = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\" + CKey, "L", Nothing)

        'comparar llave
        If vservnow = clave Then

            mystatus = True
        Else
            'comparar fecha
            If vservnow = "" Then
                strSave = WriteToRegistry(Microsoft.Win32.RegistryHive.ClassesRoot, CKey, "L", Split_res(0))
                vservnow = GetValueRegistrox(Microsoft.Win32.Registry.ClassesRoot, CKey, "L", myval)
                mystatus = True
            Else
                DateServant = Convert.ToDateTime(vservnow)
                DateNow = System.DateTime.Now
                ' The stored date is midnight, so the difference carries today's time as a
                ' fraction; CType rounds it. Stored 3 days ago at 15:00 gives 3.6, which rounds to
                ' 4 < 5 and passes; a day later 4.6 rounds to 5 and fails.
                If CType(DateNow.ToOADate() - DateServant.ToOADate(), Integer) < 5 Then mystatus = True
            End If
        End If

        'end comparar fecha
        IslicensedVersion1 = mystatus
    End Function

    ''' <summary>
    ''' Any nonempty "Sec" text, "End" included, counts as finished; a missing key or value leaves
    ''' the default False.
    ''' </summary>
    Function FinishedTri() As Boolean

        On Error Resume Next


        Dim vServD As String = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\" + CKey, "Sec", Nothing)
        If vServD = "End" Or vServD <> "" Then
            FinishedTri = True
        Else

        End If

    End Function

    ''' <summary>
    ''' Seeds "T" on first run, then reports expiry when the rounded day count reaches 15. Stored 20
    ''' days ago gives 20, so True. A stored date in the future gives a negative count, e.g. two
    ''' days ahead at noon gives -1.5, which rounds to -2, so also True.
    ''' </summary>
    Function ExpireTimeTri() As Boolean

        Dim mystatus As Boolean

        Dim strSave As Boolean
        Dim DateServant As Date
        Dim DateNow As Date

        Dim d As Date = Date.Today

        Dim vserv1 As Object = Nothing
        Dim vservant As String = Nothing


        Dim vservnow As String
        On Error Resume Next
        Dim Fechader As DateTime
        Dim Split_res() As String
        On Error Resume Next
        Fechader = DateAndTime.Now.ToString
        Split_res = Split(Fechader, " ")
        'comparar hora
        On Error Resume Next
        vservnow = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\" + CKey, "T", Nothing)
        If vservnow = "" Then
            strSave = WriteToRegistry(Microsoft.Win32.RegistryHive.ClassesRoot, CKey, "T", Split_res(0))



            ' The comparison uses the text read back from the registry, not the date that was just
            ' computed.
            vservant = GetValueRegistrox(Microsoft.Win32.Registry.ClassesRoot, CKey, "T", vserv1)

        Else
            vservant = vservnow
        End If
        DateServant = Convert.ToDateTime(vservant)
        DateNow = System.DateTime.Now

        Dim Td As Integer = (DateNow.ToOADate() - DateServant.ToOADate())
        If Td >= 15 Or Td < 0 Then mystatus = True


        'end comparar hora

        ExpireTimeTri = mystatus
    End Function

#End Region

    ''' <summary>
    ''' An empty or missing "T" means the trial date was never stored, so the message reports that
    ''' the keys could not be created; otherwise the trial is treated as expired.
    ''' </summary>
    Function SetMgWin7WinV1() As String
        On Error Resume Next
        Dim d As Date = Date.Today
        Dim vservant As String = Nothing


        vservant = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\" + CKey, "T", Nothing)

        If vservant = "" Then

            Return "It seems your system does not allow to create the needed keys to complete the installation " + vbCrLf + "If this trouble persists, please, communicate to: support@evvazo.com"
        Else
            Return "The 15 day trial period has expired." & vbCrLf &
                   "In order to gain access to this product please go to the Start menu / Programs/ Evvazo /" & NAMEADDIN & "/Register"
        End If

    End Function

    ''' <summary>
    ''' True only when the subkey opens for writing; a missing key or a skipped error ends the
    ''' function with the default False.
    ''' </summary>
    Public Function ExitsKey(ByVal ParentKey As Microsoft.Win32.RegistryKey, ByVal SubKey As String) As Boolean
        On Error Resume Next
        Dim mkey As Microsoft.Win32.RegistryKey
        mkey = ParentKey.OpenSubKey(SubKey, True)
        If Not mkey Is Nothing Then Return True

    End Function

    ''' <summary>
    ''' Returns REFUND_VALUE_RETURN when either refund subkey exists under HKEY_CLASSES_ROOT,
    ''' otherwise the default Nothing.
    ''' </summary>
    Function prcCheckedRefundMyMoney_WhatTheHelp1() As String
        On Error Resume Next
        Dim mykey As Boolean = ExitsKey(My.Computer.Registry.ClassesRoot, REGKEY_REFUND_1)
        Dim mkey2 = ExitsKey(My.Computer.Registry.ClassesRoot, REGKEY_REFUND_2)
        If (mykey Or mkey2) Then
            prcCheckedRefundMyMoney_WhatTheHelp1 = REFUND_VALUE_RETURN
        End If
    End Function


    ''' <summary>
    ''' Process.Start hands the string to the shell, so a URL opens in its default handler; errors
    ''' propagate to the caller.
    ''' </summary>
    Sub prcLink1(ByVal Theurl As String)
        System.Diagnostics.Process.Start(Theurl)

    End Sub

End Class
