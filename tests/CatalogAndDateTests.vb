''' <summary>The dated names of the picture folders and the category catalog's lists.</summary>
Public Class CatalogAndDateTests
    Implements IDisposable

    Private ReadOnly _catalog As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))) = Runing.PageCatalog

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseWindows()
        Runing.PageCatalog = _catalog
    End Sub

    <Fact>
    Public Sub DateTokensGiveTheMonthAndTheWeekdayWholeTokenByToken()
        ' A Sunday at half past ten.
        Dim sunday As New Date(2026, 12, 20, 10, 30, 0)
        Assert.Equal("202612", Runing.ConvertDateTokens("yyyymm", sunday))
        Assert.Equal("第1第 第7第 第0第", Runing.ConvertDateTokens("w ww d", sunday))
    End Sub

    <Fact>
    Public Sub AnEntryPageThatFailsToLoadIsFetchedAgainOnTheNextSelection()
        StartMainWindow()
        Runing.GetTaskManageButton().PerformClick()
        Dim panel As OptionsPanel = Runing.GetTaskManageGroup()
        ' A group whose entries come from a page fetched on first selection; nothing answers on port 1.
        Dim group As New Dictionary(Of String, String) From {{StringTable.GetString(305123384), "http://127.0.0.1:1/"}}
        Runing.PageCatalog = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))) From {
            {"女装", New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))) From {{"连衣裙", New Dictionary(Of String, Dictionary(Of String, String)) From {{"长裙", group}}}}}}

        ' Choosing the source selects the first category, subcategory, group and entry in turn.
        panel.CollectionSiteComboBox.SelectedIndex = -1
        panel.CollectionSiteComboBox.SelectedIndex = 2

        Assert.Equal("长裙", panel.collectionLevel3CategoryListBox.SelectedItem)
        Assert.Empty(panel.collectionLevel4CategoryListBox.Items)
        Assert.Same(group, Runing.PageCatalog("女装")("连衣裙")("长裙"))
        Assert.Equal({StringTable.GetString(305123384)}, group.Keys)
    End Sub
End Class
