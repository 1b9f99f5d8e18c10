' The server, 006_pmsserverdb (pms_server_db): the remoting join and the rules of its own that run
' without WPF.
Public Class ServerTests
    Implements IClassFixture(Of ServerJoin)

    Private ReadOnly join As ServerJoin

    Public Sub New(ByVal join As ServerJoin)
        Me.join = join
    End Sub

    <Fact>
    Public Sub ConnectAnswersWithTheServersVersionAndDatabase()
        Dim users As rem_gen.IUserMgt = join.Proxy(Of rem_gen.IUserMgt)()
        Dim dt As DataTable = users.Connect()
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(GetType(pms_server_db.SrvMgr).Assembly.GetName().Version.ToString, dt.Rows(0)("VersionNo"))
        Assert.Equal("", dt.Rows(0)("dbName"))
    End Sub

    <Fact>
    Public Sub ClientProxyReachesSrvMgrAndGetsTheDBClassServerException()
        Dim equip As rem_gen.IPlantEquip = join.Proxy(Of rem_gen.IPlantEquip)()
        Dim ex As rem_gen.ServerException = Assert.Throws(Of rem_gen.ServerException)(Sub() equip.PlantEquipIndexload(0, 1, "user"))
        Assert.StartsWith("PlantEquipmentDB , Database Error  - unable to load equipment index", ex.Message)
        Assert.NotNull(ex.InnerException)
    End Sub

    <Fact>
    Public Sub BackupFileNamesTakeTheShortMonthName()
        Dim names As New List(Of String)
        For m As Integer = 1 To 12
            names.Add(pms_server_db.glPeriods.returnMonthNameShort(m))
        Next
        Assert.Equal("Jan Feb Mar Apr May Jun Jul Aug Sep Oct Nov Dec", String.Join(" ", names))
        Assert.Equal("", pms_server_db.glPeriods.returnMonthNameShort(13))
    End Sub
End Class
