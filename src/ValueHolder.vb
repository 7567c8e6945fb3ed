Public NotInheritable Class ValueHolder
    ''' <summary>
    ''' Cursor into _text that SkipSpace and every recursive ReadValue call move forward in place,
    ''' so nested values are read in one left-to-right pass.
    ''' </summary>
    Dim _position As Integer = 0
    ''' <summary>
    ''' Shared by every instance, unlike _position, which each object keeps.
    ''' </summary>
    Shared Count As Double = 0
    ''' <summary>
    ''' The text being parsed, fixed by the constructor; every parse reads it again from the start.
    ''' </summary>
    Dim _text As String

    Public Sub New(ByVal text As String)
        _text = text
    End Sub

    ''' <summary>
    ''' Reads the held text as JSON: an object becomes a Hashtable, an array an ArrayList, a string a String,
    ''' a whole number a Long, any other number a Double, true/false a Boolean and null Nothing.
    ''' Nothing when the text is not a JSON object.
    ''' </summary>
    Public Function ParseJsonObject() As Hashtable
        ' Reset so each call parses from the start, even if an earlier call stopped partway.
        _position = 0
        Try
            SkipSpace()
            If _position >= _text.Length OrElse _text(_position) <> "{"c Then Return Nothing
            ' The check above sends ReadValue into the object branch, so the cast holds. Malformed
            ' text surfaces as an exception (index past the end, FormatException or a failed
            ' number parse) that is caught below. Text after the closing brace is not examined.
            Return CType(ReadValue(), Hashtable)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub SkipSpace()
        While _position < _text.Length AndAlso Char.IsWhiteSpace(_text(_position))
            _position += 1
        End While
    End Sub

    ''' <summary>
    ''' Reads the value at _position and moves _position past it.
    ''' </summary>
    Private Function ReadValue() As Object
        SkipSpace()
        ' The branch is chosen by the first non-space character. Anything other than an opening
        ' brace, bracket or quote is read as a bare word.
        Select Case _text(_position)
            Case "{"c
                Dim table As New Hashtable
                _position += 1
                SkipSpace()
                If _text(_position) = "}"c Then
                    _position += 1
                    Return table
                End If
                Do
                    SkipSpace()
                    ' Keys go through ReadValue too, so a bare key such as 5 is accepted and
                    ' converted with CStr. A repeated key overwrites the earlier value in the
                    ' table.
                    Dim name As String = CStr(ReadValue())
                    SkipSpace()
                    If _text(_position) <> ":"c Then Throw New FormatException()
                    _position += 1
                    table(name) = ReadValue()
                    SkipSpace()
                    ' Consumes the separator before checking it: a closing brace ends the object,
                    ' and a comma loops to read the next member.
                    _position += 1
                    If _text(_position - 1) = "}"c Then Return table
                    If _text(_position - 1) <> ","c Then Throw New FormatException()
                Loop
            Case "["c
                Dim list As New ArrayList
                _position += 1
                SkipSpace()
                If _text(_position) = "]"c Then
                    _position += 1
                    Return list
                End If
                Do
                    list.Add(ReadValue())
                    SkipSpace()
                    _position += 1
                    If _text(_position - 1) = "]"c Then Return list
                    If _text(_position - 1) <> ","c Then Throw New FormatException()
                Loop
            Case """"c
                Dim text As New System.Text.StringBuilder
                _position += 1
                ' Reading stops at the first unescaped quote. An escaped quote is consumed by the
                ' escape branch, so it never ends the string.
                While _text(_position) <> """"c
                    If _text(_position) = "\"c Then
                        _position += 1
                        Select Case _text(_position)
                            Case "b"c : text.Append(ChrW(8))
                            Case "f"c : text.Append(ChrW(12))
                            Case "n"c : text.Append(ChrW(10))
                            Case "r"c : text.Append(ChrW(13))
                            Case "t"c : text.Append(ChrW(9))
                            Case "u"c
                                text.Append(ChrW(Convert.ToInt32(_text.Substring(_position + 1, 4), 16)))
                                _position += 4
                            ' Any other escaped character, such as a quote, backslash or slash, is
                            ' kept as itself.
                            Case Else : text.Append(_text(_position))
                        End Select
                    Else
                        text.Append(_text(_position))
                    End If
                    _position += 1
                End While
                ' Steps past the closing quote.
                _position += 1
                Return text.ToString()
            Case Else
                Dim start As Integer = _position
                ' A bare word runs until a delimiter, whitespace or the end of the text. For
                ' example, in -12.5e3] it stops at the bracket.
                While _position < _text.Length AndAlso (",:]} " & vbTab & vbCr & vbLf).IndexOf(_text(_position)) < 0
                    _position += 1
                End While
                Dim word As String = _text.Substring(start, _position - start)
                Select Case word
                    Case "true" : Return True
                    Case "false" : Return False
                    Case "null" : Return Nothing
                End Select
                Dim whole As Long
                ' Whole numbers that fit in a Long come back as Long, so 12 gives 12L. Values such
                ' as 12.5, 1e3 or a number beyond Long range fall through to Double, and a word
                ' that is neither throws.
                If Long.TryParse(word, Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, whole) Then Return whole
                Return Double.Parse(word, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
        End Select
    End Function

End Class
