Imports System.IO
Imports 淘客采集大师.Runing
Imports 淘客采集大师.Runing.AcquisitionResult

''' <summary>Publishing collected records: their pictures downloaded and uploaded at once.</summary>
Public Class PublishingTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes one instance per test, so each test gets a fresh folder. Dispose removes it with
    ''' everything downloaded into it.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "PublishingTests" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar

    Public Sub New()
        Directory.CreateDirectory(_folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseWindows()
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>
    ''' The record is linked back to its result and added to that result's list, so the fetch sees
    ''' it together with the rule.
    ''' </summary>
    Private Shared Function NewRecord(ByVal result As AcquisitionResult, ByVal picUrl As String, ByVal picAddress As String) As Record
        Dim record As New Record
        record.SetPicUrl(picUrl)
        record.SetPicAddress(picAddress)
        record.SetResult(result)
        result.Records.Add(record)
        Return record
    End Function

    ''' <summary>
    ''' This is a substring match against every line in the task log list box.
    ''' </summary>
    Private Shared Function Logged(ByVal text As String) As Boolean
        Return GetTaskLogListBox().Items.Cast(Of String)().Any(Function(line) line.Contains(text))
    End Function

    <Fact>
    Public Sub PicturesDownloadedAtOnceFailOnlyWhenTheirDownloadFails()
        StartMainWindow()
        Dim result As New AcquisitionResult(New AcquisitionTask) With {
            .UploadRule = New UpRules("规则") With {.ThumbnailPreset = String.Empty, .WatermarkPreset = String.Empty, .SmallPicturePreset = String.Empty}}
        ' These three bytes are not a real PNG. With no presets set, the test expects them written
        ' to disk unchanged.
        Dim fetched As Record = NewRecord(result, ServeOnce({1, 2, 3}, "image/png") & "item.png", _folder)
        ' This is not a URL, so the download fails and this record alone should end up in
        ' ErrRecords.
        Dim malformed As Record = NewRecord(result, "no address", _folder)

        ' With False, the call returns before the downloads end. The log is then pumped until
        ' either closing message appears.
        FetchPictures(result, False)

        Assert.True(PumpUntil(Function() Logged("下载图片完成。") OrElse Logged("下载图片失败。")))
        Assert.Equal({malformed}, result.ErrRecords)
        Assert.Equal({1, 2, 3}, File.ReadAllBytes(fetched.GetPicAddress()))
    End Sub

    <Fact>
    Public Sub APictureUploadedAtOnceIsNotCountedFailed()
        StartMainWindow()
        ' The address is read as host, port, picture folder and date folder; an HTTP host takes the upload here.
        Dim result As New AcquisitionResult(New AcquisitionTask) With {
            .UploadRule = New UpRules("规则") With {.FtpServer = ServeOnce({}, "text/plain") & "up", .FtpPort = "1", .FtpDirectory = "/", .DateFolderFormat = String.Empty}}
        ' FtpServer is an HTTP address served once with an empty body, and the upload lands there.
        File.WriteAllBytes(_folder & "item.png", {1, 2, 3})
        ' The picture URL is empty; only the local file at the picture address is uploaded.
        NewRecord(result, String.Empty, _folder & "item.png")

        UploadPictures(result, False)

        ' This waits until the first string appears in the log, then requires one line where it is
        ' followed directly by the second.
        Assert.True(PumpUntil(Function() Logged(StringTable.GetString(305075668))))
        Assert.True(Logged(StringTable.GetString(305075668) & StringTable.GetString(305075619)))
        ' An upload made at once must leave ErrRecords empty.
        Assert.Empty(result.ErrRecords)
    End Sub
End Class
