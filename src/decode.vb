' Converts a binary file of registry records into text resembling a registry export in Form1's
' RichTextBox1. read_file skips a fixed 8-byte header and calls rd_entry once per record. rd_entry
' reads each record's fields through the little-endian helpers read_word, read_byte and
' read_dword. It then moves the stream to the start of the next record.
Imports System
Imports System.IO
Public Class decode
   Public Shared Sub read_file(ByVal file As String)
      Dim rd As New FileStream(file, FileMode.Open)
      Try
         ' Records begin right after the 8-byte header.
         rd.Position = 8
         Do
            rd_entry(rd)
            ' The loop ends when the position reaches the end of the file, or passes it where the
            ' last record's length runs beyond a truncated file.
         Loop While rd.Length - rd.Position > 0
         Form1.RichTextBox1.AppendText("#end" & vbCrLf)
      Finally
         rd.Close()
      End Try
      MsgBox("fertig")
   End Sub


   ''' <summary>
   ''' Decodes one record starting at the current position and always leaves the stream at the next
   ''' record.
   ''' </summary>
   Public Shared Sub rd_entry(ByVal rd As FileStream)
      Dim no_bytes As Int32
      Dim name_len As Int32
      Dim wert_type As Int32
      Dim wert_len As Int32
      Dim i As Integer
      Dim neg_offset As Integer
      Dim tmp_w As Integer

      Dim pos As Integer
      pos = rd.Position

      ' no_bytes counts the record's bytes after its first 4 bytes, which hold this length word
      ' and the following type word.
      no_bytes = read_word(rd)
      wert_type = read_word(rd)
      neg_offset += 1
      ' Type 1 marks a key record. Every other type is a named value under the last key written.
      If wert_type = 1 Then
         wert_type = read_word(rd)
         neg_offset += 1
         Select Case wert_type
            Case 0
               Form1.RichTextBox1.AppendText("[HKEY_CLASSES_ROOT\")
            Case 1
               Form1.RichTextBox1.AppendText("[HKEY_CURRENT_USER\")
            Case 2
               Form1.RichTextBox1.AppendText("[HKEY_LOCAL_MACHINE\")
            Case Else
               MsgBox("unbekannter HKEY")
         End Select
         wert_len = read_word(rd)
         neg_offset += 1
         ' Key names are stored as one 16-bit code per character.
         For i = 0 To wert_len - 1
            Form1.RichTextBox1.AppendText(Chr(read_word(rd)))
            neg_offset += 1
         Next
         Form1.RichTextBox1.AppendText("]" & vbCrLf)
      Else
         wert_type = read_word(rd)
         neg_offset += 1
         name_len = read_word(rd)
         neg_offset += 1
         wert_len = read_word(rd)
         neg_offset += 1


         Form1.RichTextBox1.AppendText("""")
         For i = 0 To name_len - 1
            Form1.RichTextBox1.AppendText(Chr(read_word(rd)))
            neg_offset += 1
         Next
         Form1.RichTextBox1.AppendText("""")

         ' Value types 1 and 21 hold one byte per character, unlike the 16-bit name characters.
         Select Case wert_type
            Case 1
               Form1.RichTextBox1.AppendText("=""")
               For i = 0 To wert_len - 1
                  Form1.RichTextBox1.AppendText(Chr(rd.ReadByte))
                  neg_offset += 1
               Next
               Form1.RichTextBox1.AppendText("""")
            Case 21
               Form1.RichTextBox1.AppendText("=mui_sz:""")
               For i = 0 To wert_len - 1
                  Form1.RichTextBox1.AppendText(Chr(rd.ReadByte))
                  neg_offset += 1
               Next
               Form1.RichTextBox1.AppendText("""")
            Case 3
               Form1.RichTextBox1.AppendText("=hex:")
               For i = 0 To wert_len - 1
                  ' Omits the comma after the last byte, so a 3-byte value prints as "0A,FF,10".
                  If i = wert_len - 1 Then
                     Form1.RichTextBox1.AppendText(read_byte(rd))
                  Else
                     Form1.RichTextBox1.AppendText(read_byte(rd) + ",")
                  End If
                  neg_offset += 1
               Next

            Case 4
               Form1.RichTextBox1.AppendText("=dword:")
               Form1.RichTextBox1.AppendText(read_dword(rd))
               neg_offset += 4
            Case 7
               Form1.RichTextBox1.AppendText("=multi_sz:""")
               ' Reads wert_len/2 - 2 words. For example, wert_len 10 reads 3 words.
               For i = 0 To wert_len / 2 - 3
                  tmp_w = read_word(rd)
                  ' A zero word separates strings and is written as a closing quote, comma and
                  ' opening quote.
                  If tmp_w = 0 Then
                     Form1.RichTextBox1.AppendText(""",""")
                  Else
                     Form1.RichTextBox1.AppendText(Chr(tmp_w))
                  End If
                  neg_offset += 1
               Next
               Form1.RichTextBox1.AppendText("""")
            Case Else
               MsgBox("unbekannter HKEY")
               Form1.RichTextBox1.AppendText(" ????????????????????????????????????????????????????????? ")
         End Select
         Form1.RichTextBox1.AppendText(vbCrLf)
      End If
      rd.ReadByte()
      rd.ReadByte()

      neg_offset += 1


      pos += no_bytes
      ' Repositions from the record start rather than trusting what was read. For example, a
      ' record at 8 with no_bytes 20 sends the next read to 32.
      rd.Position = pos + 4


   End Sub
   ''' <summary>
   ''' Combines two bytes little-endian, so bytes 34 12 give 4660 (hex 1234). A missing byte counts
   ''' as -1.
   ''' </summary>
   Public Shared Function read_word(ByVal rd As FileStream) As Integer
      Dim res As Integer
      res = rd.ReadByte()
      res += rd.ReadByte() * 256
      Return res
   End Function
   Public Shared Function read_byte(ByVal rd As FileStream) As String
      ' Formats one byte as two uppercase hex digits, such as 0A.
      Return Hex(rd.ReadByte).PadLeft(2, "0")
   End Function
   ''' <summary>
   ''' Prepends each following byte, so bytes 78 56 34 12 give the string "12345678".
   ''' </summary>
   Public Shared Function read_dword(ByVal rd As FileStream) As String
      Dim res As String
      res = Hex(rd.ReadByte).PadLeft(2, "0")
      res = Hex(rd.ReadByte).PadLeft(2, "0") + res
      res = Hex(rd.ReadByte).PadLeft(2, "0") + res
      res = Hex(rd.ReadByte).PadLeft(2, "0") + res
      Return res
   End Function
End Class
