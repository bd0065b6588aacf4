Namespace SoftRegAPIVI
''' <summary>
''' 界面文字表
''' </summary>
Public Module LanguageHelper
    ''' <summary>
    ''' 按编号取文字，表中没有的编号原样返回
    ''' </summary>
    Public Function Language(ByVal id As String) As String
        ' Ids are strings. The member levels run in steps of two from "26" to "36".
        Select Case id
            Case "0" : Return "0分"
            Case "25" : Return "未知等级"
            Case "26" : Return "非会员"
            Case "28" : Return "一级会员"
            Case "30" : Return "二级会员"
            Case "32" : Return "三级会员"
            Case "34" : Return "四级会员"
            Case "36" : Return "五级会员"
        End Select
        ' Any other id comes back unchanged. For example, "27" returns "27", so callers see the id
        ' itself.
        Return id
    End Function
End Module
End Namespace
