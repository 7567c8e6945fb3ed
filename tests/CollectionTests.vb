Imports System.Drawing
Imports System.Text

Public Class CollectionTests
    Implements IDisposable

    ''' <summary>
    ''' The gateway URL is shared static state that this test points at a one-page local server, so
    ''' Dispose puts the saved URL back for the tests that follow.
    ''' </summary>
    Private ReadOnly _gateway As String = Runing.TopServerUrl

    Public Sub Dispose() Implements IDisposable.Dispose
        Runing.TopServerUrl = _gateway
        CloseWindows()
    End Sub

    <Fact>
    Public Sub Unticking查重TurnsPublishingOff()
        StartMainWindow()
        ' The checkbox drives Runing.OptionEnabled both ways: clearing it turns the option off and
        ' ticking it again turns it back on.
        Runing.GetUploadAfterCollectCheckBox().Checked = False
        Assert.False(Runing.OptionEnabled)
        Runing.GetUploadAfterCollectCheckBox().Checked = True
        Assert.True(Runing.OptionEnabled)
    End Sub

    <Fact>
    Public Sub AnApiTaskCollectsTheSearchedItemsItHasNotCollectedBefore()
        ' The open platform's gateway on this machine answers one page of the item search.
        Runing.TopServerUrl = ServeOnce(Encoding.UTF8.GetBytes("{""taobaoke_items_get_response"":{""taobaoke_items"":{""taobaoke_item"":[" &
            "{""num_iid"":111,""title"":""连衣裙"",""nick"":""小店"",""price"":""99.50"",""pic_url"":""http://img.example/1.jpg"",""click_url"":""http://s.click.example/1""}," &
            "{""num_iid"":222,""title"":""半身裙"",""nick"":""小店"",""price"":""59.00"",""pic_url"":""http://img.example/2.jpg"",""click_url"":""http://s.click.example/2""}]}}}"), "application/json")
        StartMainWindow()
        ' The cid is passed on as a search parameter; the page range of 1 to 1 asks for the single
        ' page the local gateway serves.
        Dim task As New Runing.AcquisitionTask With {.ApiAcquisition = New Dictionary(Of String, String) From {{"cid", "16"}}}
        task.SetWebsite("商品信息JS")
        task.SetPage(New Point(1, 1))
        task.SetPicLocation(String.Empty)
        task.SetUploadRules(New Runing.UpRules("规则") With {.Appkey = "appkey", .AppSecret = "secret", .TagList = String.Empty, .MediasDir = "/uploads", .DateFolderFormat = String.Empty})
        ' Marking 222 as collected before the run means only item 111 of the two served items
        ' should become a record.
        task.GetCompleteResultIds().Add("222")

        Dim result As Runing.AcquisitionResult = Runing.RunApiAcquisition(task)

        Dim record As Runing.AcquisitionResult.Record = Assert.Single(result.Records)
        Assert.Equal("111", record.GetId())
        Assert.Equal("连衣裙", record.GetTitle())
        Assert.Equal("http://s.click.example/1", record.GetLink())
        ' 99.5! is a Single literal, so the served price text "99.50" must be parsed into that
        ' value.
        Assert.Equal(99.5!, record.GetPrice())
        ' The new id is appended after the one that was already there, so a later run would skip
        ' both items.
        Assert.Equal({"222", "111"}, task.GetCompleteResultIds())
    End Sub
End Class
