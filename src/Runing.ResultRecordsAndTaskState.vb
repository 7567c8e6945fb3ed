' Builds one XML document for an acquisition result, encrypts it to a file and then tells the
' owning task, and holds the record, rate, tag and task types that feed it. BuildResultDocument
' makes the root with empty Records, ErrRecords and Keyword containers. ExportRecordsToFile then
' finds those containers by name and fills them, using BuildRecordNode for each record. TagSet
' counts how often each tag is used and lets a failed upload take those counts back. On each timer
' tick an AcquisitionTask marks itself queued and appends itself to the shared TaskQueue, and it
' starts a worker thread only when it is the queue's sole entry.
Imports System.Threading
Imports System.IO
Imports System.Xml
Partial Public Module Runing
    Partial Public NotInheritable Class AcquisitionResult
        ''' <summary>
        ''' Writes this result as one encrypted XML file and then tells the task. Any exception is
        ''' caught here and logged, so a failed export returns normally. In that case no file is
        ''' written and WriteResultFile is not called.
        ''' </summary>
        Public Sub ExportRecordsToFile(ByVal ownerTask As AcquisitionTask)
            Try
                ' BuildResultDocument must run first, because the lookups below find its Records,
                ' ErrRecords and Keyword children by name. A missing child makes the indexer
                ' return Nothing, and the NullReferenceException that follows ends up in the
                ' Catch.
                Dim xmldoc As XmlDocument = BuildResultDocument(Me)
                ' Each record lands in exactly one list. Records {A, B, C} with ErrRecords {B}
                ' gives A and C under Records, and B only under ErrRecords. A record that is in
                ' ErrRecords but not in Records is still written by the second loop.
                For Each item As Record In Me.Records
                    If Me.ErrRecords.Contains(item) Then
                    Else
                        Dim node As XmlNode = BuildRecordNode(xmldoc, item)
                        xmldoc("document")("Records").AppendChild(node)
                    End If
                Next
                For Each item As Record In Me.ErrRecords
                    Dim node As XmlNode = BuildRecordNode(xmldoc, item)
                    xmldoc("document")("ErrRecords").AppendChild(node)
                Next
                ' The tag section is written only when both Tags and its map exist. TagText "x"
                ' with an entry "red" of Count 3 gives
                ' <Keyword><Keyword>x</Keyword><Tag><Tag>red</Tag><value>3</value></Tag></Keyword>.
                If Not Me.Tags Is Nothing AndAlso Not Me.Tags.TagMap Is Nothing Then
                    Dim tagElement As XmlElement = xmldoc.CreateElement("Keyword")
                    tagElement.InnerText = Me.Tags.TagText
                    Dim keywordNode As XmlNode = xmldoc("document")("Keyword")
                    keywordNode.AppendChild(tagElement)
                    For Each pair As KeyValuePair(Of String, AcquisitionTag) In Me.Tags.TagMap
                        ' tagNode is the wrapper for one map entry, and tagElement is reused to
                        ' build that entry's two children.
                        Dim tagNode As XmlElement = xmldoc.CreateElement("Tag")

                        tagElement = xmldoc.CreateElement("Tag")
                        tagElement.InnerText = pair.Value.Label
                        tagNode.AppendChild(tagElement)

                        tagElement = xmldoc.CreateElement("value")
                        ' Count is an Integer that is converted to its decimal text here. Total
                        ' and the item ids are not exported.
                        tagElement.InnerText = pair.Value.Count
                        tagNode.AppendChild(tagElement)
                        keywordNode.AppendChild(tagNode)
                    Next
                End If

                ' The path is built only while it is empty, so a later export of the same result
                ' writes to the same file again. If ResultFilePath is Nothing, .Length throws and
                ' the export is logged as failed.
                If ResultFilePath.Length = 0 Then
                    Dim folder As String = ownerTask.GetDataLocation()
                    Dim filename As String = ownerTask.GetCaseName()
                    ' Slashes become hyphens before the loop below runs, because '/' is one of the
                    ' invalid file-name characters and would otherwise be dropped. That would run
                    ' the parts of the case name together.
                    filename = filename.Replace("/"c, "-"c)
                    ' Any other character a file name cannot hold ('\', ':', '?', '*' ...) is dropped.
                    Dim invalidChars() As Char = Path.GetInvalidFileNameChars
                    For i As Integer = 0 To invalidChars.Length - 1
                        filename = filename.Replace(invalidChars(i), "")
                    Next

                    ' The data location must be non-empty, because Substring(folder.Length - 1, 1)
                    ' needs at least one character. A separator is added only if the folder lacks
                    ' one. The date and the case name are joined with nothing between them. For
                    ' example, "D:\data" and case "a/b" give "D:\data\" + yyyy-MM-dd + "a-b.xml".
                    ResultFilePath = folder & IIf(folder.Substring(folder.Length - 1, 1) <> System.IO.Path.DirectorySeparatorChar, System.IO.Path.DirectorySeparatorChar, String.Empty) & Format(Date.Now, "yyyy-MM-dd") & filename & ".xml"
                End If
                ' A False return from EncryptToFile becomes an IOException carrying the path, so
                ' it is logged in the same way as any other failure. WriteResultFile is reached
                ' only after a successful write.
                If Not AppUtilities.EncryptToFile(xmldoc.OuterXml, ResultFilePath, AppUtilities.ConfigKey) Then Throw New IOException(ResultFilePath)
                ownerTask.WriteResultFile()
            Catch ex As Exception
                ' BeginInvoke queues AppendLog on the main form's thread and returns without
                ' waiting. The message joins the current time, a text from StringTable, the task's
                ' Line and the exception message.
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & ownerTask.Line & " " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Every call creates a Record element with the scalar fields in a fixed order, then an
        ''' optional Rates block, then State. doc is used only to create nodes, and the returned
        ''' node is not yet attached, so the caller must append it.
        ''' </summary>
        Public Function BuildRecordNode(ByVal doc As XmlDocument, ByVal item As Record) As XmlNode
            Dim recordNode As XmlNode = doc.CreateNode(XmlNodeType.Element, "Record", String.Empty)
            '会员名
            Dim element As XmlElement = doc.CreateElement("Nick")
            element.InnerText = item.GetNick()
            recordNode.AppendChild(element)

            '发布时间
            element = doc.CreateElement("Sendate")
            element.InnerText = item.GetSendDate()
            recordNode.AppendChild(element)

            '标题
            element = doc.CreateElement("Title")
            element.InnerText = item.GetTitle()
            recordNode.AppendChild(element)

            '图片地址URL
            element = doc.CreateElement("PicUrl")
            element.InnerText = item.GetPicUrl()
            recordNode.AppendChild(element)

            '图片在本地的完整路径
            element = doc.CreateElement("PicAddress")
            element.InnerText = item.GetPicAddress()
            recordNode.AppendChild(element)

            '图片的略缩图在本地的完整路径
            element = doc.CreateElement("LitPicAddress")
            element.InnerText = item.GetLitPicAddress()
            recordNode.AppendChild(element)

            '图片在FTP中的地址
            element = doc.CreateElement("PicFtpUrl")
            element.InnerText = item.GetPicFtpUrl()
            recordNode.AppendChild(element)

            '采集来源的完整链接
            element = doc.CreateElement("Link")
            element.InnerText = item.GetLink()
            recordNode.AppendChild(element)

            '商品价格
            element = doc.CreateElement("Price")
            ' Price is a Single and is converted with the current culture, so 12.5 may be written
            ' as "12.5" or "12,5" depending on the machine's settings.
            element.InnerText = item.GetPrice()
            recordNode.AppendChild(element)

            '物品编号
            element = doc.CreateElement("Id")
            element.InnerText = item.GetId()
            recordNode.AppendChild(element)

            '店主名
            element = doc.CreateElement("ShopNick")
            element.InnerText = item.GetShopNick()
            recordNode.AppendChild(element)

            '店铺地址
            element = doc.CreateElement("ShopLink")
            element.InnerText = item.GetShopLink()
            recordNode.AppendChild(element)

            '店铺标题
            element = doc.CreateElement("ShopTitle")
            element.InnerText = item.GetShopTitle()
            recordNode.AppendChild(element)

            '店铺简介
            element = doc.CreateElement("ShopDesc")
            element.InnerText = item.GetShopDesc()
            recordNode.AppendChild(element)

            '店铺图片
            element = doc.CreateElement("ShopPicPath")
            element.InnerText = item.GetShopPicPath()
            recordNode.AppendChild(element)

            element = doc.CreateElement("OnSale")
            ' CInt of a Boolean in VB gives -1 for True and 0 for False, so OnSale is written as
            ' "-1" or "0", never "1".
            element.InnerText = CInt(item.IsOnSale())
            recordNode.AppendChild(element)

            '采集来源的内容摘要
            element = doc.CreateElement("Synopsis")
            element.InnerText = item.GetSynopsis()
            recordNode.AppendChild(element)

            '标签
            element = doc.CreateElement("Tag")
            element.InnerText = item.GetTag()
            recordNode.AppendChild(element)

            ' A record whose Rates was never set gets no Rates element at all. An empty list gives
            ' an empty Rates element.
            If Not item.Rates Is Nothing Then
                Dim rates As XmlNode = doc.CreateElement("Rates")
                ' Each Rate becomes one Rate element with six children: Nick plus five whose names
                ' come from StringTable, in the order Score, Content, Date, Reply, ReplyDate.
                For i As Integer = 0 To item.Rates.Count - 1
                    Dim rateNode As XmlNode = doc.CreateElement("Rate")
                    element = doc.CreateElement("Nick")
                    element.InnerText = item.Rates(i).Nick
                    rateNode.AppendChild(element)

                    ' The names LoadFromXml reads each field from.
                    element = doc.CreateElement(StringTable.GetString(305087326))
                    element.InnerText = item.Rates(i).Score
                    rateNode.AppendChild(element)

                    element = doc.CreateElement(StringTable.GetString(305087313))
                    element.InnerText = item.Rates(i).Content
                    rateNode.AppendChild(element)

                    element = doc.CreateElement(StringTable.GetString(305087292))
                    element.InnerText = item.Rates(i).[Date]
                    rateNode.AppendChild(element)

                    element = doc.CreateElement(StringTable.GetString(305087245))
                    element.InnerText = item.Rates(i).Reply
                    rateNode.AppendChild(element)

                    element = doc.CreateElement(StringTable.GetString(305087263))
                    element.InnerText = item.Rates(i).ReplyDate
                    rateNode.AppendChild(element)

                    rates.AppendChild(rateNode)
                Next
                recordNode.AppendChild(rates)
            End If

            '采集条目中说采集物品的状态
            element = doc.CreateElement("State")
            ' The state is written as the enum's numeric value, 0 to 14 in declaration order.
            ' Reordering AcquisitionErrInfo changes what existing files mean.
            element.InnerText = CByte(item.GetAcquisitionInfo())
            recordNode.AppendChild(element)
            Return recordNode
        End Function
        ''' <summary>
        ''' Any part of the program can call this, since it is public. It reads only UploadRule,
        ''' Website and CaseName from the result and never touches its records.
        ''' </summary>
        Public Function BuildResultDocument(ByVal result As AcquisitionResult) As XmlDocument
            Dim doc As New XmlDocument
            Dim root, recordsNode, errRecordsNode, keywordNode As XmlNode
            Dim declaration As XmlDeclaration = doc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
            declaration.Encoding = "utf-8"
            root = doc.CreateNode(XmlNodeType.Element, "document", String.Empty)
            ' UploadRule must be set. Otherwise this line throws, and when the call comes from
            ' ExportRecordsToFile the error is caught and logged there.
            Dim ruleNode As XmlNode = result.UploadRule.BuildRuleNode(doc)
            root.AppendChild(ruleNode)
            recordsNode = doc.CreateNode(XmlNodeType.Element, "Records", String.Empty)
            errRecordsNode = doc.CreateNode(XmlNodeType.Element, "ErrRecords", String.Empty)
            keywordNode = doc.CreateNode(XmlNodeType.Element, "Keyword", String.Empty)

            Dim element As XmlElement = doc.CreateElement("time")
            ' Now is converted with the current culture's date and time format, unlike the fixed
            ' yyyy-MM-dd pattern used in the file name.
            element.InnerText = Now
            root.AppendChild(element)

            element = doc.CreateElement("website")
            element.InnerText = result.Website
            root.AppendChild(element)

            element = doc.CreateElement("casename")
            element.InnerText = result.CaseName
            root.AppendChild(element)

            ' AppendChild moves a node that is already in the tree. The rule node therefore ends
            ' up after casename, and the final child order is time, website, casename, rule,
            ' Records, ErrRecords, Keyword.
            root.AppendChild(ruleNode)
            root.AppendChild(recordsNode)
            root.AppendChild(errRecordsNode)
            root.AppendChild(keywordNode)
            doc.AppendChild(root)
            BuildResultDocument = doc
        End Function
        ''' <summary>
        ''' TagMap is keyed by the tag text with the default case-sensitive string comparison, so
        ''' "Red" and "red" are counted as two separate tags. TagText is written as the first child
        ''' of the exported Keyword element.
        ''' </summary>
        Public NotInheritable Class TagSet
            Public TagMap As Dictionary(Of String, AcquisitionTag)
            Public TagText As String

            Public Sub New()
                TagMap = New Dictionary(Of String, AcquisitionTag)
            End Sub

            ''' <summary>
            ''' Counts one more use of the tag and keeps the id of the record that carries it.
            ''' </summary>
            Public Sub AddTag(ByVal tag As String, ByVal id As Integer)
                ' The first use of a tag creates its entry with Count 0, and the next line raises
                ' it. Calling AddTag("red", 5) and then AddTag("red", 7) leaves the "red" entry
                ' with Count 2.
                If Not TagMap.ContainsKey(tag) Then TagMap.Add(tag, New AcquisitionTag(tag))
                TagMap(tag).Count += 1
                TagMap(tag).GetItemIds().Add(id)
            End Sub

            ''' <summary>
            ''' TakeBackCount and TakeBackId take back an AddTag of a record whose upload failed: the
            ''' count, then the id.
            ''' </summary>
            Public Sub TakeBackCount(ByVal tag As String, ByVal count As Integer)
                ' An unknown tag is ignored. Count is not clamped, so Count 1 followed by
                ' TakeBackCount(tag, 3) leaves -2, and that number is exported as the value.
                If TagMap.ContainsKey(tag) Then TagMap(tag).Count -= count
            End Sub

            Public Sub TakeBackId(ByVal tag As String, ByVal id As Integer)
                ' An unknown tag is ignored here too, so the two take-back calls can be made in
                ' either order without throwing.
                If TagMap.ContainsKey(tag) Then TagMap(tag).GetItemIds().Remove(id)
            End Sub
        End Class
        Partial Public NotInheritable Class AcquisitionTag
            Public Label As String
            Public Count As Integer
            Public Total As Integer
            Private _itemIds As List(Of Integer)
            Public Sub New(ByVal labelText As String)
                Label = labelText
                ' The id list is set through SetItemIds, so GetItemIds has something to add to on
                ' the first AddTag.
                SetItemIds(New List(Of Integer))
            End Sub
        End Class
        ''' <summary>
        ''' Every field starts as an empty string, so a rate that was only partly filled still
        ''' exports all six of its elements.
        ''' </summary>
        Public NotInheritable Class Rate
            Public Nick As String = String.Empty
            Public Score As String = String.Empty
            Public Content As String = String.Empty
            Public [Date] As String = String.Empty
            Public Reply As String = String.Empty
            Public ReplyDate As String = String.Empty

        End Class
        ''' <summary>
        ''' A new Record has Price 0, OnSale False and AcquisitionInfo 0, the first enum member
        ''' 采集完成. It therefore exports OnSale "0" and State "0". Being Serializable, its private
        ''' field set forms the serialized shape.
        ''' </summary>
        <Serializable()> Public NotInheritable Class Record
            Private _Nick As String = String.Empty '会员名
            Private _Sendate As String = String.Empty '发布时间
            Private _Title As String = String.Empty '标题
            Private _PicUrl As String = String.Empty '图片所在的网站的完整链接
            Private _PicAddress As String = String.Empty '物品图片在本地的完整地址
            Private _LitPicAddress As String = String.Empty '物品图片的小图所在的本地地址
            Private _PicFtpUrl As String = String.Empty '物品图片在FTP中的完整链接
            Private _Link As String = String.Empty '物品图片所在的网站上的完整链接
            Private _Price As Single '价格
            Private _Id As String = String.Empty '商品编号
            Private _ShopNick As String = String.Empty '店主名
            Private _ShopLink As String = String.Empty '店铺地址
            Private _ShopTitle As String = String.Empty '店铺标题
            Private _ShopDesc As String = String.Empty '店铺简介
            Private _ShopPicPath As String = String.Empty
            Private _Synopsis As String = String.Empty '摘要
            Private _Tag As String = String.Empty '标签
            Private _onsale As Boolean
            ''' <summary>
            ''' This reference back to the source result, and _TotalId below, are not written by
            ''' BuildRecordNode.
            ''' </summary>
            Private _Result As AcquisitionResult ' 来源采集结果
            Private _AcquisitionInfo As AcquisitionErrInfo

            Private _TotalId As Integer
            Public Rates As List(Of Rate)

            Public Sub New()
            End Sub

            Public Function GetNick() As String
                Return _Nick
            End Function
            Public Sub SetNick(ByVal value As String)
                _Nick = value
            End Sub

            Public Function GetSendDate() As String
                Return _Sendate
            End Function
            Public Sub SetSendDate(ByVal value As String)
                _Sendate = value
            End Sub

            Public Function GetTitle() As String
                Return _Title
            End Function
            Public Sub SetTitle(ByVal value As String)
                _Title = value
            End Sub

            Public Function GetPicUrl() As String
                Return _PicUrl
            End Function
            Public Sub SetPicUrl(ByVal value As String)
                _PicUrl = value
            End Sub

            Public Function GetPicAddress() As String
                Return _PicAddress
            End Function
            Public Sub SetPicAddress(ByVal value As String)
                _PicAddress = value
            End Sub

            Public Function GetLitPicAddress() As String
                Return _LitPicAddress
            End Function
            Public Sub SetLitPicAddress(ByVal value As String)
                _LitPicAddress = value
            End Sub

            Public Function GetPicFtpUrl() As String
                Return _PicFtpUrl
            End Function
            Public Sub SetPicFtpUrl(ByVal value As String)
                _PicFtpUrl = value
            End Sub

            Public Function GetLink() As String
                Return _Link
            End Function
            Public Sub SetLink(ByVal value As String)
                _Link = value
            End Sub

            Public Function GetPrice() As Single
                Return _Price
            End Function
            Public Sub SetPrice(ByVal value As Single)
                _Price = value
            End Sub

            Public Function GetId() As String
                Return _Id
            End Function
            Public Sub SetId(ByVal value As String)
                _Id = value
            End Sub

            Public Function GetShopNick() As String
                Return _ShopNick
            End Function
            Public Sub SetShopNick(ByVal value As String)
                _ShopNick = value
            End Sub

            Public Function GetShopLink() As String
                Return _ShopLink
            End Function
            Public Sub SetShopLink(ByVal value As String)
                _ShopLink = value
            End Sub

            Public Function GetShopTitle() As String
                Return _ShopTitle
            End Function
            Public Sub SetShopTitle(ByVal value As String)
                _ShopTitle = value
            End Sub

            Public Function GetShopDesc() As String
                Return _ShopDesc
            End Function
            Public Sub SetShopDesc(ByVal value As String)
                _ShopDesc = value
            End Sub

            Public Function GetShopPicPath() As String
                Return _ShopPicPath
            End Function
            Public Sub SetShopPicPath(ByVal value As String)
                _ShopPicPath = value
            End Sub

            Public Function GetSynopsis() As String
                Return _Synopsis
            End Function
            Public Sub SetSynopsis(ByVal value As String)
                _Synopsis = value
            End Sub

            Public Function GetTag() As String
                Return _Tag
            End Function
            Public Sub SetTag(ByVal value As String)
                _Tag = value
            End Sub

            Public Function IsOnSale() As Boolean
                Return _onsale
            End Function
            Public Sub SetOnSale(ByVal value As Boolean)
                _onsale = value
            End Sub

            Public Function GetResult() As AcquisitionResult
                Return _Result
            End Function
            Public Sub SetResult(ByVal value As AcquisitionResult)
                _Result = value
            End Sub

            Public Function GetAcquisitionInfo() As AcquisitionErrInfo
                Return _AcquisitionInfo
            End Function
            Public Sub SetAcquisitionInfo(ByVal value As AcquisitionErrInfo)
                _AcquisitionInfo = value
            End Sub

            Public Function GetTotalId() As Integer
                Return _TotalId
            End Function
            Public Sub SetTotalId(ByVal value As Integer)
                _TotalId = value
            End Sub
        End Class
        ''' <summary>
        ''' The members have the default values 0 to 14 in the order listed. For example,
        ''' DownFileError is 8 and 不符合过滤条件 is 14, so new members added at the end leave existing
        ''' stored values unchanged.
        ''' </summary>
        Public Enum AcquisitionErrInfo As Byte
            采集完成
            已上传
            采集失败
            下载图片失败
            上传图片失败
            上传略缩图失败
            导入数据库失败
            上传失败
            DownFileError
            DownPicError
            TransRecord
            TransFailed
            ImageError
            图片别不完整
            不符合过滤条件
        End Enum
    End Class

    <Serializable()> _
    Partial Public NotInheritable Class AcquisitionTask
        Private _Caption As String
        ''' <summary>
        ''' The constructor does not create these three dictionaries, so they stay Nothing until
        ''' they are assigned.
        ''' </summary>
        Public ApiAcquisition As Dictionary(Of String, String)
        Public PidAcquisition As Dictionary(Of String, String)
        Public ApiShopAcquisition As Dictionary(Of String, String)
        Private _Website As String
        Private _CaseName As String
        Private _TaskFileName As String
        Private _XmlDoc As XmlDocument
        Private _Url As String
        Private _Page As Point
        Private _Keyword As String
        Private _PriceRange As PointF
        Private _PicLocation As String
        Private _DataLocation As String
        Private _UploadRules As UpRules
        Private _CatalogName As String
        Private _Catalog As SourceCatalog
        Private _OnlyShopping As Boolean
        Private _OnlyInformation As Boolean
        Private _Execute As Boolean
        Private _CompleteResultId As List(Of String)
        ''' <summary>
        ''' Line is passed to ExecuteMission through CShort, so a value above 32767, such as 40000,
        ''' throws OverflowException inside the tick handler's Try.
        ''' </summary>
        Public Line As Integer
        Private _AcqTime As List(Of Date)
        Private _EveryDay As Boolean
        Private _RatePage As Integer
        ''' <summary>
        ''' The random-rate flag is stored as an Integer. SetRateRandom(True) stores -1, and
        ''' GetRateRandom returns True for any non-zero value.
        ''' </summary>
        Private _RateRnd As Integer
        Private _AcqShop As Boolean
        Private _CompleteShopId As List(Of String)
        ''' <summary>
        ''' A Windows Forms timer raises Tick through the UI thread's message loop, so OnTimerTick
        ''' and its changes to TaskQueue run on that thread.
        ''' </summary>
        Public WithEvents TimeRun As System.Windows.Forms.Timer
        Public NextRunTime As Date
        Private _State As MissionState
        ''' <summary>
        ''' This field holds only the worker started by this task's most recent tick, and a later
        ''' start replaces the reference.
        ''' </summary>
        Private RunThread As Thread
        Public TaskDatabase As ApplicationData.DataBaseInfo

        Public Event MissionOver As MissionOverHandler
        Public Event MissionStart As MissionStartHandler

        ''' <summary>
        ''' The shared queue TaskQueue is created on the first construction, so it exists before any
        ''' timer tick can add to it.
        ''' </summary>
        Public Sub New()
            If TaskQueue Is Nothing Then
                TaskQueue = New List(Of AcquisitionTask)
            End If

            ' After construction these three lists are empty rather than Nothing. That matters to
            ' OnTimerTick, which reads GetAcqTimes().Count.
            SetCompleteResultIds(New List(Of String))
            SetCompleteShopIds(New List(Of String))
            SetAcqTimes(New List(Of Date))

            ' The timer is created stopped, and this constructor neither sets its Interval nor
            ' starts it.
            TimeRun = New System.Windows.Forms.Timer

            ' The handlers are attached per instance and run synchronously whenever this task
            ' raises MissionStart or MissionOver.
            AddHandler MissionStart, AddressOf NotifyRunStateChanged
            AddHandler MissionOver, AddressOf UpdateRunStatus
        End Sub

        Public Function GetCaption() As String
            Return _Caption
        End Function
        Public Sub SetCaption(ByVal value As String)
            _Caption = value
        End Sub

        Public Function GetWebsite() As String
            Return _Website
        End Function
        Public Sub SetWebsite(ByVal value As String)
            _Website = value
        End Sub

        Public Function GetCaseName() As String
            Return _CaseName
        End Function
        Public Sub SetCaseName(ByVal value As String)
            _CaseName = value
        End Sub

        Public Function GetTaskFileName() As String
            Return _TaskFileName
        End Function
        Public Sub SetTaskFileName(ByVal value As String)
            _TaskFileName = value
        End Sub

        Public Function GetXmlDoc() As XmlDocument
            Return _XmlDoc
        End Function
        Public Sub SetXmlDoc(ByVal value As XmlDocument)
            _XmlDoc = value
        End Sub

        Public Function GetUrl() As String
            Return _Url
        End Function
        Public Sub SetUrl(ByVal value As String)
            _Url = value
        End Sub

        Public Function GetPage() As Point
            Return _Page
        End Function
        Public Sub SetPage(ByVal value As Point)
            _Page = value
        End Sub

        Public Function GetKeyword() As String
            Return _Keyword
        End Function
        Public Sub SetKeyword(ByVal value As String)
            _Keyword = value
        End Sub

        Public Function GetPriceRange() As PointF
            Return _PriceRange
        End Function
        Public Sub SetPriceRange(ByVal value As PointF)
            _PriceRange = value
        End Sub

        Public Function GetPicLocation() As String
            Return _PicLocation
        End Function
        Public Sub SetPicLocation(ByVal value As String)
            _PicLocation = value
        End Sub

        Public Function GetDataLocation() As String
            Return _DataLocation
        End Function
        Public Sub SetDataLocation(ByVal value As String)
            _DataLocation = value
        End Sub

        Public Function GetUploadRules() As UpRules
            Return _UploadRules
        End Function
        Public Sub SetUploadRules(ByVal value As UpRules)
            _UploadRules = value
        End Sub

        Public Function GetCatalogName() As String
            Return _CatalogName
        End Function
        Public Sub SetCatalogName(ByVal value As String)
            _CatalogName = value
        End Sub

        Public Function GetCatalog() As SourceCatalog
            Return _Catalog
        End Function
        Public Sub SetCatalog(ByVal value As SourceCatalog)
            _Catalog = value
        End Sub

        Public Function GetOnlyShopping() As Boolean
            Return _OnlyShopping
        End Function
        Public Sub SetOnlyShopping(ByVal value As Boolean)
            _OnlyShopping = value
        End Sub

        Public Function GetOnlyInformation() As Boolean
            Return _OnlyInformation
        End Function
        Public Sub SetOnlyInformation(ByVal value As Boolean)
            _OnlyInformation = value
        End Sub

        Public Function GetExecute() As Boolean
            Return _Execute
        End Function
        Public Sub SetExecute(ByVal value As Boolean)
            _Execute = value
            ' Turning execution off always stops the timer, even for a running task.
            ' SetExecute(True) only stores the flag and does not start the timer.
            If Not _Execute Then
                TimeRun.Stop()
                ' A task in 执行中 keeps its state and its place in TaskQueue. Only 排队中 and 定时执行 tasks
                ' become 停止 and are removed.
                If GetState() = MissionState.排队中 OrElse GetState() = MissionState.定时执行 Then
                    SetState(MissionState.停止)
                    ' List.Remove takes out only the first matching entry and does nothing if the
                    ' task is not in the queue.
                    TaskQueue.Remove(Me)
                    RefreshTaskGrid()
                End If
            End If
        End Sub

        Public Function GetCompleteResultIds() As List(Of String)
            Return _CompleteResultId
        End Function
        Public Sub SetCompleteResultIds(ByVal value As List(Of String))
            _CompleteResultId = value
        End Sub

        Public Function GetAcqTimes() As List(Of Date)
            Return _AcqTime
        End Function
        Public Sub SetAcqTimes(ByVal value As List(Of Date))
            _AcqTime = value
        End Sub

        Public Function GetEveryDay() As Boolean
            Return _EveryDay
        End Function
        Public Sub SetEveryDay(ByVal value As Boolean)
            _EveryDay = value
        End Sub

        Public Function GetRatePage() As Integer
            Return _RatePage
        End Function
        Public Sub SetRatePage(ByVal value As Integer)
            _RatePage = value
        End Sub

        Public Function GetRateRandom() As Boolean
            ' CBool(0) is False and any other stored value is True.
            Return CBool(_RateRnd)
        End Function
        Public Sub SetRateRandom(ByVal value As Boolean)
            _RateRnd = CInt(value)
        End Sub

        Public Function GetAcqShop() As Boolean
            Return _AcqShop
        End Function
        Public Sub SetAcqShop(ByVal value As Boolean)
            _AcqShop = value
        End Sub

        Public Function GetCompleteShopIds() As List(Of String)
            Return _CompleteShopId
        End Function
        Public Sub SetCompleteShopIds(ByVal value As List(Of String))
            _CompleteShopId = value
        End Sub

        Public Function GetState() As MissionState
            Return _State
        End Function
        Public Sub SetState(ByVal value As MissionState)
            _State = value
        End Sub

        ''' <summary>
        ''' A tick always changes the state, can call ExecuteMission, and always appends the task to
        ''' TaskQueue. Thread creation and the MissionStart event follow only when the queue length
        ''' becomes 1.
        ''' </summary>
        Private Sub OnTimerTick(ByVal sender As Object, ByVal e As EventArgs) Handles TimeRun.Tick
            Try
                ' The task is marked as queued before it joins TaskQueue. It stays that way unless
                ' this tick starts the worker, which marks it as collecting.
                SetState(MissionState.排队中)
                ' ExecuteMission runs only when at least one acquisition time is listed, and it
                ' runs before the task joins the queue. If it throws, the task stays 排队中 without
                ' being queued.
                If GetAcqTimes().Count > 0 Then
                    ExecuteMission(CShort(Line))
                End If
                ' Nothing here checks whether this task is already in TaskQueue. A second tick before
                ' it is removed adds a second entry.
                TaskQueue.Add(Me)

                ' A worker starts only when this add made the queue length 1. Otherwise the task
                ' just waits in TaskQueue, and no thread is started here.
                If TaskQueue.Count = 1 Then
                    SetState(MissionState.采集中)
                    ' ExecuteTask is started with the task as its Object argument, so it must
                    ' accept a single parameter.
                    RunThread = New Thread(AddressOf ExecuteTask)
                    ' TaskQueue(0) is this task, because it is the only entry.
                    RunThread.Start(TaskQueue(0))
                    ' MissionStart is raised after the thread has started, so
                    ' NotifyRunStateChanged runs on the UI thread while the worker may already be
                    ' running.
                    RaiseEvent MissionStart()
                End If

                RefreshTaskGrid()
            Catch ex As Exception
                ' Any failure in the tick is reported through SendToForm with a fixed prefix and
                ' the exception message. The state set earlier in the tick is not undone.
                SendToForm("设置下一个运行时间时发生错误" & ex.Message)
            End Try
        End Sub
    End Class

End Module
