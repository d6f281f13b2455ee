Imports Microsoft.Win32
Imports WindowsApplication1
Imports Xunit

Public Class CRegTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own HKEY_CLASSES_ROOT subkey name from a fresh GUID, so no test
    ''' sees another's stored values, since xUnit builds a new instance for every test.
    ''' </summary>
    Private ReadOnly reg As New CReg With {.CKey = "CRegTests_" & Guid.NewGuid().ToString("N")}

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The False argument lets this cleanup pass without error when a test never created the
        ' subkey.
        Registry.ClassesRoot.DeleteSubKeyTree(reg.CKey, False)
    End Sub

    ' Stores a date the way CReg does: the first space-separated part of Now.ToString.
    Private Sub StoreDate(ByVal name As String, ByVal days As Integer)
        ' Stores the date shifted by the given days, keeping only the text before the first space
        ' of the date's ToString, so a value of -10 stores the date ten days back.
        CReg.WriteToRegistry(RegistryHive.ClassesRoot, reg.CKey, name, Split(Now.AddDays(days).ToString, " ")(0))
    End Sub

    Private Function Stored(ByVal name As String) As Object
        ' Registry.GetValue returns Nothing for an absent value, which the Assert.Null checks rely
        ' on.
        Return Registry.GetValue("HKEY_CLASSES_ROOT\" & reg.CKey, name, Nothing)
    End Function

    <Fact>
    Public Sub FirstRunStoresTheDateAndPasses()
        ' On an empty key, Enabledx1 is expected to return False, store today under L and leave T
        ' unset.
        Assert.False(reg.Enabledx1())
        Assert.Equal(Split(Now.ToString, " ")(0), Stored("L"))
        Assert.Null(Stored("T"))
    End Sub

    <Fact>
    Public Sub AfterFiveDaysTheTrialStarts()
        ' An L date ten days old is past the five-day span, so Enabledx1 still returns False but
        ' stores today under T.
        StoreDate("L", -10)
        Assert.False(reg.Enabledx1())
        Assert.Equal(Split(Now.ToString, " ")(0), Stored("T"))
    End Sub

    <Theory>
    <InlineData(-15)>
    <InlineData(3)>
    Public Sub TrialOutsideItsFifteenDaysLocks(ByVal trialStart As Integer)
        ' A trialStart of -15 puts the trial start before its fifteen days and 3 puts it in the
        ' future, and both cases are expected to lock.
        StoreDate("L", -10)
        StoreDate("T", trialStart)
        Assert.True(reg.Enabledx1())
    End Sub

    <Fact>
    Public Sub AnySecValueLocks()
        StoreDate("L", -10)
        ' Any content under Sec is expected to lock, whatever the stored dates.
        CReg.WriteToRegistry(RegistryHive.ClassesRoot, reg.CKey, "Sec", "x")
        Assert.True(reg.Enabledx1())
    End Sub

    <Fact>
    Public Sub MessageTellsInstallationUntilTheTrialIsStored()
        ' The message mentions installation while T is absent and mentions expiry once T holds a
        ' date.
        Assert.Contains("installation", reg.SetMgWin7WinV1())
        StoreDate("T", 0)
        Assert.Contains("expired", reg.SetMgWin7WinV1())
    End Sub

    <Fact>
    Public Sub RefundIsSeenWhileItsKeyExists()
        ' This key lies directly under HKEY_CLASSES_ROOT rather than under the per-test key, so
        ' the Finally block removes it itself.
        Const refundKey As String = "QCF.S-4-8-12-754837842006"
        Assert.Null(Registry.ClassesRoot.OpenSubKey(refundKey))
        Assert.Null(reg.prcCheckedRefundMyMoney_WhatTheHelp1())
        Registry.ClassesRoot.CreateSubKey(refundKey).Close()
        Try
            ' The expected string is the key name without its hyphens, followed by .QCF.
            Assert.Equal("QCF.S4812754837842006.QCF", reg.prcCheckedRefundMyMoney_WhatTheHelp1())
        Finally
            Registry.ClassesRoot.DeleteSubKeyTree(refundKey)
        End Try
        Assert.Null(reg.prcCheckedRefundMyMoney_WhatTheHelp1())
    End Sub

    <Fact>
    Public Sub RegistryValuesRoundTrip()
        Dim value As Object = Nothing
        ' A missing value makes ReadValue return False and GetValueRegistrox return an empty
        ' string.
        Assert.False(CReg.ReadValue(Registry.ClassesRoot, reg.CKey, "V", value))
        Assert.Equal("", CReg.GetValueRegistrox(Registry.ClassesRoot, reg.CKey, "V", value))
        Assert.True(CReg.WriteToRegistry(RegistryHive.ClassesRoot, reg.CKey, "V", "abc"))
        Assert.True(CReg.ReadValue(Registry.ClassesRoot, reg.CKey, "V", value))
        Assert.Equal("abc", value)
        Assert.Equal("abc", CReg.GetValueRegistrox(Registry.ClassesRoot, reg.CKey, "V", value))
    End Sub

    <Fact>
    Public Sub LinkIsHandedToTheShell()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), reg.CKey)
        IO.Directory.CreateDirectory(folder)
        Dim script As String = IO.Path.Combine(folder, "open.sh")
        Dim marker As String = IO.Path.Combine(folder, "opened")
        ' The script touches a marker file, which gives an observable effect when prcLink1 opens
        ' the path.
        IO.File.WriteAllText(script, "#!/bin/sh" & vbLf & "touch '" & marker & "'" & vbLf)
        ' Waiting for chmod ensures the script is executable before it is opened.
        Process.Start("chmod", "+x " & script).WaitForExit()
        reg.prcLink1(script)
        ' The marker may appear only after prcLink1 returns, so the test polls for up to thirty
        ' seconds.
        Dim deadline As Date = Date.Now.AddSeconds(30)
        While Not IO.File.Exists(marker) AndAlso Date.Now < deadline
            Threading.Thread.Sleep(100)
        End While
        Assert.True(IO.File.Exists(marker))
        IO.Directory.Delete(folder, True)
    End Sub

End Class
