''' <summary>
''' Converts registry-export-style text in Form1's RichTextBox1 into a binary file made of
''' little-endian 16-bit fields. write_file writes a four-byte signature and leaves bytes 4 to 7 for
''' the total file length. It then reads the editor line by line with copyline and passes each line
''' to wr_entry, until a line beginning with "#end"; only after that does it go back and fill in the
''' length. wr_entry turns a bracketed key line into a record of kind 1 and a quoted name=value line
''' into a record of kind 2, choosing the value type from the text after the '='. Every field goes
''' out through write_word or write_dword, and the shared line counter lets wr_entry name the faulty
''' line in its messages.
''' </summary>
Public Class encode
    ''' <summary>
    ''' Zero-based index of the next editor line to read. It is shared so that wr_entry can report
    ''' line - 1 for the entry it is handling, and write_file resets it to zero on each call.
    ''' </summary>
    Shared line As Integer
    Public Shared Sub write_file(ByVal file As String)
        ' FileMode.Create truncates an existing file, so each run writes the file anew.
        Dim wr As New IO.FileStream(file, IO.FileMode.Create)
        Dim entry As String
        line = 0
        Dim val As Integer
        Try
            wr.Position = 0
            wr.WriteByte(&HB2)
            wr.WriteByte(&H74)
            wr.WriteByte(&H83)
            wr.WriteByte(&H1D)
            ' Bytes 4 to 7 are skipped here and filled with the total length after the loop, once
            ' that length is known.
            wr.Position = 8
            ' Each pass reads one line. The "#end" line is still handed to wr_entry, which writes
            ' nothing for it because it starts with neither '[' nor a quote.
            Do
                entry = copyline(line)
                line += 1

                wr_entry(entry, wr)
            Loop Until (entry.StartsWith("#end"))
            ' The final position is the file length, written at offset 4 as four little-endian
            ' bytes. Clearing the low byte before each division by &H100 keeps the division exact:
            ' 300 (&H12C) gives 2C 01 00 00.
            val = wr.Position
            wr.Position = 4
            wr.WriteByte(val And &HFF)
            val = val And Not &HFF
            val = val / &H100
            wr.WriteByte(val And &HFF)
            val = val And Not &HFF
            val = val / &H100
            wr.WriteByte(val And &HFF)
            val = val And Not &HFF
            val = val / &H100
            wr.WriteByte(val And &HFF)
        Finally
            wr.Close()
        End Try
    End Sub
    Public Shared Function copyline(ByVal line As Integer) As String
        Dim fp As Integer
        fp = Form1.RichTextBox1.GetFirstCharIndexFromLine(line)
        Dim ep As Integer
        ep = Form1.RichTextBox1.GetFirstCharIndexFromLine(line + 1)
        ' An earlier selection is cleared first: Mono's editor can otherwise return an empty one.
        Form1.RichTextBox1.DeselectAll()
        Form1.RichTextBox1.Select(fp, ep - fp)
        ' The selection runs to the start of the next line, so the text keeps its line break. That
        ' is why callers strip one character more than the closing bracket or quote. The editor's
        ' selection changes as a side effect.
        ' An editor that keeps vbCrLf, like Mono's, gives a break of two characters: it becomes one.
        copyline = Form1.RichTextBox1.SelectedText.Replace(vbCrLf, vbLf)
    End Function
    ''' <summary>
    ''' Every record starts with four words: length, record kind (rc), type, and offset, which is
    ''' the name's character count including its terminator. Value records add a fifth word for the
    ''' value size in bytes. length counts the bytes from the type word to the record's end, which
    ''' is the full record size minus 4.
    ''' </summary>
    Public Shared Sub wr_entry(ByVal entry As String, ByVal wr As IO.FileStream)
        Dim length As Integer
        Dim rc As Integer
        Dim offset As Integer
        Dim value_offset As Integer
        Dim vtype As Integer
        Dim keystr As String
        Dim valuestr As String
        Dim i As Integer
        Dim la() As String
        ' A line starting with anything other than '[' or a quote writes nothing.
        If entry(0) <> "[" Then GoTo secondpart
        rc = 1
        ' Each root prefix is removed together with the last two characters, the ']' and the line
        ' break, and vtype records the root as 0, 1 or 2. A bracketed line with any other root
        ' keeps its whole text and vtype 0.
        If entry.StartsWith("[HKEY_CLASSES_ROOT\") Then
            entry = entry.Remove(0, 19)
            entry = entry.Remove(entry.Length - 2, 2)
            vtype = 0
        End If

        If entry.StartsWith("[HKEY_CURRENT_USER\") Then
            entry = entry.Remove(0, 19)
            entry = entry.Remove(entry.Length - 2, 2)
            vtype = 1
        End If


        If entry.StartsWith("[HKEY_LOCAL_MACHINE\") Then
            entry = entry.Remove(0, 20)
            entry = entry.Remove(entry.Length - 2, 2)
            vtype = 2
        End If
        ' Example: [HKEY_CURRENT_USER\Software] leaves "Software" (8 characters), so length is
        ' (8+3)*2 = 22. That is the type and offset words (4), 16 bytes of text and the 2-byte
        ' terminator; offset is 9.
        length = (entry.Length + 3) * 2
        offset = entry.Length + 1
        write_word(length, wr)
        write_word(rc, wr)
        write_word(vtype, wr)
        write_word(offset, wr)
        For i = 0 To entry.Length - 1
            write_word(Asc(entry(i)), wr)
        Next
        write_word(0, wr)

        Exit Sub

secondpart:
        If entry(0) <> """" Then Exit Sub
        rc = 2
        ' The name is the text between the opening quote and the next quote, and the value starts
        ' two characters after that quote, past the '='. Example: "Name"="abc" gives keystr Name
        ' and valuestr "abc", still with its quotes and line break.
        keystr = entry.Remove(entry.IndexOf("""", 1) + 1)
        keystr = keystr.Remove(keystr.Length - 1, 1)
        keystr = keystr.Remove(0, 1)
        valuestr = entry.Remove(0, entry.IndexOf("""", 1) + 2)


        ' The first character of the value chooses the format: a quote for a string (type 1), h
        ' for hex (3), d for dword (4), m for the multi-string forms. Any other character writes
        ' nothing, not even the header.
        Select Case valuestr(0)

            Case """"
                vtype = 1
                ' Strips the closing quote and line break, then the opening quote. For name Name
                ' and value abc this gives length (4+3+5)*2 = 24, offset 5 and value_offset 8.
                valuestr = valuestr.Remove(valuestr.Length - 2, 2)
                valuestr = valuestr.Remove(0, 1)
                length = (keystr.Length + valuestr.Length + 5) * 2
                offset = keystr.Length + 1
                value_offset = (valuestr.Length + 1) * 2
                write_word(length, wr)
                write_word(rc, wr)
                write_word(vtype, wr)
                write_word(offset, wr)
                write_word(value_offset, wr)

                ' Writing the low byte and then a zero gives the same two bytes write_word writes,
                ' for codes below 256.
                For i = 0 To keystr.Length - 1
                    wr.WriteByte(Asc(keystr(i)))
                    wr.WriteByte(0)
                Next
                write_word(0, wr)

                For i = 0 To valuestr.Length - 1
                    write_word(Asc(valuestr.Chars(i)), wr)
                Next
                write_word(0, wr)

            Case "h"
                ' line was already advanced in write_file, so line - 1 is the zero-based index of
                ' this entry's line. Processing continues after the message.
                If valuestr.StartsWith("hex:") <> True Then MsgBox("Fehler zeile:" & line - 1)
                vtype = 3
                ' Only the line break is removed, then "hex:". Each comma-separated field becomes
                ' one byte, so value_offset is the byte count; hex:01,ff with name Name gives
                ' offset 5, value_offset 2 and length 10 + 2 + 6 = 18.
                valuestr = valuestr.Remove(valuestr.Length - 1, 1)
                valuestr = valuestr.Remove(0, 4)
                la = valuestr.Split(",")
                offset = keystr.Length + 1
                value_offset = la.Length
                length = offset * 2 + value_offset + 6
                write_word(length, wr)
                write_word(rc, wr)
                write_word(vtype, wr)
                write_word(offset, wr)
                write_word(value_offset, wr)
                For i = 0 To keystr.Length - 1
                    write_word(Asc(keystr(i)), wr)
                Next
                write_word(0, wr)
                For i = 0 To la.Length - 1
                    wr.WriteByte(Convert.ToInt32(la(i), 16))
                Next

            Case "d"
                If valuestr.StartsWith("dword:") <> True Then MsgBox("Fehler zeile:" & line - 1)
                vtype = 4
                valuestr = valuestr.Remove(valuestr.Length - 1, 1)
                valuestr = valuestr.Remove(0, 6)
                ' A value that is not eight hex digits is shown as a faulty line and gets no record,
                ' so that the records after it keep their place.
                If valuestr.Length <> 8 OrElse Not UInt32.TryParse(valuestr, Globalization.NumberStyles.AllowHexSpecifier, Nothing, Nothing) Then MsgBox("Fehler zeile:" & line - 1) : Exit Sub
                ' length is 2k + 12: the type, offset and size words (6), the name with its
                ' terminator (2k + 2) and four value bytes. The size word is the fixed 4 written
                ' below.
                length = keystr.Length * 2 + 12
                offset = keystr.Length + 1
                value_offset = (valuestr.Length + 1) * 2
                write_word(length, wr)
                write_word(rc, wr)
                write_word(vtype, wr)
                write_word(offset, wr)
                write_word(4, wr)
                For i = 0 To keystr.Length - 1
                    write_word(Asc(keystr(i)), wr)
                Next
                write_word(0, wr)

                Try
                    ' Remove(0, 4) keeps the last four digits, the low half, which is written
                    ' first, and Remove(4, 4) keeps the first four. For 0000012c the bytes are 2C
                    ' 01 00 00.
                    write_dword(Convert.ToInt32(valuestr.Remove(0, 4), 16), wr)
                    write_dword(Convert.ToInt32(valuestr.Remove(4, 4), 16), wr)
                Catch ex As Exception
                    If valuestr.Length <> 8 Then MsgBox("Fehler zeile:" & line - 1) : Exit Sub
                End Try


            Case "m"
                ' Index 8 is a colon only in multi_sz:, and index 9 is '0' in multi_sz_07:.
                ' mui_sz: is tested by its prefix, and anything else is handled as multi_sz_21:.
                If valuestr(8) = ":" Then
                    If valuestr.StartsWith("multi_sz:""") <> True Then MsgBox("Fehler zeile:" & line - 1)
                    vtype = 7
                    ' After the line break and the 9-character prefix are removed, text like
                    ' "a","bc" remains. Each pass takes the text between a leading quote and the
                    ' next "," and then drops it together with the comma; the last piece loses
                    ' both quotes. sl holds indices 0 to 256.
                    valuestr = valuestr.Remove(valuestr.Length - 1, 1)
                    valuestr = valuestr.Remove(0, 9)
                    Dim sl(256) As String
                    Dim count As Integer
                    count = 0
                    While valuestr.IndexOf(""",""") <> -1
                        sl(count) = valuestr.Substring(1, valuestr.IndexOf(""",""") - 1)
                        count = count + 1
                        valuestr = valuestr.Remove(0, valuestr.IndexOf(""",""") + 2)
                    End While
                    sl(count) = valuestr.Substring(1, valuestr.Length - 2)


                    ' length starts with the name, the fixed fields and the closing zero word, and
                    ' each string adds its characters and terminator. value_offset starts at zero,
                    ' as every VB local does, and ends as the list's size in bytes including the
                    ' final zero word: for a and bc, 4 + 6 + 2 = 12.
                    length = (keystr.Length + 5) * 2
                    offset = keystr.Length + 1

                    For i = 0 To count
                        length = length + (sl(i).Length + 1) * 2
                        value_offset = value_offset + (sl(i).Length + 1) * 2
                    Next
                    value_offset = value_offset + 2
                    write_word(length, wr)
                    write_word(rc, wr)
                    write_word(vtype, wr)
                    write_word(offset, wr)
                    write_word(value_offset, wr)


                    For i = 0 To keystr.Length - 1
                        wr.WriteByte(Asc(keystr(i)))
                        wr.WriteByte(0)
                    Next
                    write_word(0, wr)

                    Dim ii As Integer

                    ' Each string ends with two zero bytes, and one more zero word after the last
                    ' string ends the list.
                    For ii = 0 To count
                        For i = 0 To sl(ii).Length - 1
                            write_word(Asc(sl(ii)(i)), wr)
                        Next
                        wr.WriteByte(0)
                        wr.WriteByte(0)
                    Next
                    write_word(0, wr)

                ElseIf valuestr(9) = "0" Then
                    If valuestr.StartsWith("multi_sz_07:""") <> True Then MsgBox("Fehler zeile:" & line - 1)
                    vtype = 7
                    ' Removes the closing quote and break, then the 13-character prefix with its
                    ' opening quote. The rest is split at each '|', so a|bc gives a and bc,
                    ' written as in the multi_sz: branch.
                    valuestr = valuestr.Remove(valuestr.Length - 2, 2)
                    valuestr = valuestr.Remove(0, 13)
                    Dim sl() As String
                    sl = valuestr.Split("|")

                    length = (keystr.Length + 5) * 2
                    offset = keystr.Length + 1

                    For i = 0 To sl.Length - 1
                        length = length + (sl(i).Length + 1) * 2
                        value_offset = value_offset + (sl(i).Length + 1) * 2
                    Next

                    value_offset = value_offset + 2
                    write_word(length, wr)
                    write_word(rc, wr)
                    write_word(vtype, wr)
                    write_word(offset, wr)
                    write_word(value_offset, wr)

                    For i = 0 To keystr.Length - 1
                        wr.WriteByte(Asc(keystr(i)))
                        wr.WriteByte(0)
                    Next
                    write_word(0, wr)

                    Dim ii As Integer

                    For ii = 0 To sl.Length - 1
                        For i = 0 To sl(ii).Length - 1
                            write_word(Asc(sl(ii)(i)), wr)
                        Next
                        wr.WriteByte(0)
                        wr.WriteByte(0)
                    Next
                    write_word(0, wr)
                ElseIf valuestr.StartsWith("mui_sz:""") = True Then
                    ' The text between the quotes is written as one string of type 21, laid out
                    ' like the plain string case.
                    vtype = 21
                    valuestr = valuestr.Remove(valuestr.Length - 2, 2)
                    valuestr = valuestr.Remove(0, 8)

                    length = (keystr.Length + valuestr.Length + 5) * 2
                    offset = keystr.Length + 1
                    value_offset = (valuestr.Length + 1) * 2
                    write_word(length, wr)
                    write_word(rc, wr)
                    write_word(vtype, wr)
                    write_word(offset, wr)
                    write_word(value_offset, wr)

                    For i = 0 To keystr.Length - 1
                        wr.WriteByte(Asc(keystr(i)))
                        wr.WriteByte(0)
                    Next
                    write_word(0, wr)

                    For i = 0 To valuestr.Length - 1
                        write_word(Asc(valuestr.Chars(i)), wr)
                    Next
                    write_word(0, wr)
                Else

                    If valuestr.StartsWith("multi_sz_21:""") <> True Then MsgBox("Fehler zeile:" & line - 1)
                    ' Type 21 as with mui_sz:. After the 13-character prefix is removed, the text
                    ' is written as one string with no splitting at separators.
                    vtype = 21
                    valuestr = valuestr.Remove(valuestr.Length - 2, 2)
                    valuestr = valuestr.Remove(0, 13)
                    length = (keystr.Length + valuestr.Length + 5) * 2
                    offset = keystr.Length + 1
                    value_offset = (valuestr.Length + 1) * 2
                    write_word(length, wr)
                    write_word(rc, wr)
                    write_word(vtype, wr)
                    write_word(offset, wr)
                    write_word(value_offset, wr)

                    For i = 0 To keystr.Length - 1

                        wr.WriteByte(Asc(keystr(i)))
                        wr.WriteByte(0)
                    Next
                    write_word(0, wr)

                    For i = 0 To valuestr.Length - 1
                        write_word(Asc(valuestr.Chars(i)), wr)
                    Next
                    write_word(0, wr)

                End If

        End Select

    End Sub
    ''' <summary>
    ''' Writes the low 16 bits of word, low byte first, and the &amp;HFF00 mask drops any higher
    ''' bits. Dividing by &amp;H100 after masking is exact: &amp;H12C gives 2C 01.
    ''' </summary>
    Public Shared Sub write_word(ByVal word As UInt32, ByVal wr As IO.FileStream)

        wr.WriteByte(word And &HFF)

        word = word And &HFF00
        word = word / &H100

        wr.WriteByte(word And &HFF)


    End Sub
    ''' <summary>
    ''' Writes the same two bytes as write_word. A 32-bit value comes from calling it once per
    ''' 16-bit half, as the dword case does.
    ''' </summary>
    Public Shared Sub write_dword(ByVal word As UInt32, ByVal wr As IO.FileStream)

        wr.WriteByte(word And &HFF)

        word = word And &HFF00
        word = word / &H100

        wr.WriteByte(word And &HFF)


    End Sub
End Class
