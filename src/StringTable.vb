''' <summary>
''' Stand-in for the program's hidden string table. The strings stay hidden: each lookup answers the
''' id's digits as text. Every spelling the code uses (GetString, GetText, ady, and StringLookup's)
''' reaches GetString.
''' </summary>
Public NotInheritable Class StringTable
    Public Shared Function GetString(ByVal id As Integer) As String
        Return id.ToString()
    End Function

    Public Shared Function GetText(ByVal id As Integer) As String
        Return GetString(id)
    End Function

    Public Shared Function ady(ByVal id As Integer) As String
        Return GetString(id)
    End Function
End Class

Public NotInheritable Class StringLookup
    Public Shared Function GetString(ByVal id As Integer) As String
        Return StringTable.GetString(id)
    End Function

    Public Shared Function ady(ByVal id As Integer) As String
        Return StringTable.GetString(id)
    End Function
End Class
