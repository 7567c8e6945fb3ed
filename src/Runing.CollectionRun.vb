' Runs acquisition tasks. The start/stop button either starts every eligible task or stops all of
' them. ExecuteTask sends one task to an acquisition routine chosen by its website string.
' Category-JS results are cleaned by ProcessRecords first, and all other results go straight to
' FinishAcquisition. Tasks, a string-keyed dictionary, is the state most routines here read, and
' stopped tasks are taken out of TaskQueue. Grid and status refreshes re-post themselves to the
' main form's thread, and log lines always reach AppendLog through BeginInvoke.
Imports System.Data.OleDb
Imports System.Web
Imports System.Threading
Imports System.Text.RegularExpressions
Partial Public Module Runing

    ''' <summary>
    ''' Callback told about run-state changes. It is copied to a local before each Invoke, so a
    ''' reset to Nothing after the check cannot cause a null call.
    ''' </summary>
    Private _stateHandler As FlagHandler
    ''' <summary>
    ''' Stopped tasks are removed from this list by StopAllTasks. Ignored tasks stay in it.
    ''' </summary>
    Public TaskQueue As List(Of AcquisitionTask)

    Private Sub OnStartStopClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartCollectButton.Click
        ' The button's caption is the only run flag. The caption "开始采集" means idle, so a click
        ' starts tasks, and any other caption means running, so a click stops them. The menu item
        ' caption is kept in step with the button.
        If GetStartCollectButton().Text = "开始采集" Then
            ' Starting needs at least one task. If Tasks is empty, an error box is shown and the
            ' captions stay unchanged.
            If Tasks IsNot Nothing AndAlso Tasks.Count > 0 Then
                GetStartCollectButton().Text = "停止采集"
                GetMainForm().StartCollectMenuItem.Text = "停止采集"
                StartEligibleTasks()
            Else
                MessageBox.Show("请先设置采集任务，在进行采集操作。", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            GetStartCollectButton().Text = "开始采集"
            GetMainForm().StartCollectMenuItem.Text = "开始采集"
            StopAllTasks()

        End If
    End Sub

    Public Sub NotifyRunStateChanged()
        Dim handler As FlagHandler = _stateHandler
        If handler IsNot Nothing Then
            ' Passes True here. UpdateRunStatus passes False.
            handler.Invoke(True)
        End If
    End Sub

    Public Sub StopAllTasks()
        For Each item As KeyValuePair(Of String, AcquisitionTask) In Tasks
            item.Value.GetTimeRun().Stop()
            ' Ignored tasks only have their timer stopped. They keep their state and their place
            ' in TaskQueue.
            If item.Value.GetState() <> MissionState.忽略 Then
                item.Value.SetState(MissionState.停止采集)
                item.Value.AbortRun()
                TaskQueue.Remove(item.Value)
            End If
        Next
        RefreshTaskGrid()
    End Sub

    Public Sub StartEligibleTasks()
        ' The queue number grows only when a task actually starts. For example, with three
        ' eligible tasks where the second fails the database check, the first gets 1 and the third
        ' gets 2.
        Dim 采集队列 As Short = 1
        For Each item As KeyValuePair(Of String, AcquisitionTask) In Tasks
            ' A task runs only if it is executable, not 忽略, and not already 采集中. This keeps a
            ' second click from starting a running task twice.
            If item.Value.GetExecute() AndAlso item.Value.GetState() <> MissionState.忽略 AndAlso item.Value.GetState() <> MissionState.采集中 Then


                ' A task with TaskDatabase skips this check. Otherwise its upload rule must name a
                ' database known to AppData, or the task is marked unset and not started.
                If item.Value.TaskDatabase Is Nothing AndAlso AppData.GetDataBaseInfos().ContainsKey(item.Value.GetUploadRules().GetDatabase()) = False Then
                    item.Value.SetState(MissionState.数据库未设置)
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & "采集任务：" & item.Value.GetCaption() & "请先完成数据设置，在进行采集操作。")
                Else
                    If item.Value.TaskDatabase IsNot Nothing Then
                        Dim newdb As ApplicationData.DataBaseInfo = item.Value.TaskDatabase

                        ' Tasks with their own database get picture and data locations under the
                        ' startup folder.
                        item.Value.SetPicLocation(Application.StartupPath & "\Host.txt")
                        item.Value.SetDataLocation(Application.StartupPath & "\Host.txt")
                    Else
                        Dim dbinfo As ApplicationData.DataBaseInfo = AppData.GetDataBaseInfos()(item.Value.GetUploadRules().GetDatabase())
                        Dim HostList As New List(Of String)
                        ' ApplicationTitle is treated as a comma-separated list of
                        ' "address/database" entries. A database with Address "srv" and DataBase
                        ' "shop" must appear as "srv/shop" in that list, or the task is marked
                        ' 数据库未设置 and skipped.
                        HostList.AddRange(AppUtilities.ApplicationTitle.Split(","c))
                        Dim txts As String = dbinfo.Address & "/" & dbinfo.DataBase
                        If HostList.Contains(txts) = False Then
                            item.Value.SetState(MissionState.数据库未设置)
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & "采集任务：" & item.Value.GetCaption() & "请先完成数据设置，在进行采集操作。")
                            Continue For
                        End If
                    End If
                    item.Value.ExecuteMission(采集队列)
                    采集队列 += 1
                End If
            End If
        Next
    End Sub

    Sub TrimLogItems()
        Dim 最小时间 As Date = Date.Parse(StringTable.GetString(305102701))
        Dim index As Integer
        For Each item As KeyValuePair(Of String, AcquisitionTask) In Tasks
            If item.Value.GetExecute() AndAlso item.Value.GetState() = MissionState.忽略 Then
                For index = 0 To item.Value.GetAcqTimes().Count - 1
                    ' Looks for the earliest acquisition time that is still ahead today, among
                    ' executable tasks in state 忽略. The log list box is cleared once it holds more
                    ' than 10000 items, but only when such a time is found.
                    If item.Value.GetAcqTimes()(index).TimeOfDay > Now.TimeOfDay AndAlso item.Value.GetAcqTimes()(index).TimeOfDay < 最小时间.TimeOfDay Then
                        最小时间 = item.Value.GetAcqTimes()(index)
                        If GetTaskLogListBox().Items.Count > 10000 Then
                            GetTaskLogListBox().Items.Clear()
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    Sub RefreshTaskGrid()
        ' When called from a worker thread, the refresh re-posts itself to the form's thread and
        ' returns, so grid cells are only written on the UI thread.
        If GetMainForm().InvokeRequired Then
            GetMainForm().BeginInvoke(New RefreshHandler(AddressOf RefreshTaskGrid))
            Exit Sub
        End If
        Dim task As AcquisitionTask
        Dim row As Integer
        For row = 0 To GetTaskListGrid().Rows.Count - 1
            ' Each row's Tag must hold its AcquisitionTask.
            task = GetTaskListGrid().Rows(row).Tag
            GetTaskListGrid().Rows(row).Cells("任务状态").Value = task.GetState().ToString
            ' Next start is shown only for executable, non-ignored tasks with at least one
            ' acquisition time. Every other row gets an empty cell.
            If task.GetExecute() AndAlso task.GetState() <> MissionState.忽略 AndAlso task.GetAcqTimes().Count > 0 Then
                GetTaskListGrid().Rows(row).Cells("下次启动").Value = task.NextRunTime.TimeOfDay.ToString
            Else
                GetTaskListGrid().Rows(row).Cells("下次启动").Value = String.Empty
            End If

        Next

    End Sub

    ''' <summary>
    '''  启动采集工作
    ''' </summary>
    ''' <param name="state"></param>
    ''' <remarks></remarks>
    Public Sub ExecuteTask(ByVal state As Object)
        Try
            Dim Task As AcquisitionTask = DirectCast(state, AcquisitionTask)

            Dim 采集结果 As AcquisitionResult = Nothing

            ' An unknown website string leaves the result Nothing, and the task is logged as
            ' having no data.
            Select Case Task.GetWebsite()
                Case "分类参数JS"
                    采集结果 = RunCategoryJsAcquisition(Task)
                Case "分类参数API"
                    采集结果 = RunCategoryApiAcquisition(Task)
                Case "爆款信息JS"
                    采集结果 = RunHotItemAcquisition(Task)
                Case "商品信息JS"
                    ' ApiAcquisition wins over PidAcquisition. When both are Nothing, the result
                    ' stays Nothing.
                    If Task.ApiAcquisition IsNot Nothing Then
                        采集结果 = RunApiAcquisition(Task)
                    ElseIf Task.PidAcquisition IsNot Nothing Then
                        采集结果 = RunPidAcquisition(Task)
                    End If
                Case "商品信息网页"
                    采集结果 = RunWebPageAcquisition(Task)
            End Select

            '处理结果
            If 采集结果 IsNot Nothing AndAlso 采集结果.Records.Count > 0 Then
                If Task.GetWebsite() = "分类参数JS" Then
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & "采集任务：" & CStr(Task.Line) & "共收集分类信息：")
                    ProcessRecords(采集结果)
                Else
                    FinishAcquisition(采集结果)
                End If
            Else
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & "采集任务：" & CStr(Task.Line) & "没有读取到数据。")
                Task.FinishMission()
            End If
        Catch ex As Exception
            SendToForm("采集任务遇到错误，稍后重新采集：" & ex.Message)
        End Try

    End Sub

    Private Sub UpdateRunStatus()
        ' Marshals to the UI thread like RefreshTaskGrid, so the caption change below always runs
        ' on the form's thread.
        If GetMainForm().InvokeRequired Then
            GetMainForm().BeginInvoke(New RefreshHandler(AddressOf UpdateRunStatus))
            Exit Sub
        End If
        Dim handler As FlagHandler = _stateHandler
        If handler IsNot Nothing Then
            handler.Invoke(False)
        End If
        Dim 正在采集 As Boolean = False
        For Each item As KeyValuePair(Of String, AcquisitionTask) In Tasks
            ' Any task in 采集中, 排队中 or 定时执行 counts as still running. The captions go back to "开始采集"
            ' only when none is left.
            If item.Value.GetState() = MissionState.采集中 OrElse item.Value.GetState() = MissionState.排队中 OrElse item.Value.GetState() = MissionState.定时执行 Then
                正在采集 = True
                Exit For
            End If
        Next
        If 正在采集 = False Then
            GetStartCollectButton().Text = "开始采集"
            GetMainForm().StartCollectMenuItem.Text = "开始采集"
        End If

    End Sub


    ''' <summary>
    ''' 采集数据入库
    ''' </summary>
    ''' <param name="Result">获取到的数据结果，由各个采集模块返回</param>
    ''' <remarks></remarks>
    Private Sub ProcessRecords(ByVal Result As AcquisitionResult)
        Try
            Dim records As List(Of AcquisitionResult.Record) = Result.Records
            Dim failedRecords As List(Of AcquisitionResult.Record) = New List(Of AcquisitionResult.Record)

            For index As Integer = 0 To records.Count - 1
                ' Records with an empty link are skipped and never marked as failed.
                If records(index).GetLink().Length = 0 Then
                    Continue For
                End If
                ' The logged count is the number of records left, counting this one. For example,
                ' with 5 records at index 2, it logs 3.
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & "采集任务：" & Result.Task.Line & "获取到新的数据" & records.Count - index & "条。")
                Dim 临时值 As String = records(index).GetLink()
                Dim 新值 As String
                ' Links with this marker are resolved through GetRealUrl. For example, a resolved
                ' "…?id=1234567&x=1" leaves the link "…?id=1234567" and the id "1234567". The id
                ' needs at least six digits, and when the pattern does not match, the id becomes
                ' an empty string.
                If 临时值.Contains("__invokeArg_placeholder__:") Then
                    新值 = GetRealUrl(records(index).GetLink())
                    If 新值.Length > 0 Then
                        临时值 = 新值
                        records(index).SetLink(临时值.Split("&"c)(0))
                        records(index).SetId(Regex.Match(临时值, "[?&]id=(\d{6,})").Groups.Item(1).Value)  '地址中的ID 获取数字的ID
                        ' Waits 300 ms after each successful resolution before handling the next
                        ' record.
                        Threading.Thread.Sleep(300)
                    Else
                        ' Unresolved links are dropped only for tasks limited by GetOnlyShopping.
                        ' Other tasks keep them unchanged.
                        If Result.Task.GetOnlyShopping() Then
                            failedRecords.Add(records(index))
                            '动态回调链接
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & "采集任务：" & Result.Task.Line & "获取动态回调数据失败，将该商品添加到操作失败商品项内。")
                        End If

                    End If
                ElseIf 临时值.Contains("http://item.taobao.com/item.htm?spm=a21bo.7722867.7778861.1.xP9dHO&disp=&id=") Then
                    records(index).SetId(Regex.Match(records(index).GetLink(), "[?&]id=(\d{6,})").Groups.Item(1).Value)  '地址中的ID 获取数字的ID
                Else
                    ' Links matching neither pattern follow the same rule: they are removed only
                    ' when GetOnlyShopping is set.
                    If Result.Task.GetOnlyShopping() Then
                        failedRecords.Add(records(index))
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & "采集任务：" & Result.Task.Line & "获取动态回调数据失败，将该商品添加到操作失败商品项内。")

                    End If
                End If
            Next

            ' Failed records are removed after the loop so the index loop over records stays
            ' valid.
            For index As Integer = 0 To failedRecords.Count - 1
                records.Remove(failedRecords(index))
            Next

            ' TrimWorkingSet runs before FinishAcquisition hands the result on.
            TrimWorkingSet()
            ' records is Result.Records itself, so the result passed on already lacks the
            ' removed records.
            FinishAcquisition(Result)

        Catch ex As Exception
            SendToForm("数据入库遇到错误，稍后重新采集：" & ex.Message)
        End Try
    End Sub

End Module
