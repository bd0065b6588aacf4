Imports System.Text.RegularExpressions
Imports SoftRegAPI.ServiceReference1

Namespace SoftRegAPIVI
''' <summary>
''' Shared helpers that keep the current user's login state in registry values under the
''' application's company name and call the Login web service; the class holds no state of its own.
''' </summary>
Public Class LoginHelper

    ''' <summary>
    ''' Returns the stored user name, or an empty string when none is saved; if the registry read
    ''' throws, On Error Resume Next skips the assignment and the method returns Nothing.
    ''' </summary>
    Public Shared Function GetLocalUserName() As String
        On Error Resume Next
        Dim strName As String

        strName = RegistryHelper.GetValue(Application.CompanyName, "UserName", "")
        Return strName
    End Function

    ''' <summary>
    ''' Produces the MD5 hash of the saved password: EnPwd holds text encrypted by SetLocalLogin
    ''' with the same Simple3Des key, which is decrypted here and then hashed, the same form DoLogin
    ''' sends to the server.
    ''' </summary>
    Public Shared Function GetLocalEnpwd() As String
        On Error Resume Next
        Dim strPwd As String

        strPwd = RegistryHelper.GetValue(Application.CompanyName, "EnPwd", "")
        ' Logout blanks EnPwd, so this check makes a logged-out user read as having no password.
        If strPwd = "" Then Return ""

        Dim tdes As New Simple3Des("Ahyz5@1553_snef3dfaf4")
        Dim decrunpPwd As String
        decrunpPwd = tdes.DecryptData(strPwd)

        Dim enpwd As String
        enpwd = MyMd5.GetMD5Hash(decrunpPwd)

        Return enpwd

    End Function

    ''' <summary>
    ''' Same steps as GetLocalEnpwd but stops before hashing, because AutoLogin needs the recovered
    ''' password both to hash it and to store it again.
    ''' </summary>
    Public Shared Function GetLocalPwd() As String
        On Error Resume Next
        Dim strPwd As String

        strPwd = RegistryHelper.GetValue(Application.CompanyName, "EnPwd", "")

        If strPwd = "" Then Return ""
        Dim tdes As New Simple3Des("Ahyz5@1553_snef3dfaf4")
        Dim decrunpPwd As String
        decrunpPwd = tdes.DecryptData(strPwd)

        Return decrunpPwd
    End Function


    ''' <summary>
    ''' An absent Remeber value counts as True, so remembering is on by default; a value
    ''' Convert.ToBoolean cannot parse throws, and On Error Resume Next then falls through to the
    ''' default False.
    ''' </summary>
    Public Shared Function GetRemeberPwd() As Boolean
        On Error Resume Next
        Dim isRemeberValue As String = ""

        isRemeberValue = RegistryHelper.GetValue(Application.CompanyName, "Remeber", "")
        If isRemeberValue = "" Then
            Return True
        End If

        Return Convert.ToBoolean(isRemeberValue)
    End Function

    Public Shared Sub SetRemeberPwd(isRemeberPwd As Boolean)
        RegistryHelper.SetValue(Application.CompanyName, "Remeber", isRemeberPwd.ToString)
    End Sub


    ''' <summary>
    ''' Logged in only when a name and a decryptable password are stored and EenUser equals a fresh
    ''' encryption of the name; this needs EncryptData to give the same output for the same input as
    ''' when SetLocalLogin wrote it.
    ''' </summary>
    Public Shared Function isLocalLogin() As Boolean
        On Error Resume Next
        Dim username As String = GetLocalUserName()
        Dim pwd As String = GetLocalEnpwd()

        If username = "" Or pwd = "" Then Return False

        Dim userEncrypt As String
        userEncrypt = RegistryHelper.GetValue(Application.CompanyName, "EenUser", "")

        Dim tdes As New Simple3Des("Ahyz5@1553_snef3dfaf4")

        If tdes.EncryptData(username) = userEncrypt Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes the three values the readers above depend on: plain UserName, encrypted EenUser for
    ''' isLocalLogin, and EnPwd encrypted rather than hashed so GetLocalPwd can recover it.
    ''' </summary>
    Public Shared Sub SetLocalLogin(userName As String, pwd As String)
        On Error Resume Next
        RegistryHelper.SetValue(Application.CompanyName, "UserName", userName)

        Dim tdes As New Simple3Des("Ahyz5@1553_snef3dfaf4")
        RegistryHelper.SetValue(Application.CompanyName, "EenUser", tdes.EncryptData(userName))

        Dim pencrypt As String
        pencrypt = tdes.EncryptData(pwd)

        RegistryHelper.SetValue(Application.CompanyName, "EnPwd", pencrypt)

    End Sub

    ''' <summary>
    ''' Returns the fixed dtNull sentinel when no date is stored or TryParse cannot read the stored
    ''' text.
    ''' </summary>
    Public Shared Function GetLastLoginDate() As DateTime
        On Error Resume Next
        Dim dtNull As New DateTime(1990, 1, 1)

        Dim strDate As String = ""
        strDate = RegistryHelper.GetValue(Application.CompanyName, "LogDate", "")

        If strDate = "" Then
            Return dtNull
        End If

        Dim dt As DateTime
        If DateTime.TryParse(strDate, dt) Then
            Return dt
        End If

        Return dtNull
    End Function


    ''' <summary>
    ''' Written with DateTime.ToString in the current culture's format, which is what
    ''' GetLastLoginDate parses back.
    ''' </summary>
    Private Shared Sub SetLastLoginDate(dt As DateTime)
        RegistryHelper.SetValue(Application.CompanyName, "LogDate", dt.ToString)
    End Sub


    ''' <summary>
    ''' Only the MD5 hash of pwd goes to the service. On success the text after the last "$" is
    ''' saved as the user name, so a reply "x|OK$name1" stores "name1" in place of what was typed;
    ''' otherwise info gets the raw reply.
    ''' </summary>
    Public Shared Function DoLogin(userName_phone As String, pwd As String, isRemeberPwd As Boolean, ByRef info As String) As Boolean

        Try
            Dim enpwd As String
            enpwd = MyMd5.GetMD5Hash(pwd)
            Log.WriteLine(userName_phone & "登陆")
            Dim obj As New Login
            Dim re As String
            re = obj.DoLogin(userName_phone, enpwd)

            ' A Nothing reply gets the ERR:0X88 prefix and an exception gets ERR:0XC2 below, so
            ' callers can tell the two failures apart.
            If (re Is Nothing) Then
                info = "ERR:0X88" + Err.Description
                Log.WriteLine(info)
                Return False
            End If

            ' IndexOf must be above zero, so a reply that begins with "|OK$" is not accepted.
            If re.IndexOf("|OK$") > 0 Then
                info = ""
                Dim pos As Integer
                pos = re.LastIndexOf("$")
                Dim userNameInfo As String
                userNameInfo = re.Substring(pos + 1)
                SetLocalLogin(userNameInfo, pwd)
                SetRemeberPwd(isRemeberPwd)
                SetLastLoginDate(DateTime.Now)

                Log.WriteLine("登陆成功")
                Return True
            End If

            info = re
            Return False

        Catch ex As Exception
            info = "ERR:0XC2" + ex.Message
            Log.WriteLine(info)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Clears only EnPwd and EenUser; UserName, LogDate and Remeber remain, so GetLocalUserName
    ''' still returns the last name while isLocalLogin reports no login.
    ''' </summary>
    Public Shared Sub Logout()
        On Error Resume Next
        RegistryHelper.SetValue(Application.CompanyName, "EnPwd", "")
        RegistryHelper.SetValue(Application.CompanyName, "EenUser", "")
    End Sub

    ''' <summary>
    ''' Needs a stored login. The text after the last "$" must split into exactly five fields: a
    ''' validity flag matched case-insensitively against "isvalid", user name, expiry, last PC and
    ''' score, e.g. "isvalid;u1;exp;PC1;" fills vip1 with score "0分".
    ''' </summary>
    Public Shared Function GetVipInfo(ByRef info As String, ByRef vip1 As VipUser) As Boolean
        Dim userName As String = GetLocalUserName()
        Dim enpwd As String = GetLocalEnpwd()
        If userName = "" Or enpwd = "" Then Return False

        Try
            Dim obj As New Login
            Dim re As String
            re = obj.GetVipInfo(userName)

            If (re Is Nothing) Then
                info = "ERR:0X88" + Err.Description
                Return False
            End If
            Dim p As String
            If re.IndexOf("|OK$") > 0 Then
                p = ";"
                info = ""
                Dim pos As Integer
                pos = re.LastIndexOf("$")
                Dim strInfo As String
                strInfo = re.Substring(pos + 1)

                ' The pattern ";" has no special regex meaning, so this splits on each semicolon
                ' as a plain split would.
                Dim splistRet() As String = System.Text.RegularExpressions.Regex.Split(strInfo, p)

                ' This False return leaves info as the empty string set above, unlike a service
                ' error, which puts the reply in info.
                If splistRet.Length <> 5 Then Return False

                If splistRet(0).ToLower() = "isvalid" Then
                    vip1.isValid = True
                Else
                    vip1.isValid = False
                End If

                vip1.userName = splistRet(1)
                vip1.expireDate = splistRet(2)
                vip1.lastPc = splistRet(3)
                vip1.vipscore = splistRet(4)

                If vip1.vipscore = "" Then
                    vip1.vipscore = "0分"
                End If

                Return True
            End If

            info = re
            Return False

        Catch ex As Exception
            info = "ERR:0XC2" + ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Logs in again from stored credentials with no input and no check that any are stored; unlike
    ''' DoLogin it keeps the locally stored name and forces remember-password on.
    ''' </summary>
    Public Shared Function AutoLogin(ByRef info As String) As Boolean
        Dim userName As String = GetLocalUserName()
        Dim pwd As String = GetLocalPwd()
        Try
            Dim obj As New Login
            Dim enpwd As String
            enpwd = MyMd5.GetMD5Hash(pwd)
            Dim re As String
            re = obj.DoLogin(userName, enpwd)

            If (re Is Nothing) Then
                info = "ERR:0X88" + Err.Description

                Return False
            End If

            If re.IndexOf("|OK$") > 0 Then
                info = ""
                SetLocalLogin(userName, pwd)
                SetRemeberPwd(True)
                SetLastLoginDate(DateTime.Now)
                Return True
            End If

            info = re
            Return False

        Catch ex As Exception
            info = "ERR:0XC2" + ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Registers Environment.MachineName for the stored user and applies the same "|OK$" rule; with
    ''' no Try, a service exception reaches the caller.
    ''' </summary>
    Public Shared Function SetUsalPC() As Boolean
        Dim strName As String = ""
        strName = GetLocalUserName()
        Dim pwd As String = GetLocalEnpwd()
        If strName = "" Or pwd = "" Then Return False
        Dim pcname As String
        pcname = Environment.MachineName
        Dim strRet As String = ""

        Dim obj As New Login
        strRet = obj.SetUsalPC(strName, pcname)

        If strRet IsNot Nothing AndAlso strRet.IndexOf("|OK$") > 0 Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Asks the service whether this machine is registered for the stored user, with the same
    ''' precondition and reply rule as SetUsalPC.
    ''' </summary>
    Public Shared Function GetIsUsalPC() As Boolean
        Dim strName As String = ""
        strName = GetLocalUserName()
        Dim pwd As String = GetLocalEnpwd()
        If strName = "" Or pwd = "" Then Return False
        Dim pcname As String
        pcname = Environment.MachineName
        Dim strRet As String = ""

        Dim obj As New Login
        strRet = obj.GetIsUsalPC(strName, pcname)

        If strRet IsNot Nothing AndAlso strRet.IndexOf("|OK$") > 0 Then Return True

        Return False
    End Function


End Class
End Namespace
