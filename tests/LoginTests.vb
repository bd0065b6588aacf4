Imports SoftRegAPIVI
Imports Xunit

''' <summary>
''' Sign-in and the remembered user, through the stand-in account service as LoginHelper creates it.
''' The service keeps its accounts for the whole run, so each test signs in under its own name.
''' </summary>
Public Class LoginTests
    ''' <summary>
    ''' This field is filled by each call. Each test gets a fresh instance, so it starts empty.
    ''' </summary>
    Private info As String = ""

    Public Sub New()
        TestRegistry.Clear()
    End Sub

    <Fact>
    Public Sub SignInStoresTheUserAndWritesTheLog()
        Assert.True(LoginHelper.DoLogin("alice", "secret", False, info))
        ' A successful sign-in leaves info empty.
        Assert.Equal("", info)
        Assert.Equal("alice", LoginHelper.GetLocalUserName())
        ' GetLocalPwd returns the password as typed, not its hash.
        Assert.Equal("secret", LoginHelper.GetLocalPwd())
        Assert.True(LoginHelper.isLocalLogin())
        Assert.False(LoginHelper.GetRemeberPwd())
        ' A sign-in appends "<name>登陆" to the shared log file.
        Dim log As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log.txt"))
        Assert.Contains("alice登陆", log)
    End Sub

    <Fact>
    Public Sub RefusedSignInGivesTheServiceText()
        ' The first sign-in under a name creates the account with that password. A later one with
        ' a different password is refused.
        Assert.True(LoginHelper.DoLogin("bob", "right", True, info))
        Assert.False(LoginHelper.DoLogin("bob", "wrong", True, info))
        ' On refusal, info carries the service's error text.
        Assert.Contains("密码错误", info)
        Assert.False(LoginHelper.DoLogin("", "pwd", True, info))
        Assert.Contains("用户名不能为空", info)
    End Sub

    <Fact>
    Public Sub RemembersTheLocalLogin()
        ' With the keys cleared, there is no local login.
        Assert.False(LoginHelper.isLocalLogin())
        LoginHelper.SetLocalLogin("carol", "pw")
        Assert.Equal("carol", LoginHelper.GetLocalUserName())
        Assert.Equal("pw", LoginHelper.GetLocalPwd())
        ' The stored encoded password is the MD5 hex of the plain one.
        Assert.Equal(MyMd5.GetMD5Hash("pw"), LoginHelper.GetLocalEnpwd())
        Assert.True(LoginHelper.isLocalLogin())
        ' Changing only the stored user name is enough to make isLocalLogin false.
        RegistryHelper.SetValue(TestRegistry.AppName, "UserName", "mallory")
        Assert.False(LoginHelper.isLocalLogin())
    End Sub

    <Fact>
    Public Sub RememberFlagDefaultsToTrue()
        ' With nothing stored, the remember flag reads True.
        Assert.True(LoginHelper.GetRemeberPwd())
        LoginHelper.SetRemeberPwd(False)
        Assert.False(LoginHelper.GetRemeberPwd())
    End Sub

    <Fact>
    Public Sub LastLoginDateIsThatOfTheLastSignIn()
        ' A date of 1990-01-01 is returned when no sign-in has been recorded.
        Assert.Equal(New DateTime(1990, 1, 1), LoginHelper.GetLastLoginDate())
        Assert.True(LoginHelper.DoLogin("dave", "pw", True, info))
        Assert.InRange(LoginHelper.GetLastLoginDate(), DateTime.Now.AddMinutes(-1), DateTime.Now)
    End Sub

    <Fact>
    Public Sub LogoutForgetsThePassword()
        Assert.True(LoginHelper.DoLogin("erin", "pw", True, info))
        LoginHelper.Logout()
        ' Logout makes isLocalLogin false and empties the stored password.
        Assert.False(LoginHelper.isLocalLogin())
        Assert.Equal("", LoginHelper.GetLocalPwd())
    End Sub

    <Fact>
    Public Sub AutoLoginUsesTheStoredUser()
        Assert.True(LoginHelper.DoLogin("frank", "pw", False, info))
        ' AutoLogin signs in from the stored login and leaves the remember flag set to True.
        Assert.True(LoginHelper.AutoLogin(info))
        Assert.True(LoginHelper.GetRemeberPwd())
        Assert.True(LoginHelper.isLocalLogin())
    End Sub

    <Fact>
    Public Sub MembershipIsReadFromTheService()
        Dim vip As New VipUser
        ' GetVipInfo fails before any sign-in.
        Assert.False(LoginHelper.GetVipInfo(info, vip))
        Assert.True(LoginHelper.DoLogin("grace", "pw", True, info))
        ' SetUsalPC stores Environment.MachineName, which comes back as lastPc.
        Assert.True(LoginHelper.SetUsalPC())
        Assert.True(LoginHelper.GetVipInfo(info, vip))
        Assert.Equal("grace", vip.userName)
        Assert.False(vip.isValid)
        Assert.Equal("", vip.expireDate)
        Assert.Equal(Environment.MachineName, vip.lastPc)
        Assert.Equal("0分", vip.vipscore)
    End Sub

    <Fact>
    Public Sub UsualPcIsOnlyTheOneSet()
        ' Without a signed-in user, both calls fail.
        Assert.False(LoginHelper.SetUsalPC())
        Assert.False(LoginHelper.GetIsUsalPC())
        Assert.True(LoginHelper.DoLogin("heidi", "pw", True, info))
        ' A new account has no usual PC until SetUsalPC runs.
        Assert.False(LoginHelper.GetIsUsalPC())
        Assert.True(LoginHelper.SetUsalPC())
        Assert.True(LoginHelper.GetIsUsalPC())
    End Sub
End Class
