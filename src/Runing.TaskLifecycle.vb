' Loads, schedules, runs, aborts and finishes acquisition tasks, and reads and writes their
' encrypted task files. LoadTaskConfig decrypts a task file into the task's settings and run
' times, and SaveTaskConfig writes them back with the key chosen by the same extension rule.
' ExecuteMission checks and loads what a run needs, then either calls OnTimerTick at once or arms
' the timer for the next run time. FinishMission moves the task back to sleeping or queued,
' removes it from the shared TaskQueue and starts the next queued task on a new thread.
Imports System.IO
Imports System.Threading
Imports System.Xml
Partial Public Module Runing
    Partial Public NotInheritable Class AcquisitionTask

        ''' <summary>
        ''' Checks that the site file, config table, keyword list, keyword data and source catalog
        ''' are present, loading any not yet loaded. It then runs at once or arms the timer for the
        ''' next daily time. The first failed check logs, marks the task as failed and stops. So does
        ''' any exception, with its message in the log.
        ''' </summary>
        Public Sub ExecuteMission(ByVal Line As Int16)
            Try
                ' Stored before any check so that AbortRun's log line and RetryQueuedMission's
                ' later call to ExecuteMission reuse the same value.
                Me.Line = Line
                ' An empty preset name skips the site file check. A name missing from the
                ' watermark dictionary throws, and the Catch below handles it as a failure.
                If GetUploadRules().GetWatermarkPreset().Length > 0 Then
                    Dim sitePath As String = AppData.GetWatermarks()(GetUploadRules().GetWatermarkPreset()).GetImagePath()
                    If Not System.IO.File.Exists(sitePath) Then
                        ' BeginInvoke runs AppendLog on the form's UI thread and does not wait for
                        ' it. Each failure path below follows the same order: log, set the error
                        ' state, refresh the grid, then leave.
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & GetCaption() & StringTable.GetString(305089537) & sitePath & StringTable.GetString(305090026)) : SetState(MissionState.采集出错) : RefreshTaskGrid() : Exit Sub
                    End If
                End If
                If GetUploadRules().GetKeyLinkTable().Length > 0 Then
                    ' A table is loaded only when the cache is Nothing or lacks this name, so a
                    ' table loaded by an earlier task is reused.
                    If Not (AppData.GetKeyLinkTables() IsNot Nothing AndAlso AppData.GetKeyLinkTables().ContainsKey(GetUploadRules().GetKeyLinkTable())) Then
                        If Not AppData.LoadKeyLinkTable(GetUploadRules().GetKeyLinkTable()) Then
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & GetCaption() & StringTable.GetString(305090037) & GetUploadRules().GetKeyLinkTable() & StringTable.GetString(305089984)) : SetState(MissionState.采集出错) : RefreshTaskGrid() : Exit Sub
                        End If
                    End If
                End If
                If GetUploadRules().GetTagList().Length > 0 Then
                    If Not (AppData.GetTagLists() IsNot Nothing AndAlso AppData.GetTagLists().ContainsKey(GetUploadRules().GetTagList())) Then
                        If Not AppData.LoadTagList(GetUploadRules().GetTagList()) Then
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & GetCaption() & StringTable.GetString(305089959) & GetUploadRules().GetTagList() & StringTable.GetString(305089984)) : SetState(MissionState.采集出错) : RefreshTaskGrid() : Exit Sub
                        End If
                    End If
                End If
                ' Keyword data is needed if title or content rewriting is on, and it is loaded
                ' only while the keyword groups are still Nothing.
                If (GetUploadRules().GetRewriteTitle() AndAlso AppData.GetKeywordGroups() Is Nothing) OrElse (GetUploadRules().GetRewriteContent() AndAlso AppData.GetKeywordGroups() Is Nothing) Then
                    ' AndAlso skips InitSegmenter when LoadKeywords fails, and both must succeed
                    ' for the check to pass.
                    If Not (AppData.LoadKeywords(System.Windows.Forms.Application.StartupPath & StringTable.GetString(305089970)) AndAlso AppData.InitSegmenter()) Then
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & GetCaption() & StringTable.GetString(305089947)) : SetState(MissionState.采集出错) : RefreshTaskGrid() : Exit Sub
                    End If
                End If
                ' The catalog is loaded only for a named catalog that has not been loaded yet.
                If GetCatalogName() IsNot Nothing AndAlso GetCatalog() Is Nothing Then
                    ' The empty catalog is set before the file check so that GetCatalog() returns
                    ' an object at the load step. Both failure paths reset it to Nothing, so the
                    ' next call tries again instead of keeping a half-loaded catalog.
                    SetCatalog(New SourceCatalog())
                    Dim catalogFile As String = System.Windows.Forms.Application.StartupPath & StringTable.GetString(305089906) & GetCatalogName() & StringTable.GetString(305089860)
                    If Not System.IO.File.Exists(catalogFile) Then
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & GetCaption() & StringTable.GetString(305089881)) : SetCatalog(Nothing) : SetState(MissionState.采集出错) : RefreshTaskGrid() : Exit Sub
                    End If
                    If Not GetCatalog().LoadFromFile(catalogFile) Then
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & GetCaption() & StringTable.GetString(305089794)) : SetCatalog(Nothing) : SetState(MissionState.采集出错) : RefreshTaskGrid() : Exit Sub
                    End If
                End If
                ' With no run times, OnTimerTick is called directly with the timer as sender and
                ' no event args, so nothing waits for the timer.
                If GetAcqTimes().Count = 0 Then
                    OnTimerTick(GetTimeRun(), Nothing)
                Else
                    ' A task that is running or already queued keeps its state, and any other
                    ' state becomes queued.
                    If GetState() <> MissionState.采集中 AndAlso GetState() <> MissionState.排队中 Then SetState(MissionState.排队中)
                    Dim CurrentTime As Date
                    Dim Interval As Long
                    For n = 0 To GetAcqTimes().Count - 1
                        ' Takes the first entry, in list order, whose time of day is more than one
                        ' second after now. A time within the next second therefore counts as
                        ' passed and falls through to tomorrow's run.
                        If GetAcqTimes()(n).TimeOfDay > Now.AddSeconds(1).TimeOfDay Then
                            Me.NextRunTime = GetAcqTimes()(n)
                            CurrentTime = Now
                            ' The difference in time of day, plus one second, is converted to
                            ' milliseconds. Example: now 08:00:00 and entry 09:30:00 give 5400 s +
                            ' 1 = 5401 s, so the interval is 5,401,000 ms.
                            Interval = (DateDiff(DateInterval.Second, CurrentTime, CurrentTime.Add(GetAcqTimes()(n).TimeOfDay - CurrentTime.TimeOfDay)) + 1) * 1000
                            ' The timer is stopped before its interval is set and started again
                            ' after, so it counts from now.
                            GetTimeRun().Stop()
                            GetTimeRun().Interval = CInt(Interval)
                            GetTimeRun().Start()
                            RefreshTaskGrid()
                            Exit Sub
                        End If
                    Next n
                    ' No time is left today, so the next run is tomorrow at the first entry's time
                    ' of day.
                    Dim NextTime As Date = Date.Now.AddDays(1).Date + GetAcqTimes()(0).TimeOfDay
                    ' Example: now 22:00 and first entry 06:00 give tomorrow 06:00, which is
                    ' 28,800 s and an interval of 28,800,000 ms.
                    Interval = DateDiff(DateInterval.Second, Now, Date.Now.Add(NextTime - Now)) * 1000
                    GetTimeRun().Stop()
                    GetTimeRun().Interval = CInt(Interval)
                    GetTimeRun().Start()
                    RefreshTaskGrid()
                End If
            Catch ex As Exception
                ' Any exception, including a missing dictionary key above, is logged with its
                ' message and sets the error state. It is the last statement, so no Exit Sub is
                ' needed.
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & GetCaption() & " " & ex.Message) : SetState(MissionState.采集出错) : RefreshTaskGrid()
            End Try

        End Sub
        ''' <summary>
        ''' 强制停止当前任务
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub AbortRun()

            ' Returns quietly when there is no thread or it has already ended. FinishMission sets
            ' RunThread to Nothing, which makes this a no-op after a normal finish.
            If RunThread Is Nothing OrElse RunThread.IsAlive = False Then Exit Sub
            RunThread.Abort()
            ' The log line uses the Line value stored by ExecuteMission.
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & CType(Line, String) & StringTable.GetString(305090247))


        End Sub
        ''' <summary>
        ''' 准备采集
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RetryQueuedMission()
            ' Acts only for a task whose execute flag is set and that is waiting in the queue.
            If GetExecute() AndAlso GetState() = MissionState.排队中 Then
                OnTimerTick(GetTimeRun(), Nothing)
                ' For a scheduled task, ExecuteMission runs the resource checks again and re-arms
                ' the timer for the next time.
                If GetAcqTimes().Count > 0 Then ExecuteMission(CShort(Me.Line))
            End If

        End Sub

        ''' <summary>
        ''' 任务完成
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub FinishMission()
            ' A task with no run times goes to sleep after one run, while a scheduled task returns
            ' to queued for its next time.
            If GetAcqTimes().Count = 0 Then
                SetState(MissionState.休眠中)
            Else
                SetState(MissionState.排队中)
            End If
            ' Cleared so that AbortRun treats the task as no longer running.
            RunThread = Nothing
            RefreshTaskGrid()
            ' MissionOver is raised before this task leaves the queue and before the next task's
            ' MissionStart.
            RaiseEvent MissionOver()
            ' TaskQueue is shared by all tasks, and after this removal its head is the next task
            ' to run.
            TaskQueue.Remove(Me)
            If (TaskQueue.Count) > 0 Then
                ' The next task is marked as collecting before its thread starts, then ExecuteTask
                ' runs with that task as its argument.
                TaskQueue.Item(0).SetState(MissionState.采集中)
                Dim NewTask As New Thread(AddressOf ExecuteTask)
                NewTask.Start(TaskQueue.Item(0))
                RaiseEvent MissionStart()
            End If
        End Sub
        ''' <summary>
        ''' 载入运行任务
        ''' </summary>
        ''' <param name="MissionFile">任务文件</param>
        ''' <remarks></remarks>
        Public Function LoadTaskConfig(ByVal MissionFile As String) As Boolean
            ' The file extension picks the decryption key. SaveTaskConfig uses the same rule when
            ' it encrypts, so a file saved under one extension must be read under the same one.
            Dim key As String = IIf(System.IO.Path.GetExtension(MissionFile) = StringTable.GetString(305090258), StringTable.GetString(305090215), AppUtilities.ConfigKey)
            Dim xmlText As String = AppUtilities.DecryptFile(MissionFile, key)
            ' Empty decrypted text means the file could not be read or decrypted, and the load
            ' fails.
            If xmlText.Length = 0 Then Return False

            Dim RunXmlDoc As New XmlDocument
            Try
                ' Text that is not valid XML returns False instead of throwing.
                RunXmlDoc.LoadXml(xmlText)
            Catch ex As Exception : Return False : End Try
            ' Only a missing root element returns False. A missing required child node further
            ' down raises an exception to the caller.
            If RunXmlDoc(StringTable.GetString(305090232)) Is Nothing Then Return False
            ' Page and price bounds are read as integers before any setter runs, so bad number
            ' text throws before the task is changed.
            Dim pageFrom = CType(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090178))(StringTable.GetString(305090199)).InnerText, Integer)
            Dim pageTo = CType(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090178))(StringTable.GetString(305090159)).InnerText, Integer)
            Dim priceFrom = CType(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090151))(StringTable.GetString(305090199)).InnerText, Integer)
            Dim priceTo = CType(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090151))(StringTable.GetString(305090159)).InnerText, Integer)
            SetCaption(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090166)).InnerText)
            SetWebsite(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305087074)).InnerText)
            SetCaseName(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305087121)).InnerText)
            SetTaskFileName(MissionFile)
            SetUrl(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090120)).InnerText)
            ' The keyword is kept only when the URL text is not blank. IIf evaluates both
            ' branches, so the keyword node must exist even when the URL is blank.
            SetKeyword(IIf(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090120)).InnerText.Trim = String.Empty, String.Empty, RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090142)).InnerText))
            SetDataLocation(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090128)).InnerText)
            SetExecute(CBool(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090109)).InnerText))
            SetOnlyShopping(CBool(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090063)).InnerText))
            ' Optional node, and the current value stays when it is absent.
            If Not (RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090076)) Is Nothing) Then SetOnlyInformation(CBool(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090076)).InnerText))
            If Not (RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090535)) Is Nothing) Then SetCatalogName(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090535)).InnerText)
            ' Both bounds at 0 mean no page range. Example: from 1 and to 5 give Point(1, 5),
            ' while 0 and 0 give Point.Empty.
            SetPage(CType(IIf(pageFrom = 0 AndAlso pageTo = 0, Point.Empty, New Point(pageFrom, pageTo)), Point))
            SetPicLocation(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090552)).InnerText)
            ' Same rule as the page range. The bounds were read as integers and stored in a
            ' PointF.
            SetPriceRange(CType(IIf(priceFrom = 0 AndAlso priceTo = 0, PointF.Empty, New PointF(priceFrom, priceTo)), PointF))
            ' The whole upload rules element is passed to UpRules, which reads its own settings.
            SetUploadRules(New UpRules(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305087046))))
            SetEveryDay(CBool(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090502)).InnerText))
            If RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090519)) IsNot Nothing Then
                ' Created only when the node exists, so a file without it leaves the field as it
                ' was. Add throws if two child elements share a name.
                Me.ApiAcquisition = New Dictionary(Of String, String)

                Dim 节点集 As XmlNode = RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090519))

                For n = 0 To 节点集.ChildNodes.Count - 1
                    Me.ApiAcquisition.Add(节点集.ChildNodes.Item(n).Name, 节点集.ChildNodes.Item(n).InnerText)
                Next n

            End If
            If RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090466)) IsNot Nothing Then
                Me.PidAcquisition = New Dictionary(Of String, String)
                Dim 节点集 As XmlNode = RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090466))
                For n = 0 To 节点集.ChildNodes.Count - 1
                    ' The child element name is stored after a fixed substring replacement, and
                    ' its inner text becomes the value.
                    Me.PidAcquisition.Add(节点集.ChildNodes.Item(n).Name.Replace(StringTable.GetString(305090445), StringTable.GetString(305090434)), 节点集.ChildNodes.Item(n).InnerText)
                Next n
            End If
            If RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090458)) IsNot Nothing Then
                Me.ApiShopAcquisition = New Dictionary(Of String, String)
                Dim 节点集 As XmlNode = RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090458))
                For n = 0 To 节点集.ChildNodes.Count - 1
                    Me.ApiShopAcquisition.Add(节点集.ChildNodes.Item(n).Name, 节点集.ChildNodes.Item(n).InnerText)
                Next n
            End If

            If RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090401)) IsNot Nothing Then SetRatePage(CInt(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090401)).InnerText))
            If RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090418)) IsNot Nothing Then SetRateRandom(CBool(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090418)).InnerText))
            If RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090372)) IsNot Nothing Then SetAcqShop(CBool(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090372)).InnerText))
            If RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090390)) IsNot Nothing Then
                ' A default extension is used when the database section has no extension node.
                Dim Extension As String = StringTable.GetString(305090339)
                If RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090390))(StringTable.GetString(305090360)) IsNot Nothing Then Extension = RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090390))(StringTable.GetString(305090360)).InnerText

                ' The database type text is converted to the DataBaseType enum. SaveTaskConfig
                ' writes it with CStr, which gives the enum's numeric value, so the two match.
                Me.TaskDatabase = New ApplicationData.DataBaseInfo(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090390))(StringTable.GetString(305090166)).InnerText, RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090390))(StringTable.GetString(305090317)).InnerText, Extension, RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090390))(StringTable.GetString(305090335)).InnerText, RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090390))(StringTable.GetString(305086727)).InnerText, RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090390))(StringTable.GetString(305090320)).InnerText, RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090390))(StringTable.GetString(305088737)).InnerText, CType(RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305090390))(StringTable.GetString(305088719)).InnerText, ApplicationData.DataType))
            End If
            ' The schedule node is required, and a missing one throws here.
            Dim 调度节点 As XmlNode = RunXmlDoc(StringTable.GetString(305090232))(StringTable.GetString(305087092))
            For n = 0 To 调度节点.ChildNodes.Count - 1
                ' Each time is parsed, formatted with a fixed pattern and converted back to a
                ' Date, which normalizes it. Times are appended, and the list is not cleared
                ' first.
                GetAcqTimes().Add(CType(Format(Date.Parse(调度节点.ChildNodes.Item(n).InnerText), StringTable.GetString(305088732)), Date))
            Next n
            Dim FilePath As String = IO.Path.GetDirectoryName(MissionFile)
            ' Builds the ids file path in the task file's folder from the same base name and a
            ' fixed suffix. A separator is added only when the folder path does not already end in
            ' one.
            Dim idsFile As String = FilePath & IIf(FilePath.Substring(FilePath.Length - 1, 1) = IO.Path.DirectorySeparatorChar, String.Empty, IO.Path.DirectorySeparatorChar) & System.IO.Path.GetFileNameWithoutExtension(MissionFile) & StringTable.GetString(305093687)
            If IO.File.Exists(idsFile) Then
                ' The text is split on the pipe character: the first part holds result ids and the
                ' optional second part holds shop ids, each separated by semicolons. Example:
                ' "1;2|9" adds results 1 and 2 and shop 9.
                Dim idLists() As String = IO.File.ReadAllText(idsFile).Split("|"c)
                GetCompleteResultIds().AddRange(idLists(0).Split(";"c))
                If idLists.Length > 1 Then GetCompleteShopIds().AddRange(idLists(1).Split(";"c))
            End If
            Return True
        End Function

        ''' <summary>
        ''' 保存任务文件
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SaveTaskConfig(ByVal UseEncryption As Boolean)
            Dim 配置节 As XmlElement
            ' Runs before the database section is appended under the document's root element.
            SaveConfigXml()
            Try
                ' The database section is written only to encrypted task files.
                If UseEncryption Then
                    ' A failed lookup or any other error in this block is caught and ignored, and
                    ' the file is then saved without the database section.
                    TaskDatabase = AppData.GetDataBaseInfos()(GetUploadRules().GetDatabase())
                    配置节 = GetXmlDoc().CreateElement(StringTable.GetString(305090390))
                    Dim Child As XmlElement = GetXmlDoc().CreateElement(StringTable.GetString(305090166))
                    Child.InnerText = TaskDatabase.Caption
                    配置节.AppendChild(Child)
                    Child = GetXmlDoc().CreateElement(StringTable.GetString(305088719))
                    ' CStr writes the enum's numeric value, which LoadTaskConfig turns back into a
                    ' DataBaseType.
                    Child.InnerText = CStr(TaskDatabase.DataBaseType)
                    配置节.AppendChild(Child)
                    Child = GetXmlDoc().CreateElement(StringTable.GetString(305090317))
                    Child.InnerText = TaskDatabase.Address
                    配置节.AppendChild(Child)
                    Child = GetXmlDoc().CreateElement(StringTable.GetString(305090335))
                    Child.InnerText = TaskDatabase.DataBase
                    配置节.AppendChild(Child)
                    Child = GetXmlDoc().CreateElement(StringTable.GetString(305086727))
                    Child.InnerText = TaskDatabase.User
                    配置节.AppendChild(Child)
                    Child = GetXmlDoc().CreateElement(StringTable.GetString(305090320))
                    Child.InnerText = TaskDatabase.Password
                    配置节.AppendChild(Child)
                    Child = GetXmlDoc().CreateElement(StringTable.GetString(305088737))
                    Child.InnerText = TaskDatabase.TablePrefix
                    配置节.AppendChild(Child)
                    GetXmlDoc()(StringTable.GetString(305090232)).AppendChild(配置节)
                End If
            Catch ex As Exception

            End Try
            Dim NewXmlName As String
            If GetTaskFileName() Is Nothing Then
                ' A new task gets its file in a folder under the startup path. A separator is
                ' added only if the startup path does not end with one, and the folder is created
                ' when missing.
                Dim FilePath As String = System.Windows.Forms.Application.StartupPath & IIf(System.Windows.Forms.Application.StartupPath.Substring(System.Windows.Forms.Application.StartupPath.Length - 1, 1) <> IO.Path.DirectorySeparatorChar, IO.Path.DirectorySeparatorChar, String.Empty) & StringTable.GetString(305088685)
                If Not System.IO.Directory.Exists(FilePath) Then System.IO.Directory.CreateDirectory(FilePath)
                ' LoadTaskConfig later uses the extension picked here to choose the decryption
                ' key, as EncryptToFile below does.
                NewXmlName = GetCaption() & IIf(UseEncryption, StringTable.GetString(305090258), StringTable.GetString(305089713))
                SetTaskFileName(FilePath & StringTable.GetString(305093644) & NewXmlName)
            Else
                NewXmlName = IO.Path.GetFileName(GetTaskFileName())
            End If
            Try
                ' A False result from EncryptToFile is turned into an IOException carrying the
                ' path, so it goes through the same log and message box as any other save error.
                If Not AppUtilities.EncryptToFile(GetXmlDoc().OuterXml, GetTaskFileName(), IIf(System.IO.Path.GetExtension(GetTaskFileName()) = StringTable.GetString(305090258), StringTable.GetString(305090215), AppUtilities.ConfigKey)) Then Throw New IOException(GetTaskFileName())
            Catch ex As Exception : SendToForm(StringTable.GetString(305088702) & ex.Message) : MessageBox.Show(ex.Message, StringTable.GetString(305088641), MessageBoxButtons.OK, MessageBoxIcon.Error) : End Try
        End Sub
    End Class
End Module
