Imports Microsoft.Win32
Imports SoftRegAPIVI
Imports Xunit

Public Class HelperTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so the stored keys are cleared before every test.
    ''' </summary>
    Public Sub New()
        TestRegistry.Clear()
    End Sub

    <Fact>
    Public Sub Md5GivesLowercaseHexAndWrapsFailures()
        ' This is the well-known MD5 of "abc", written as lowercase hex.
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", MyMd5.GetMD5Hash("abc"))
        ' A Nothing input comes out as a plain Exception whose message starts with "加密失败,".
        Dim ex = Assert.Throws(Of Exception)(Function() MyMd5.GetMD5Hash(Nothing))
        Assert.StartsWith("加密失败,", ex.Message)
    End Sub

    <Fact>
    Public Sub FipsPolicyIsTurnedOff()
        ' This writes under HKEY_LOCAL_MACHINE, so the test needs rights to that hive.
        Dim lsa As RegistryKey = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Control\Lsa")
        lsa.SetValue("FIPSAlgorithmPolicy", 1, RegistryValueKind.DWord)
        MyMd5.RepiarFipsAlgorithmPolicy()
        ' After the repair, the policy value reads back as 0.
        Assert.Equal("0", CStr(lsa.GetValue("FIPSAlgorithmPolicy", "")))
    End Sub

    <Fact>
    Public Sub RegistryValuesReadBack()
        ' Two overloads are used: one writes directly under the program's key, the other under a
        ' named subkey of it.
        Assert.True(RegistryHelper.SetValue(TestRegistry.AppName, "k", "v1"))
        Assert.True(RegistryHelper.SetValue(TestRegistry.AppName, "sub", "k", "v2"))
        Assert.Equal("v1", RegistryHelper.GetValue(TestRegistry.AppName, "k", ""))
        Assert.Equal("v2", RegistryHelper.GetValue(TestRegistry.AppName, "sub", "k", ""))
        Assert.Equal("", RegistryHelper.GetValue(TestRegistry.AppName, "never", "k", "default"))
    End Sub
End Class
