' Stand-in for SharpICTCLAS: only the members this program calls, written from its callers.
' Segmentation is done by jieba.NET, whose dictionaries are read from Resources\ beside this assembly.
Imports System.IO
Imports JiebaNet.Segmenter

Namespace SharpICTCLAS
    Public Class WordResult
        Public sWord As String
    End Class

    Public Class SegmentEventArgs
        Inherits EventArgs
    End Class

    Public Class WordSegment
        Private _jieba As JiebaSegmenter

        Public Sub InitWordSegment(path As String)
            ConfigManager.ConfigFileBaseDir = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(WordSegment).Assembly.Location), "Resources")
            _jieba = New JiebaSegmenter()
        End Sub

        ' The array starts and ends with an empty sentence marker: the caller skips the first and last items.
        Public Function Segment(sentence As String, nKind As Integer) As List(Of WordResult())
            Dim words As New List(Of WordResult) From {New WordResult With {.sWord = String.Empty}}
            For Each w In _jieba.Cut(sentence)
                words.Add(New WordResult With {.sWord = w})
            Next
            words.Add(New WordResult With {.sWord = String.Empty})
            Return New List(Of WordResult()) From {words.ToArray()}
        End Function
    End Class
End Namespace
