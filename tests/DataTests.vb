Imports System.Drawing
Imports System.IO
Imports System.Xml
Imports 淘客采集大师.Runing
Imports 淘客采集大师.Runing.AcquisitionResult
Imports 淘客采集大师.Runing.ApplicationData
Imports 淘客采集大师.Runing.SourceCatalog

''' <summary>The data classes of Runing: their files written and read back, and the rules they keep.</summary>
Public Class DataTests
    Implements IDisposable

    ''' <summary>
    ''' The constructor overwrites the shared key, so the original is held here and Dispose restores
    ''' it.
    ''' </summary>
    Private ReadOnly _configKey As String = AppUtilities.ConfigKey
    ''' <summary>
    ''' TheSettingsAreLoadedIntoEachCollection moves the working directory to the temporary folder
    ''' so that the settings file, written under a relative name, lands there; Dispose moves it
    ''' back.
    ''' </summary>
    Private ReadOnly _directory As String = Environment.CurrentDirectory
    ''' <summary>
    ''' A fresh folder for each test instance keeps exported and settings files from meeting across
    ''' tests; Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "DataTests" & Guid.NewGuid().ToString("N"))

    ''' <summary>The stand-in's key is refused by DES, so the encrypted files take a key of the test's own.</summary>
    Public Sub New()
        AppUtilities.ConfigKey = "TestKey8"
        Directory.CreateDirectory(_folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AppUtilities.ConfigKey = _configKey
        Environment.CurrentDirectory = _directory
        ' The recursive delete also removes the exported result and settings files the tests leave
        ' in the folder.
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>
    ''' Decrypts with whatever key is current and parses the text as XML, so a wrong key makes
    ''' LoadXml throw instead of returning a document.
    ''' </summary>
    Private Shared Function ReadEncrypted(ByVal file As String) As XmlDocument
        Dim doc As New XmlDocument
        doc.LoadXml(AppUtilities.DecryptFile(file, AppUtilities.ConfigKey))
        Return doc
    End Function

    <Fact>
    Public Sub UploadRulesComeBackFromTheNodeTheyAreSavedAs()
        ' Every property gets a value other than its default, so a member that BuildRuleNode drops
        ' or the XmlElement constructor skips shows up as a mismatch below.
        Dim rules As New UpRules("规则一") With {.Database = "主站", .Appkey = "12345", .AppSecret = "secret", .Pid = "mm_1_2_3", .IsTDJPid = True,
            .ThumbnailPreset = "缩略图", .KeyLinkTable = "内链表", .TagList = "标签表", .SmallPicturePreset = "小图", .WatermarkPreset = "水印", .FavoriteCountRange = "1-9",
            .RewriteTitle = True, .RewriteContent = False, .BodyTemplate = "模板", .ClickCountRange = "10-99", .Source = "淘宝", .Arcrank = "-1", .MediasDir = "/uploads",
            .DateFolderFormat = "{Y}{M}", .Typeid = "12", .TypeName = "女装", .SecondTypeid = "13", .SecondTypeName = "男装", .ChannelTypeid = "2",
            .SecondChannelTypeid = "3", .AddonTable = "addon", .SecondAddonTable = "addon2", .UploadToFtp = True, .FtpServer = "ftp.example", .FtpUser = "user",
            .FtpPassword = "pwd", .FtpPort = "21", .FtpDirectory = "/pic", .SpecialVersionNum = 3, .ItemTable = "items", .IsValid = True}
        ' The round trip is write the rules into an element of a new document, then build a second
        ' UpRules from that element alone.
        Dim read As New UpRules(CType(rules.BuildRuleNode(New XmlDocument), XmlElement))
        For Each name As String In {"Caption", "Database", "Appkey", "AppSecret", "Pid", "IsTDJPid", "ThumbnailPreset", "KeyLinkTable", "TagList",
                                    "SmallPicturePreset", "WatermarkPreset", "FavoriteCountRange", "RewriteTitle", "RewriteContent", "BodyTemplate", "ClickCountRange", "Source", "Arcrank",
                                    "MediasDir", "DateFolderFormat", "Typeid", "TypeName", "SecondTypeid", "SecondTypeName", "ChannelTypeid", "SecondChannelTypeid",
                                    "AddonTable", "SecondAddonTable", "UploadToFtp", "FtpServer", "FtpUser", "FtpPassword", "FtpPort", "FtpDirectory",
                                    "SpecialVersionNum", "ItemTable", "IsValid"}
            ' CallByName reads each property late-bound, so one loop covers them all; a misspelt
            ' name throws MissingMemberException instead of being passed over.
            Assert.Equal(CallByName(rules, name, CallType.Get), CallByName(read, name, CallType.Get))
        Next

        ' Without a PID, a version number or an item table their elements are left out, and the
        ' reader keeps them unset (template mode for the missing table).
        Dim bare As New UpRules(CType(New UpRules("规则二") With {.Typeid = "7"}.BuildRuleNode(New XmlDocument), XmlElement))
        Assert.Null(bare.Pid)
        Assert.Equal(0, bare.SpecialVersionNum)
        Assert.Null(bare.ItemTable)
    End Sub

    <Fact>
    Public Sub AFailedRecordTakesBackItsTagCount()
        ' Each AddTag call counts one more use of the tag and records the item id beside it.
        Dim tags As New TagSet
        tags.AddTag("裙子", 1)
        tags.AddTag("裙子", 2)
        tags.AddTag("鞋子", 3)
        ' After adding ids 1 and 2 to 裙子, its count is 2 and its ids are 1 and 2 in that order.
        Assert.Equal(2, tags.TagMap("裙子").Count)
        Assert.Equal({1, 2}, tags.TagMap("裙子").GetItemIds())

        ' As ExecuteSqlBatch undoes a record whose statements failed: the count, then its id.
        tags.TakeBackCount("裙子", 1)
        ' Taking back a count of 1 and the id 2 leaves 裙子 at a count of 1 with only id 1, and 鞋子
        ' is untouched.
        tags.TakeBackId("裙子", 2)
        Assert.Equal(1, tags.TagMap("裙子").Count)
        Assert.Equal({1}, tags.TagMap("裙子").GetItemIds())
        Assert.Equal(1, tags.TagMap("鞋子").Count)

        ' A tag that was never counted is left alone.
        tags.TakeBackCount("帽子", 1)
        tags.TakeBackId("帽子", 4)
        ' Taking back from an unknown tag must not add it to TagMap, not even with a zero count.
        Assert.False(tags.TagMap.ContainsKey("帽子"))
    End Sub

    ''' <summary>The children of a written element as name=text, in the file's order.</summary>
    Private Shared Function Fields(ByVal node As XmlNode) As String()
        Return node.ChildNodes.Cast(Of XmlNode)().Select(Function(n) n.Name & "=" & n.InnerText).ToArray()
    End Function

    ''' <summary>
    ''' Every field carries n so records can be told apart in the file; only n = 1 is on sale and
    ''' uploaded, and any other n is off sale with TransFailed, so its price is n + 0.5, for example
    ''' 1.5 for n = 1.
    ''' </summary>
    Private Shared Function NewRecord(ByVal n As Integer) As Record
        Dim record As New Record
        record.SetNick("会员" & n) : record.SetSendDate("2024-05-0" & n) : record.SetTitle("标题" & n) : record.SetPicUrl("http://pic.example/" & n & ".jpg")
        record.SetPicAddress("/pics/" & n & ".jpg") : record.SetLitPicAddress("/pics/s" & n & ".jpg") : record.SetPicFtpUrl("ftp://ftp.example/" & n & ".jpg")
        record.SetLink("http://item.example/" & n) : record.SetPrice(n + 0.5F) : record.SetId("100" & n) : record.SetShopNick("店主" & n)
        record.SetShopLink("http://shop.example/" & n) : record.SetOnSale(n = 1) : record.SetSynopsis("摘要" & n) : record.SetTag("标签" & n)
        record.SetAcquisitionInfo(If(n = 1, AcquisitionErrInfo.已上传, AcquisitionErrInfo.TransFailed))
        Return record
    End Function

    <Fact>
    Public Sub AnExportedResultHoldsItsRecordsErrorRecordsAndTagCounts()
        Dim task As New AcquisitionTask
        ' The task's data location decides where ExportRecordsToFile writes, here the temporary
        ' folder.
        task.SetDataLocation(_folder)
        task.SetCaseName("女装/连衣裙")
        Dim result As New AcquisitionResult(task) With {.UploadRule = New UpRules("规则") With {.Typeid = "1"}, .Website = "http://shop.example", .CaseName = "女装/连衣裙"}
        Dim good As Record = NewRecord(1), failed As Record = NewRecord(2)
        result.Records.AddRange({good, failed})
        ' The failed record sits in both Records and ErrRecords, which checks that the export
        ' writes it only once.
        result.ErrRecords.Add(failed)
        result.Tags = New TagSet With {.TagText = "夏装"}
        ' 红色 is added for items 1 and 2 and 长款 for item 1, so the expected counts are 2 and 1.
        result.Tags.AddTag("红色", 1)
        result.Tags.AddTag("红色", 2)
        result.Tags.AddTag("长款", 1)

        result.ExportRecordsToFile(task)
        ' The file is named by the day and the case name, whose "/" would make a folder.
        Assert.Equal(Path.Combine(_folder, Format(Date.Now, "yyyy-MM-dd") & "女装-连衣裙.xml"), result.ResultFilePath)
        ' The export is encrypted with AppUtilities.ConfigKey, the test's own key set in the
        ' constructor.
        Dim root As XmlElement = ReadEncrypted(result.ResultFilePath).DocumentElement
        ' A record that failed is written once, among the error records.
        Assert.Equal(1, root("Records").ChildNodes.Count)
        Assert.Equal(1, root("ErrRecords").ChildNodes.Count)
        ' The root's children are expected in exactly this order, with Keyword last.
        Assert.Equal({"time", "website", "casename", "UpRules", "Records", "ErrRecords", "Keyword"}, root.ChildNodes.Cast(Of XmlNode)().Select(Function(n) n.Name))
        ' The rule is written as an UpRules element whose 名称 child holds the rule's caption.
        Assert.Equal({"http://shop.example", "女装/连衣裙", "规则"}, {root("website").InnerText, root("casename").InnerText, root("UpRules")("名称").InnerText})
        ' On sale is written as CInt(True), the state as the enum's number.
        Assert.Equal({"Nick=会员1", "Sendate=2024-05-01", "Title=标题1", "PicUrl=http://pic.example/1.jpg", "PicAddress=/pics/1.jpg", "LitPicAddress=/pics/s1.jpg",
                      "PicFtpUrl=ftp://ftp.example/1.jpg", "Link=http://item.example/1", "Price=" & CStr(1.5F), "Id=1001", "ShopNick=店主1", "ShopLink=http://shop.example/1",
                      "ShopTitle=", "ShopDesc=", "ShopPicPath=", "OnSale=-1", "Synopsis=摘要1", "Tag=标签1", "State=1"},
                     Fields(root("Records").ChildNodes(0)))
        ' A record without rates has no Rates element (ResultExportTests checks the rates' names).
        Assert.Null(root("Records")("Record")("Rates"))
        Dim failedNode As XmlNode = root("ErrRecords")("Record")
        ' NewRecord(2) is off sale, so OnSale is CInt(False), which is "0", and State is the byte
        ' value of TransFailed.
        Assert.Equal({"标题2", "0", CStr(CByte(AcquisitionErrInfo.TransFailed))}, {failedNode("Title").InnerText, failedNode("OnSale").InnerText, failedNode("State").InnerText})
        Assert.Null(failedNode("Rates"))
        ' Each Tag element holds a Tag and a value child, so its InnerText runs them together: 红色
        ' with count 2 reads "红色2".
        Assert.Equal({"Keyword=夏装", "Tag=红色2", "Tag=长款1"}, Fields(root("Keyword")))
        ' ChildNodes(1) is the first Tag element, since ChildNodes(0) is the Keyword text element.
        Assert.Equal({"Tag=红色", "value=2"}, Fields(root("Keyword").ChildNodes(1)))
    End Sub

    <Fact>
    Public Sub TheJsonReaderGivesTheCollectorsTablesListsAndValues()
        ' The sample covers a number beyond Int32, a price as text, a negative number, an
        ' exponent, an empty array, both booleans, null, string escapes and an empty object.
        Dim json As String = "{ ""list"": [ {""item_id"": 123456789012, ""price"": ""9.90""}, {""item_id"": -7} ]," &
                             " ""store"": {""current_location"": ""杭州"", ""price"": 12.5e1, ""tags"": []}," &
                             " ""flag"": true, ""off"": false, ""none"": null, ""text"": ""a\""b\\c\/\n\u4e2d"", ""empty"": {} }"
        Dim data As Hashtable = New ValueHolder(json).ParseJsonObject()
        Dim list As ArrayList = data("list")
        Assert.Equal(2, list.Count)
        ' 123456789012 is above Int32.MaxValue (2147483647), so the reader has to give a Long to
        ' hold it.
        Assert.Equal(123456789012L, CType(CType(list(0), Hashtable)("item_id"), Long))
        Assert.Equal("9.90", CStr(CType(list(0), Hashtable)("price")))
        ' Comparing with CObj(-7L) needs the boxed value to be a Long as well, since a boxed
        ' Integer -7 would not equal it.
        Assert.Equal(CObj(-7L), CType(list(1), Hashtable)("item_id"))
        Assert.Equal("杭州", CStr(CType(data("store"), Hashtable)("current_location")))
        ' 12.5e1 is 12.5 × 10 = 125, and it is expected back as a Double.
        Assert.Equal(CObj(125.0), CType(data("store"), Hashtable)("price"))
        Assert.Empty(CType(CType(data("store"), Hashtable)("tags"), ArrayList))
        Assert.Equal(CObj(True), data("flag"))
        Assert.Equal(CObj(False), data("off"))
        ' null keeps its key with Nothing as the value, which sets it apart from a key that is
        ' absent.
        Assert.True(data.ContainsKey("none"))
        Assert.Null(data("none"))
        Assert.Equal("a""b\c/" & vbLf & "中", CStr(data("text")))
        Assert.Empty(CType(data("empty"), Hashtable))

        ' What a failed fetch or match hands the collectors: no table.
        Assert.Null(New ValueHolder("").ParseJsonObject())
        Assert.Null(New ValueHolder("[1, 2]").ParseJsonObject())
        Assert.Null(New ValueHolder("{""list"": [1, 2").ParseJsonObject())
    End Sub

    <Fact>
    Public Sub TheSettingsAreLoadedIntoEachCollection()
        ' EncryptToFile below gets only a file name, so the settings file is written in this
        ' folder, the one LoadConfig is expected to read.
        Environment.CurrentDirectory = _folder
        ' Each section lists 项 items keyed by their 名称, which become the dictionary keys checked
        ' below.
        AppUtilities.EncryptToFile(
            "<Data><数据库连接信息><项><名称>主站</名称><地址>127.0.0.1</地址><数据库>shop</数据库><用户名>root</用户名><密码>pw</密码><前缀>dede_</前缀><类型>0</类型></项></数据库连接信息>" &
            "<高级图片采集设置><项><名称>水印</名称><角色>logo.png</角色><位置>8</位置><偏移><X>5</X><Y>6</Y></偏移></项></高级图片采集设置>" &
            "<时尚搭配采集设置><项><名称>大图</名称><偏移><X>800</X><Y>600</Y></偏移></项></时尚搭配采集设置>" &
            "<图片关键词分割设置><项><名称>小图</名称><偏移><X>120</X><Y>90</Y></偏移></项></图片关键词分割设置>" &
            "<淘宝PID保存信息><项><名称>推广位</名称><PID>mm_1_2_3</PID></项></淘宝PID保存信息></Data>", "存储信息.xml", AppUtilities.ConfigKey)
        Dim data As New ApplicationData
        Assert.True(data.LoadConfig())

        ' Without 端口 the database takes MySQL's port, in its connection string too.
        Dim db As DataBaseInfo = data.GetDataBaseInfos()("主站")
        ' The XML has no 端口, yet the port reads "3306".
        Assert.Equal({"127.0.0.1", "3306", "shop", "root", "pw", "dede_"}, {db.Address, db.Port, db.DataBase, db.User, db.Password, db.TablePrefix})
        Assert.Equal(DataType.MySql, db.DataBaseType)
        ' The connection string takes the fields in this order and ends with charset=gbk.
        Assert.Equal("Server=127.0.0.1;Database=shop;Port=3306;User Id=root;Password=pw;charset=gbk", db.ConnStr)
        Dim site As Watermark = data.GetWatermarks()("水印")
        Assert.Equal("logo.png", site.ImagePath)
        ' A 位置 of 8 is expected to read as WatermarkPosition.右下, and the 偏移 X and Y become the
        ' offset point.
        Assert.Equal(WatermarkPosition.右下, site.Position)
        Assert.Equal(New Point(5, 6), site.Offset)
        Assert.Equal(New Point(800, 600), data.GetThumbnailSizes()("大图").Size)
        Assert.Equal(New Point(120, 90), data.GetSmallPictureSizes()("小图").Size)
        ' The PID section is loaded into the content templates, with the PID as the template's
        ' content.
        Assert.Equal("mm_1_2_3", data.GetContentTemplates()("推广位").Content)

        ' Under another key the file is unreadable and nothing is loaded.
        AppUtilities.ConfigKey = "OtherKey"
        Dim other As New ApplicationData
        ' A file that cannot be decrypted makes LoadConfig return False and leaves every
        ' collection empty.
        Assert.False(other.LoadConfig())
        Assert.Empty(other.GetDataBaseInfos())
    End Sub

    ''' <summary>A value as the drop on the field tree stores it: category, separator, field name.</summary>
    Private Shared Function Reference(ByVal category As Integer, ByVal name As String) As String
        Return StringTable.GetString(category) & StringTable.GetString(305094370) & name
    End Function

    <Fact>
    Public Sub ASavedProjectIsLoadedWithItsEntriesAndBuildsTheEscapedInsert()
        ' The title's key is taken from the string table, so the field references below name the
        ' same primary field that LoadFromFile rebuilds.
        Dim titleKey As String = StringTable.GetString(305086982)
        ' The Guid makes the saved file's name unique; the Finally below deletes it whatever the
        ' load does.
        Dim catalog As New SourceCatalog("连衣裙项目" & Guid.NewGuid().ToString("N")) With {.Description = "说明", .DatabaseName = "主站"}
        ' The default value refers to the title by {标题}, and the link below binds that placeholder
        ' to the title field.
        Dim size As New CatalogField("尺码", "尺码标签", ValueKind.Text, catalog, False) With {.DefaultValue = "{标题}-大号"}
        size.AddLink("{标题}", catalog.PrimaryFields(titleKey))
        catalog.ExtraFields.Add("尺码", size)
        Dim goods As New CatalogNode(catalog, "商品", "goods")
        ' title and size hold field references built by Reference, and price holds the literal
        ' 9.5.
        goods.AddTag("title", Reference(305089435, titleKey))
        goods.AddTag("size", Reference(305089381, "尺码"))
        goods.AddTag("price", "9.5")
        ' The child entry is bound to the size field, which the loaded copy must resolve to the
        ' loaded field, not to this one.
        goods.Children.Add("尺码行", New CatalogNode(catalog, "尺码行", "sizes", "尺码", size))
        catalog.Nodes.Add("商品", goods)
        catalog.Save()

        ' The path is built the way Save names the file: the startup folder, then a table string,
        ' the template name and another table string.
        Dim file As String = Application.StartupPath & StringTable.GetString(305089906) & catalog.TemplateName & StringTable.GetString(305089860)
        Dim read As New SourceCatalog
        Try
            Assert.True(read.LoadFromFile(file))
        Finally
            IO.File.Delete(file)
        End Try
        Assert.Equal({catalog.TemplateName, "说明", "主站"}, {read.TemplateName, read.Description, read.DatabaseName})
        ' Same, not Equal: the loaded link must point to the very instance in the loaded
        ' PrimaryFields, so the links are rebuilt on load rather than copied.
        Assert.Same(read.PrimaryFields(titleKey), read.ExtraFields("尺码").Children("{标题}"))
        Dim entry As CatalogNode = read.Nodes("商品")
        Assert.Equal("goods", entry.Url)
        Assert.Equal(goods.OpenTags, entry.OpenTags)
        Assert.Equal(goods.CloseTags, entry.CloseTags)
        Dim child As CatalogNode = entry.Children("尺码行")
        Assert.Equal(CatalogNode.EntryKind.Field, child.Kind)
        Assert.Equal("sizes", child.Url)
        Assert.Same(read.ExtraFields("尺码"), child.Field)
        ' The child's Parent must be the loaded entry, restored while the tree is read.
        Assert.Same(entry, child.Parent)

        ' The row for the current record: field references become quoted values with the quote
        ' and the escape character escaped; other values are kept as written.
        Dim q As String = StringTable.GetString(305089244), bs As String = StringTable.GetString(305093644), bt As String = StringTable.GetString(305089533)
        Dim record As New Record
        record.SetTitle("It" & q & "s" & bs)
        read.Records = New List(Of Record) From {record}
        ' GetQuery reads its values from the record at this index, the only one in the list.
        read.SetRecordIndex(0)
        ' The escaped title: the quote and the trailing escape character inside the title each
        ' become the escaped form from the table.
        Dim title As String = "It" & StringTable.GetString(305089236) & "s" & StringTable.GetString(305088009)
        ' Columns follow the order of AddTag; size is its default {标题}-大号 with the escaped title
        ' substituted, and price 9.5 is quoted as written.
        Assert.Equal("INSERT INTO " & bt & "goods" & bt & " (" & bt & "title" & bt & "," & bt & "size" & bt & "," & bt & "price" & bt & ") VALUES (" &
                     q & title & q & "," & q & title & "-大号" & q & "," & q & "9.5" & q & ")", entry.GetQuery())
    End Sub
End Class

''' <summary>How a collection task moves through the run: started, scheduled, finished.</summary>
Public Class TaskRunTests
    Implements IDisposable

    ''' <summary>
    ''' Tasks, TaskQueue and the application title are shared static state, so they are held here
    ''' and put back in Dispose.
    ''' </summary>
    Private ReadOnly _tasks As Dictionary(Of String, AcquisitionTask) = Runing.Tasks
    Private ReadOnly _queue As List(Of AcquisitionTask) = Runing.TaskQueue
    Private ReadOnly _title As String = AppUtilities.ApplicationTitle

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Timers started by ExecuteMission are stopped before the task dictionary is swapped back,
        ' so none fires after the test.
        If Runing.Tasks IsNot Nothing Then
            For Each task As AcquisitionTask In Runing.Tasks.Values
                task.GetTimeRun().Stop()
            Next
        End If
        Runing.Tasks = _tasks
        Runing.TaskQueue = _queue
        AppUtilities.ApplicationTitle = _title
        CloseWindows()
    End Sub

    ''' <summary>The main window (its Load builds the task grid, the log and the start button) with no tasks.</summary>
    Private Shared Sub OpenMainWindow()
        StartMainWindow()
        ' The window is opened first, then given an empty task dictionary and queue, so only the
        ' tasks a test adds take part.
        Runing.Tasks = New Dictionary(Of String, AcquisitionTask)
        Runing.TaskQueue = New List(Of AcquisitionTask)
    End Sub

    ''' <summary>
    ''' Each task is registered in Runing.Tasks under its caption and marked to execute; its rule
    ''' names the given database and leaves the presets empty.
    ''' </summary>
    Private Shared Function NewTask(ByVal caption As String, ByVal database As String, ByVal ParamArray times() As Date) As AcquisitionTask
        Dim task As New AcquisitionTask
        task.SetCaption(caption)
        task.SetUploadRules(New UpRules("规则") With {.Database = database, .WatermarkPreset = "", .KeyLinkTable = "", .TagList = ""})
        task.GetAcqTimes().AddRange(times)
        task.SetExecute(True)
        Runing.Tasks.Add(caption, task)
        Return task
    End Function

    <Fact>
    Public Sub StartingARunQueuesLicensedTasksUnderConsecutiveNumbers()
        OpenMainWindow()
        AppData.GetDataBaseInfos().Add("主站", New DataBaseInfo("主站", "127.0.0.1", "3306", "shop", "user", "pw", "dede_", DataType.MySql))
        AppUtilities.ApplicationTitle = "10.0.0.1/other,127.0.0.1/shop"
        Dim later As Date = Date.Now.AddMinutes(10)
        Dim first As AcquisitionTask = NewTask("甲", "主站", later)
        ' The task's database is not among AppData's connections, so it is expected to end as
        ' 数据库未设置.
        Dim refused As AcquisitionTask = NewTask("未设置", "无此库", later)
        Dim ignored As AcquisitionTask = NewTask("忽略", "主站", later)
        ignored.SetState(MissionState.忽略)
        Dim second As AcquisitionTask = NewTask("乙", "主站", later)

        StartEligibleTasks()
        ' Refused and ignored tasks take no queue number.
        Assert.Equal({MissionState.排队中, MissionState.数据库未设置, MissionState.忽略, MissionState.排队中},
                     {first.GetState(), refused.GetState(), ignored.GetState(), second.GetState()})
        ' Queue numbers run 1 and 2 across the two accepted tasks, skipping the two that were
        ' turned away.
        Assert.Equal({1, 0, 0, 2}, {first.Line, refused.Line, ignored.Line, second.Line})
    End Sub

    <Fact>
    Public Sub AScheduledTaskWaitsForItsNextTimeOfDay()
        OpenMainWindow()
        ' One time is a minute past and one is ten minutes ahead, so the next run is the second
        ' time and the timer waits about 600000 ms, give or take one second.
        Dim task As AcquisitionTask = NewTask("定时", "主站", Date.Now.AddMinutes(-1), Date.Now.AddMinutes(10))
        task.ExecuteMission(3)
        Assert.Equal(MissionState.排队中, task.GetState())
        Assert.Equal(task.GetAcqTimes()(1), task.NextRunTime)
        Assert.True(task.GetTimeRun().Enabled)
        Assert.InRange(task.GetTimeRun().Interval, 599000, 601000)

        ' Once every time of the day has passed, the wait runs to the first one tomorrow.
        Dim tomorrow As AcquisitionTask = NewTask("明天", "主站", Date.Now.AddMinutes(-1))
        tomorrow.ExecuteMission(4)
        ' The only time passed a minute ago, so the wait is one day less about 60 seconds: (86400
        ' - 62) * 1000 = 86338000 ms up to (86400 - 59) * 1000 = 86341000 ms, allowing for time
        ' spent in the test.
        Assert.InRange(tomorrow.GetTimeRun().Interval, (86400 - 62) * 1000, (86400 - 59) * 1000)
    End Sub

    <Fact>
    Public Sub AFinishedTaskHandsTheQueueToTheNextAndTheRunEndsWhenNoneWaits()
        OpenMainWindow()
        ' Neither task has a time of day, so after finishing neither is rescheduled.
        Dim running As AcquisitionTask = NewTask("甲", "主站")
        Dim queued As AcquisitionTask = NewTask("乙", "主站")
        running.SetState(MissionState.采集中)
        queued.SetState(MissionState.排队中)
        Runing.TaskQueue.AddRange({running, queued})
        ' The button's text is the sign that a run is in progress; it is expected back at 开始采集
        ' once the queue empties.
        GetStartCollectButton().Text = "停止采集"

        ' Finishing puts the task to sleep and takes it off the queue, which hands the run to the
        ' queued task.
        running.FinishMission()
        Assert.Equal(MissionState.休眠中, running.GetState())
        Assert.DoesNotContain(running, Runing.TaskQueue)
        ' The next task runs on its own thread; with no site to collect it logs so and finishes.
        Assert.True(PumpUntil(Function() Runing.TaskQueue.Count = 0 AndAlso GetStartCollectButton().Text = "开始采集"))
        Assert.Equal(MissionState.休眠中, queued.GetState())
        Assert.Contains(GetTaskLogListBox().Items.Cast(Of String)(), Function(line) line.EndsWith("采集任务：0没有读取到数据。"))

        ' A scheduled task goes back to wait for its next time, and the run goes on.
        Dim scheduled As AcquisitionTask = NewTask("定时", "主站", Date.Now.AddMinutes(10))
        Runing.TaskQueue.Add(scheduled)
        GetStartCollectButton().Text = "停止采集"
        ' With a time of day ahead, finishing sends the task back to 排队中 and off the queue while
        ' the run stays on, as the unchanged button text shows.
        scheduled.FinishMission()
        Assert.Equal(MissionState.排队中, scheduled.GetState())
        Assert.Empty(Runing.TaskQueue)
        Assert.Equal("停止采集", GetStartCollectButton().Text)
    End Sub
End Class
