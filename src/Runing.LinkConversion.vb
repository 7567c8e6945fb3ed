' Converts lists of item links or numeric item ids into click links, either through the TOP API
' client or by fetching each page and extracting a token, and also runs a database export job on a
' worker thread. OnStartClicked checks the form, appends the key (and the secret in API mode) to
' the input lines, and hands the array to a new thread running FetchAndMatchItems or
' ResolveItemIds. Both workers split the lines into matched and unmatched lists, store them in the
' five module fields and marshal ShowResults onto the UI thread. The Show list handlers later
' re-read those fields, and ResetView clears them.
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Top.Api
Imports Top.Api.Request
Imports Top.Api.Response

Partial Public Module Runing

#Region "用于线程的公用函数等"

    ''' <summary>
    ''' data must be a String array of at least 11 entries. infos(0) to infos(3) build the
    ''' connection string, infos(4) is spliced into every statement, and infos(5) to infos(10) are
    ''' boolean flags.
    ''' </summary>
    Private Sub RunExportJob(ByVal data As Object)
        ' stepNo records the last step reached and is reported in the error message: 1 for the
        ' query, 2 when rows are found, 3 for the delete script and 4 for the table script.
        Dim stepNo As Integer = 0
        ' Any exception is caught below and reported with the current stepNo through SendToForm.
        ' This includes a short infos array or a flag string that CBool cannot convert.
        Try
            ' data is converted to a String array by late binding; an object of another type
            ' throws here and is reported with stepNo 0.
            Dim infos() As String = data
            Dim table As DataTable
            Dim sql As String
            Dim connectionString As String
            Dim statements() As String
            Dim errorText As String
            Dim chosen As New List(Of String)
            ' Invoke blocks until the UI thread has shown the progress state; the same call with
            ' False at the end of the job closes it.
            GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), True, StringTable.GetString(305079075), False, -1, -1)
            ' infos(0) to infos(3) are spliced in order between fixed pieces, so reordering the
            ' entries of data changes which part of the connection string each one fills.
            connectionString = StringTable.GetString(305088626) & infos(0) & StringTable.GetString(305088580) & infos(1) & StringTable.GetString(305088550) & infos(2) & StringTable.GetString(305088570) & infos(3) & StringTable.GetString(305088526)
            errorText = String.Empty
            sql = StringTable.GetString(305079044) & infos(4) & StringTable.GetString(305081576)
            stepNo = 1
            ' QueryTable reports failure through errorText rather than by throwing; errorText was
            ' reset just above, so an empty value here means success.
            table = AppUtilities.QueryTable(connectionString, sql, errorText)

            ' A query error and an empty result both take the same failure branch at the end.
            If errorText.Length = 0 AndAlso table.Rows.Count > 0 Then
                stepNo = 2
                ' The delete step runs only when the first three flags are all false; if any one
                ' of them is true the job goes straight to building the table statements.
                If Not CBool(infos(5)) AndAlso Not CBool(infos(6)) AndAlso Not CBool(infos(7)) Then
                    ' Only the first column of the first row is used, however many rows the query
                    ' returned.
                    Dim MemberId As String = CStr(table.Rows(0)(0))
                    Dim deleteList As String = MemberId & StringTable.GetString(305081538)
                    sql = StringTable.GetString(305077459) & infos(4) & StringTable.GetString(305081743) & deleteList.Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)) & StringTable.GetString(305081710)
                    stepNo = 3
                    ' ExecuteScript also reports through errorText and returns False on failure.
                    If False = AppUtilities.ExecuteScript(connectionString, sql, errorText) Then
                        ' Passing True re-enables the button without saving, so the user can run
                        ' the job again.
                        GetMainForm().BeginInvoke(New BusyStateCallback(AddressOf SetBusyState), True)
                        MessageBox.Show(StringTable.GetString(305081714), StringTable.GetString(305081639), MessageBoxButtons.OK, MessageBoxIcon.[Error])
                        ' Returning here skips the closing progress call at the end of the Try.
                        Return
                    End If
                End If
                ' Every statement shares the same prefix and infos(4) and differs only in its
                ' suffix. The order here fixes which flag controls which statement: statements(k)
                ' is governed by infos(5 + k).
                statements = New String() {
                    StringTable.GetString(305081654) & infos(4) & StringTable.GetString(305081603), StringTable.GetString(305081654) & infos(4) & StringTable.GetString(305082060), StringTable.GetString(305081654) & infos(4) & StringTable.GetString(305082044), StringTable.GetString(305081654) & infos(4) & StringTable.GetString(305081964), StringTable.GetString(305081654) & infos(4) & StringTable.GetString(305081921),
                    StringTable.GetString(305081654) & infos(4) & StringTable.GetString(305081911)
                }
                ' Each true flag in infos(5) to infos(10) leaves out the matching statement of
                ' statements.
                If Not CBool(infos(5)) Then
                    chosen.Add(statements(0))
                End If
                If Not CBool(infos(6)) Then
                    chosen.Add(statements(1))
                End If
                If Not CBool(infos(7)) Then
                    chosen.Add(statements(2))
                End If
                If Not CBool(infos(8)) Then
                    chosen.Add(statements(3))
                End If
                If Not CBool(infos(9)) Then
                    chosen.Add(statements(4))
                End If
                If Not CBool(infos(10)) Then
                    chosen.Add(statements(5))
                End If

                ' Example: with infos(5) and infos(8) true, statements 1, 2, 4 and 5 are joined in
                ' that order. With all six flags true, chosen is empty and Join gives an empty
                ' script.
                sql = Join(chosen.ToArray(), StringTable.GetString(305089400))
                stepNo = 4
                ' Only on success is SetBusyState given False, which disables the button and saves
                ' the database info held in its Tag.
                If AppUtilities.ExecuteScript(connectionString, sql, errorText) Then
                    GetMainForm().BeginInvoke(New BusyStateCallback(AddressOf SetBusyState), False)
                    MessageBox.Show(StringTable.GetString(305082348), StringTable.GetString(305081639), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    GetMainForm().BeginInvoke(New BusyStateCallback(AddressOf SetBusyState), True)
                    MessageBox.Show(StringTable.GetString(305081714), StringTable.GetString(305081639), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Else
                ' Reached when the query set errorText or returned no rows.
                GetMainForm().BeginInvoke(New BusyStateCallback(AddressOf SetBusyState), True)
                MessageBox.Show(StringTable.GetString(305081714), StringTable.GetString(305081639), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            ' Runs after each of the outcomes above except the early return after a failed delete.
            GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), False, StringTable.GetString(305092415), False, -1, -1)
        Catch ex As Exception
            ' The message ends with stepNo: a failure after the query was issued reports 1, one
            ' after rows were found reports 2, and so on.
            Call SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305082315) & CStr(stepNo))
        End Try
    End Sub

    ''' <summary>
    ''' RunExportJob calls this through BeginInvoke so the button is changed on the UI thread.
    ''' </summary>
    Private Sub SetBusyState(ByVal enabled As Boolean)
        GetTaskManageGroup().completeDatabaseButton.Enabled = enabled
        If Not enabled Then
            ' SaveDatabaseInfo gets the button's Tag as a string and runs only on the disabling
            ' path.
            Call SaveDatabaseInfo(CStr(GetTaskManageGroup().completeDatabaseButton.Tag))
        End If
    End Sub

    ''' <summary>
    ''' Tests a connection by running a fixed query and looking only at whether QueryTable reported
    ''' an error; the returned table is not inspected. errorText is left untouched on success.
    ''' </summary>
    Public Function TryConnect(ByVal title As String, ByVal connectString As String, ByRef errorText As String) As Boolean
        Dim table As DataTable
        Dim queryError As String
        Dim sql As String
        Try
            queryError = String.Empty
            sql = StringTable.GetString(305079022)
            table = AppUtilities.QueryTable(connectString, sql, queryError)
            If queryError.Length = 0 Then
                Return True
            End If
            errorText = queryError
            Return False
        Catch ex As Exception
            errorText = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks the form on the UI thread, then starts one worker thread with the input lines plus
    ''' the credentials appended at the end of the array.
    ''' </summary>
    Private Sub OnStartClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim lines() As String
        Dim detailThread As Thread
        Dim encodeThread As Thread
        ' In API mode both the key box and the secret box must be filled. Otherwise only the key
        ' box is checked, and its value becomes the pid used by ResolveItemIds.
        If GetTaskManageGroup().ConversionToolUseApiCheckBox.Checked Then
            If GetTaskManageGroup().ConversionToolAppKeyTextBox.Text.Trim().Length = 0 OrElse GetTaskManageGroup().ConversionToolAppKeyTextBox.Text.Trim() = StringTable.GetString(305082280) Then
                MessageBox.Show(StringTable.GetString(305082299), StringTable.GetString(305082240), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If GetTaskManageGroup().ConversionToolAppSecretTextBox.Text.Trim().Length = 0 OrElse GetTaskManageGroup().ConversionToolAppSecretTextBox.Text.Trim() = StringTable.GetString(305098973) Then
                MessageBox.Show(StringTable.GetString(305082257), StringTable.GetString(305082240), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Else
            If GetTaskManageGroup().ConversionToolAppKeyTextBox.Text.Trim().Length = 0 OrElse GetTaskManageGroup().ConversionToolAppKeyTextBox.Text.Trim() = StringTable.GetString(305082224) Then
                MessageBox.Show(StringTable.GetString(305082207), StringTable.GetString(305082240), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If
        ' The compared string is the one ResetView writes into the box, so unchanged default text
        ' counts as empty input.
        If GetTaskManageGroup().ConversionToolInputTextBox.Text.Trim().Length = 0 OrElse GetTaskManageGroup().ConversionToolInputTextBox.Text.Trim() = StringTable.GetString(305082150) Then
            MessageBox.Show(StringTable.GetString(305080571), StringTable.GetString(305082240), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            GetTaskManageGroup().ConversionToolSourceListBox.Items.Clear()
            GetTaskManageGroup().ConversionToolResultListBox.Items.Clear()
            lines = GetTaskManageGroup().ConversionToolInputTextBox.Lines
            If GetTaskManageGroup().ConversionToolUseApiCheckBox.Checked Then
                ' Example: three input lines give a new upper bound of 4, so index 3 takes the key
                ' and index 4 the secret; FetchAndMatchItems reads them back from those same
                ' positions.
                ReDim Preserve lines(lines.Length + 1)
                lines(UBound(lines) - 1) = GetTaskManageGroup().ConversionToolAppKeyTextBox.Text.Trim()
                lines(UBound(lines)) = GetTaskManageGroup().ConversionToolAppSecretTextBox.Text.Trim()
                ' The lambda receives the Start argument as Object and passes it on as the String
                ' array.
                detailThread = New Thread(Sub(o) FetchAndMatchItems(o))
                detailThread.Start(lines)
            Else
                ' Here only one slot is added: three lines give an upper bound of 3, and the key
                ' sits at index 3, where ResolveItemIds takes it as pid.
                ReDim Preserve lines(lines.Length)
                lines(UBound(lines)) = GetTaskManageGroup().ConversionToolAppKeyTextBox.Text.Trim()
                encodeThread = New Thread(Sub(o) ResolveItemIds(o))
                encodeThread.Start(lines)
            End If
            ' The button stays disabled until EnableStartButton runs after a failure or ResetView
            ' runs.
            GetTaskManageGroup().StartConversionButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Works on the array built by OnStartClicked, so its last two entries must be the key and the
    ''' secret.
    ''' </summary>
    Private Sub FetchAndMatchItems(ByVal lines() As String)
        Dim key As String = lines(UBound(lines) - 1)
        Dim secret As String = lines(UBound(lines))
        ' Dropping the key and secret leaves lines aligned with ids by index, which the matching loop
        ' relies on when it adds lines(idx).
        ReDim Preserve lines(UBound(lines) - 2)
        Dim unmatchedIds As List(Of String)
        Dim unmatchedUrls As List(Of String)
        Dim ids As New List(Of String)
        Dim clickUrls As List(Of String)
        Dim matchedIds As List(Of String)
        Dim matchedUrls As New List(Of String)
        matchedIds = New List(Of String)
        clickUrls = New List(Of String)
        unmatchedUrls = New List(Of String)
        unmatchedIds = New List(Of String)
        Dim responses() As TaobaokeItemsDetailGetResponse
        Dim itemId As String
        Dim url As String
        Dim i As Integer
        Dim n As Integer
        Dim m As Integer
        Dim idx As Integer
        Dim r As Integer

        ' The Do loop classifies one line at a time. A line with either direct marker yields the
        ' regex group as its id. A line with the short marker is resolved with GetRealUrl and the
        ' loop runs again on the new url, so it is reclassified like a directly entered link; if
        ' it then matches no marker, it keeps the id taken right after resolving. A bare number is
        ' its own id, and anything else gets an empty id.
        For i = 0 To UBound(lines)
            url = lines(i)
            itemId = String.Empty
            Do
                If url.Contains(StringTable.GetString(305100909)) OrElse url.Contains(StringTable.GetString(305080542)) Then
                    itemId = Regex.Match(url, StringTable.GetString(305080487)).Groups(1).Value
                    Exit Do
                ElseIf url.Contains(StringTable.GetString(305101016)) Then
                    url = GetRealUrl(url)
                    itemId = Regex.Match(url, StringTable.GetString(305080487)).Groups(1).Value
                Else
                    If IsNumeric(url) Then
                        itemId = url
                    End If
                    Exit Do
                End If
            Loop
            ' Every line adds an entry, an empty one when no id is found, so ids(i) always pairs
            ' with lines(i).
            ids.Add(itemId)
        Next

        Try
            ' The ids go out in batches of up to ten. A batch that throws is left out, so
            ' responses can hold fewer entries than there were batches, and that batch's items
            ' stay unmatched.
            responses = FetchItemDetailsBatches(ids.ToArray(), key, secret)
            For r = 0 To UBound(responses)
                ' Error responses are skipped whole, so their items also end up unmatched.
                If Not responses(r).IsError Then
                    For n = 0 To responses(r).TaobaokeItemDetails.Count - 1
                        ' Each returned item is matched to the first input line with the same id,
                        ' and Exit For stops there. A repeated id therefore adds only its first
                        ' line to the matched lists. Because matchedIds then contains that id, its
                        ' later copies are put in neither list.
                        For idx = 0 To ids.Count - 1
                            If ids(idx) = responses(r).TaobaokeItemDetails(n).Item.NumIid.ToString() Then
                                clickUrls.Add(responses(r).TaobaokeItemDetails(n).ClickUrl)
                                matchedIds.Add(ids(idx))
                                matchedUrls.Add(lines(idx))
                                Exit For
                            End If
                        Next
                    Next
                End If
            Next
            ' Lines with an empty id never equal a returned id, so each of them goes to the
            ' unmatched lists.
            For m = 0 To ids.Count - 1
                If Not matchedIds.Contains(ids(m)) Then
                    unmatchedIds.Add(ids(m))
                    unmatchedUrls.Add(lines(m))
                End If
            Next
            ' The fields are filled by position: _convertedUrls holds the click urls, and _unmatchedUrls
            ' and _unmatchedIds hold the unmatched urls and ids. ShowResults lists _matchedUrls beside
            ' _convertedUrls, so both must keep the same order.
            _matchedUrls = matchedUrls
            _matchedIds = matchedIds
            _convertedUrls = clickUrls
            _unmatchedUrls = unmatchedUrls
            _unmatchedIds = unmatchedIds
            ' Invoke waits for ShowResults to finish on the UI thread, which also closes the
            ' progress display.
            GetMainForm().Invoke(New RefreshHandler(AddressOf ShowResults))
        Catch ex As Exception
            ' On failure the fields keep their previous values; the progress display is closed and
            ' the start button re-enabled so another run can begin.
            MessageBox.Show(StringTable.GetString(305080497), StringTable.GetString(305082240), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), False, StringTable.GetString(305092415), False, -1, -1)
            GetMainForm().Invoke(New RefreshHandler(AddressOf EnableStartButton))
        End Try
    End Sub

    Public Sub EnableStartButton()
        GetTaskManageGroup().StartConversionButton.Enabled = True
    End Sub

    ''' <summary>
    ''' Example: 23 ids give batches of 10, 10 and 3. Exactly 10 ids go out as a single batch
    ''' through the else branch, because the test is greater than ten. An empty ids array returns an
    ''' empty array without any call.
    ''' </summary>
    Public Function FetchItemDetailsBatches(ByVal ids() As String, ByVal key As String, ByVal secret As String) As TaobaokeItemsDetailGetResponse()
        Dim pending As List(Of String)
        Dim responses As New List(Of TaobaokeItemsDetailGetResponse)
        Dim joined As String
        Dim part() As String
        pending = New List(Of String)
        pending.AddRange(ids)
        Do While pending.Count <> 0
            If pending.Count > 10 Then
                ' New String(9) has ten slots, matching the ten entries copied.
                part = New String(9) {}
                Array.Copy(pending.ToArray(), part, 10)
                joined = Join(part, StringTable.GetString(305089496))
                pending.RemoveRange(0, 10)
            Else
                joined = Join(pending.ToArray(), StringTable.GetString(305089496))
                pending.Clear()
            End If
            Try
                ' An exception from a batch is swallowed and the loop moves on; the batch's ids
                ' were already removed from pending, so they are not retried.
                responses.Add(FetchItemDetails(joined, key, secret))
            Catch ex As Exception
            End Try
        Loop
        Return responses.ToArray()
    End Function

    ''' <summary>
    ''' Builds a new client for every call and sends one request for the joined id string. The
    ''' response is returned as it is, and the caller checks IsError.
    ''' </summary>
    Public Function FetchItemDetails(ByVal numIids As String, ByVal key As String, ByVal secret As String) As TaobaokeItemsDetailGetResponse
        Dim client As ITopClient
        Dim fields As String = StringTable.GetString(305080448)
        ' DefaultTopClient takes the server address first, then the app key and secret.
        client = New DefaultTopClient(TopServerUrl, key, secret)
        Dim req As New TaobaokeItemsDetailGetRequest()
        req.Fields = fields
        req.NumIids = numIids
        Dim rsp As TaobaokeItemsDetailGetResponse = client.Execute(req)
        Return rsp
    End Function

    ''' <summary>
    ''' Expects the pid as the last array entry, added by OnStartClicked, and processes each link in
    ''' turn, reporting progress after each one.
    ''' </summary>
    Private Sub ResolveItemIds(ByVal lines() As String)
        Dim unmatchedIds As List(Of String)
        Dim unmatchedUrls As List(Of String)
        Dim converted As List(Of String)
        Dim matchedIds As List(Of String)
        Dim matchedUrls As List(Of String)
        Dim pid As String
        Dim n As Integer
        Dim itemId As String
        Dim url As String
        Dim token As String
        Dim html As String
        GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), True, StringTable.GetString(305080415) & CStr(lines.Length) & StringTable.GetString(305080356), True, 0, lines.Length)
        pid = lines(UBound(lines))
        ' After this, lines holds only the input, so index n in the loop below always refers to
        ' the original line.
        ReDim Preserve lines(UBound(lines) - 1)
        matchedUrls = New List(Of String)
        matchedIds = New List(Of String)
        converted = New List(Of String)
        unmatchedUrls = New List(Of String)
        unmatchedIds = New List(Of String)

        For n = 0 To UBound(lines)
            token = String.Empty
            url = lines(n)
            itemId = String.Empty
            ' Unlike FetchAndMatchItems, the two direct markers use different token patterns on
            ' the fetched page. A short link is resolved and reclassified on the next pass. A bare
            ' number is turned into a page address, trying the first pattern and then the second.
            Do
                If url.Contains(StringTable.GetString(305100909)) Then
                    html = GetHtml(url, Nothing, Nothing, Nothing, True)
                    token = Regex.Match(html, StringTable.GetString(305080371)).Groups(1).Value
                    itemId = Regex.Match(url, StringTable.GetString(305080487)).Groups(1).Value
                    Exit Do
                ElseIf url.Contains(StringTable.GetString(305080542)) Then
                    html = GetHtml(url, Nothing, Nothing, Nothing, True)
                    token = Regex.Match(html, StringTable.GetString(305080343)).Groups(1).Value
                    itemId = Regex.Match(url, StringTable.GetString(305080487)).Groups(1).Value
                    Exit Do
                ElseIf url.Contains(StringTable.GetString(305101016)) Then
                    url = GetRealUrl(url)
                    itemId = Regex.Match(url, StringTable.GetString(305080487)).Groups(1).Value
                Else
                    If IsNumeric(url) Then
                        itemId = url
                        url = StringTable.GetString(305095080) & url
                        html = GetHtml(url, Nothing, Nothing, Nothing, True)
                        token = Regex.Match(html, StringTable.GetString(305080371)).Groups(1).Value
                        If token.Length = 0 Then
                            token = Regex.Match(html, StringTable.GetString(305080343)).Groups(1).Value
                        End If
                    End If
                    Exit Do
                End If
            Loop

            ' A link needs both a token and an id to be converted. Otherwise it goes to the
            ' unmatched lists with whatever id was found, which may be empty.
            If token.Length > 0 AndAlso itemId.Length > 0 Then
                ' The request address joins fixed pieces with pid and token, and FetchFirstMatch
                ' is given the item id; an empty result counts as no match.
                url = FetchFirstMatch(StringTable.GetString(305098116) & pid & StringTable.GetString(305097777) & token, itemId)
                If url.Length > 0 Then
                    matchedUrls.Add(lines(n))
                    matchedIds.Add(itemId)
                    converted.Add(url)
                Else
                    unmatchedUrls.Add(lines(n))
                    unmatchedIds.Add(itemId)
                End If
            Else
                unmatchedUrls.Add(lines(n))
                unmatchedIds.Add(itemId)
            End If
            ' Reports n, the index just finished, as the current position.
            GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), True, StringTable.GetString(305080795) & CStr(lines.Length) & StringTable.GetString(305080356), True, n, -1)
        Next

        ' The lists were filled in input order, each matched url at the same index as its
        ' converted link, which ShowResults relies on.
        _matchedUrls = matchedUrls
        _matchedIds = matchedIds
        _convertedUrls = converted
        _unmatchedUrls = unmatchedUrls
        _unmatchedIds = unmatchedIds
        GetMainForm().Invoke(New RefreshHandler(AddressOf ShowResults))
    End Sub

    ''' <summary>
    ''' Runs on the UI thread via Invoke. It shows the matched source links beside the converted
    ''' links, so row k of one list pairs with row k of the other, then closes the progress display.
    ''' </summary>
    Private Sub ShowResults()
        GetTaskManageGroup().ConversionToolInputTextBox.Visible = False
        GetTaskManageGroup().ConversionToolListsTableLayoutPanel.Visible = True
        GetTaskManageGroup().ConversionToolSourceListBox.Items.AddRange(_matchedUrls.ToArray())
        GetTaskManageGroup().ConversionToolResultListBox.Items.AddRange(_convertedUrls.ToArray())
        GetTaskManageGroup().ConversionOptionsDropDownButton.Visible = True
        GetTaskManageGroup().copyDropDownButton.Visible = True
        GetTaskManageGroup().displayDropDownButton.Visible = True
        GetTaskManageGroup().ToolStripSeparator4.Visible = True
        GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), False, StringTable.GetString(305092415), False, -1, -1)
    End Sub

    ''' <summary>
    ''' Clears the five result fields and restores the input box with its default text in gray. The
    ''' Show handlers below read those fields, so they assume a run has finished since the last
    ''' reset.
    ''' </summary>
    Private Sub ResetView(ByVal sender As Object, ByVal e As EventArgs)
        _matchedUrls = Nothing
        _matchedIds = Nothing
        _convertedUrls = Nothing
        _unmatchedUrls = Nothing
        _unmatchedIds = Nothing
        GetTaskManageGroup().ConversionToolInputTextBox.Text = StringTable.GetString(305082150)
        GetTaskManageGroup().ConversionToolInputTextBox.ForeColor = Color.DarkGray
        GetTaskManageGroup().ConversionToolInputTextBox.Visible = True
        GetTaskManageGroup().ConversionToolListsTableLayoutPanel.Visible = False
        GetTaskManageGroup().ConversionToolSourceListBox.Items.Clear()
        GetTaskManageGroup().ConversionToolResultListBox.Items.Clear()
        GetTaskManageGroup().ConversionOptionsDropDownButton.Visible = False
        GetTaskManageGroup().copyDropDownButton.Visible = False
        GetTaskManageGroup().displayDropDownButton.Visible = False
        GetTaskManageGroup().ToolStripSeparator4.Visible = False
        GetTaskManageGroup().StartConversionButton.Enabled = True
    End Sub

    Private Sub ShowMatchedList(ByVal sender As Object, ByVal e As EventArgs)
        GetTaskManageGroup().ConversionToolSourceListBox.Items.Clear()
        GetTaskManageGroup().ConversionToolResultListBox.Items.Clear()
        ' IIf evaluates both arrays before choosing, so both fields must be set;
        ' showRawDataMenuItem chooses the original lines over the ids.
        GetTaskManageGroup().ConversionToolSourceListBox.Items.AddRange(IIf(GetTaskManageGroup().showRawDataMenuItem.Checked, _matchedUrls.ToArray(), _matchedIds.ToArray()))
        GetTaskManageGroup().ConversionToolResultListBox.Items.AddRange(_convertedUrls.ToArray())
    End Sub

    Private Sub ShowUnmatchedList(ByVal sender As Object, ByVal e As EventArgs)
        GetTaskManageGroup().ConversionToolSourceListBox.Items.Clear()
        GetTaskManageGroup().ConversionToolResultListBox.Items.Clear()
        ' Unmatched items have no converted link, so only the source list is filled.
        GetTaskManageGroup().ConversionToolSourceListBox.Items.AddRange(IIf(GetTaskManageGroup().showRawDataMenuItem.Checked, _unmatchedUrls.ToArray(), _unmatchedIds.ToArray()))
    End Sub

    Private Sub ShowItemsList(ByVal sender As Object, ByVal e As EventArgs)
        GetTaskManageGroup().ConversionToolSourceListBox.Items.Clear()
        ' Leaves the result list as it is and swaps only the source list between matched and
        ' unmatched lines, according to SuccessfulConversionMenuItem.
        GetTaskManageGroup().ConversionToolSourceListBox.Items.AddRange(IIf(GetTaskManageGroup().SuccessfulConversionMenuItem.Checked, _matchedUrls.ToArray(), _unmatchedUrls.ToArray()))
    End Sub

    Private Sub ShowIdsList(ByVal sender As Object, ByVal e As EventArgs)
        GetTaskManageGroup().ConversionToolSourceListBox.Items.Clear()
        GetTaskManageGroup().ConversionToolSourceListBox.Items.AddRange(IIf(GetTaskManageGroup().SuccessfulConversionMenuItem.Checked, _matchedIds.ToArray(), _unmatchedIds.ToArray()))
    End Sub

    Private Sub HandleCommand(ByVal message As String) Handles MainForm.ServerCommand

        ' The second command reads parts(1), so its message must contain the separator. Unknown
        ' commands are ignored.
        Dim parts() As String = Split(message, StringTable.GetString(305094351))
        ' Only parts(0) selects the command; parts beyond parts(1) are ignored.
        Select Case parts(0)
            Case StringTable.GetString(305080753)
                Call ApplyPendingChanges()
            Case StringTable.GetString(305080711)
                Call ShowInfoMessage(parts(1))
        End Select
    End Sub

    ''' <summary>
    ''' Returns whatever SendMessage on the main form returns.
    ''' </summary>
    Private Function SendToForm(ByVal message As String) As Boolean
        SendToForm = GetMainForm().SendMessage(message)
    End Function

#End Region

End Module
