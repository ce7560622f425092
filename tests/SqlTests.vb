Imports System.Text
Imports Xunit

Public Class SqlTests

    <Fact>
    Public Sub FilterText_ForAValueListWithWildcardsAndANotPart()
        Dim sql As New StringBuilder("Upd>1")
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "Name", "IN", "Abc;X*;Def!NOT!Xy*")
        Assert.Equal("Upd>1 AND (((Name IN ('Abc','Def') OR Name LIKE 'X%')) AND NOT ((Name LIKE 'Xy%')))", sql.ToString)
    End Sub

    <Fact>
    Public Sub ConnectionString_WithWindowsLogonAndWithUserAndPassword()
        Assert.Equal("Data Source=srv;Initial Catalog=db;Connection Timeout=30;Integrated Security=SSPI;",
                     JF_ToolsSql.SqlServerDBConnectionStringGetFromTemplate("srv", "db", "", "", "30", False))
        Assert.Equal("Data Source=srv;Initial Catalog=db;Connection Timeout=15;User ID=sa;Password=pw;MultipleActiveResultSets=True;",
                     JF_ToolsSql.SqlServerDBConnectionStringGetFromTemplate("srv", "db", "sa", "pw", "15", True))
    End Sub

End Class
