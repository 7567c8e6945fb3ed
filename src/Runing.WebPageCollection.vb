' Collects listing items for a task: it fetches the first page, works out how later page URLs are
' built, then walks pages until no items are found, the page limit is passed, or the pager signals
' the end. For each new item id it fetches a detail page, filters by keyword and price, and builds
' a record from the detail page plus position-aligned matches on the listing page. Ids the task
' already completed, and titles seen in this run, are skipped, and the final id list is written
' back to the task.
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Module Runing


    ''' <summary>
    ''' 任务采集单个接口
    ''' </summary>
    Public Function RunWebPageAcquisition(ByVal task As AcquisitionTask) As AcquisitionResult
        Dim stage As Integer = 0

        ' BeginInvoke queues each log message onto the main form's UI thread without this method
        ' waiting for it.
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & task.Line & StringTable.GetString(305101816) & task.GetCaseName()})
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & task.Line & StringTable.GetString(305101777)})
        Dim pageUrlPrefix As String = String.Empty
        ' A start page of 0 is treated as page 1; the Y part of the same value is the last page.
        Dim pageIndex As Integer = CType(IIf(task.GetPage().X = 0, 1, task.GetPage().X), Integer)
        ' Keyword URLs are used unless the keyword exists and is empty; in that mode every page,
        ' the first included, is the task URL with the page number appended.
        Dim useKeywordUrl As Boolean = If(task.GetKeyword() IsNot Nothing AndAlso task.GetKeyword().Length <= 0, False, True)
        stage = 1
        Dim pageHtml As String
        If useKeywordUrl Then
            pageHtml = GetHtml(task.GetUrl() & pageIndex, Nothing, Nothing, Nothing, True)
        Else
            pageHtml = GetHtml(task.GetUrl(), Nothing, Nothing, Nothing, True)
            ' Without keyword URLs the first page is fetched as is, and its pager block supplies
            ' the prefix that later pages append their number to.
            Dim firstPagerHtml As String = Regex.Match(pageHtml, StringTable.GetString(305101750)).Value
            pageUrlPrefix = Regex.Match(Regex.Match(firstPagerHtml, StringTable.GetString(305101651)).Value, StringTable.GetString(305101628)).Groups(1).Value.Replace(StringTable.GetString(305101577), String.Empty)

            ' Drops the last character of the prefix so the page number can be appended, e.g.
            ' prefix + 2. A first page without a pager gives no prefix.
            If pageUrlPrefix.Length > 0 Then pageUrlPrefix = pageUrlPrefix.Substring(0, pageUrlPrefix.Length - 1)
        End If
        stage = 2
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & task.Line & StringTable.GetString(305101598)})
        Dim result As New AcquisitionResult(task)
        With result
            .UploadRule = task.GetUploadRules()
            .CaseName = task.GetCaseName()
            .Website = task.GetWebsite()

            '新建任务标识 2013-3-8
            If task.GetUploadRules().GetTagList().Length > 0 Then
                '商品标识, 2013-3-8 
                .Tags = New AcquisitionResult.TagSet
                .Tags.TagText = task.GetUploadRules().GetTypeId()
            End If
        End With

        Dim collectedIds As New List(Of String)
        Dim completedIds As String()
        ' ReDim to Count - 1 gives an empty array when no ids are complete, so the copy and
        ' AddRange still work.
        ReDim completedIds(task.GetCompleteResultIds().Count - 1)
        task.GetCompleteResultIds().CopyTo(completedIds)
        collectedIds.AddRange(completedIds)

        Dim collectedTitles As New List(Of String)
        stage = 3
        While True
            ' The first page was fetched before the loop, so only later pages are downloaded here.
            If pageIndex > 1 Then
                If useKeywordUrl Then
                    pageHtml = GetHtml(task.GetUrl() & pageIndex, Nothing, Nothing, Nothing, True)
                Else
                    pageHtml = GetHtml(pageUrlPrefix & pageIndex, Nothing, Nothing, Nothing, True)
                End If
            End If

            Dim idMatches As MatchCollection = Regex.Matches(pageHtml, StringTable.GetString(305095907))
            ' A page with no item id matches ends collection.
            If idMatches.Count = 0 Then Exit While
            Dim pagerHtml As String = Regex.Match(pageHtml, StringTable.GetString(305101750)).Value
            stage = 4
            ' The pager test is taken before items are processed, so a matching page is still
            ' collected and the loop exits after it.
            Dim stopPaging As Boolean = Regex.IsMatch(pagerHtml, StringTable.GetString(305095921))
            Dim listMatches1 As MatchCollection = Regex.Matches(pageHtml, StringTable.GetString(305095862))
            Dim listMatches2 As MatchCollection = Regex.Matches(pageHtml, StringTable.GetString(305095808))
            Dim nickMatches As MatchCollection = Regex.Matches(pageHtml, StringTable.GetString(305095786))
            stage = 5
            Dim picFolder As String = String.Empty
            If task.GetPicLocation().Length > 0 Then
                ' Joins the location, a separator only if it doesn't already end with one, a
                ' folder named by the date format applied to now, and a trailing separator;
                ' C:\pics becomes C:\pics\ + date folder + \.
                picFolder = task.GetPicLocation() & IIf(task.GetPicLocation().Substring(task.GetPicLocation().Length - 1, 1) <> Path.DirectorySeparatorChar, Path.DirectorySeparatorChar, String.Empty) & ConvertDateTokens(task.GetUploadRules().GetDateFolderFormat(), Date.Now) & Path.DirectorySeparatorChar
                If Directory.Exists(picFolder) = False Then
                    Directory.CreateDirectory(picFolder)
                End If

            End If
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & task.Line & StringTable.GetString(305095797) & pageIndex & StringTable.GetString(305095744)})
            stage = 6
            Dim picUrlMatches As MatchCollection = Regex.Matches(pageHtml, StringTable.GetString(305095761))
            Dim sendDateMatches As MatchCollection = Regex.Matches(pageHtml, StringTable.GetString(305095732))
            Dim synopsisMatches As MatchCollection = Regex.Matches(pageHtml, StringTable.GetString(305095711))
            stage = 7
            Dim i As Integer
            ' Index i also reads the nick, send date, picture URL and synopsis matches, so those
            ' lists are taken to be in the same order as the id matches.
            For i = 0 To idMatches.Count - 1
                If collectedIds.Contains(idMatches(i).Groups(1).Value) Then Continue For

                ' An empty token skips the item without fetching its detail page.
                Dim detailToken As String = Regex.Match(pageHtml, StringTable.GetString(305096170)).Groups(1).Value
                If detailToken.Length = 0 Then Continue For

                Dim detailHtml As String = GetHtml(StringTable.GetString(305096188) & idMatches(i).Groups(1).Value & StringTable.GetString(305096077) & detailToken, Nothing, Nothing, Nothing, True)
                Dim title As String = Regex.Match(detailHtml, StringTable.GetString(305096091)).Groups(1).Value
                stage = 8
                ' The keyword is a comma-separated list and the title must contain at least one
                ' entry, compared case-sensitively; with "red,blue" a title "blue cup" passes and
                ' "green cup" is skipped.
                If task.GetKeyword().Trim().Length > 0 Then
                    Dim keywords As String() = task.GetKeyword().Split(","c)

                    Dim j As Integer
                    For j = 0 To UBound(keywords)
                        If title.Contains(keywords(j)) Then GoTo KeywordMatched
                    Next
                    Continue For
                End If

KeywordMatched:
                stage = 9
                Dim priceText As String = Regex.Match(detailHtml, StringTable.GetString(305096032)).Groups(1).Value
                ' A non-numeric price becomes 0; when the task collects only shopping items such
                ' an item is dropped, and the warning is logged once until _alertShown is cleared.
                If Not IsNumeric(priceText) Then
                    priceText = 0
                    If result.Task.GetOnlyShopping() Then
                        If Not _alertShown Then GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & task.Line & StringTable.GetString(305096005)})
                        _alertShown = True

                        Continue For
                    End If
                End If
                stage = 10
                _alertShown = False
                ' PointF.Empty means no price filter; otherwise both bounds are inclusive, so with
                ' 10 to 50 a price of 50 is kept and 50.5 skipped.
                If task.GetPriceRange() <> PointF.Empty Then
                    If CType(priceText, Double) < task.GetPriceRange().X OrElse CType(priceText, Double) > task.GetPriceRange().Y Then Continue For
                End If

                Dim record As New AcquisitionResult.Record
                stage = 11
                With record
                    .SetNick(nickMatches(i).Groups(1).Value)
                    .SetSendDate(sendDateMatches(i).Groups(1).Value)
                    .SetLink(Regex.Match(detailHtml, StringTable.GetString(305095978)).Groups(1).Value)
                    .SetPicAddress(picFolder)
                    .SetPicFtpUrl(task.GetUploadRules().GetMediasDir())
                    .SetPicUrl(picUrlMatches(i).Groups(1).Value)
                    .SetSynopsis(DecodeEntityList(synopsisMatches(i).Groups(1).Value))
                    .SetTitle(title)
                    .SetResult(result)
                    .SetPrice(CSng(priceText))
                End With
                stage = 12
                ' A repeated title is dropped without recording its id, so that item is checked
                ' again on a later run.
                If collectedTitles.Contains(record.GetTitle()) = False Then
                    result.Records.Add(record)
                    collectedIds.Add(idMatches(i).Groups(1).Value)
                    collectedTitles.Add(record.GetTitle())
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & task.Line & StringTable.GetString(305095984) & record.GetTitle()})

                End If
            Next

            _alertShown = False
            stage = 13
            pageIndex += 1
            ' The limit is inclusive: with X 0 and Y 3, pages 1 to 3 are read and the loop stops
            ' at 4; a Y of 0 means no limit.
            If task.GetPage().Y > 0 Then If pageIndex > task.GetPage().Y Then Exit While

            If stopPaging Then Exit While
        End While
        ' The next run seeds its skip list from these ids, so every item collected so far is
        ' skipped.
        result.Task.SetCompleteResultIds(collectedIds)
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & task.Line & StringTable.GetString(305095961) & result.Records.Count & StringTable.GetString(305096442)})
        stage = 14
        Return result
    End Function

End Module
