' Downloads the picture behind each record of an AcquisitionResult to the record's local address,
' either processing it with System.Drawing (thumbnail, watermark, small copy) or storing the file
' as it arrives. FetchPictures picks the path: if the upload rule names any of the three presets,
' each record not already in ErrRecords is decoded and processed in one loop; otherwise files are
' fetched raw with a DownloadClient, one after another when synchronous, or all started at once
' and finished by OnDownloadFileCompleted. Records get a timestamp file name, and failures are
' marked AcquisitionErrInfo.上传失败 and added to ErrRecords, which later steps read to skip them.
' Progress goes to the main form's log through BeginInvoke, so logging never waits for the UI
' thread.
Imports System.IO
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Partial Public Module Runing

    ''' <summary>
    ''' Mutates each record's addresses and the batch's ErrRecords in place; the caller learns about
    ''' failures only through ErrRecords and the record error info, since nothing is returned.
    ''' </summary>
    Public Sub FetchPictures(ByVal result As AcquisitionResult, ByVal synchronous As Boolean)
        If result.UploadRule.GetThumbnailPreset().Length > 0 OrElse result.UploadRule.GetWatermarkPreset().Length > 0 OrElse result.UploadRule.GetSmallPicturePreset().Length > 0 Then
            ' Built once before the loop, so every record of this call shares one remote date
            ' folder taken from the current time.
            Dim ftpDir As String = result.UploadRule.GetMediasDir() & "/" & ConvertDateTokens(result.UploadRule.GetDateFolderFormat(), DateTime.Now) & "/"
            ' Counts the records after the current one: with 5 records, the first iteration logs 4
            ' remaining.
            Dim remaining As Integer = result.Records.Count
            Dim watermarkScheme As ApplicationData.Watermark = Nothing
            Dim watermark As Bitmap = Nothing
            If result.UploadRule.GetWatermarkPreset().Length > 0 Then
                watermarkScheme = AppData.GetWatermarks()(result.UploadRule.GetWatermarkPreset())
                Try
                    ' The watermark is decoded once and drawn onto every record's picture; its
                    ' stream is left open, which Image.FromStream needs for as long as the image
                    ' lives.
                    watermark = Image.FromStream(New FileStream(watermarkScheme.GetImagePath(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), False, False)
                Catch ex As Exception
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	加载水印：" & watermarkScheme.GetImagePath() & " 失败！"})
                    ' Emptying Records aborts the whole batch, because a processing preset was
                    ' requested and cannot be honoured for any record.
                    result.Records.Clear()
                    Exit Sub
                End Try
            End If

            For Each record As AcquisitionResult.Record In result.Records
                remaining -= 1
                ' The counter is lowered before the skip so the remaining count stays right for
                ' later records.
                If result.ErrRecords.Contains(record) Then Continue For

                Dim source As Bitmap = Nothing
                Dim thumb As Bitmap = Nothing
                Try
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	下载图片：" & Path.GetFileName(record.GetPicAddress())})
                    ' The picture is copied out of the response, which is closed at once; the
                    ' bitmap keeps its copy for as long as it is in use.
                    Using response As Net.WebResponse = Net.WebRequest.Create(record.GetPicUrl()).GetResponse()
                        Dim data As New MemoryStream
                        response.GetResponseStream().CopyTo(data)
                        source = New Bitmap(data)
                    End Using
                Catch ex As Exception
                    If thumb Is Nothing = False Then source.Dispose()
                    record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.上传失败)
                    result.ErrRecords.Add(record)
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	下载图片失败：" & Path.GetFileName(record.GetPicAddress()) & "  队列剩余：" & remaining & " 条。"})
                    Continue For
                End Try

                ' An 18-digit name running from the year down to ten-thousandths of a second, used
                ' both locally and on the FTP side.
                Dim stamp As String = Strings.Format(DateTime.Now, "yyyyMMddHHmmssffff")
                ' Includes the dot; a URL without an extension gives an empty string, so files get
                ' no extension and are encoded as JPEG.
                Dim ext As String = Path.GetExtension(record.GetPicUrl())
                ' The extension is held back until the end so the same base can also name the
                ' "_small" copy; records that fail later keep an address without it.
                record.SetPicAddress(record.GetPicAddress() & stamp)
                record.SetPicFtpUrl(ftpDir & stamp & ext)
                '_____________________缩略图
                If result.UploadRule.GetThumbnailPreset().Length > 0 Then
                    Try
                        Dim thumbnailSize As ApplicationData.PictureSize = AppData.GetThumbnailSizes()(result.UploadRule.GetThumbnailPreset())
                        ' Both sides set means an exact resize; one side zero means scale by the
                        ' other side, but only when the picture is larger on that side; otherwise
                        ' thumb stays Nothing and the full-size source is used.
                        If thumbnailSize.GetSize().X > 0 AndAlso thumbnailSize.GetSize().Y > 0 Then
                            thumb = New Bitmap(source, thumbnailSize.GetSize().X, thumbnailSize.GetSize().Y)
                        ElseIf thumbnailSize.GetSize().X = 0 AndAlso source.Height > thumbnailSize.GetSize().Y Then
                            ' "/" is floating division, so with height bound 200 and an 800x600
                            ' source: 200 / 600 * 800 = 266.67, rounded to 267 on assignment.
                            Dim scaled As Integer = thumbnailSize.GetSize().Y / source.Height * source.Width
                            thumb = New Bitmap(source, scaled, thumbnailSize.GetSize().Y)
                        ElseIf thumbnailSize.GetSize().Y = 0 AndAlso source.Width > thumbnailSize.GetSize().X Then
                            ' With width bound 300 and a 1200x900 source: 300 / 1200 * 900 = 225.
                            Dim scaled As Integer = thumbnailSize.GetSize().X / source.Width * source.Height
                            thumb = New Bitmap(source, thumbnailSize.GetSize().X, scaled)
                        End If
                    Catch ex As Exception
                        If thumb Is Nothing = False Then source.Dispose()
                        record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.上传失败)
                        result.ErrRecords.Add(record)
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	生成缩略图失败：" & Path.GetFileName(record.GetPicAddress() & ext) & "  队列剩余：" & remaining & " 条。"})
                        Continue For
                    End Try
                End If
                '_______________________________加水印
                If result.UploadRule.GetWatermarkPreset().Length > 0 Then
                    Try
                        ' Without a thumbnail the watermark goes onto a clone, so the source stays
                        ' unmarked for the small-picture step.
                        If thumb Is Nothing Then thumb = source.Clone
                        Dim pos As Point
                        ' Offsets add on left, top and centred axes but are subtracted from the
                        ' right and bottom, so they always point inward from the chosen edge. For
                        ' an 800-wide picture and a 200-wide watermark, top right with offset (10,
                        ' 10) gives (590, 10); centred gives x = 300 + offset X. An unmatched
                        ' position leaves (0, 0).
                        Select Case watermarkScheme.GetPosition()
                            Case ApplicationData.WatermarkPosition.左上角
                                pos = watermarkScheme.GetOffset()
                            Case ApplicationData.WatermarkPosition.上方居中
                                pos = New Point((thumb.Width - watermark.Width) / 2 + watermarkScheme.GetOffset().X, watermarkScheme.GetOffset().Y)
                            Case ApplicationData.WatermarkPosition.右上角
                                pos = New Point(thumb.Width - watermark.Width - watermarkScheme.GetOffset().X, watermarkScheme.GetOffset().Y)
                            Case ApplicationData.WatermarkPosition.左边居中
                                pos = New Point(watermarkScheme.GetOffset().X, (thumb.Height - watermark.Height) / 2 + watermarkScheme.GetOffset().Y)
                            Case ApplicationData.WatermarkPosition.正中央
                                pos = New Point((thumb.Width - watermark.Width) / 2 + watermarkScheme.GetOffset().X, (thumb.Height - watermark.Height) / 2 + watermarkScheme.GetOffset().Y)
                            Case ApplicationData.WatermarkPosition.右边居中
                                pos = New Point(thumb.Width - watermark.Width - watermarkScheme.GetOffset().X, (thumb.Height - watermark.Height) / 2 + watermarkScheme.GetOffset().Y)
                            Case ApplicationData.WatermarkPosition.左下角
                                pos = New Point(watermarkScheme.GetOffset().X, thumb.Height - watermark.Height - watermarkScheme.GetOffset().Y)
                            Case ApplicationData.WatermarkPosition.下方居中
                                pos = New Point((thumb.Width - watermark.Width) / 2 + watermarkScheme.GetOffset().X, thumb.Height - watermark.Height - watermarkScheme.GetOffset().Y)
                            Case ApplicationData.WatermarkPosition.右下角
                                pos = New Point(thumb.Width - watermark.Width - watermarkScheme.GetOffset().X, thumb.Height - watermark.Height - watermarkScheme.GetOffset().Y)
                        End Select
                        Dim g As Graphics = Graphics.FromImage(thumb)
                        g.SmoothingMode = SmoothingMode.AntiAlias
                        ' The watermark is drawn at its own pixel size, never scaled, so parts
                        ' beyond the picture's edges are clipped.
                        g.DrawImage(watermark, New Rectangle(pos, watermark.Size), New Rectangle(New Point(0, 0), watermark.Size), GraphicsUnit.Pixel)
                    Catch ex As Exception
                        If thumb Is Nothing = False Then source.Dispose()
                        record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.上传失败)
                        result.ErrRecords.Add(record)
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	添加水印失败：" & Path.GetFileName(record.GetPicAddress() & ext) & "  队列剩余：" & remaining & " 条。"})
                        Continue For
                    End Try
                End If
                Dim format As System.Drawing.Imaging.ImageFormat
                ' The chosen format is applied only to a processed bitmap.
                Select Case ext
                    Case ".gif"
                        format = Drawing.Imaging.ImageFormat.Gif
                    Case ".png"
                        format = Drawing.Imaging.ImageFormat.Png
                    Case Else
                        format = Drawing.Imaging.ImageFormat.Jpeg
                End Select

                Try
                    If thumb Is Nothing Then
                        ' With no thumbnail and no watermark, the decoded source is written back
                        ' in the format it was decoded from.
                        source.Save(record.GetPicAddress() & ext)
                    Else
                        thumb.Save(record.GetPicAddress() & ext, format)
                        ' Disposing and clearing thumb lets the small-picture step build a fresh
                        ' bitmap.
                        thumb.Dispose()
                        thumb = Nothing
                    End If
                Catch ex As Exception
                    If thumb Is Nothing = False Then source.Dispose()
                    record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.上传失败)
                    result.ErrRecords.Add(record)
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	生成缩略图失败：" & Path.GetFileName(record.GetPicAddress() & ext) & "  队列剩余：" & remaining & " 条。"})
                    Continue For
                End Try
                '__________________________生成小图
                If result.UploadRule.GetSmallPicturePreset().Length > 0 Then
                    Try
                        ' The small picture is resized from the original source, so it never
                        ' carries the watermark.
                        Dim smallPictureSize As ApplicationData.PictureSize = AppData.GetSmallPictureSizes()(result.UploadRule.GetSmallPicturePreset())
                        If smallPictureSize.GetSize().X > 0 AndAlso smallPictureSize.GetSize().Y > 0 Then
                            thumb = New Bitmap(source, smallPictureSize.GetSize().X, smallPictureSize.GetSize().Y)
                        ElseIf smallPictureSize.GetSize().X = 0 AndAlso source.Width > smallPictureSize.GetSize().X Then
                            Dim scaled As Integer = smallPictureSize.GetSize().Y / source.Height * source.Width
                            thumb = New Bitmap(source, scaled, smallPictureSize.GetSize().Y)
                        ElseIf smallPictureSize.GetSize().Y = 0 AndAlso source.Height > smallPictureSize.GetSize().Y Then
                            Dim scaled As Integer = smallPictureSize.GetSize().X / source.Width * source.Height
                            thumb = New Bitmap(source, smallPictureSize.GetSize().X, scaled)
                        End If
                        ' If no branch assigned thumb, this call throws and the record fails like
                        ' any other step.
                        thumb.Save(record.GetPicAddress() & "_small" & ext, format)
                        record.SetLitPicAddress(record.GetPicAddress() & "_small" & ext)
                        thumb.Dispose()
                        thumb = Nothing
                    Catch ex As Exception
                        If thumb Is Nothing = False Then source.Dispose()
                        record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.上传失败)
                        result.ErrRecords.Add(record)
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	生成小图失败：" & Path.GetFileName(record.GetPicAddress() & ext) & "  队列剩余：" & remaining & " 条。"})
                        Continue For
                    End Try
                End If
                ' Only now does the address get its extension, matching the file saved above.
                record.SetPicAddress(record.GetPicAddress() & ext)
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	上传图片成功：" & Path.GetFileName(record.GetPicAddress()) & "  队列剩余：" & remaining & " 条。"})
                ' The source is released only on the success path, once both files are written.
                If source Is Nothing = False Then source.Dispose()
            Next
            ' The watermark was shared by all records, so it is released only after the loop.
            If watermark Is Nothing = False Then watermark.Dispose()
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	上传图片完成。有" & result.ErrRecords.Count & "条失败。"})
            TrimWorkingSet()

        Else
            ' Declared outside the loops so the Catch below can reach the client that failed.
            Dim client As DownloadClient = Nothing
            If synchronous Then
                Dim ftpDir As String = result.UploadRule.GetMediasDir() & "/" & ConvertDateTokens(result.UploadRule.GetDateFolderFormat(), DateTime.Now) & "/"
                Dim remaining As Integer = result.Records.Count

                For Each record As AcquisitionResult.Record In result.Records
                    remaining -= 1
                    If result.ErrRecords.Contains(record) Then Continue For
                    Try
                        ' Here the stamp already carries the extension, so local and FTP names are
                        ' complete at once.
                        Dim stamp As String = Format(DateTime.Now, "yyyyMMddHHmmssffff") & Path.GetExtension(record.GetPicUrl())
                        record.SetPicAddress(record.GetPicAddress() & stamp)
                        record.SetPicFtpUrl(ftpDir & stamp)
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	下载图片：" & Path.GetFileName(record.GetPicAddress())})
                        client = New DownloadClient
                        client.SetTimeoutSeconds(10)
                        ' Blocks until the file is written or the 10-second client timeout ends
                        ' it; any error lands in the Catch and marks the record.
                        client.DownloadFile(New Uri(record.GetPicUrl()), record.GetPicAddress())
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	上传图片成功：" & Path.GetFileName(record.GetPicAddress()) & "  队列剩余：" & remaining & " 条。"})
                    Catch ex As Exception
                        record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.上传失败)
                        result.ErrRecords.Add(record)
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	下载图片失败：" & Path.GetFileName(record.GetPicAddress()) & "  队列剩余：" & remaining & " 条。"})
                    End Try
                Next
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	上传图片完成。有" & result.ErrRecords.Count & "条失败。"})
            Else
                ' This loop neither skips records in ErrRecords nor sets FTP URLs; each client
                ' carries its record as a tag so the completion handler can find it.
                For Each record As AcquisitionResult.Record In result.Records
                    Try
                        client = New DownloadClient
                        client.SetTag(record)
                        AddHandler client.DownloadFileCompleted, AddressOf OnDownloadFileCompleted
                        Dim fileName As String = Format(DateTime.Now, "yyyyMMddHHmmssffff") & Path.GetExtension(record.GetPicUrl())
                        record.SetPicAddress(record.GetPicAddress() & fileName)
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & result.Task.Line & "	下载图片：" & Path.GetFileName(record.GetPicAddress())})
                        ' Returns at once; success or failure is reported only by
                        ' OnDownloadFileCompleted, and TrimWorkingSet below runs while downloads
                        ' may still be in flight.
                        client.DownloadFileAsync(New Uri(record.GetPicUrl()), record.GetPicAddress())
                    Catch ex As Exception
                        ' A download that never started raises no completion event, so its client
                        ' is disposed here instead of in the handler.
                        If client Is Nothing = False Then
                            client.Dispose()
                        End If
                        record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.上传失败)
                        result.ErrRecords.Add(record)
                    End Try
                Next


            End If
            TrimWorkingSet()
        End If
    End Sub

    ''' <summary>
    ''' Runs once per asynchronous download; sender is the DownloadClient started for the record,
    ''' and the record leads back to its batch through GetResult.
    ''' </summary>
    Public Sub OnDownloadFileCompleted(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs)
        Dim record As AcquisitionResult.Record = CType(sender, DownloadClient).GetTag()
        ' The log line reports completed or failed from e.Error alone, naming the local file the
        ' record points to.
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & "	" & record.GetResult().Task.Line & "	下载图片" & IIf(e.Error Is Nothing, "完成。", "失败。") & "  存放在:" & Path.GetFileName(record.GetPicAddress())})
        ' Only an error marks the record; the failure lands in the ErrRecords of the record's own
        ' batch, which FetchPictures has already returned from.
        If e.Error IsNot Nothing Then
            record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.上传失败)
            record.GetResult().ErrRecords.Add(record)
        End If
        ' Each client serves exactly one download, so it is disposed as soon as its completion has
        ' been handled.
        CType(sender, DownloadClient).Dispose()
    End Sub
    ''' <summary>
    ''' Asks the system to trim the process's working set. Only Windows has that call; elsewhere
    ''' (Mono on Linux) the setter throws, so nothing is done there.
    ''' </summary>
    Private Sub TrimWorkingSet()
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then Process.GetCurrentProcess().MinWorkingSet = New IntPtr(5)
    End Sub
End Module
