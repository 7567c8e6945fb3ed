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

    ''' <summary>
    ''' Reads Key as JSON: an object becomes a Hashtable, an array an ArrayList, a string a String,
    ''' a whole number a Long, any other number a Double, true/false a Boolean and null Nothing.
    ''' Nothing when Key is not a JSON object.
    ''' </summary>
    Public Function bz() As Hashtable
        iCount = 0
        Try
            SkipSpace()
            If iCount >= Key.Length OrElse Key(iCount) <> "{"c Then Return Nothing
            Return CType(ReadValue(), Hashtable)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub SkipSpace()
        While iCount < Key.Length AndAlso Char.IsWhiteSpace(Key(iCount))
            iCount += 1
        End While
    End Sub

    ''' <summary>
    ''' Reads the value at iCount and moves iCount past it.
    ''' </summary>
    Private Function ReadValue() As Object
        SkipSpace()
        Select Case Key(iCount)
            Case "{"c
                Dim table As New Hashtable
                iCount += 1
                SkipSpace()
                If Key(iCount) = "}"c Then
                    iCount += 1
                    Return table
                End If
                Do
                    SkipSpace()
                    Dim name As String = CStr(ReadValue())
                    SkipSpace()
                    If Key(iCount) <> ":"c Then Throw New FormatException()
                    iCount += 1
                    table(name) = ReadValue()
                    SkipSpace()
                    iCount += 1
                    If Key(iCount - 1) = "}"c Then Return table
                    If Key(iCount - 1) <> ","c Then Throw New FormatException()
                Loop
            Case "["c
                Dim list As New ArrayList
                iCount += 1
                SkipSpace()
                If Key(iCount) = "]"c Then
                    iCount += 1
                    Return list
                End If
                Do
                    list.Add(ReadValue())
                    SkipSpace()
                    iCount += 1
                    If Key(iCount - 1) = "]"c Then Return list
                    If Key(iCount - 1) <> ","c Then Throw New FormatException()
                Loop
            Case """"c
                Dim text As New System.Text.StringBuilder
                iCount += 1
                While Key(iCount) <> """"c
                    If Key(iCount) = "\"c Then
                        iCount += 1
                        Select Case Key(iCount)
                            Case "b"c : text.Append(ChrW(8))
                            Case "f"c : text.Append(ChrW(12))
                            Case "n"c : text.Append(ChrW(10))
                            Case "r"c : text.Append(ChrW(13))
                            Case "t"c : text.Append(ChrW(9))
                            Case "u"c
                                text.Append(ChrW(Convert.ToInt32(Key.Substring(iCount + 1, 4), 16)))
                                iCount += 4
                            Case Else : text.Append(Key(iCount))
                        End Select
                    Else
                        text.Append(Key(iCount))
                    End If
                    iCount += 1
                End While
                iCount += 1
                Return text.ToString()
            Case Else
                Dim start As Integer = iCount
                While iCount < Key.Length AndAlso (",:]} " & vbTab & vbCr & vbLf).IndexOf(Key(iCount)) < 0
                    iCount += 1
                End While
                Dim word As String = Key.Substring(start, iCount - start)
                Select Case word
                    Case "true" : Return True
                    Case "false" : Return False
                    Case "null" : Return Nothing
                End Select
                Dim whole As Long
                If Long.TryParse(word, Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, whole) Then Return whole
                Return Double.Parse(word, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
        End Select
    End Function

End Class
