Imports Xunit

Public Class EncodeTests
    <Fact>
    Public Sub b_WritesARecordForEachKeyAndValueLine()
        Dim file = Sample.Write({})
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

        encode.b(file)

        Assert.Equal(Sample.Bytes, IO.File.ReadAllBytes(file))
    End Sub

    <Fact>
    Public Sub b_GivesBackTheBytesThatDecodeRead()
        Dim file = Sample.Write(Sample.Bytes)
        Dim copy = Sample.Write({})
        Sample.Editor()

        Sample.Boxes(Sub() decode.a(file))
        encode.b(copy)

        Assert.Equal(Sample.Bytes, IO.File.ReadAllBytes(copy))
    End Sub

    <Fact>
    Public Sub wr_entry_DwordOfWrongLengthShowsTheLine()
        Dim file = Sample.Write({})
        Sample.Editor().Text = "[HKEY_CURRENT_USER\Foo]" & vbCrLf & """Num""=dword:123" & vbCrLf & "#end" & vbCrLf

        Dim shown = Sample.Boxes(Sub() encode.b(file))

        Assert.Equal({"Fehler zeile:1"}, shown)
    End Sub
End Class
