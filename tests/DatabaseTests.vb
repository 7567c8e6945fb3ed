''' <summary>Tests against the website database that .ci/run starts: MariaDB, taoke/taoke on 127.0.0.1.</summary>
Public Class DatabaseTests
    Implements IDisposable

    ''' <summary>
    ''' Shared so the other test classes connect with the same settings. The arguments follow
    ''' DataBaseInfo's constructor order, ending with the MySql data type.
    ''' </summary>
    Public Shared Function TestDatabase() As Runing.ApplicationData.DataBaseInfo
        Return New Runing.ApplicationData.DataBaseInfo("测试库", "127.0.0.1", "3306", "taoke", "taoke", "taoke", String.Empty, Runing.ApplicationData.DataType.MySql)
    End Function

    ''' <summary>
    ''' Closes the windows a test opened, so the next test starts with no leftover forms.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseWindows()
    End Sub

    <Fact>
    Public Sub TheSqlTestWindowRunsAStatementAndReportsAFailedOne()
        Dim window As New TestSQL With {.DatabaseSettings = TestDatabase()}
        window.Show()
        ' The UNION removes duplicates and yields the rows 2 and 3, which is why the second
        ' assertion counts 2 rows.
        window.SqlTextBox.Text = "SELECT 1 + 1 AS n UNION SELECT 3"
        window.TestButton.PerformClick()
        Assert.Equal("SQL语句通过测试，可以放心使用", window.InfoTextBox.Text)
        Assert.Equal(2, CType(window.ResultGrid.DataSource, DataTable).Rows.Count)

        window.SqlTextBox.Text = "SELECT * FROM no_such_table"
        window.TestButton.PerformClick()
        Assert.StartsWith("SQL语句未通过测试：", window.InfoTextBox.Text)
        ' A failed statement also clears the grid's data source, so the rows from the earlier run
        ' are no longer shown.
        Assert.Null(window.ResultGrid.DataSource)
    End Sub
End Class
