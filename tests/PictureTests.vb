Imports System.Drawing
Imports System.IO

''' <summary>
''' Each test starts the main window, puts presets into the shared AppData and calls FetchPictures
''' with True. The saved files and ErrRecords are checked as soon as that call returns, with no
''' pumping.
''' </summary>
Public Class PictureTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseWindows()
    End Sub

    ''' <summary>
    ''' The caller owns the returned Bitmap. The Graphics is disposed inside, so the clear is done
    ''' before the image is saved or drawn on.
    ''' </summary>
    Private Shared Function Filled(ByVal width As Integer, ByVal height As Integer, ByVal color As Color) As Bitmap
        Dim image As New Bitmap(width, height)
        Using g As Graphics = Graphics.FromImage(image)
            g.Clear(color)
        End Using
        Return image
    End Function

    ''' <summary>A collected record whose picture is served on 127.0.0.1, under an upload rule.</summary>
    Private Shared Function Collected(ByVal rules As Runing.UpRules, ByVal folder As String) As Runing.AcquisitionResult
        Dim png As New MemoryStream
        Filled(400, 200, Color.Red).Save(png, Imaging.ImageFormat.Png)
        Dim result As New Runing.AcquisitionResult(New Runing.AcquisitionTask) With {.UploadRule = rules}
        Dim record As New Runing.AcquisitionResult.Record
        ' The picture's address is whatever ServeOnce answers, with "item.png" appended, so the
        ' fetch reads the bytes from this machine.
        record.SetPicUrl(ServeOnce(png.ToArray(), "image/png") & "item.png")
        ' This is a folder, not a file. After the fetch, GetPicAddress is opened as an image, so
        ' the fetch replaces the folder with the saved file's path.
        record.SetPicAddress(folder)
        record.SetResult(result)
        result.Records.Add(record)
        Return result
    End Function

    <Fact>
    Public Sub APictureIsDownloadedResizedWatermarkedAndGetsASmallCopy()
        StartMainWindow()
        ' The trailing separator lets later paths be built by plain concatenation, as in folder &
        ' "mark.png".
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Filled(20, 10, Color.Blue).Save(folder & "mark.png", Imaging.ImageFormat.Png)
        ' The presets go into the shared AppData under the names the rule quotes. The indexer
        ' overwrites whatever an earlier test left under those names.
        Runing.AppData.GetThumbnailSizes()("宽200") = New Runing.ApplicationData.PictureSize("宽200", New Point(200, 0))
        Runing.AppData.GetSmallPictureSizes()("50x40") = New Runing.ApplicationData.PictureSize("50x40", New Point(50, 40))
        Runing.AppData.GetWatermarks()("水印") = New Runing.ApplicationData.Watermark("水印", folder & "mark.png", Runing.ApplicationData.WatermarkPosition.右下, New Point(5, 5))
        Dim rules As New Runing.UpRules("规则") With {.ThumbnailPreset = "宽200", .WatermarkPreset = "水印", .SmallPicturePreset = "50x40", .MediasDir = "/uploads", .DateFolderFormat = String.Empty}
        Dim result As Runing.AcquisitionResult = Collected(rules, folder)

        ' With True, the results can be read as soon as the call returns. The False calls in
        ' PublishingTests have to pump the log instead.
        Runing.FetchPictures(result, True)

        Assert.Empty(result.ErrRecords)
        Dim record As Runing.AcquisitionResult.Record = result.Records(0)
        ' With DateFolderFormat empty, the uploaded path is expected to start directly under
        ' MediasDir.
        Assert.StartsWith("/uploads/", record.GetPicFtpUrl())
        Using saved As New Bitmap(record.GetPicAddress())
            ' The height is given as 0. The 400×200 picture scaled to width 200 keeps its 2:1
            ' ratio, giving 200×100.
            Assert.Equal(New Size(200, 100), saved.Size)
            ' (10, 10) lies far from the bottom-right mark, so it keeps the source's red.
            Assert.Equal(Color.Red.ToArgb(), saved.GetPixel(10, 10).ToArgb())
            ' The 20×10 mark sits bottom right with a 5-pixel margin, so it covers x 175–194 and y
            ' 85–94. The point (185, 90) lies inside it.
            Assert.Equal(Color.Blue.ToArgb(), saved.GetPixel(200 - 5 - 10, 100 - 5 - 5).ToArgb())
        End Using
        Using small As New Bitmap(record.GetLitPicAddress())
            ' The small copy takes both given sides, 50×40, even though the source is 2:1.
            Assert.Equal(New Size(50, 40), small.Size)
        End Using
    End Sub

    <Fact>
    Public Sub APictureThatCannotBeFetchedMarksItsRecordFailed()
        StartMainWindow()
        Runing.AppData.GetThumbnailSizes()("宽200") = New Runing.ApplicationData.PictureSize("宽200", New Point(200, 0))
        Dim rules As New Runing.UpRules("规则") With {.ThumbnailPreset = "宽200", .WatermarkPreset = String.Empty, .SmallPicturePreset = String.Empty, .MediasDir = String.Empty, .DateFolderFormat = String.Empty}
        Dim result As New Runing.AcquisitionResult(New Runing.AcquisitionTask) With {.UploadRule = rules}
        Dim record As New Runing.AcquisitionResult.Record
        ' Nothing is expected to listen on loopback port 1, so this download fails.
        record.SetPicUrl("http://127.0.0.1:1/none.png")
        record.SetPicAddress(Path.GetTempPath())
        result.Records.Add(record)

        Runing.FetchPictures(result, True)

        ' The failed record, and only it, is listed.
        Assert.Equal({record}, result.ErrRecords)
    End Sub
End Class
