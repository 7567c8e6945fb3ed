' Walks a tree of catalog nodes and runs each node's query. The nodes are linked through Children,
' NextSibling and Parent. RecordSet nodes become joined text lines that are written to the
' database as a batch. RunAll does one unattended pass over the top-level entries, while Begin,
' LoadTable, Advance and RunSteps move a shared CurrentNode cursor; _isBuilt marks an active run,
' _nodeCount counts rounds, and HighlightCurrent marks the cursor in the TreeView. The stopped and
' completed delegates tell callers when a round ends or every record is done. Alongside sit a
' word-segmenter wrapper, a WebClient with per-request timeouts, and an acquisition result that
' loads from an encrypted XML file and saves itself by binary serialization.
Imports System.IO
Imports System.Net
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml
Imports SharpICTCLAS

Partial Public Module Runing
    Partial Public NotInheritable Class SourceCatalog
        Partial Public NotInheritable Class CatalogBinding
            '代表层级关系的所有表的列表
            '数据库基本信息

            Public Function RunAll() As Boolean
                ' RunAll follows only the first entry and its NextSibling chain; children are
                ' reached through CollectEntries. For each RecordSet or RateSet entry, the
                ' collected lines go to ExecuteSqlBatch on the connection string looked up by the
                ' owner's DatabaseName. Each Value entry gets its table from the same database. It
                ' returns True only when the chain ends without a failure.
                Dim entry As CatalogNode
                Dim records As List(Of TextPair)
                Dim queryError As String
                Dim first As KeyValuePair(Of String, CatalogNode)
                Dim batchError As String

                ' An Entries that is Nothing or empty counts as a failed run, not an empty
                ' success.
                If Not Entries Is Nothing Then
                    If Entries.Count > 0 Then
                        first = Entries(0)
                        entry = first.Value
                        Do While (True)
                            If entry.Kind = CatalogNode.EntryKind.RecordSet OrElse entry.Kind = CatalogNode.EntryKind.RateSet Then
                                records = CollectEntries(entry)
                                ' A value lookup that failed while collecting stops the run.
                                If records Is Nothing Then Return False

                                '写入所有数据到一个默认的表中
                                Dim connStr As String = AppData.GetDataBaseInfos()(entry.Owner.DatabaseName).ConnStr
                                ' Reset for every entry, because only the Boolean result of
                                ' ExecuteSqlBatch decides whether the run goes on.
                                batchError = String.Empty
                                If ExecuteSqlBatch(connStr, records, entry.Owner.Records, batchError) = False Then
                                    Return False
                                End If
                            ElseIf entry.Kind = CatalogNode.EntryKind.Value Then
                                ' QueryTable reports failure through the text's length, so
                                ' leftover text from an earlier entry would wrongly stop the run.
                                queryError = String.Empty
                                entry.SetTable(AppUtilities.QueryTable(AppData.GetDataBaseInfos()(entry.Owner.DatabaseName).ConnStr, entry.GetQuery(), queryError))
                                ' A failed lookup stops the run, as a failed batch does.
                                If queryError.Length > 0 Then Return False
                            End If

                            ' Children of these top-level entries are not visited here; a
                            ' RecordSet's children are read inside CollectEntries.
                            If entry.NextSibling Is Nothing Then Exit Do

                            entry = entry.NextSibling
                        Loop
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If

            End Function

            ''' <summary>
            ''' Only a RecordSet entry produces output. Any other kind, RateSet included, gets
            ''' an empty list. Nothing when a Value or Attribute child's query fails.
            ''' </summary>
            Public Function CollectEntries(ByVal entry As CatalogNode) As List(Of TextPair)
                ' For each record of the owner catalog, the owner is positioned on that record and
                ' the entry's children are walked from the first child along NextSibling. Nested
                ' RecordSet and RateSet children add their own lines first. Value and Attribute
                ' children load a table. Any other child adds its GetQuery text as one piece.
                ' Example: 2 records and children Value, X, Y give two lines, each holding X's and
                ' Y's query text joined by the separator.
                Dim result As New List(Of TextPair)
                Dim catalog As SourceCatalog
                Dim recordIndex As Integer
                Dim parts As List(Of String)
                Dim child As CatalogNode
                Dim queryError As String

                catalog = entry.Owner

                ' Records are not looped for any other kind, so the result stays empty; the same
                ' holds for a catalog with zero records.
                If entry.Kind = CatalogNode.EntryKind.RecordSet Then
                    For recordIndex = 0 To catalog.Records.Count - 1
                        ' Sets the owner's record index before any child is read, so every child
                        ' of this pass is read with this record selected.
                        catalog.SetRecordIndex(recordIndex)

                        ' A fresh list per record keeps each output line to this record's pieces
                        ' only.
                        parts = New List(Of String)
                        '先把这次采集到的所有记录从所有子节点处都提取出来
                        If entry.Children.Count > 0 Then
                            ' Children is enumerated only to get its first item; the rest of the
                            ' order comes from the NextSibling links.
                            child = Nothing
                            For Each pair As KeyValuePair(Of String, CatalogNode) In entry.Children
                                child = pair.Value
                                Exit For
                            Next

                            Do While (True)
                                If child.Kind = CatalogNode.EntryKind.RecordSet OrElse child.Kind = CatalogNode.EntryKind.RateSet Then
                                    Dim nested As List(Of TextPair) = CollectEntries(child)
                                    ' A failure deep in the tree discards everything collected so
                                    ' far, including lines from earlier records.
                                    If nested Is Nothing Then Return Nothing
                                    result.AddRange(nested.ToArray)
                                ElseIf child.Kind = CatalogNode.EntryKind.Value OrElse child.Kind = CatalogNode.EntryKind.Attribute Then
                                    ' Cleared before each lookup so that an error from an earlier
                                    ' sibling is not taken for this one's.
                                    queryError = String.Empty
                                    child.SetTable(AppUtilities.QueryTable(AppData.GetDataBaseInfos()(child.Owner.DatabaseName).ConnStr, child.GetQuery(), queryError))
                                    ' The later children would read the missing table, so the
                                    ' record stops here.
                                    If queryError.Length > 0 Then Exit Do
                                Else
                                    ' The query text itself, not a query result, becomes a piece
                                    ' of the line.
                                    parts.Add(child.GetQuery())
                                End If

                                If child.NextSibling Is Nothing Then Exit Do

                                child = child.NextSibling
                            Loop

                            ' One line is added per record even when parts is empty, in which case
                            ' Join yields an empty Text; Tag is always empty here.
                            result.Add(New TextPair(Join(parts.ToArray, StringTable.GetString(305089400)), String.Empty))

                            ' Extra-field values are reset after each record so none carries over
                            ' into the next record's line.
                            For Each field As KeyValuePair(Of String, CatalogField) In catalog.ExtraFields
                                field.Value.ResetValue()
                            Next

                            ' A failed value lookup gives no lines at all.
                            If Not String.IsNullOrEmpty(queryError) Then Return Nothing
                        End If
                    Next
                End If

                Return result
            End Function

            '开始执行当前任务的采集
            Public Function Begin() As Boolean
                ' Precondition: CurrentNode must already be set, since its Owner is checked before
                ' the cursor is moved to the first entry.
                Dim first As KeyValuePair(Of String, CatalogNode)

                If CurrentNode.Owner.Records Is Nothing Then
                    MessageBox.Show(StringTable.GetString(305089358), StringTable.GetString(305089315), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    Return False
                End If

                ' A zero count makes the first RecordSet visit start a round instead of stopping
                ' it.
                _nodeCount = 0

                first = Entries(0)
                CurrentNode = first.Value

                HighlightCurrent()

                ' Marks the run active; RunSteps calls Begin only while this is False.
                _isBuilt = True

                Return True
            End Function

            '停止当前任务的采集
            Public Sub Reset()
                ' Clearing the flag makes the next RunSteps start over through Begin; ColorTree
                ' removes the yellow mark.
                _isBuilt = False

                ColorTree(TreeNodes)
            End Sub

            ''' <summary>
            ''' Queries the cursor node, unless it is a RecordSet or RateSet, against
            ''' Database.ConnStr, not the per-owner connection used by RunAll. On success the table
            ''' is stored on the node and handed back through the ByRef table. On failure the cursor
            ''' may step into the child under a fixed key, and the move is then passed to Advance as
            ''' the descend flag. Advance runs in every case.
            ''' </summary>
            Public Sub LoadTable(ByRef errText As String, ByRef table As DataTable)
                Dim moved As Boolean
                Dim canQuery As Integer
                Dim sql As String

                If CurrentNode.Kind = CatalogNode.EntryKind.RecordSet OrElse CurrentNode.Kind = CatalogNode.EntryKind.RateSet Then
                    canQuery = 0
                Else
                    canQuery = 1
                End If

                If canQuery <> 0 Then
                    sql = CurrentNode.GetQuery(False)

                    ' errText must arrive as a string, not Nothing, because its Length is read
                    ' right after the query.
                    table = AppUtilities.QueryTable(Database.ConnStr, sql, errText)

                    If errText.Length = 0 Then
                        CurrentNode.SetTable(table)

                        RefreshNodeTexts()
                    Else
                        If CurrentNode.Children.ContainsKey(StringTable.GetString(305089332)) Then
                            CurrentNode = CurrentNode.Children.Item(StringTable.GetString(305089332))
                            moved = True
                        End If
                    End If
                End If

                ' moved is False unless the failure branch found that child; only then may a Group
                ' be entered.
                Advance(moved)
            End Sub

            '当前采集一步步的走下去
            Private Sub Advance(ByVal descend As Boolean)
                ' A RecordSet visit either ends the run, ends a round, or starts a new round and
                ' steps into the first child. A Group is entered only when descend is True;
                ' otherwise the cursor, like any other node, goes to the next sibling, then the
                ' parent, and wraps to the first entry at the top. Landing on a Group recurses
                ' with descend False, so that Group is passed over rather than left as the cursor.
                Dim pair As KeyValuePair(Of String, CatalogNode)
                Dim first As KeyValuePair(Of String, CatalogNode)

                If CurrentNode.Kind = CatalogNode.EntryKind.RecordSet OrElse CurrentNode.Kind = CatalogNode.EntryKind.RateSet Then
                    '第一、算新的一轮采集完成，累加记录数
                    If CurrentNode.Kind = CatalogNode.EntryKind.RecordSet Then
                        ' The index runs from 0 to Records.Count, and reaching Count means
                        ' every record has had its round. With 3 records it reaches 3 after
                        ' the third round, and the next visit ends the run here without
                        ' highlighting a node.
                        If CurrentNode.Owner.GetRecordIndex() = CurrentNode.Owner.Records.Count Then
                            ' Reset clears _isBuilt before the completed delegates run, so a
                            ' handler that calls RunSteps starts a fresh run.
                            Reset()

                            ColorTree(TreeNodes)

                            If Not _callback Is Nothing Then
                                _callback.Invoke()
                            End If

                            Return
                        ElseIf _nodeCount > 0 Then
                            If Not _stoppedHandler Is Nothing Then
                                _stoppedHandler.Invoke()
                            End If

                            If _isBuilt = False Then
                                Return
                            End If
                        End If

                        ' Counts rounds; because the count is now above zero, the next visit to a
                        ' RecordSet goes through the stopped handlers.
                        _nodeCount = _nodeCount + 1

                        RefreshNodeTexts()

                        '新的一轮开始，记录指针也向后移动一步
                        CurrentNode.Owner.SetRecordIndex(CurrentNode.Owner.GetRecordIndex() + 1)
                    ElseIf CurrentNode.Kind = CatalogNode.EntryKind.RateSet Then
                        If CurrentNode.Owner.GetRateIndex() = CurrentNode.Owner.Records(CurrentNode.Owner.GetRecordIndex()).Rates.Count Then
                        End If
                    End If

                    '第二、把地址指向第一个子节点
                    For Each pair In CurrentNode.Children
                        ' The first child in enumeration order; with no children the cursor stays
                        ' on the RecordSet.
                        CurrentNode = pair.Value
                        Exit For
                    Next
                Else
                    If CurrentNode.Kind = CatalogNode.EntryKind.Group Then
                        If descend Then
                            If CurrentNode.Children.Count > 0 Then
                                For Each pair In CurrentNode.Children
                                    CurrentNode = pair.Value
                                    Exit For
                                Next
                            ElseIf Not CurrentNode.NextSibling Is Nothing Then
                                CurrentNode = CurrentNode.NextSibling
                            ElseIf Not CurrentNode.Parent Is Nothing Then
                                CurrentNode = CurrentNode.Parent
                            Else
                                ' Wrapping to the first entry happens only when neither a sibling
                                ' nor a parent exists.
                                first = Entries(0)
                                CurrentNode = first.Value
                            End If
                        ElseIf Not CurrentNode.NextSibling Is Nothing Then
                            CurrentNode = CurrentNode.NextSibling
                        ElseIf Not CurrentNode.Parent Is Nothing Then
                            CurrentNode = CurrentNode.Parent
                        Else
                            first = Entries(0)
                            CurrentNode = first.Value
                        End If
                    Else
                        If Not CurrentNode.NextSibling Is Nothing Then
                            CurrentNode = CurrentNode.NextSibling
                        Else
                            If Not CurrentNode.Parent Is Nothing Then
                                CurrentNode = CurrentNode.Parent
                            Else
                                first = Entries(0)
                                CurrentNode = first.Value
                            End If
                        End If
                    End If
                End If

                ' Recursion repeats until the cursor rests on a node that is not a Group.
                If CurrentNode.Kind = CatalogNode.EntryKind.Group Then
                    Advance(False)
                End If

                ' Runs on every path except the end-of-records return, so the tree always shows
                ' the new cursor.
                HighlightCurrent()
            End Sub

            '一步一步的执行采集
            Public Function RunSteps(ByRef errText As String) As Boolean
                ' Runs queries node by node without refreshing node texts. Group nodes are queried
                ' like any other node and never descended into. Returns True at a stop point and
                ' False with errText set when a query fails. Example from a fresh run, record
                ' index 0, on a RecordSet whose children are two Value nodes: the index goes to 1,
                ' both children are queried, and moving back to the parent RecordSet returns True
                ' because _nodeCount is now 1.
                Dim pair As KeyValuePair(Of String, CatalogNode)
                Dim first As KeyValuePair(Of String, CatalogNode)
                Dim table As DataTable
                Dim sql As String

                ' If Begin fails, its message has been shown and RunSteps returns False without
                ' running any query.
                If _isBuilt = False Then
                    If Begin() Then
                    Else
                        Return False
                    End If
                End If

                Do While (True)
                    If CurrentNode.Kind = CatalogNode.EntryKind.RecordSet OrElse CurrentNode.Kind = CatalogNode.EntryKind.RateSet Then
                        If CurrentNode.Kind = CatalogNode.EntryKind.RecordSet Then
                            ' Reaching Records.Count means every record has had its round; the
                            ' stopped delegates fire and the walk ends.
                            If CurrentNode.Owner.GetRecordIndex() = CurrentNode.Owner.Records.Count Then
                                If Not _stoppedHandler Is Nothing Then
                                    _stoppedHandler.Invoke()
                                End If

                                Return True
                            ElseIf _nodeCount > 0 Then
                                If Not _stoppedHandler Is Nothing Then
                                    _stoppedHandler.Invoke()
                                End If

                                Return True
                            End If

                            ' The count and the record index move together, one step for each
                            ' round started.
                            _nodeCount = _nodeCount + 1

                            '新的一轮开始，记录指针也向后移动一步
                            CurrentNode.Owner.SetRecordIndex(CurrentNode.Owner.GetRecordIndex() + 1)
                        ElseIf CurrentNode.Kind = CatalogNode.EntryKind.RateSet Then
                            If CurrentNode.Owner.GetRateIndex() = CurrentNode.Owner.Records(CurrentNode.Owner.GetRecordIndex()).Rates.Count Then
                            End If
                        End If

                        '把地址指向第一个子节点
                        For Each pair In CurrentNode.Children
                            CurrentNode = pair.Value
                            Exit For
                        Next
                    Else
                        sql = CurrentNode.GetQuery(False)
                        ' errText must be a string on entry, as in LoadTable, since its Length
                        ' decides success.
                        table = AppUtilities.QueryTable(Database.ConnStr, sql, errText)

                        If errText.Length = 0 Then
                            CurrentNode.SetTable(table)
                        Else
                            ' The failing node stays as the cursor and is highlighted, so the user
                            ' sees which query failed.
                            HighlightCurrent()

                            Return False
                        End If

                        If Not CurrentNode.NextSibling Is Nothing Then
                            CurrentNode = CurrentNode.NextSibling
                        Else
                            If Not CurrentNode.Parent Is Nothing Then
                                CurrentNode = CurrentNode.Parent
                            Else
                                ' Running off the top resets the cursor to the first entry, counts
                                ' as a stop, and fires the stopped delegates.
                                first = Entries(0)
                                CurrentNode = first.Value
                                If Not _stoppedHandler Is Nothing Then
                                    _stoppedHandler.Invoke()
                                End If
                                Return True
                            End If
                        End If
                    End If
                Loop

            End Function

            '标记当前的采集对象
            Public Sub HighlightCurrent()
                ' Clears every colour first, so at most the node found by CurrentNode.Name is
                ' yellow. With no match the tree is left uncoloured; with no TreeNodes nothing
                ' changes.
                Dim nodeName As String
                Dim node As TreeNode

                If Not TreeNodes Is Nothing Then
                    ColorTree(TreeNodes)

                    nodeName = CurrentNode.Name

                    node = FindTreeNode(TreeNodes, nodeName)

                    If Not node Is Nothing Then
                        node.BackColor = Color.Yellow
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Recursively sets each node's BackColor back to its TreeView's BackColor; a Nothing
            ''' collection is ignored.
            ''' </summary>
            Public Sub ColorTree(ByVal nodes As TreeNodeCollection)
                Dim index As Integer

                If Not nodes Is Nothing Then
                    For index = 0 To nodes.Count - 1
                        nodes.Item(index).BackColor = nodes.Item(index).TreeView.BackColor

                        If nodes.Item(index).Nodes.Count > 0 Then
                            ColorTree(nodes.Item(index).Nodes)
                        End If
                    Next
                End If
            End Sub

            ''' <summary>
            ''' Synchronized serialises these four methods on the instance. Combining with Nothing
            ''' yields the handler itself, and removing the last handler leaves Nothing, which is
            ''' why the invoke sites check for Nothing.
            ''' </summary>
            <MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()>
            Public Sub AddStoppedHandler(ByVal handler As ChangedHandler)
                _stoppedHandler = CType([Delegate].Combine(_stoppedHandler, handler), ChangedHandler)
            End Sub

            <MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()>
            Public Sub RemoveStoppedHandler(ByVal handler As ChangedHandler)
                _stoppedHandler = CType([Delegate].Remove(_stoppedHandler, handler), ChangedHandler)
            End Sub

            <MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()>
            Public Sub AddCompletedHandler(ByVal handler As CompletedHandler)
                _callback = CType([Delegate].Combine(_callback, handler), CompletedHandler)
            End Sub

            <MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()>
            Public Sub RemoveCompletedHandler(ByVal handler As CompletedHandler)
                _callback = CType([Delegate].Remove(_callback, handler), CompletedHandler)
            End Sub

            ''' <summary>
            ''' Both delegate types take no arguments and serve only as notifications.
            ''' </summary>
            Public Delegate Sub CompletedHandler()
            Public Delegate Sub ChangedHandler()
        End Class

        ''' <summary>
        ''' Stored as a Byte; Text is an alias with the same value 1 as 字符, so the two compare
        ''' equal.
        ''' </summary>
        Public Enum ValueKind As Byte
            数值 = 0
            字符 = 1
            ' The name the default catalog fields use for 字符.
            Text = 字符
        End Enum

        Public Delegate Sub IndexHandler(ByVal index As Integer)
        Public Delegate Sub IndexChangedHandler(ByVal index As Integer)
        Public Delegate Sub ActionHandler()
        Public Delegate Sub ResetHandler()
    End Class

    ''' <summary>
    ''' As a Structure it is copied on assignment; CollectEntries fills Text with a joined line and
    ''' leaves Tag empty.
    ''' </summary>
    Public Structure TextPair
        Public Text As String
        Public Tag As String

        Public Sub New(ByVal textValue As String, ByVal tagValue As String)
            Text = textValue
            Tag = tagValue
        End Sub
    End Structure

    Public NotInheritable Class WordSegmenter
        ''' <summary>
        ''' Overwritten by both constructors; the one-argument constructor passes 1.
        ''' </summary>
        Private _segmentMode As Integer = 1
        Private _segmenter As WordSegment

        Public Sub New(ByVal dictionaryPath As String)
            Me.New(dictionaryPath, 1)
        End Sub

        Public Sub New(ByVal dictionaryPath As String, ByVal mode As Integer)
            _segmentMode = mode

            ' The dictionary must load before Segment is called, which the constructor ensures by
            ' initialising here.
            _segmenter = New WordSegment

            _segmenter.InitWordSegment(dictionaryPath)
        End Sub

        ''' <summary>
        ''' Each call uses the mode fixed at construction and returns the library's result list
        ''' unchanged.
        ''' </summary>
        Public Function Segment(ByVal sentence As String) As List(Of WordResult())
            Dim result As List(Of WordResult())

            result = _segmenter.Segment(sentence, _segmentMode)

            Return result
        End Function

        Private Sub HandleSegment(ByVal sender As Object, ByVal e As SegmentEventArgs)

        End Sub
    End Class

    ''' <summary>
    ''' A WebClient that adds an opaque tag and per-request timeouts counted in seconds.
    ''' </summary>
    Public NotInheritable Class DownloadClient
        Inherits WebClient

        Sub New()
            MyBase.New()

            ' Read afresh in GetWebRequest, so a change through SetTimeoutSeconds applies to
            ' requests made afterwards.
            _timeoutSeconds = 30
        End Sub

        ''' <summary>
        ''' Held only for the caller; nothing in this class reads it.
        ''' </summary>
        Private _tag As Object
        Public Function GetTag() As Object
            Return _tag
        End Function
        Public Sub SetTag(ByVal value As Object)
            _tag = value
        End Sub

        '超时
        Private _timeoutSeconds As Integer
        Public Function GetTimeoutSeconds() As Integer
            Return _timeoutSeconds
        End Function
        Public Sub SetTimeoutSeconds(ByVal value As Integer)
            _timeoutSeconds = value
        End Sub

        '重置超时
        Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
            ' Declared as Object so KeepAlive and the timeouts are set by late binding whichever
            ' request type is built. An address whose scheme differs from the compared one must
            ' produce an HttpWebRequest, or CType throws InvalidCastException.
            Dim request As Object
            If address.Scheme = StringTable.GetString(305100632) Then
                request = CType(MyBase.GetWebRequest(address), FtpWebRequest)
                request.KeepAlive = True
            Else
                request = CType(MyBase.GetWebRequest(address), HttpWebRequest)
            End If

            ' Seconds become milliseconds, so the default 30 gives 30000 for both the connect and
            ' read/write timeouts. A value above 2147483 seconds overflows Integer and throws
            ' OverflowException.
            request.Timeout = 1000 * GetTimeoutSeconds()
            request.ReadWriteTimeout = 1000 * GetTimeoutSeconds()

            Return CType(request, WebRequest)
        End Function

    End Class

    <Serializable()>
    Partial Public NotInheritable Class AcquisitionResult
        '采集得到的记录
        Public Records As List(Of Record)
        '标签数据
        Public Tags As TagSet
        '采集的时间
        Public AcqTime As DateTime
        '所采用的上传规则
        Public UploadRule As UpRules
        '要上传到的网址
        Public Website As String
        '上传任务的名称
        Public CaseName As String = String.Empty
        '所在的任务
        Public Task As AcquisitionTask
        '失败的采集记录
        Public ErrRecords As List(Of Record)
        '本次采集文件结果保存的地址
        Public ResultFilePath As String = String.Empty

        ''' <summary>
        ''' Both lists start empty, AcqTime takes the local current time, and Task may be left
        ''' Nothing.
        ''' </summary>
        Public Sub New(Optional ByVal ownerTask As AcquisitionTask = Nothing)
            Me.Records = New List(Of Record)
            Me.ErrRecords = New List(Of Record)
            Me.AcqTime = Now
            Me.Task = ownerTask
        End Sub

        '把文字数据读取为内部数据
        Public Function LoadFromXml(ByVal path As String) As Boolean
            ' Decrypts the file with the config key and parses it, then reads the root element's
            ' fields in order: records, failed records, then tags. Loaded items are appended to
            ' the existing lists, not substituted for them. Only a missing root is reported and
            ' returns False. A missing required element throws NullReferenceException, and a bad
            ' number, date or Boolean throws a conversion exception.
            Dim xmlText As String
            Dim doc As XmlDocument
            Dim recordNodes As XmlNodeList
            Dim tagsNode As XmlNode
            Dim index As Integer
            Dim loadedRecord As Record
            Dim loadedRate As Rate
            Dim ratesNode As XmlNode
            Dim errIndex As Integer
            Dim failedRecord As Record
            Dim failedRate As Rate
            Dim rateNode As XmlNode
            Dim tagElement As XmlElement
            Dim tagItem As AcquisitionTag
            Dim tagIndex As Integer

            xmlText = AppUtilities.DecryptFile(path, AppUtilities.ConfigKey)

            doc = New XmlDocument
            ' With no resolver, external resources such as a DTD are not fetched while the
            ' document loads.
            doc.XmlResolver = Nothing
            doc.LoadXml(xmlText)

            If doc.Item(StringTable.GetString(305087191)) Is Nothing Then
                MessageBox.Show(StringTable.GetString(305087167), StringTable.GetString(305087104), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return False
            End If
            Me.CaseName = doc.Item(StringTable.GetString(305087191)).Item(StringTable.GetString(305087121)).InnerText

            ' Website is optional; CaseName, the time and the upload rule elements must be
            ' present.
            If Not doc.Item(StringTable.GetString(305087191)).Item(StringTable.GetString(305087074)) Is Nothing Then Me.Website = doc.Item(StringTable.GetString(305087191)).Item(StringTable.GetString(305087074)).InnerText
            ' Date.Parse uses the current culture, so the stored text must match the reading
            ' machine's format.
            Me.AcqTime = Date.Parse(doc.Item(StringTable.GetString(305087191)).Item(StringTable.GetString(305087092)).InnerText)
            Me.UploadRule = New UpRules(doc.Item(StringTable.GetString(305087191)).Item(StringTable.GetString(305087046)))

            '当前采集成功的记录
            recordNodes = doc.Item(StringTable.GetString(305087191)).Item(StringTable.GetString(305087065)).ChildNodes
            For index = 0 To recordNodes.Count - 1
                loadedRecord = New Record

                loadedRecord.SetPicAddress(recordNodes.Item(index).Item(StringTable.GetString(305087019)).InnerText)
                loadedRecord.SetLitPicAddress(recordNodes.Item(index).Item(StringTable.GetString(305087034)).InnerText)
                loadedRecord.SetTitle(recordNodes.Item(index).Item(StringTable.GetString(305086982)).InnerText)
                ' CSng also follows the current culture's decimal separator.
                loadedRecord.SetPrice(CSng(recordNodes.Item(index).Item(StringTable.GetString(305087002)).InnerText))
                loadedRecord.SetSynopsis(recordNodes.Item(index).Item(StringTable.GetString(305087470)).InnerText)
                loadedRecord.SetLink(recordNodes.Item(index).Item(StringTable.GetString(305087487)).InnerText)
                ' CByte accepts only 0 to 255; the byte is then cast to AcquisitionErrInfo without
                ' any range check.
                loadedRecord.SetAcquisitionInfo(CType(CByte(recordNodes.Item(index).Item(StringTable.GetString(305087476)).InnerText), AcquisitionErrInfo))
                loadedRecord.SetNick(recordNodes.Item(index).Item(StringTable.GetString(305087454)).InnerText)
                loadedRecord.SetSendDate(recordNodes.Item(index).Item(StringTable.GetString(305087443)).InnerText)
                loadedRecord.SetPicUrl(recordNodes.Item(index).Item(StringTable.GetString(305087397)).InnerText)
                loadedRecord.SetPicFtpUrl(recordNodes.Item(index).Item(StringTable.GetString(305087416)).InnerText)
                loadedRecord.SetTag(recordNodes.Item(index).Item(StringTable.GetString(305087368)).InnerText)
                loadedRecord.SetId(recordNodes.Item(index).Item(StringTable.GetString(305087390)).InnerText)
                loadedRecord.SetShopLink(recordNodes.Item(index).Item(StringTable.GetString(305087381)).InnerText)
                loadedRecord.SetShopNick(recordNodes.Item(index).Item(StringTable.GetString(305087334)).InnerText)
                ' CBool accepts True or False text, or a number where zero means False.
                loadedRecord.SetOnSale(CBool(recordNodes.Item(index).Item(StringTable.GetString(305087351)).InnerText))
                ' When a record has no rates element, Rates keeps whatever Record gives it by
                ' default.
                If Not recordNodes.Item(index).Item(StringTable.GetString(305087306)) Is Nothing Then
                    ratesNode = recordNodes.Item(index).Item(StringTable.GetString(305087306))
                    loadedRecord.Rates = New List(Of Rate)
                    For Each rateNode In ratesNode.ChildNodes
                        loadedRate = New Rate
                        loadedRate.Nick = rateNode.Item(StringTable.GetString(305087454)).InnerText
                        loadedRate.Score = rateNode.Item(StringTable.GetString(305087326)).InnerText
                        loadedRate.Content = rateNode.Item(StringTable.GetString(305087313)).InnerText
                        loadedRate.[Date] = rateNode.Item(StringTable.GetString(305087292)).InnerText
                        loadedRate.Reply = rateNode.Item(StringTable.GetString(305087245)).InnerText
                        loadedRate.ReplyDate = rateNode.Item(StringTable.GetString(305087263)).InnerText
                        loadedRecord.Rates.Add(loadedRate)
                    Next
                End If
                Me.Records.Add(loadedRecord)
            Next

            '采集失败的记录
            recordNodes = doc.Item(StringTable.GetString(305087191)).Item(StringTable.GetString(305087253)).ChildNodes
            ' Failed records use exactly the same element mapping as successful ones, but go into
            ' ErrRecords.
            For errIndex = 0 To recordNodes.Count - 1
                failedRecord = New Record

                failedRecord.SetPicAddress(recordNodes.Item(errIndex).Item(StringTable.GetString(305087019)).InnerText)
                failedRecord.SetLitPicAddress(recordNodes.Item(errIndex).Item(StringTable.GetString(305087034)).InnerText)
                failedRecord.SetTitle(recordNodes.Item(errIndex).Item(StringTable.GetString(305086982)).InnerText)
                failedRecord.SetPrice(CSng(recordNodes.Item(errIndex).Item(StringTable.GetString(305087002)).InnerText))
                failedRecord.SetSynopsis(recordNodes.Item(errIndex).Item(StringTable.GetString(305087470)).InnerText)
                failedRecord.SetLink(recordNodes.Item(errIndex).Item(StringTable.GetString(305087487)).InnerText)
                failedRecord.SetAcquisitionInfo(CType(CByte(recordNodes.Item(errIndex).Item(StringTable.GetString(305087476)).InnerText), AcquisitionErrInfo))
                failedRecord.SetNick(recordNodes.Item(errIndex).Item(StringTable.GetString(305087454)).InnerText)
                failedRecord.SetSendDate(recordNodes.Item(errIndex).Item(StringTable.GetString(305087443)).InnerText)
                failedRecord.SetPicUrl(recordNodes.Item(errIndex).Item(StringTable.GetString(305087397)).InnerText)
                failedRecord.SetPicFtpUrl(recordNodes.Item(errIndex).Item(StringTable.GetString(305087416)).InnerText)
                failedRecord.SetTag(recordNodes.Item(errIndex).Item(StringTable.GetString(305087368)).InnerText)
                failedRecord.SetId(recordNodes.Item(errIndex).Item(StringTable.GetString(305087390)).InnerText)
                failedRecord.SetShopLink(recordNodes.Item(errIndex).Item(StringTable.GetString(305087381)).InnerText)
                failedRecord.SetShopNick(recordNodes.Item(errIndex).Item(StringTable.GetString(305087334)).InnerText)
                failedRecord.SetOnSale(CBool(recordNodes.Item(errIndex).Item(StringTable.GetString(305087351)).InnerText))
                If Not recordNodes.Item(errIndex).Item(StringTable.GetString(305087306)) Is Nothing Then
                    ratesNode = recordNodes.Item(errIndex).Item(StringTable.GetString(305087306))
                    failedRecord.Rates = New List(Of Rate)
                    For Each rateNode In ratesNode.ChildNodes
                        failedRate = New Rate
                        failedRate.Nick = rateNode.Item(StringTable.GetString(305087454)).InnerText
                        failedRate.Score = rateNode.Item(StringTable.GetString(305087326)).InnerText
                        failedRate.Content = rateNode.Item(StringTable.GetString(305087313)).InnerText
                        failedRate.[Date] = rateNode.Item(StringTable.GetString(305087292)).InnerText
                        failedRate.Reply = rateNode.Item(StringTable.GetString(305087245)).InnerText
                        failedRate.ReplyDate = rateNode.Item(StringTable.GetString(305087263)).InnerText

                        failedRecord.Rates.Add(failedRate)
                    Next
                End If

                Me.ErrRecords.Add(failedRecord)
            Next

            '标签
            tagsNode = doc.Item(StringTable.GetString(305087191)).Item(StringTable.GetString(305089764))

            ' The tags element must exist, because ChildNodes is read without a check; when it is
            ' empty, Tags stays Nothing.
            If tagsNode.ChildNodes.Count > 0 Then
                Me.Tags = New TagSet
                With Me.Tags
                    .TagMap = New Dictionary(Of String, AcquisitionTag)
                    ' Children without the tag-name element are skipped. Any child that is not an
                    ' element makes the CType throw, and a repeated tag name makes Dictionary.Add
                    ' throw ArgumentException.
                    .TagText = tagsNode.Item(StringTable.GetString(305089785)).InnerText
                End With
                For tagIndex = 0 To tagsNode.ChildNodes.Count - 1
                    tagElement = CType(tagsNode.ChildNodes.Item(tagIndex), XmlElement)

                    If Not tagElement.Item(StringTable.GetString(305087368)) Is Nothing Then
                        tagItem = New AcquisitionTag(tagElement.Item(StringTable.GetString(305087368)).InnerText)
                        tagItem.Count = CInt(tagElement.Item(StringTable.GetString(305089740)).InnerText)
                        Me.Tags.TagMap.Add(tagElement.Item(StringTable.GetString(305087368)).InnerText, tagItem)
                    End If
                Next
            End If

            Return True
        End Function

        ''' <summary>
        ''' FileMode.Create overwrites an existing file. BinaryFormatter writes the whole object
        ''' graph, including Task, UploadRule and Tags, so each type reached must be serialisable or
        ''' Serialize throws.
        ''' </summary>
        Public Sub SaveToFile(ByVal fileName As String)
            Dim output As Stream
            Dim formatter As BinaryFormatter

            output = File.Open(fileName, FileMode.Create)

            formatter = New BinaryFormatter

            formatter.Serialize(output, Me)

            output.Close()

        End Sub
    End Class
End Module
