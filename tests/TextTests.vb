Imports System.IO
Imports 淘客采集大师.Runing
Imports 淘客采集大师.Runing.AcquisitionResult

''' <summary>The text jobs on collected records: word segmentation, synonyms, links and tags.</summary>
Public Class TextTests
    Implements IDisposable

    ''' <summary>
    ''' The shared data as it was, put back in Dispose.
    ''' </summary>
    Private ReadOnly _appData As ApplicationData = Runing.AppData
    ''' <summary>
    ''' GetTempFileName creates an empty file, which each test overwrites with its word list.
    ''' </summary>
    Private ReadOnly _file As String = Path.GetTempFileName()

    Public Sub New()
        ' Each test works on fresh data, so groups, links and tags from earlier tests are absent.
        Runing.AppData = New ApplicationData
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Runing.AppData = _appData
        File.Delete(_file)
    End Sub

    <Fact>
    Public Sub AChineseSentenceIsCutIntoItsWords()
        Assert.Equal({"我", "爱", "北京", "天安门"}, AppData.Segment("我爱北京天安门"))
        ' An empty string yields no words.
        Assert.Empty(AppData.Segment(String.Empty))
    End Sub

    <Fact>
    Public Sub ASynonymIsAnyNonEmptyWordOfTheLineThatFirstNamesTheWord()
        ' The first line has a space before 长裙 and an empty entry; the second line names 长裙 again.
        File.WriteAllText(_file, "裙子, 长裙,,短裙" & vbCrLf & "鞋子,长裙")
        Assert.True(AppData.LoadKeywords(_file))
        Assert.False(AppData.GetKeywordGroups().ContainsKey(String.Empty))
        ' Reseeds VB's Rnd from the timer.
        Randomize()
        ' Two hundred draws collect the replacements 长裙 can take.
        Dim words As List(Of String) = Enumerable.Range(0, 200).Select(Function(i) AppData.GetKeywordGroups()("长裙").GetReplacement()).Distinct().OrderBy(Function(w) w).ToList()
        ' The first line's group, including 长裙 itself, and the space trimmed; had 长裙 been keyed by
        ' the second line, 鞋子 would appear instead.
        Assert.Equal({"短裙", "裙子", "长裙"}.OrderBy(Function(w) w), words)
        ' The second line still forms its own group under 鞋子, with the words in file order.
        Assert.Equal({"鞋子", "长裙"}, AppData.GetKeywordGroups()("鞋子").Variants)
    End Sub

    <Fact>
    Public Sub CollectedRecordsGetTheirLinksTagsAndSynonyms()
        AppData.SetKeyLinkTables(New Dictionary(Of String, Dictionary(Of String, String)) From {{"内链", New Dictionary(Of String, String) From {{"连衣裙", "夏季连衣裙"}}}})
        AppData.SetTagLists(New Dictionary(Of String, List(Of String)) From {{"标签", New List(Of String) From {"红色", "连衣裙", "蓝色"}}})
        File.WriteAllText(_file, "连衣裙,裙装")
        AppData.LoadKeywords(_file)
        Dim result As New AcquisitionResult(New AcquisitionTask) With {.Tags = New TagSet,
            .UploadRule = New UpRules("规则") With {.KeyLinkTable = "内链", .TagList = "标签", .RewriteTitle = True, .RewriteContent = False}}
        ' Twenty records give the random title rewrite many chances to pick 裙装, which the check
        ' after the loop requires at least once.
        For i As Integer = 1 To 20
            Dim record As New Record
            record.SetTitle("红色连衣裙")
            record.SetSynopsis("这条连衣裙很好看")
            record.SetResult(result)
            result.Records.Add(record)
        Next

        FilterAndRewriteRecords(result)
        Assert.Empty(result.ErrRecords)
        For Each record As Record In result.Records
            ' The keyword in the synopsis becomes an img tag whose alt is the link table's target
            ' and whose src is the keyword.
            Assert.Equal("这条<img alt=""夏季连衣裙"" src=""连衣裙"" />很好看", record.GetSynopsis())
            ' Tags are taken from the title before its words are replaced.
            Assert.Equal("红色连衣裙", record.GetTag())
            Assert.Contains(record.GetTitle(), {"红色连衣裙", "红色裙装"})
        Next
        Assert.Contains(result.Records, Function(r) r.GetTitle() = "红色裙装")
        ' Every one of the twenty records is counted under each tag word found in its title.
        Assert.Equal(20, result.Tags.TagMap("红色").Count)
        Assert.Equal(20, result.Tags.TagMap("连衣裙").Count)
    End Sub
End Class
