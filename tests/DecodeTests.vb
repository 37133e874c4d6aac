Imports Xunit

Public Class DecodeTests
    <Fact>
    Public Sub read_file_ShowsEachKeyAndValueEndingInEnd()
        ' Each test writes its bytes to a fresh temp file and clears the shared editor, so the
        ' compared text holds only this run's output.
        Dim file = Sample.Write(Sample.Bytes)
        Dim editor = Sample.Editor()

        ' Boxes closes each message box the decode opens and returns their texts, so the test
        ' never waits on a box.
        Dim shown = Sample.Boxes(Sub() decode.read_file(file))

        ' A well-formed file raises only the closing box.
        Assert.Equal({"fertig"}, shown)
        ' Carriage returns are stripped so the comparison holds whatever line break the editor
        ' inserts.
        Assert.Equal(String.Join(vbLf,
            "[HKEY_LOCAL_MACHINE\Software\Test]",
            """Name""=""abc""",
            """Bin""=hex:0A,FF,10",
            """Num""=dword:12345678",
            """Multi""=multi_sz:""a"",""bc""",
            "[HKEY_CURRENT_USER\Foo]",
            """Seven""=multi_sz:""a"",""bc""",
            """Mui""=mui_sz:""@res.dll,-12""",
            """Old""=mui_sz:""@res.dll,-3""",
            "[HKEY_CLASSES_ROOT\.txt]",
            "#end", ""), editor.Text.Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub rd_entry_UnknownTypesShowAMessageAndTheRecordLengthFindsTheNext()
        ' A value of unknown type 9 whose length counts two bytes past its name, then a key under
        ' unknown hive 7.
        Dim file = Sample.Write(Sample.Parse("00 00 00 00 00 00 00 00",
            "0C 00 02 00 09 00 02 00 00 00 41 00 00 00 EE EE",
            "08 00 01 00 07 00 02 00 42 00 00 00"))
        Dim editor = Sample.Editor()

        Dim shown = Sample.Boxes(Sub() decode.read_file(file))

        ' Each unknown record raises its own message, and decoding still reaches the end.
        Assert.Equal({"unbekannter HKEY", "unbekannter HKEY", "fertig"}, shown)
        Assert.Equal("""A"" ????????????????????????????????????????????????????????? " & vbLf & "B]" & vbLf & "#end" & vbLf,
                     editor.Text.Replace(vbCr, ""))
    End Sub
End Class
