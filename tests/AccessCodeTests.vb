Imports SoftRegAPIVI
Imports Xunit

''' <summary>
''' Access codes. Licence check: no code made here is handed to CheckAccessCode, which is tested by its refusals.
''' </summary>
Public Class AccessCodeTests
    ''' <summary>
    ''' The machine code comes from the fixed name "TESTPC", so the expected codes do not depend on
    ''' the host that runs the tests.
    ''' </summary>
    Private ReadOnly machine As String = VipRegV2Helper.GetEncodeComputerName("TESTPC")

    <Fact>
    Public Sub AccessCodeHasItsParts()
        ' The expected shape is user name, yyyyMMdd expiry, the four-character machine code plus
        ' two hex digits, then six hex digits, all joined by hyphens.
        Dim code As String = VipRegV2Helper.GetAccessCode("TESTPC", New Date(2020, 1, 2), "user1")
        Assert.Matches("^user1-20200102-" & machine & "[0-9a-f]{2}-[0-9a-f]{6}$", code)
    End Sub

    <Fact>
    Public Sub CheckRefusesBadCodes()
        Dim errMsg As String = ""
        ' Three parts instead of four is refused as a format error.
        Assert.False(VipRegV2Helper.CheckAccessCode("user1-20300101-abcd12", "TESTPC", errMsg))
        Assert.Equal("注册码格式不正确！", errMsg)
        ' A six-digit date part is also a format error.
        Assert.False(VipRegV2Helper.CheckAccessCode("user1-203001-abcd12-345678", "TESTPC", errMsg))
        Assert.Equal("注册码格式不正确！", errMsg)
        ' This picks a machine code that is certain to differ from TESTPC's.
        Dim otherMachine As String = If(machine = "0000", "1111", "0000")
        Assert.False(VipRegV2Helper.CheckAccessCode("user1-20300101-" & otherMachine & "12-345678", "TESTPC", errMsg))
        Assert.Equal("无效的本机注册码！", errMsg)
        ' The machine part matches but the rest is not hex, so the machine is checked before the
        ' user part.
        Assert.False(VipRegV2Helper.CheckAccessCode("user1-20300101-" & machine & "zz-zzzzzz", "TESTPC", errMsg))
        Assert.Equal("无效的用户注册码1！", errMsg)
    End Sub

    <Fact>
    Public Sub UnbindCodeIsEightDigitsOrSmallLetters()
        Assert.Matches("^[0-9a-z]{8}$", VipRegV2Helper.GetUnbindCode("user1-20200102-abcd12-345678"))
    End Sub

    <Fact>
    Public Sub MachineCodeIsFourCharacters()
        Assert.Matches("^[0-9a-f]{4}$", machine)
        ' GetComputerNo is "b" followed by the same four-character machine code.
        Assert.Equal("b" & machine, VipRegV2Helper.GetComputerNo("TESTPC"))
    End Sub

    <Fact>
    Public Sub CodeIsReadBack()
        ' An expiry date is read back as 12:01:01 on the coded day.
        Assert.Equal(New Date(2030, 12, 31, 12, 1, 1), VipRegV2Helper.GetExpireDateFromAccessCode("user1-20301231-abcd12-345678"))
        Assert.Equal("user1", VipRegV2Helper.GetUserNameFromAccessCode("user1-20301231-abcd12-345678"))
        ' A Nothing code gives the current time for the date and an empty user name.
        Assert.InRange(VipRegV2Helper.GetExpireDateFromAccessCode(Nothing), Date.Now.AddMinutes(-1), Date.Now)
        Assert.Equal("", VipRegV2Helper.GetUserNameFromAccessCode(Nothing))
    End Sub
End Class
