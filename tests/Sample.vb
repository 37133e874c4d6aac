Imports System.IO
Imports System.Reflection

''' <summary>
''' A binary file with a key under each hive and a value of each type, and the helpers that run a
''' job on the program's own editor, My.Forms.Form1.
''' </summary>
Module Sample
    ' The header (B2 74 83 1D, then the size 303 = 2F 01 00 00), then one record a line.
    Public ReadOnly Bytes As Byte() = Parse(
        "B2 74 83 1D 2F 01 00 00",
        "20 00 01 00 02 00 0E 00 53 00 6F 00 66 00 74 00 77 00 61 00 72 00 65 00 5C 00 54 00 65 00 73 00 74 00 00 00",
        "18 00 02 00 01 00 05 00 08 00 4E 00 61 00 6D 00 65 00 00 00 61 00 62 00 63 00 00 00",
        "11 00 02 00 03 00 04 00 03 00 42 00 69 00 6E 00 00 00 0A FF 10",
        "12 00 02 00 04 00 04 00 04 00 4E 00 75 00 6D 00 00 00 78 56 34 12",
        "1E 00 02 00 07 00 06 00 0C 00 4D 00 75 00 6C 00 74 00 69 00 00 00 61 00 00 00 62 00 63 00 00 00 00 00",
        "0C 00 01 00 01 00 04 00 46 00 6F 00 6F 00 00 00",
        "1E 00 02 00 07 00 06 00 0C 00 53 00 65 00 76 00 65 00 6E 00 00 00 61 00 00 00 62 00 63 00 00 00 00 00",
        "28 00 02 00 15 00 04 00 1A 00 4D 00 75 00 69 00 00 00 40 00 72 00 65 00 73 00 2E 00 64 00 6C 00 6C 00 2C 00 2D 00 31 00 32 00 00 00",
        "26 00 02 00 15 00 04 00 18 00 4F 00 6C 00 64 00 00 00 40 00 72 00 65 00 73 00 2E 00 64 00 6C 00 6C 00 2C 00 2D 00 33 00 00 00",
        "0E 00 01 00 00 00 05 00 2E 00 74 00 78 00 74 00 00 00")

    Function Parse(ByVal ParamArray records As String()) As Byte()
        Return String.Join(" ", records).Split(" "c).Select(Function(b) Convert.ToByte(b, 16)).ToArray()
    End Function

    Function Write(ByVal content As Byte()) As String
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllBytes(file, content)
        Return file
    End Function

    ''' <summary>The editor that decode and encode use, emptied; the default instance is per thread.</summary>
    Function Editor() As RichTextBox
        Editor = WindowsApplication1.My.Forms.Form1.RichTextBox1
        Editor.Clear()
    End Function

    ''' <summary>
    ''' Runs a job and closes each message box it opens; under Mono a box is a form in
    ''' Application.OpenForms. Returns the boxes' texts in order.
    ''' </summary>
    Function Boxes(ByVal job As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
                    Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If text IsNot Nothing Then texts.Add(text.GetValue(box)) : box.Close()
                Next
            End Sub
        closer.Start()
        Try
            job()
        Finally
            closer.Dispose()
        End Try
        Return texts
    End Function
End Module
