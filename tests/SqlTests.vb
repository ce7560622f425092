Imports System.Text
Imports Xunit

Public Class SqlTests

    <Fact>
    Public Sub FilterText_ForAValueListWithWildcardsAndANotPart()
        Dim sql As New StringBuilder("Upd>1")
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "Name", "IN", "Abc;X*;Def!NOT!Xy*")
        ' Text already in the builder is joined with AND. Values split at ";" go into an IN list
        ' when plain and into LIKE with "*" turned into "%" otherwise, and the part after "!NOT!"
        ' is added as AND NOT.
        Assert.Equal("Upd>1 AND (((Name IN ('Abc','Def') OR Name LIKE 'X%')) AND NOT ((Name LIKE 'Xy%')))", sql.ToString)
    End Sub

    <Fact>
    Public Sub FilterText_RulesForEmptyNotOnlyWildcardsAndOtherOperators()
        Dim sql As New StringBuilder
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "Col", "IN", "''")
        ' A value of two single quotes means empty, so it matches both '' and NULL.
        Assert.Equal("(Col='' OR Col IS NULL)", sql.ToString)

        sql.Clear()
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "Col", "IN", "!no!A", True)
        ' The NOT marker is matched without regard to case. With no positive part, only the NOT
        ' group is written, and the last argument True adds a trailing vbCrLf.
        Assert.Equal("(NOT Col='A')" & vbCrLf, sql.ToString)

        sql.Clear()
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "Col", "IN", "A" & vbCrLf & "B" & vbTab)
        ' Line breaks and tabs separate values like ";", and empty pieces are dropped.
        Assert.Equal("Col IN ('A','B')", sql.ToString)
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "Col", "IN", "")
        ' An empty value list adds nothing to the builder.
        Assert.Equal("Col IN ('A','B')", sql.ToString)

        sql.Clear()
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "Col", "IN", "O'Hara;O'B*")
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "Col", "LIKE", "O'H%")
        ' Single quotes are doubled. A second call joins with AND, and one plain value still forms
        ' an IN list.
        Assert.Equal("(Col IN ('O''Hara') OR Col LIKE 'O''B%') AND Col LIKE 'O''H%'", sql.ToString)

        ' "?" becomes "_", and a list of only wildcard values is written as OR'ed LIKE terms.
        Assert.Equal("(Col LIKE 'A%' OR Col LIKE 'B_')", JF_ToolsSql.Filter_AddFilter_GenericSqlGen("Col", "IN", "A*;B?").ToString)
        Assert.Equal("Col LIKE 'a%'", JF_ToolsSql.Filter_AddFilter_GenericSqlGen("Col", "LIKE", "a%").ToString)
        Assert.Equal({"a", "b"}, JF_ToolsSql.StringSplitAtNotSeparator("a!No!b"))
        ' The split marker is matched without regard to case, and text without a marker comes back
        ' as a single element.
        Assert.Equal({"a"}, JF_ToolsSql.StringSplitAtNotSeparator("a"))

        Assert.Equal("A=1 AND  Name LIKE 'abc%'", JF_ToolsSql.Filter_AddFilter_LikeSql("A=1", "AND", "Name", "abc"))
        ' A trailing "%" is always added, so "abc" becomes 'abc%' and "*b" becomes '%b%'. An empty
        ' value returns the filter unchanged.
        Assert.Equal("Name LIKE '%b%'", JF_ToolsSql.Filter_AddFilter_LikeSql("", "AND", "Name", "*b"))
        Assert.Equal("A=1", JF_ToolsSql.Filter_AddFilter_LikeSql("A=1", "AND", "Name", ""))

        Dim where As New StringBuilder("a=1")
        ' The result is a new builder, and where is not changed, as the next call still sees only
        ' "a=1". An empty builder receives the condition with no operator.
        Assert.Equal("a=1 AND b=2", JF_ToolsSql.Filter_AddFilter_GenericSql_remove(where, "AND", "b=2").ToString)
        Assert.Equal("a=1", JF_ToolsSql.Filter_AddFilter_GenericSql_remove(where, "AND", "").ToString)
        Assert.Equal("b=2", JF_ToolsSql.Filter_AddFilter_GenericSql_remove(New StringBuilder, "AND", "b=2").ToString)
        JF_ToolsSql.Filter_AddFilter_GenericSql(where, "OR", "b=2")
        JF_ToolsSql.Filter_AddFilter_GenericSql(where, "OR", Nothing)
        ' This overload appends to where itself, and a Nothing condition adds nothing.
        Assert.Equal("a=1 OR b=2", where.ToString)
    End Sub

    <Fact>
    Public Sub Wildcards_AreConvertedWithEscapesAndValuesQuoted()
        Dim converted = JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql_ext("50%_*")
        ' A "%" or "_" in the input is literal, so it is escaped with "\" and an ESCAPE clause is
        ' added, while "*" becomes "%".
        Assert.Equal("C LIKE '50\%\_%' ESCAPE '\'", converted.FormatSqlComparison("C"))
        Assert.Equal("C NOT LIKE '50\%\_%' ESCAPE '\'", converted.FormatSqlComparison("C", False))
        Dim escapedStar = JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql_ext("a\*b'")
        Assert.False(escapedStar.ContainsWildcards)
        ' An escaped "*" is a literal, so with no wildcards left the comparison becomes <> (or =
        ' for the positive form) and the quote is doubled.
        Assert.Equal("C<>'a*b'''", escapedStar.FormatSqlComparison("C", False))
        ' The escaped star stays literal and the next "*" becomes "%". No ESCAPE clause is added
        ' because nothing needed escaping.
        Assert.Equal("C LIKE 'a*%'", JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql_ext("a\**").FormatSqlComparison("C"))
        ' AsString gives the value with the escape removed.
        Assert.Equal("a%b", JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql_ext("a\%b").AsString)
        Assert.Null(JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql_ext(Nothing))
