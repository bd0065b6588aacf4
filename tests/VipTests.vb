Imports SoftRegAPIVI
Imports Xunit

Public Class VipTests
    Public Sub New()
        TestRegistry.Clear()
    End Sub

    <Fact>
    Public Sub LevelsAreBandsOfTwelvePoints()
        Dim vip As New VipUser
        ' A new VipUser with no score maps to Language("25"), the unknown level.
        Assert.Equal(Language("25"), vip.ScoreToLv())
        Assert.False(vip.hasJoinVip())
        vip.vipscore = "0"
        ' A score of 0 means not a member, and hasJoinVip is false.
        Assert.Equal(Language("26"), vip.ScoreToLv())
        Assert.False(vip.hasJoinVip())
        vip.vipscore = "24"
        ' A score of 24 is already a joined member at 二级会员.
        Assert.Equal(Language("30"), vip.ScoreToLv())
        Assert.True(vip.hasJoinVip())
        vip.vipscore = "25"
        ' Moving from 24 to 25 changes the level, so 24 is the upper edge of a band.
        Assert.Equal(Language("32"), vip.ScoreToLv())
    End Sub

    ' Licence check: only past dates are stored here, so isVipValid is seen refusing.
    <Fact>
    Public Sub OfflineExpiryDateReadsBackAndPastDatesAreRefused()
        ' With nothing stored, the expiry reads 1990-01-01 and membership is invalid.
        Assert.Equal(New Date(1990, 1, 1), VipOfflineHelper.GetLocalExpireDate())
        Assert.False(VipOfflineHelper.isVipValid())
        Dim past As New Date(2020, 5, 6, 10, 20, 30)
        VipOfflineHelper.SetLocalExpireDate(past)
        ' The stored date reads back with its time intact to the second.
        Assert.Equal(past, VipOfflineHelper.GetLocalExpireDate())
        Assert.False(VipOfflineHelper.isVipValid())
        ' Clearing brings the 1990-01-01 value back.
        VipOfflineHelper.ClearLocalExpireDate()
        Assert.Equal(New Date(1990, 1, 1), VipOfflineHelper.GetLocalExpireDate())
    End Sub
End Class
