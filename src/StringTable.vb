''' <summary>
''' Stand-in for the program's hidden string table. The strings stay hidden: each lookup answers the
''' id's digits as text.
''' </summary>
Public NotInheritable Class StringTable
    Public Shared Function GetString(ByVal id As Integer) As String
        Return id.ToString()
    End Function
End Class