#Disable Warning BC40000
        ' These calls are marked obsolete. The string version converts "*" and "?" but leaves the
        ' quote undoubled.
        Assert.Equal("a%'b_", JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql("a*'b?"))
        Dim builder As New StringBuilder("x?")
        JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql_sb(builder)
#Enable Warning BC40000
        ' The StringBuilder version converts the text in place.
        Assert.Equal("x_", builder.ToString)
        Assert.Equal("C LIKE 'x_'", JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql_sb_ext(New StringBuilder("x?")).FormatSqlComparison("C"))

        Assert.True(JF_ToolsSql.StringContainsWildcard("a_b"))
        Assert.False(JF_ToolsSql.StringContainsWildcard("ab"))
        Assert.False(JF_ToolsSql.StringContainsWildcard(Nothing))
        Assert.Equal("O''Hara", JF_ToolsSql.Sql_SelectValueFormat("O'Hara"))
        ' Quotes that are already doubled are not doubled again, and Nothing gives "".
        Assert.Equal("O''Hara", JF_ToolsSql.Sql_SelectValueFormat("O''Hara"))
        Assert.Equal("", JF_ToolsSql.Sql_SelectValueFormat(Nothing))
        ' Style 120 expects the text as yyyy-MM-dd HH:mm:ss in 24-hour time.
        Assert.Equal("Convert(datetime,'2026-12-15 08:05:09',120)", JF_ToolsSql.DateTimeForSqlServer(#12/15/2026 8:05:09 AM#))
    End Sub

    <Fact>
    Public Sub ConnectionString_WithWindowsLogonAndWithUserAndPassword()
        ' An empty user name selects Integrated Security=SSPI. A user and password are written as
        ' User ID and Password, and the last argument True adds MultipleActiveResultSets=True.
        Assert.Equal("Data Source=srv;Initial Catalog=db;Connection Timeout=30;Integrated Security=SSPI;",
                     JF_ToolsSql.SqlServerDBConnectionStringGetFromTemplate("srv", "db", "", "", "30", False))
        Assert.Equal("Data Source=srv;Initial Catalog=db;Connection Timeout=15;User ID=sa;Password=pw;MultipleActiveResultSets=True;",
                     JF_ToolsSql.SqlServerDBConnectionStringGetFromTemplate("srv", "db", "sa", "pw", "15", True))
    End Sub

End Class
