' Stand-in for the maker's account web service (sign-in and membership), which can't be had here.
' It keeps its accounts in memory and answers unpaid: no membership, no expiry date, no points.
' Success is "0|OK$<payload>"; any other answer is a refusal.
Namespace SoftRegAPI.ServiceReference1
Public Class Login
    Private Class Account
        Public PwdHash As String
        Public UsualPc As String = ""
    End Class

    Private Shared ReadOnly accounts As New Dictionary(Of String, Account)

    Public Function DoLogin(ByVal userName As String, ByVal pwdHash As String) As String
        If String.IsNullOrEmpty(userName) Then Return "1|ERR$用户名不能为空"
        If Not accounts.ContainsKey(userName) Then
            accounts(userName) = New Account With {.PwdHash = pwdHash}
        ElseIf accounts(userName).PwdHash <> pwdHash Then
            Return "2|ERR$密码错误"
        End If
        Return "0|OK$" & userName
    End Function

    Public Function GetVipInfo(ByVal userName As String) As String
        If Not accounts.ContainsKey(userName) Then Return "3|ERR$用户不存在"
        Return "0|OK$notvalid;" & userName & ";;" & accounts(userName).UsualPc & ";"
    End Function

    Public Function SetUsalPC(ByVal userName As String, ByVal pcName As String) As String
        If Not accounts.ContainsKey(userName) Then Return "3|ERR$用户不存在"
        accounts(userName).UsualPc = pcName
        Return "0|OK$" & pcName
    End Function

    Public Function GetIsUsalPC(ByVal userName As String, ByVal pcName As String) As String
        If Not accounts.ContainsKey(userName) OrElse accounts(userName).UsualPc <> pcName Then Return "4|ERR$不是常用电脑"
        Return "0|OK$" & pcName
    End Function
End Class
End Namespace
