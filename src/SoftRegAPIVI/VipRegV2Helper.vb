''' <summary>
''' 专为基础版编写的一个Vip注册辅助类
''' </summary>
Namespace SoftRegAPIVI
''' <summary>
''' Builds and verifies offline access codes of the form user-yyyyMMdd-XXXXpp-ssssss. XXXX comes
''' from the machine name, and pp plus ssssss are the last eight characters of an MD5 over the
''' machine code, user name and date.
''' </summary>
Public Class VipRegV2Helper

    ''' <summary>
    ''' 生成VIP注册码
    ''' </summary>
    ''' <param name="computerName">电脑名称</param>
    ''' <param name="expireDate">过期日期</param>
    ''' <param name="userName">注册账号,账号名称只能是英文小写字母（a-z）和数字（0-9）的组合！</param>
    Public Shared Function GetAccessCode(computerName As String, expireDate As Date, userName As String) As String
        Dim accessCode As String = ""
        Dim d1 As String = expireDate.ToString("yyyyMMdd")
        Dim encodeComputerName As String = VipRegV2Helper.GetEncodeComputerName(computerName)
        Dim pre As String = ""
        Dim suf As String = ""
        ' The input order of machine code, user name, then date must match the recomputation in
        ' CheckAccessCode, or valid codes will fail.
        Dim tmp As String = MyMd5.GetMD5Hash((encodeComputerName & userName) & d1)
        If tmp.Length >= 8 Then
            ' Only the last eight hash characters are kept. For a tail "ab12cd34", pre is "ab" and
            ' suf is "12cd34".
            tmp = tmp.Substring(tmp.Length - 8, 8)
        Else
            tmp = tmp.PadLeft(8, "0"c)
        End If
        pre = tmp.Substring(0, 2)
        suf = tmp.Substring(2, 6)
        ' The third segment is four machine characters plus two hash characters, giving the six
        ' characters CheckAccessCode requires. A dash inside userName would add parts and fail the
        ' four-part check.
        accessCode = userName & "-" & d1 & "-" & encodeComputerName & pre & "-" & suf
        Return accessCode
    End Function


    ''' <summary>
    ''' 获取解绑码
    ''' 解绑码长度为8位，组成为 数字+小写字母（0-9a-z）
    ''' </summary>
    ''' <param name="accessCode">激活码</param>
    Public Shared Function GetUnbindCode(accessCode As String) As String
        ' The unbind code is the last eight characters of the MD5 of the whole access code, so it
        ' changes with any character of that code.
        Dim uncode As String = MyMd5.GetMD5Hash(accessCode)
        If uncode.Length >= 8 Then
            uncode = uncode.Substring(uncode.Length - 8, 8)
        Else
            uncode = uncode.PadLeft(8, "0"c)
        End If
        Return uncode
    End Function

    ''' <summary>
    ''' 验证Vip注册码,适用于基础版
    ''' </summary>
    ''' <param name="accessCode">激活码</param>
    ''' <param name="computerName">电脑名称</param>
    ''' <param name="errMsg">错误信息</param>
    ''' <returns>是否验证通过</returns>
    Public Shared Function CheckAccessCode(accessCode As String, computerName As String, ByRef errMsg As String) As Boolean

        errMsg = ""
        Dim all As String() = accessCode.Split("-"c)
        If all.Length <> 4 Then
            errMsg = "注册码格式不正确！"
            Return False
        End If
        Dim accEc As String = all(0)
        Dim accEd As String = all(1)
        Dim accDc As String = all(2)
        Dim accDs As String = all(3)
        ' The user-name segment has no length check, so an empty name still passes here.
        If accEd.Length <> 8 OrElse accDc.Length <> 6 OrElse accDs.Length <> 6 Then
            errMsg = "注册码格式不正确！"
            Return False
        End If
        Dim ecName As String = GetEncodeComputerName(computerName)
        ' The first four characters of the third segment must match this machine's code, so a code
        ' made for another computer name is rejected.
        If ecName <> accDc.Substring(0, 4) Then
            errMsg = "无效的本机注册码！"
            Return False
        End If


        Dim pre As String = ""
        Dim suf As String = ""
        Dim tmp As String = MyMd5.GetMD5Hash((ecName & accEc) & accEd)
        If tmp.Length >= 8 Then
            tmp = tmp.Substring(tmp.Length - 8, 8)
        Else
            tmp = tmp.PadLeft(8, "0"c)
        End If
        pre = tmp.Substring(0, 2)
        suf = tmp.Substring(2, 6)

        Dim prePart As String = accDc.Substring(4, 2)
        Dim sufPart As String = accDs

        ' Only consistency is checked here, not whether the date has passed. Callers read the
        ' expiry through GetExpireDateFromAccessCode.
        If pre <> prePart OrElse suf <> sufPart Then
            errMsg = "无效的用户注册码1！"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' 获取加密后的电脑名称
    ''' </summary>
    Public Shared Function GetEncodeComputerName(computerName As String) As String
        Dim result As String = MyMd5.GetMD5Hash(computerName)
        Dim pre As String = ""
        If result.Length >= 4 Then
            pre = result.Substring(result.Length - 4, 4)
        Else
            ' Padding with 'a' applies only when the hash string is shorter than four characters.
            pre = result.PadLeft(4, "a"c)
        End If

        Return pre
    End Function

    ''' <summary>
    ''' 获取本机编码
    ''' </summary>
    ''' <param name="computerName">本机名称</param>
    Public Shared Function GetComputerNo(computerName As String) As String
        Dim result As String = MyMd5.GetMD5Hash(computerName)
        Dim pre_result As String = ""
        If result.Length >= 4 Then
            pre_result = result.Substring(result.Length - 4, 4)
        Else
            pre_result = result.PadLeft(4, "a"c)
        End If

        ' The result is five characters: "b" followed by the same four characters
        ' GetEncodeComputerName returns.
        Return "b" & pre_result
    End Function

    ''' <summary>
    ''' 根据正确的激活码获取到期时间
    ''' </summary>
    Public Shared Function GetExpireDateFromAccessCode(accessCode As String) As Date
        ' The current time is returned when the code has too few parts, a short date segment, or
        ' an invalid month or day. A parsed date gets the time 12:01:01.
        Dim result As Date = Date.Now
        Try
            Dim arr As String() = accessCode.Split("-"c)
            Dim das As String = arr(1)
            Dim y As String = das.Substring(0, 4)
            Dim m As String = das.Substring(4, 2)
            Dim d As String = das.Substring(6, 2)
            Dim dt As New Date(Convert.ToInt32(y), Convert.ToInt32(m), Convert.ToInt32(d), 12, 1, 1)
            result = dt
        Catch
        End Try

        Return result
    End Function

    Public Shared Function GetUserNameFromAccessCode(accessCode As String) As String
        ' An empty string results only when Split or the indexing throws, for example when
        ' accessCode is Nothing.
        Dim result As String = ""
        Try
            Dim arr As String() = accessCode.Split("-"c)
            result = arr(0)
        Catch
        End Try

        Return result
    End Function
End Class


End Namespace
