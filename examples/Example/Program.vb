Imports SoftRegAPIVI

''' <summary>
''' 示例：登录、读取会员信息、检查注册码，然后注销
''' 用法: Example.exe 用户名 密码 [注册码]
''' </summary>
Module Program
    ''' <summary>
    ''' The steps run in a set order: sign in, read the stored login, read the membership, bind this
    ''' PC, check an optional access code, read the offline expiry, then log out.
    ''' </summary>
    Sub Main(ByVal args As String())
        ' With fewer than two arguments it prints the usage text and stops before any service
        ' call.
        If args.Length < 2 Then
            Console.WriteLine("Example.exe <user> <password> [access code]")
            Return
        End If
        Dim info As String = ""
        ' The third argument is the remember-password flag; LoginTests reads a False back through
        ' GetRemeberPwd. On refusal, info holds the service's refusal text.
        If Not LoginHelper.DoLogin(args(0), args(1), True, info) Then
            Console.WriteLine("DoLogin: " & info)
            Return
        End If
        Console.WriteLine("GetLocalUserName: " & LoginHelper.GetLocalUserName())
        Console.WriteLine("isLocalLogin: " & LoginHelper.isLocalLogin())
        Console.WriteLine("GetLastLoginDate: " & LoginHelper.GetLastLoginDate())

        Dim vip As New VipUser
        ' VB evaluates & operands left to right, so info is read after GetVipInfo has run and
        ' shows the text that call left in it.
        Console.WriteLine("GetVipInfo: " & LoginHelper.GetVipInfo(info, vip) & " " & info)
        Console.WriteLine("userName: " & vip.userName & ", isValid: " & vip.isValid & ", expireDate: " & vip.expireDate &
                          ", lastPc: " & vip.lastPc & ", vipscore: " & vip.vipscore)
        ' Both values come from vipscore. Per VipTests, a score of 24 gives 二级会员 and 25 gives
        ' 三级会员.
        Console.WriteLine("ScoreToLv: " & vip.ScoreToLv() & ", hasJoinVip: " & vip.hasJoinVip())

        ' SetUsalPC must run first; in LoginTests, GetIsUsalPC is false until the usual PC has
        ' been set.
        Console.WriteLine("SetUsalPC: " & LoginHelper.SetUsalPC() & ", GetIsUsalPC: " & LoginHelper.GetIsUsalPC())
        ' The machine number is "b" followed by the four-hex-digit machine code.
        Console.WriteLine("GetComputerNo: " & VipRegV2Helper.GetComputerNo(Environment.MachineName))

        ' The access-code calls run only when a third argument is given.
        If args.Length > 2 Then
            Dim errMsg As String = ""
            ' errMsg receives the refusal text when the check fails.
            Console.WriteLine("CheckAccessCode: " & VipRegV2Helper.CheckAccessCode(args(2), Environment.MachineName, errMsg) & " " & errMsg)
            Console.WriteLine("GetUserNameFromAccessCode: " & VipRegV2Helper.GetUserNameFromAccessCode(args(2)))
            Console.WriteLine("GetExpireDateFromAccessCode: " & VipRegV2Helper.GetExpireDateFromAccessCode(args(2)))
        End If

        Console.WriteLine("GetLocalExpireDate: " & VipOfflineHelper.GetLocalExpireDate() & ", isVipValid: " & VipOfflineHelper.isVipValid())

        ' After Logout, isLocalLogin reads false, as LoginTests also checks.
        LoginHelper.Logout()
        Console.WriteLine("Logout, isLocalLogin: " & LoginHelper.isLocalLogin())
    End Sub
End Module
