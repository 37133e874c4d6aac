Imports Xunit

Public Class EncodeTests
    <Fact>
    Public Sub write_file_WritesARecordForEachKeyAndValueLine()
        ' write_file fills this empty temp file from the editor text.
        Dim file = Sample.Write({})
        ' A blank line writes nothing, and lowercase hex, multi_sz_07 and multi_sz_21 give the
        ' same records that decode shows as uppercase hex, multi_sz and mui_sz.
        Sample.Editor().Text = String.Join(vbCrLf,
            "[HKEY_LOCAL_MACHINE\Software\Test]",
            """Name""=""abc""",
            """Bin""=hex:0a,ff,10",
            """Num""=dword:12345678",
            """Multi""=multi_sz:""a"",""bc""",
            "",
            "[HKEY_CURRENT_USER\Foo]",
            """Seven""=multi_sz_07:""a|bc""",
            """Mui""=mui_sz:""@res.dll,-12""",
            """Old""=multi_sz_21:""@res.dll,-3""",
            "[HKEY_CLASSES_ROOT\.txt]",
            "#end", "")

        encode.write_file(file)

        Assert.Equal(Sample.Bytes, IO.File.ReadAllBytes(file))
    End Sub

    <Fact>
    Public Sub write_file_GivesBackTheBytesThatDecodeRead()
        Dim file = Sample.Write(Sample.Bytes)
        Dim copy = Sample.Write({})
        ' Only clears the editor, which read_file fills and write_file then reads back.
        Sample.Editor()

        Sample.Boxes(Sub() decode.read_file(file))
        encode.write_file(copy)

        Assert.Equal(Sample.Bytes, IO.File.ReadAllBytes(copy))
    End Sub

    <Fact>
    Public Sub wr_entry_DwordThatIsNotEightHexDigitsShowsTheLineAndGetsNoRecord()
        Dim file = Sample.Write({})
        Sample.Editor().Text = String.Join(vbCrLf,
            "[HKEY_CURRENT_USER\Foo]", """Num""=dword:zzzzzzzz", """Short""=dword:123", """Name""=""abc""", "#end", "")

        Dim shown = Sample.Boxes(Sub() encode.write_file(file))

        ' Error lines count from zero with the key line as 0, and both bad dwords get no record,
        ' so only the key and Name are written.
        Assert.Equal({"Fehler zeile:1", "Fehler zeile:2"}, shown)
        ' The header size 34 hex is 52 bytes: the 8-byte header plus the 16-byte and 28-byte
        ' records.
        Assert.Equal(Sample.Parse("B2 74 83 1D 34 00 00 00",
            "0C 00 01 00 01 00 04 00 46 00 6F 00 6F 00 00 00",
            "18 00 02 00 01 00 05 00 08 00 4E 00 61 00 6D 00 65 00 00 00 61 00 62 00 63 00 00 00"), IO.File.ReadAllBytes(file))
    End Sub
End Class
