Public NotInheritable Class ValueHolder
    Dim iCount As Integer = 0
    ''' <summary>
    ''' Shared by every instance, unlike iCount, which each object keeps.
    ''' </summary>
    Shared Count As Double = 0
    Dim Key As String

    Public Sub New(ByVal _Key As String)
        Key = _Key
    End Sub

End Class
