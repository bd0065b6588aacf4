' Computes lowercase hexadecimal MD5 digests of UTF-8 text, sets the machine-wide
' FIPSAlgorithmPolicy value under HKLM\SYSTEM\CurrentControlSet\Control\Lsa to 0, and reads or
' writes string values under HKEY_CURRENT_USER\software. The registry helpers build a key path
' from one or two segments appended to "software\", open the key for reads or create it for
' writes, then close it. Every registry method swallows exceptions and reports failure only
' through its return value, while the hash method rethrows.
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32

Namespace SoftRegAPIVI
Public Class MyMd5
    ''' <summary>
    ''' 用MD5算法对给定的字符串加密
    ''' </summary>
    Public Shared Function GetMD5Hash(ByVal input As String) As String
        Dim bs As Byte(), md As MD5CryptoServiceProvider
        Dim b As Byte, sb As StringBuilder

        Try
            md = New MD5CryptoServiceProvider()

            'create a byte array from the string
            bs = System.Text.Encoding.UTF8.GetBytes(input)

            'compute the hash of the bytes from the string to get the md5 value
            bs = md.ComputeHash(bs)

            'create the string builder to store the checksum
            sb = New StringBuilder()

            'store the hash value into a very long hex string
            For Each b In bs
                ' Each byte becomes two lowercase hex digits, so the 16-byte digest gives 32
                ' characters; byte 10 gives "0a".
                sb.Append(b.ToString("x2"))
            Next

            Return sb.ToString()
        Catch ex As Exception
            ' Rethrows as a plain Exception whose message is the Chinese prefix plus the original
            ' message, without attaching the original as InnerException.
            Throw New Exception("加密失败," + ex.Message)
        End Try
    End Function

    Public Shared Sub RepiarFipsAlgorithmPolicy()
        Dim val As String = ""
        Try
            Dim regKeyLocal As RegistryKey = Registry.LocalMachine
            Dim regKeyAppRoot As RegistryKey = regKeyLocal.OpenSubKey("SYSTEM\CurrentControlSet\Control\Lsa")
            If Not regKeyAppRoot Is Nothing Then
                ' A DWORD comes back as an Integer, and CStr turns 0 into "0". A missing key or
                ' value, or a swallowed read error, leaves val as "", so the write below runs.
                val = CStr(regKeyAppRoot.GetValue("FIPSAlgorithmPolicy", ""))
            End If
        Catch ex As System.Exception

        End Try

        ' When the value already reads "0", the sub returns without writing, so no write access to
        ' HKLM is needed.
        If val = "0" Then Exit Sub
        Try
            Dim regKeyLocal As RegistryKey = Registry.LocalMachine
            ' CreateSubKey opens the key writable, creating it if absent. Any failure is
            ' swallowed, so callers cannot tell whether the value was set.
            Dim regKeyAppRoot As RegistryKey = regKeyLocal.CreateSubKey("SYSTEM\CurrentControlSet\Control\Lsa")
            If Not regKeyAppRoot Is Nothing Then
                regKeyAppRoot.SetValue("FIPSAlgorithmPolicy", "0", RegistryValueKind.DWord)
            End If
        Catch ex As System.Exception

        End Try
    End Sub

End Class

''' <summary>
''' 注册表帮助类
''' </summary>
Public Class RegistryHelper
    ''' <summary>
    ''' 从CurrentUser中读取value
    ''' </summary>
    Public Shared Function GetValue(ByVal appName As String, ByVal key As String, ByVal defaultValue As String) As String
        ' Starts empty, so a missing subkey or any read error returns "" rather than defaultValue.
        ' defaultValue comes back only when the subkey exists but lacks the named value; appName
        ' "Foo" reads HKEY_CURRENT_USER\software\Foo.
        Dim value As String = ""
        Try
            Dim regKeyAppRoot As RegistryKey = Registry.CurrentUser
            Dim regKeyCurApp As RegistryKey = regKeyAppRoot.OpenSubKey("software\" + appName)

            If regKeyCurApp IsNot Nothing Then
                ' CStr converts non-string values, so a DWORD 5 becomes "5". A value it cannot
                ' convert throws, the error is swallowed, and "" is returned.
                value = CStr(regKeyCurApp.GetValue(key, defaultValue))
                regKeyCurApp.Close()
            End If
        Catch ex As System.Exception

        End Try
        Return value
    End Function

    ''' <summary>
    ''' 设置CurrentUser中的value
    ''' </summary>
    Public Shared Function SetValue(ByVal appName As String, ByVal key As String, ByVal v As String) As Boolean
        Dim success As Boolean = False
        Try
            Dim regKeyAppRoot As RegistryKey = Registry.CurrentUser
            ' CreateSubKey creates the key, with any missing parents, when absent, so the first
            ' write for a new appName succeeds.
            Dim regKeyCurApp As RegistryKey = regKeyAppRoot.CreateSubKey("software\" + appName)

            If regKeyCurApp IsNot Nothing Then
                ' A String argument is stored as REG_SZ. success stays False if any step throws.
                regKeyCurApp.SetValue(key, v)
                regKeyCurApp.Close()
                success = True
            End If
        Catch ex As System.Exception
            '写入失败
        End Try
        Return success
    End Function

    Public Shared Function GetValue(ByVal seg0 As String, ByVal seg1 As String, ByVal key As String, ByVal defaultValue As String) As String
        Dim value As String = ""
        Try
            Dim regKeyAppRoot As RegistryKey = Registry.CurrentUser
            ' The path has two segments: seg0 "A" and seg1 "B" give software\A\B.
            Dim regKeyCurApp As RegistryKey = regKeyAppRoot.OpenSubKey("software\" + seg0 + "\" + seg1)

            If regKeyCurApp IsNot Nothing Then
                value = CStr(regKeyCurApp.GetValue(key, defaultValue))
                regKeyCurApp.Close()
            End If
        Catch ex As System.Exception

        End Try
        Return value
    End Function

    ''' <summary>
    ''' 设置CurrentUser中的value
    ''' </summary>
    Public Shared Function SetValue(ByVal seg0 As String, ByVal seg1 As String, ByVal key As String, ByVal v As String) As Boolean
        Dim success As Boolean = False
        Try
            Dim regKeyAppRoot As RegistryKey = Registry.CurrentUser
            ' This is the same two-segment path as the matching GetValue, so a value written here
            ' reads back with the same seg0, seg1 and key.
            Dim regKeyCurApp As RegistryKey = regKeyAppRoot.CreateSubKey("software\" + seg0 + "\" + seg1)

            If regKeyCurApp IsNot Nothing Then
                regKeyCurApp.SetValue(key, v)
                regKeyCurApp.Close()
                success = True
            End If
        Catch ex As System.Exception
            '写入失败
        End Try
        Return success
    End Function
End Class
End Namespace
