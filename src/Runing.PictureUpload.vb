' Uploads each acquisition record's picture files to an FTP folder built from the record set's
' upload rule plus a date-formatted subfolder, and posts progress lines to the main form.
' UploadPictures either uploads one record at a time on a single client, adding failed records to
' ErrRecords, or starts one asynchronous client per record, whose outcome OnUploadFileCompleted
' handles. CheckFtpPath is requested on the folder URL before any upload starts. Every log line
' goes through BeginInvoke, so AppendLog runs on the form's thread and is not awaited.
Imports System.IO
Imports System.Net
Partial Public Module Runing
    ''' <summary>
    ''' The synchronous flag picks the branch: true blocks until every file is sent, while false
    ''' returns once all uploads have been started.
    ''' </summary>
    Public Sub UploadPictures(ByVal Result As AcquisitionResult, ByVal synchronous As Boolean)
        If synchronous = True Then
            Dim ftp As New DownloadClient
            ftp.SetTimeoutSeconds(10)
            ftp.Credentials = New NetworkCredential(Result.UploadRule.GetFtpUser(), Result.UploadRule.GetFtpPassword())
            ' The date folder sits between two copies of the same separator string, so appending a
            ' file name to a URL that ends with it puts the file inside that folder.
            Dim dateFolder As String = StringTable.GetString(305088049) & ConvertDateTokens(Result.UploadRule.GetDateFolderFormat(), DateTime.Now) & StringTable.GetString(305088049)
            ' The server gets a table prefix only when its first six characters differ from it.
            ' The port follows a separator, then the directory, which is led by the separator
            ' unless it already starts with one. An empty directory adds nothing.
            Dim folderUrl As String = IIf(Result.UploadRule.GetFtpServer().Substring(0, 6) <> StringTable.GetString(305075334), StringTable.GetString(305075334), String.Empty) _
                                    & Result.UploadRule.GetFtpServer() & StringTable.GetString(305075353) & Result.UploadRule.GetFtpPort() & IIf(Result.UploadRule.GetFtpDirectory().Length > 0, (IIf(Result.UploadRule.GetFtpDirectory().Substring(0, 1) <> StringTable.GetString(305088049), StringTable.GetString(305088049), String.Empty) & Result.UploadRule.GetFtpDirectory()), String.Empty) & dateFolder
            ' The Boolean result is discarded, so uploads proceed whether or not the check
            ' succeeds.
            CheckFtpPath(folderUrl, Result.UploadRule.GetFtpUser(), Result.UploadRule.GetFtpPassword())
            ' remaining counts the records still left after the current one. With 3 records, the
            ' first log reads 2 and the last reads 0.
            Dim remaining As Integer = Result.Records.Count
            For Each record As AcquisitionResult.Record In Result.Records
                remaining = remaining - 1
                ' A record that is already in ErrRecords is skipped. remaining was decremented
                ' first, so later log counts stay in step.
                If Result.ErrRecords.Contains(record) Then GoTo NextRecord
                Try
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & Result.Task.Line & StringTable.GetString(305075345) & Path.GetFileName(record.GetPicAddress())})
                    ' The remote name keeps only the local file name, so two records whose files
                    ' share a name write to the same remote path.
                    ftp.UploadFile(folderUrl & Path.GetFileName(record.GetPicAddress()), record.GetPicAddress())
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & Result.Task.Line & StringTable.GetString(305075322) & Path.GetFileName(record.GetPicAddress()) & StringTable.GetString(305075267) & remaining & StringTable.GetString(305075282)})
                Catch ex As Exception
                    ' A failed main picture gets DownFileError, but the loop still goes on to try
                    ' the small picture.
                    record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.DownFileError)
                    Result.ErrRecords.Add(record)
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & Result.Task.Line & StringTable.GetString(305075239) & Path.GetFileName(record.GetPicAddress()) & StringTable.GetString(305075267) & remaining & StringTable.GetString(305075282)})
                End Try
                ' The small picture is sent only when its address is non-empty. A failure sets
                ' DownPicError, replacing any earlier error info on the record.
                If record.GetLitPicAddress() IsNot Nothing AndAlso record.GetLitPicAddress().Length > 0 Then
                    Try
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & Result.Task.Line & StringTable.GetString(305075248) & Path.GetFileName(record.GetLitPicAddress())})
                        ftp.UploadFile(folderUrl & Path.GetFileName(record.GetLitPicAddress()), record.GetLitPicAddress())
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & Result.Task.Line & StringTable.GetString(305075219) & Path.GetFileName(record.GetLitPicAddress())})
                    Catch ex As Exception
                        record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.DownPicError)
                        Result.ErrRecords.Add(record)
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & Result.Task.Line & StringTable.GetString(305075219) & Path.GetFileName(record.GetLitPicAddress())})
                    End Try
                End If
