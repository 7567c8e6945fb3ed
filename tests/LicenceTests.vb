''' <summary>The free level's limits and the licensed-database list stay in force.</summary>
Public Class LicenceTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseWindows()
        ' Two of the tests replace the shared task dictionary, so it is cleared here.
        Runing.Tasks = Nothing
    End Sub

    Private Shared Function NewTask(ByVal caption As String, ByVal database As String) As Runing.AcquisitionTask
        Dim task As New Runing.AcquisitionTask
        task.SetCaption(caption)
        task.SetExecute(True)
        task.SetUploadRules(New Runing.UpRules("规则") With {.Database = database})
        Return task
    End Function

    <Fact>
    Public Sub TheResultViewerOnlyOffersALicenceAtTheFreeLevel()
        StartMainWindow()
        ' Message boxes are closed as they appear, and their texts are collected in messages.
        Dim messages As List(Of String) = DismissMessageBoxes()
        Runing.GetViewCollectButton().PerformClick()
        Assert.True(PumpUntil(Function() messages.Count = 1))
        ' At the free level the button shows one message and opens no view group.
        Assert.Null(Runing.GetViewCollectGroup())
    End Sub

    <Fact>
    Public Sub TheFreeLevelSavesNoFourthTask()
        StartMainWindow()
        Runing.GetTaskManageButton().PerformClick()
        ' Three tasks already exist, so saving would add a fourth.
        Runing.Tasks = New Dictionary(Of String, Runing.AcquisitionTask) From {{"一", NewTask("一", "库")}, {"二", NewTask("二", "库")}, {"三", NewTask("三", "库")}}
        Dim messages As List(Of String) = DismissMessageBoxes()
        ClickOnItsTab(Runing.GetTaskManageGroup()._saveTaskButton)
        Assert.True(PumpUntil(Function() messages.Count = 1))
        ' The refused save shows one message and leaves the count at 3.
        Assert.Equal(3, Runing.Tasks.Count)
    End Sub

    <Fact>
    Public Sub TasksRunOnlyAgainstKnownLicensedDatabases()
        StartMainWindow()
        ' The test database is registered under 测试库, so 乙 names a known database while 甲 names one
        ' that is not registered.
        Runing.AppData.GetDataBaseInfos()("测试库") = DatabaseTests.TestDatabase()
        Dim unknown As Runing.AcquisitionTask = NewTask("甲", "别的库")
        Dim unlicensed As Runing.AcquisitionTask = NewTask("乙", "测试库")
        Runing.Tasks = New Dictionary(Of String, Runing.AcquisitionTask) From {{"甲", unknown}, {"乙", unlicensed}}
        Runing.StartEligibleTasks()
        Assert.Equal(Runing.MissionState.数据库未设置, unknown.GetState())
        ' Both tasks end in the database-not-set state, so a known but unlicensed database is
        ' treated like an unknown one.
        Assert.Equal(Runing.MissionState.数据库未设置, unlicensed.GetState())
    End Sub
End Class
