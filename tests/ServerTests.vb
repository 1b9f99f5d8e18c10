' The server, 006_pmsserverdb (pms_server_db): the remoting join and the rules of its own that run
' without WPF.
<Collection("WinForms")>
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

    ' No SQL Server runs here, so the current database cannot be detached: the update stops there,
    ' with no attach of the previous version and no update status.
    <Fact>
    Public Sub DatabaseUpdateStopsWhenTheCurrentDatabaseCannotBeDetached()
        Using drv As New WinFormsDriver, f As New pms_server_db.frmUpdateDB
            drv.Show(f)
            CType(drv.Find(f, "cmbdbVersions"), System.Windows.Forms.ComboBox).SelectedIndex = 0
            drv.Click(f, "cmdPrevVerRunUpdate")
            Assert.Equal(2, drv.Messages.Count)
            Assert.Contains("Unable to detach target database", drv.Messages(1))
            Assert.Equal("", drv.Find(f, "txtUpdateStatus").Text)
        End Using
    End Sub
End Class
