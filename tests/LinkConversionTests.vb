Imports System.Text

Public Class LinkConversionTests
    Implements IDisposable

    ''' <summary>
    ''' The gateway address is saved and restored in Dispose, because the test points it at a server
    ''' on this machine.
    ''' </summary>
    Private ReadOnly _gateway As String = Runing.TopServerUrl

    Public Sub Dispose() Implements IDisposable.Dispose
        Runing.TopServerUrl = _gateway
        CloseWindows()
    End Sub

    <Fact>
    Public Sub ItemIdsAreConvertedToPromotionLinksThroughTheOpenApi()
        ' The open platform's gateway, on this machine: it knows item 123456 only.
        Runing.TopServerUrl = ServeOnce(Encoding.UTF8.GetBytes("{""taobaoke_items_detail_get_response"":{""taobaoke_item_details"":{""taobaoke_item_detail"":[{""item"":{""num_iid"":123456},""click_url"":""http://s.click.example/t=1""}]}}}"), "application/json")
        StartMainWindow()
        Runing.GetTaskManageButton().PerformClick()
        With Runing.GetTaskManageGroup()
            ' The API path is chosen and given a key and a secret, and two ids are entered one per
            ' line.
            .ConversionToolUseApiCheckBox.Checked = True
            .ConversionToolAppKeyTextBox.Text = "appkey"
            .ConversionToolAppSecretTextBox.Text = "secret"
            .ConversionToolInputTextBox.Text = "123456" & vbCrLf & "654321"
            ClickOnItsTab(.StartConversionButton)
            ' Conversion finishes after the click, so the test waits for the first result to
            ' appear.
            Assert.True(PumpUntil(Function() .ConversionToolResultListBox.Items.Count > 0))
            ' Only 123456 converts, to the click_url given in the canned response. 654321 is
            ' absent from the response and appears in neither list.
            Assert.Equal({"http://s.click.example/t=1"}, .ConversionToolResultListBox.Items.Cast(Of String)())
            ' The source list keeps only the ids that converted, so it lines up with the result
            ' list entry by entry.
            Assert.Equal({"123456"}, .ConversionToolSourceListBox.Items.Cast(Of String)())
        End With
    End Sub
End Class
