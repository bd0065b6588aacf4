Namespace SoftRegAPIVI
''' <summary>
''' Keeps a VIP expiry date in the registry, encrypted with Simple3Des under a fixed key, and treats
''' VIP as valid while that date is not earlier than the current time.
''' </summary>
Public Class VipOfflineHelper

    ''' <summary>
    ''' 验证本地配置中的vip是否有效
    ''' </summary>
    Public Shared Function isVipValid() As Boolean
        On Error Resume Next
        Dim ed As Date = VipOfflineHelper.GetLocalExpireDate()
        ' Date.Compare is negative only when the stored date is before now, so an expiry equal to
        ' or later than now counts as valid; the 1990 fallback always returns False.
        If Date.Compare(ed, Date.Now) < 0 Then
            Return False
        Else
            Return True
        End If
        Return False
    End Function

    Public Shared Function GetLocalExpireDate() As Date
        On Error Resume Next
        ' This fallback is returned for an empty registry value. If parsing fails, TryParse
        ' overwrites dd with Date.MinValue, which is also in the past.
        Dim dd As New Date(1990, 1, 1)
        Dim stored As String = ""
        stored = RegistryHelper.GetValue("#M<>SHL@Ge@HNIX", "#M<>SHL@Ge@HNIXH", "")
        If stored = "" Then
            Return dd
        End If
        Dim des As New Simple3Des("#M@F??")
        stored = des.DecryptData(stored)
        If Date.TryParse(stored, dd) Then
            Return dd
        Else
            Return dd
        End If
    End Function

    Public Shared Sub SetLocalExpireDate(dt As Date)
        Dim des As New Simple3Des("#M@F??")
        ' The date is written with the current culture's default ToString format, which
        ' Date.TryParse later reads back under the same culture.
        Dim ency As String = des.EncryptData(dt.ToString())
        RegistryHelper.SetValue("#M<>SHL@Ge@HNIX", "#M<>SHL@Ge@HNIXH", ency)
    End Sub

    Public Shared Sub ClearLocalExpireDate()
        ' An empty value makes GetLocalExpireDate return the fallback date, so isVipValid returns
        ' False.
        RegistryHelper.SetValue("#M<>SHL@Ge@HNIX", "#M<>SHL@Ge@HNIXH", "")
    End Sub

End Class
End Namespace
