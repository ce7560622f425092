Imports System.IO
Imports VALSALOR.Tools.JF_Ora
Imports Xunit

Public Class TnsNamesTests

    <Fact>
    Public Sub TnsNamesOra_ParsesTheEntriesOfAFile()
        ' A temporary file holds two entries. The comment line and the blank line inside ORCL must
        ' be skipped, and TEST is written on two lines without blanks.
        Dim file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".ora")
        IO.File.WriteAllText(file, String.Join(vbCrLf,
            "# main database",
            "ORCL =",
            "  (DESCRIPTION =",
            "    (ADDRESS = (PROTOCOL = TCP)(HOST = dbhost)(PORT = 1521))",
            "",
            "    (CONNECT_DATA = (SERVICE_NAME = orcl))",
            "  )",
            "TEST=",
            " (DESCRIPTION=(ADDRESS=(HOST=t))(CONNECT_DATA=(SID=T)))"))
        Dim tns As New TnsNamesOra_cls(file)

        Assert.Equal(2, tns.TnsItems.Count)
        ' Names are found without regard to case, and the connection is rebuilt as one line with
        ' all whitespace removed.
        Dim orcl = tns.TnsItem("orcl")
        Assert.True(orcl.TnsItemParseOK)
        Assert.Equal("(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=dbhost)(PORT=1521))(CONNECT_DATA=(SERVICE_NAME=orcl)))", orcl.TnsConnection)
        Assert.Equal("TnsName:[TEST] ParseOk:[True] Connection:[(DESCRIPTION=(ADDRESS=(HOST=t))(CONNECT_DATA=(SID=T)))]", tns.TnsItem("TEST").ToString)

        Dim copy As New TnsItem_cls
        ' For an unknown name the call returns False, and the copy gets that name, ParseOk False
        ' and an empty connection.
        Assert.False(tns.TnsItemCopy("missing", copy))
        Assert.Equal("TnsName:[missing] ParseOk:[False] Connection:[]", copy.ToString)

        IO.File.WriteAllText(file, "OTHER =" & vbCrLf & "(DESCRIPTION=(ADDRESS=(HOST=o))")
        ' Setting the path reads the file at once, so it can be deleted right after. The entry
        ' with unbalanced parentheses is kept but marked as not parsed.
        tns.tnsNames_Ora_DPNE = file
        IO.File.Delete(file)
        Assert.Equal({"OTHER"}, tns.TnsItems.Select(Function(item) item.TnsName))
        Assert.False(tns.TnsItems(0).TnsItemParseOK)
    End Sub

End Class
