' Holds one member's account fields and derives two values from the score string, a level label
' and whether the member has joined. Both methods parse vipscore as an integer and fall back to a
' fixed result when parsing fails.
Namespace SoftRegAPIVI
Public Class VipUser
    ''' <summary>
    ''' 账号
    ''' </summary>
    ''' <remarks></remarks>
    Public userName As String = ""
    ''' <summary>
    ''' 是否有效
    ''' </summary>
    ''' <remarks></remarks>
    Public isValid As Boolean = False
    ''' <summary>
    ''' 到期时间
    ''' </summary>
    ''' <remarks></remarks>
    Public expireDate As String
    ''' <summary>
    ''' 最后登陆的机器码
    ''' </summary>
    ''' <remarks></remarks>
    Public lastPc As String = ""
    ''' <summary>
    ''' 会员积分
    ''' </summary>
    ''' <remarks></remarks>
    Public vipscore As String = Language("0")

    ''' <summary>
    ''' 更具积分换算会员等级
    ''' </summary>
    Public Function ScoreToLv() As String
        Dim Level As String = Language("25")
        Try
            ' vipscore is a string, so a non-numeric or out-of-range value throws here and control
            ' skips to the return after the Catch.
            Dim score As Integer = Integer.Parse(vipscore)
            If score <= 0 Then
                Level = Language("26")
            ElseIf score > 0 And score <= 12 Then
                Level = Language("28")
            ElseIf score > 12 And score <= 24 Then
                Level = Language("30")
            ElseIf score > 24 And score <= 36 Then
                ' Bands are 12 points wide, so a score of 30 fails the earlier tests and lands in
                ' this band.
                Level = Language("32")
            ElseIf score > 36 And score <= 48 Then
                Level = Language("34")
            ElseIf score > 48 Then
                ' Scores above 48 take the top band, so every parsed integer matches exactly one
                ' branch.
                Level = Language("36")
            End If
            Return Level
        Catch ex As Exception
        End Try
        ' Reached only when parsing threw, and it returns the same label that Level starts with.
        Return Language("25")
    End Function

    ''' <summary>
    ''' 是否已入会
    ''' </summary>
    Public Function hasJoinVip() As Boolean
        Dim hasJoin As Boolean = False
        Try
            ' Any positive score counts as joined, while zero, negative or unparsable values give
            ' False.
            Dim score As Integer = Integer.Parse(vipscore)
            If score <= 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

End Class
End Namespace