NextRecord:
            Next
            ' The total counts every entry in ErrRecords, including records that were already
            ' there before this call.
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & Result.Task.Line & StringTable.GetString(305075706) & Result.ErrRecords.Count & StringTable.GetString(305075649)})
        Else
            ' This branch joins server, port, directory and date folder without the prefix or
            ' separator checks, so the rule's values must already carry them.
            Dim folderUrl As String = Result.UploadRule.GetFtpServer() & StringTable.GetString(305075353) & Result.UploadRule.GetFtpPort() & Result.UploadRule.GetFtpDirectory() & ConvertDateTokens(Result.UploadRule.GetDateFolderFormat(), DateTime.Now) & StringTable.GetString(305088049)
            CheckFtpPath(folderUrl, Result.UploadRule.GetFtpUser(), Result.UploadRule.GetFtpPassword())
            For Each record As AcquisitionResult.Record In Result.Records
                ' Each record gets its own client, tagged with the record so the completion
                ' handler can recover it.
                Dim ftp As New DownloadClient
                ftp.SetTag(record)
                ftp.Credentials = New NetworkCredential(Result.UploadRule.GetFtpUser(), Result.UploadRule.GetFtpPassword())
                AddHandler ftp.UploadFileCompleted, AddressOf OnUploadFileCompleted
                Try
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & Result.Task.Line & StringTable.GetString(305075345) & Path.GetFileName(record.GetPicAddress())})
                    ' The call returns at once. The Catch covers only failures to start the upload
                    ' and does not add the record to ErrRecords; transfer errors arrive in
                    ' OnUploadFileCompleted.
                    ftp.UploadFileAsync(New Uri(folderUrl & Path.GetFileName(record.GetPicAddress())), record.GetPicAddress())
                Catch ex As Exception
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & Result.Task.Line & StringTable.GetString(305075239) & Path.GetFileName(record.GetPicAddress())})
                End Try
            Next
        End If
        ' In asynchronous mode this runs while uploads may still be in progress.
        TrimWorkingSet()
    End Sub
    Public Sub OnUploadFileCompleted(ByVal sender As Object, ByVal e As UploadFileCompletedEventArgs)
        ' The record comes from the tag set before the upload started, and its result supplies the
        ' task line.
        Dim record As AcquisitionResult.Record = CType(CType(sender, DownloadClient).GetTag(), AcquisitionResult.Record)
        ' One of two table strings is chosen by whether e.Error is Nothing.
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & record.GetResult().Task.Line & StringTable.GetString(305075668) & IIf(e.Error Is Nothing, StringTable.GetString(305075619), StringTable.GetString(305075640)) & StringTable.GetString(305075597) & Path.GetFileName(record.GetPicAddress())})
        If e.Error IsNot Nothing Then
            record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.DownFileError)
            record.GetResult().ErrRecords.Add(record)
        End If
        ' Each client carries a single upload, so it is disposed once its completion has been
        ' handled.
        CType(sender, DownloadClient).Dispose()
    End Sub
    Public Function ListFtpDirectory(ByVal FtpDir As String, ByVal UserName As String, ByVal Pwd As String) As List(Of String)
        Dim request As FtpWebRequest
        Dim response As FtpWebResponse = Nothing
        Dim fileList As String = String.Empty
        Dim responseStream As StreamReader
        Try
            request = CType(WebRequest.Create(New Uri(FtpDir)), FtpWebRequest)
            With request
                .UseBinary = True
                .Credentials = New NetworkCredential(UserName, Pwd)
                .KeepAlive = False
                .Method = StringTable.GetString(305075588)
                response = .GetResponse
                responseStream = New StreamReader(response.GetResponseStream(), System.Text.Encoding.Default)
                fileList = responseStream.ReadToEnd
            End With
            ' An empty listing returns Nothing, the same as a failure. Split with no arguments
            ' breaks on whitespace, so names containing spaces split apart.
            If fileList.Length > 0 Then
                Dim list As New List(Of String)
                list.AddRange(fileList.Split)
                Return list
            End If
        Catch ex As Exception
            ' Errors are shown to the user, then the function falls through and returns Nothing.
            MessageBox.Show(ex.Message)
        Finally
            ' The Finally block also runs on the early Return, so the response is closed on every
            ' path.
            If response IsNot Nothing Then response.Close()
            response = Nothing
            request = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns True only when GetResponse completes without throwing. Any exception, including a
    ''' bad URI, yields False.
    ''' </summary>
    Public Function CheckFtpPath(ByVal FtpPath As String, ByVal UserName As String, ByVal Pwd As String) As Boolean
        Dim request As FtpWebRequest
        Try
            request = CType(WebRequest.Create(New Uri(FtpPath)), FtpWebRequest)
            With request
                .UseBinary = True
                .Credentials = New NetworkCredential(UserName, Pwd)
                .KeepAlive = False
                .Method = StringTable.GetString(305075609)
                .GetResponse()
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
