Option Compare Text
Option Explicit On 

Imports System.Text

Public Module JF_ToolsSql
    ''' <summary>Return default sql db connection string. From connection info passed as parameters (with varius template: digest username, ...)</summary>
    ''' <param name="DataSource">DB Data Source</param>
    ''' <param name="InitialCatalog">DB Initial Catalog</param>
    ''' <param name="UserId">DB UserId</param>
    ''' <param name="Password">DB Password</param>
    ''' <param name="MultipleActiveResultSetsAdd">Add MultipleActiveResultSets=True at the end of the string</param>
    Public Function SqlServerDBConnectionStringGetFromTemplate(ByVal DataSource As String, ByVal InitialCatalog As String _
                                          , ByVal UserId As String, ByVal Password As String _
                                          , ByVal ConnectionTimeout As String, ByVal MultipleActiveResultSetsAdd As Boolean) As String
        Dim SqlServerDBConnectionStringGetFromTemplate_res As String = ""

        SqlServerDBConnectionStringGetFromTemplate_res = _
            String.Format("Data Source={0};Initial Catalog={1};Connection Timeout={2}", _
                       DataSource, InitialCatalog, ConnectionTimeout)
        If String.IsNullOrEmpty(UserId) Then
            SqlServerDBConnectionStringGetFromTemplate_res += ";Integrated Security=SSPI"
        Else
            SqlServerDBConnectionStringGetFromTemplate_res += String.Format(";User ID={0};Password={1}", UserId, JF_Encryption.DecryptIfEncrypted(Password, Nothing))
        End If
        If MultipleActiveResultSetsAdd Then
            SqlServerDBConnectionStringGetFromTemplate_res += String.Format(";MultipleActiveResultSets=True")
        End If
        SqlServerDBConnectionStringGetFromTemplate_res += ";"
        Return SqlServerDBConnectionStringGetFromTemplate_res
    End Function


    ''' <summary>SelectValue_p (p = prameter) sql formattet
    ''' <para>String replace ' with '' (1 single quote replace with 2)</para>
    ''' </summary>
    Public Function Sql_SelectValueFormat(ByVal SelectValue_p As String) As String
        '' se NON sono formattati il "'" in "''" (cioè 2 apici singoli) va fatto
        If SelectValue_p Is Nothing Then
            Return String.Empty
        ElseIf Not SelectValue_p.Replace("''", "").Contains("'") Then
            Return SelectValue_p
        Else
            Return SelectValue_p.Replace("'", "''")

        End If
    End Function
    ''' <summary>
    ''' Sql_WildcardConvert_fromWindowsToSql
    ''' </summary>
    ''' <param name="SQL_p"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' <paramref name="SQL_p" />convert File type Wildcard to Sql like operator wildcard
    '''<para>File type Wildcard    -> Sql like operator wildcard</para>
    '''<para>Asterisk (*)         -> %</para>
    '''<para>Question mark (?)    -> _</para>
    ''' </remarks>
    <Obsolete("Use the improved Sql_WildcardConvert_fromWindowsToSql_sb_ext() method instead.")>
    Public Function Sql_WildcardConvert_fromWindowsToSql(ByVal SQL_p As String) As String
        If SQL_p Is Nothing Then Return String.Empty
        Dim res As Sql_WildcardConvert_Results = Sql_WildcardConvert_fromWindowsToSql_ext(SQL_p, Nothing, False)
        Return res.AsString
    End Function

    ''' <summary>Convert File type Wildcard to Sql like operator wildcard</summary>
    ''' <remarks>
    '''<para>File type Wildcard    -> Sql like operator wildcard</para>
    '''<para>Asterisk (*)         -> %</para>
    '''<para>Question mark (?)    -> _</para>
    ''' </remarks>
    ''' <param name="SQL_p"></param>
    ''' <param name="escapeCharacter_p">The escape character to use ("\" by default)</param>
    ''' <param name="escapeSingleQuotes_p">Whether to double up single quote characters (e.g. "'" => "''") as required to escape them in SQL</param>
    ''' <returns></returns>
    Public Function Sql_WildcardConvert_fromWindowsToSql_ext(ByVal SQL_p As String, Optional ByVal escapeCharacter_p As Char? = "\"c, Optional ByVal escapeSingleQuotes_p As Boolean = True) As Sql_WildcardConvert_Results
        If SQL_p Is Nothing Then Return Nothing
        Dim SQL_sb As New StringBuilder(SQL_p)
        Return Sql_WildcardConvert_fromWindowsToSql_implementation(SQL_sb, SQL_p, escapeCharacter_p, escapeSingleQuotes_p)
    End Function

    ''' <summary>Convert File type Wildcard to Sql like operator wildcard</summary>
    <Obsolete("Use the improved Sql_WildcardConvert_fromWindowsToSql_sb_ext() method instead.")>
    Public Sub Sql_WildcardConvert_fromWindowsToSql_sb(ByRef SQL_p As System.Text.StringBuilder)
        If SQL_p Is Nothing Then Return

        Dim res As Sql_WildcardConvert_Results = Sql_WildcardConvert_fromWindowsToSql_sb_ext(SQL_p, Nothing, False)

        SQL_p = res.AsStringBuilder
    End Sub

    ''' <summary>Convert File type Wildcard to Sql like operator wildcard</summary>
    ''' <remarks>
    '''<para>File type Wildcard    -> Sql like operator wildcard</para>
    '''<para>Asterisk (*)         -> %</para>
    '''<para>Question mark (?)    -> _</para>
    ''' </remarks>
    ''' <param name="SQL_p"></param>
    ''' <param name="escapeCharacter_p">The escape character to use ("\" by default)</param>
    ''' <param name="escapeSingleQuotes_p">Whether to double up single quote characters (e.g. "'" => "''") as required to escape them in SQL</param>
    ''' <returns></returns>
    Public Function Sql_WildcardConvert_fromWindowsToSql_sb_ext(ByVal SQL_p As System.Text.StringBuilder, Optional ByVal escapeCharacter_p As Char? = "\"c, Optional ByVal escapeSingleQuotes_p As Boolean = True) As Sql_WildcardConvert_Results
        If SQL_p Is Nothing Then Return Nothing

        Return Sql_WildcardConvert_fromWindowsToSql_ext(SQL_p.ToString(), escapeCharacter_p, escapeSingleQuotes_p)
    End Function

    ''' <summary>
    ''' Sql_WildcardConvert_fromWindowsToSql_implementation 
    ''' </summary>
    ''' <param name="SQL_sb">Convert File type Wildcard to Sql like operator wildcard</param>
    ''' <param name="SQL_String">SQL original string</param>
    ''' <returns></returns>
    ''' <remarks>
    '''<para>File type Wildcard    -> Sql like operator wildcard</para>
    '''<para>Asterisk (*)         -> %</para>
    '''<para>Question mark (?)    -> _</para>
    ''' </remarks>
    Private Function Sql_WildcardConvert_fromWindowsToSql_implementation(ByVal SQL_sb As System.Text.StringBuilder, ByVal SQL_String As String, ByVal escapeCharacter_p As Char?, ByVal escapeSingleQuotes_p As Boolean) As Sql_WildcardConvert_Results
        Dim convertAsNeeded As Boolean
        If escapeCharacter_p Is Nothing Then
            convertAsNeeded = False
        Else
            convertAsNeeded = True
        End If
        Dim escapeCharacter As Char = If(convertAsNeeded, CType(escapeCharacter_p, Char), Nothing)

        Dim containsEscapedCharacters As Boolean = False
        Dim containsWildcards As Boolean
        If SQL_String.Contains("*") Or SQL_String.Contains("?") Or SQL_String.Contains("[") Then
            If convertAsNeeded Then
                Dim SQL_String_exluding_escaped As String = New Text.StringBuilder(SQL_String).Replace(escapeCharacter & "*", "").Replace(escapeCharacter & "?", "").Replace(escapeCharacter & "[", "").ToString()
                containsWildcards = SQL_String_exluding_escaped.Contains("*") Or SQL_String_exluding_escaped.Contains("?") Or SQL_String_exluding_escaped.Contains("[")
            Else
                ' We don't attempt to handle escapes at all if CheckEscapes_lp = False, so we only need to check if the original string contains the wildcards.
                containsWildcards = True
            End If
            If containsWildcards Then
                If convertAsNeeded Then
                    If SQL_String.Contains(escapeCharacter) Then
                        SQL_sb.Replace(escapeCharacter & "*", "<ASTERIX>").Replace(escapeCharacter & "?", "<QUESTIONMARK>").Replace(escapeCharacter & "[", "<ESCAPED-SQUAREBRACE>").Replace(escapeCharacter & "%", "<ESCAPED-PERCENT>").Replace(escapeCharacter & "_", "<ESCAPED-UNDERSCORE>").Replace(escapeCharacter & escapeCharacter, "<ESCAPED-ESCAPE>")
                    End If
                    Dim SQL_beforeEscaping As String = SQL_sb.ToString()
                    SQL_sb.Replace(escapeCharacter, escapeCharacter & escapeCharacter).Replace("%", escapeCharacter & "%").Replace("_", escapeCharacter & "_")
                    containsEscapedCharacters = SQL_beforeEscaping <> SQL_sb.ToString() OrElse SQL_beforeEscaping.Contains("<ESCAPED-")
                    '' da convertire
                End If
                SQL_sb.Replace("*", "%").Replace("?", "_")
                If convertAsNeeded AndAlso SQL_String.Contains(escapeCharacter) Then
                    SQL_sb.Replace("<ASTERIX>", "*").Replace("<QUESTIONMARK>", "?").Replace("<ESCAPED-SQUAREBRACE>", escapeCharacter & "[").Replace("<ESCAPED-PERCENT>", escapeCharacter & "%").Replace("<ESCAPED-UNDERSCORE>", escapeCharacter & "_").Replace("<ESCAPED-ESCAPE>", escapeCharacter & escapeCharacter)
                End If
            Else 'If containsWildcards Then
                If convertAsNeeded Then
                    SQL_sb.Replace(escapeCharacter & "*", "*").Replace(escapeCharacter & "?", "?").Replace(escapeCharacter & "%", "%").Replace(escapeCharacter & "_", "_").Replace(escapeCharacter & "[", "[").Replace(escapeCharacter & escapeCharacter, escapeCharacter)
                End If
            End If
        ElseIf convertAsNeeded AndAlso SQL_String.Contains(escapeCharacter) Then
            ' Even though the string contains no wildcard characters to escape, we still want to de-escape any other escaped characters.
            SQL_sb.Replace(escapeCharacter & "*", "*").Replace(escapeCharacter & "?", "?").Replace(escapeCharacter & "%", "%").Replace(escapeCharacter & "_", "_").Replace(escapeCharacter & "[", "[").Replace(escapeCharacter & escapeCharacter, escapeCharacter)
        End If

        If escapeSingleQuotes_p Then
            SQL_sb.Replace("'", "''") ' Escape SQL single-quotes by doubling them to avoid ending SQL strings early.
        End If
        Return New Sql_WildcardConvert_Results(SQL_String, SQL_sb, containsWildcards_p:=containsWildcards, containsEscapedCharacters_p:=containsEscapedCharacters, escapeCharacter_p:=escapeCharacter)
    End Function

    ''' <summary>DateTime_p DateTime_p format for sql server</summary>
    ''' <param name="DateTime_p">la data DateTime_p convertita in formato Sql  'yyyy-mm-dd hh:mm:ss'</param>
    ''' <remarks> </remarks>
    Public Function DateTimeForSqlServer(ByVal DateTime_p As DateTime) As String
        '' per convertire la data nel formato corretto per SQL svr  "yyyy-mm-dd hh-mm-ss"
        '' utilizzato la specificare "ISO 8601" http://it.wikipedia.org/wiki/ISO_8601
        '' quindi la funzione replace() su IS8601 3 "-" separatori con partendo dalla sinistra descendo (da
        '' giorno mese hora minuti secondi)
        '' DateTime_p.ToString("yyyy-MM-dd hh-mm-ss") non funziona 
        Return "Convert(datetime,'" + DateTime_p.Year.ToString + "-" + DateTime_p.Month.ToString("00") + "-" + DateTime_p.Day.ToString("00") + _
                                " " + DateTime_p.Hour.ToString("00") + ":" + DateTime_p.Minute.ToString("00") + ":" + _
                                DateTime_p.Second.ToString("00") + "',120)"

    End Function


    ''' <summary>Test if StringIn contains * or ? (file type Wildcard) or % or _ (Sql like operator wildcard). 
    '''Return true only if StringIn has any regex specify chars </summary>
    Public Function StringContainsWildcard(ByVal StringIn As String) As Boolean

        If StringIn Is Nothing Then Return False
        If StringIn.Contains("*") Or _
         StringIn.Contains("?") Or _
         StringIn.Contains("%") Or _
         StringIn.Contains("_") Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>add the "Filter_AddFilter_GenericSql" condition to query sql</summary>
    ''' <param name="ColumeName_p">colonna su cui si dovrà applicare il filtro</param>
    ''' <param name="SQLOperator_p">"Like" , "=", "<>",&lt;, &gt;. In caso di più valori con = </param>
    '''<param name="WhereSelect_Values_p">
    ''' <para>in caso di non inserito operatore (Like or = )</para>
    ''' <para>in caso di ; separati valori  or </para>
    ''' <para>in caso di ; o , separati valori  or = con IN </para>
    ''' <para>!not! (or !no!) prima dell'elenco dà un NOT</para>
    ''' <para>X=0 -> IN NOT ( '') si MA OR NULL</para>
    ''' </param>
    ''' <returns>
    ''' <para>the string to apply as filter</para>
    '''</returns>
    Public Function Filter_AddFilter_GenericSqlGen(ByVal ColumeName_p As String, ByVal SQLOperator_p As String, _
                                       ByVal WhereSelect_Values_p As String) As StringBuilder
        Dim Filter_AddFilter_XXXsql_Gen_wildcard_res As New StringBuilder
        Dim Filter_AddFilter_XXXsql_Gen_ValuesFilter_res As New StringBuilder
        Dim Filter_AddFilter_XXXsql_Gen_WildcardFilter_res As String = ""
        Dim SeparatorChars() As Char = New Char() {";"c}

        If WhereSelect_Values_p Is Nothing Then WhereSelect_Values_p = String.Empty

        If SQLOperator_p.ToUpper().StartsWith("IN") Then
            ' valore IN (...)
            Dim Values As String() = WhereSelect_Values_p.Split(SeparatorChars)
            Dim Filter_AddFilter_XXXsql_Gen_WildcardFilter_sb As New StringBuilder
            For Each Value As String In Values
                Dim Where_ValuesConvert_res As Sql_WildcardConvert_Results = JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql_ext(Value)
                Dim U_tmp As String = Where_ValuesConvert_res.AsString
                If Where_ValuesConvert_res.ContainsWildcards Then
                    If Filter_AddFilter_XXXsql_Gen_WildcardFilter_sb.Length > 0 Then
                        Filter_AddFilter_XXXsql_Gen_WildcardFilter_sb.Append(" OR ")
                    End If
                        Filter_AddFilter_XXXsql_Gen_WildcardFilter_sb.Append(Where_ValuesConvert_res.FormatSqlComparison(ColumeName_p))
                End If
                If Not Where_ValuesConvert_res.ContainsWildcards And Not String.IsNullOrEmpty(U_tmp) Then
                    ' Non contiene wildcard quindi lo aggiungo per succesivo inserimento nella clousula in
                    If Filter_AddFilter_XXXsql_Gen_ValuesFilter_res.Length > 0 Then
                        Filter_AddFilter_XXXsql_Gen_ValuesFilter_res.Append(",")
                    End If
                    If Where_ValuesConvert_res.OriginalString = "''" Then
                        Filter_AddFilter_XXXsql_Gen_ValuesFilter_res.Append(Where_ValuesConvert_res.OriginalString)
                    Else
                        Filter_AddFilter_XXXsql_Gen_ValuesFilter_res.Append("'").Append(U_tmp).Append("'")
                    End If
                    
                End If
            Next
            Filter_AddFilter_XXXsql_Gen_WildcardFilter_res = Filter_AddFilter_XXXsql_Gen_WildcardFilter_sb.ToString()
            ' Rimuove eventuali ; alla fine di Filter_AddFilter_XXXsql_Gen_ValuesFilter_res
            JF_StringBuilder.TrimEndChar(Filter_AddFilter_XXXsql_Gen_ValuesFilter_res, SeparatorChars)

            If Filter_AddFilter_XXXsql_Gen_ValuesFilter_res.Length > 0 And Not Filter_AddFilter_XXXsql_Gen_WildcardFilter_res = "" Then
                '' risultati in IN e con wildcard
                Filter_AddFilter_XXXsql_Gen_wildcard_res.Append("(").Append(ColumeName_p)
                Filter_AddFilter_XXXsql_Gen_wildcard_res.Append(" IN (").Append(Filter_AddFilter_XXXsql_Gen_ValuesFilter_res).Append(")")
                Filter_AddFilter_XXXsql_Gen_wildcard_res.Append(" OR ").Append(Filter_AddFilter_XXXsql_Gen_WildcardFilter_res).Append(")")
            Else
                If Filter_AddFilter_XXXsql_Gen_ValuesFilter_res.Length > 0 Then
                    If Values.Length = 1 Then
                        '' risultato singolo valore
                        If Filter_AddFilter_XXXsql_Gen_ValuesFilter_res.ToString = "''" Then
                            Filter_AddFilter_XXXsql_Gen_wildcard_res.AppendFormat("({0}={1} OR {0} IS NULL)", ColumeName_p, Filter_AddFilter_XXXsql_Gen_ValuesFilter_res)
                        Else
                            Filter_AddFilter_XXXsql_Gen_wildcard_res.AppendFormat("{0}={1}", ColumeName_p, Filter_AddFilter_XXXsql_Gen_ValuesFilter_res)
                        End If
                    Else
                        Filter_AddFilter_XXXsql_Gen_wildcard_res.AppendFormat("{0} IN ({1})", ColumeName_p, Filter_AddFilter_XXXsql_Gen_ValuesFilter_res)
                    End If
                End If
                If Not Filter_AddFilter_XXXsql_Gen_WildcardFilter_res = "" Then
                    Filter_AddFilter_XXXsql_Gen_wildcard_res.Append("(").Append(Filter_AddFilter_XXXsql_Gen_WildcardFilter_res).Append(")")
                End If
            End If

        Else
            'x like '%'
            Filter_AddFilter_XXXsql_Gen_wildcard_res.Append(ColumeName_p).Append(" ").Append(SQLOperator_p).Append(" '").Append(WhereSelect_Values_p).Append("'")
        End If
        
        Return Filter_AddFilter_XXXsql_Gen_wildcard_res
    End Function


    ''' <summary>Aggiunge una condizione Sql con SQLcondition_p, SQLtoAdd_p = "" return SQL_p, SQL_p.Lenght= = 0 only SQLtoAdd_p </summary>
    Public Function Filter_AddFilter_GenericSql_remove(ByVal SQL_p As System.Text.StringBuilder, _
                                                     ByVal SQLcondition_p As String, ByVal SQLtoAdd_p As String _
                                                   ) As StringBuilder
        '' Aggiunge una condizione Sql con SQLcondition_p
        '' SQLtoAdd_p = ""  return SQL_p
        '' SQL_p.Lenght= 0 only SQLtoAdd_p
        If SQLtoAdd_p Is Nothing Then SQLtoAdd_p = String.Empty
        Dim Filter_AddFilter_GenericSql_res As New StringBuilder
        If SQLtoAdd_p = "" Then
            Return SQL_p
        Else
            If SQL_p.Length > 0 Then
                Filter_AddFilter_GenericSql_res.Append(SQL_p).Append(" ").Append(SQLcondition_p).Append(" ")
            End If
            Filter_AddFilter_GenericSql_res.Append(SQLtoAdd_p)
            Return Filter_AddFilter_GenericSql_res
        End If

    End Function

    ''' <summary>Aggiunge una condizione Sql con SQLcondition_p, SQLtoAdd_p = "" nothing ad SQL_p</summary>
    ''' <remarks></remarks>
    Public Sub Filter_AddFilter_GenericSql(ByRef SQL_p As StringBuilder, ByVal SQLcondition_p As String, ByVal SQLtoAdd_p As String)
        If SQLtoAdd_p Is Nothing Then SQLtoAdd_p = String.Empty
        If SQLtoAdd_p.Length >= 1 Then
            If SQL_p.Length > 0 Then
                SQL_p.Append(" ").Append(SQLcondition_p).Append(" ")
            End If
            SQL_p.Append(SQLtoAdd_p)
        End If
    End Sub
    Public Function StringSplitAtNotSeparator(stringToSplit As String) As String()
        Dim NotSeparator_index As Integer = stringToSplit.IndexOf("!NOT!", StringComparison.InvariantCultureIgnoreCase)
        Dim NotSeparator_len As Integer
        If NotSeparator_index >= 0 Then
            NotSeparator_len = 5
        Else
            NotSeparator_index = stringToSplit.IndexOf("!NO!", StringComparison.InvariantCultureIgnoreCase)
            If NotSeparator_index >= 0 Then
                NotSeparator_len = 4
            End If
        End If

        Dim Filter_AddFilter_XXXsql_Gen_Values As String()
        If NotSeparator_index >= 0 Then
            Filter_AddFilter_XXXsql_Gen_Values = New String() {stringToSplit.Substring(0, NotSeparator_index), stringToSplit.Substring(NotSeparator_index + NotSeparator_len)}
        Else
            Filter_AddFilter_XXXsql_Gen_Values = New String() {stringToSplit}
        End If
        Return Filter_AddFilter_XXXsql_Gen_Values
    End Function
    ''' <summary>
    ''' Sql formatted filter condition added to SQL_p
    ''' <para> example since SQL_p = "Upd_stp>1"</para>
    ''' <para>Filter_AddFilter_GenericSql(SQL_p, "Tes_abbigliamento", "!no!5%;EVENT","LIKE",vbCrLfAdd_p:=True) </para>
    ''' <para>SQL_p as below added</para>
    ''' <para> result;</para>
    ''' <para>Upd_stp>1 AND NOT(Tes_abbigliamento  Like('%5%'OR ='EVENT') CrLb</para>
    ''' </summary>
    ''' <param name="SQL_pr">SQL query sql condition</param>
    ''' <param name="SQLcondition_p">"Like" , "=", "<>",&lt;, &gt;. In caso di più valori con = </param>
    ''' <param name="WhereSelect_Values_p">Values to format</param>
    ''' <param name="vbCrLfAdd_p">Add CrLf at the end of SQL_p</param>
    ''' <remarks>
    ''' <para>Use StringWildCard_GetEasyStr_Tsql_ex for  WhereSelect_Values_p formatting</para>
    ''' </remarks>
    Public Sub Filter_AddFilter_GenericSql(ByVal SQL_pr As System.Text.StringBuilder, _
                                      ByVal ColumeName_p As String, ByVal SQLcondition_p As String, ByVal WhereSelect_Values_p As String _
                                        , Optional ByVal vbCrLfAdd_p As Boolean = False)

        Dim Filter_AddFilter_XXXsql_sb As New StringBuilder
        Dim Filter_AddFilter_XXXsql_Filter_sb As New StringBuilder
        Dim Filter_AddFilter_XXXsql_notFilter_sb As New StringBuilder

        If WhereSelect_Values_p Is Nothing Then WhereSelect_Values_p = String.Empty

        ' IN values get their quotes doubled in Filter_AddFilter_GenericSqlGen, the others here.
        WhereSelect_Values_p = If(SQLcondition_p.ToUpper().StartsWith("IN"), WhereSelect_Values_p, JF_ToolsSql.Sql_SelectValueFormat(WhereSelect_Values_p)).Replace(ControlChars.CrLf, ";").Replace(ControlChars.Tab, "")

        Dim Filter_AddFilter_XXXsql_Gen_Values As String() = StringSplitAtNotSeparator(WhereSelect_Values_p)
        Dim Values_levati, Values_notlevati As String
        If Filter_AddFilter_XXXsql_Gen_Values.Length = 2 Then
            Values_levati = Filter_AddFilter_XXXsql_Gen_Values(0)
            Values_notlevati = Filter_AddFilter_XXXsql_Gen_Values(1)
        Else
            Values_notlevati = ""
            Values_levati = WhereSelect_Values_p
        End If

        ' Elenco filtri
        If Not Values_levati = "" Then
            Filter_AddFilter_XXXsql_Filter_sb = Filter_AddFilter_GenericSqlGen(ColumeName_p, SQLcondition_p, Values_levati)
        End If

        ' Elenco filtri not
        If Not Values_notlevati = "" Then
            Filter_AddFilter_XXXsql_notFilter_sb = Filter_AddFilter_GenericSqlGen(ColumeName_p, SQLcondition_p, Values_notlevati)
        End If

        ' Aggiunto not
        If Filter_AddFilter_XXXsql_Filter_sb.Length > 0 And Filter_AddFilter_XXXsql_notFilter_sb.Length > 0 Then
            Filter_AddFilter_XXXsql_sb.Append("((").Append(Filter_AddFilter_XXXsql_Filter_sb).Append(") AND NOT (").Append(Filter_AddFilter_XXXsql_notFilter_sb).Append("))")
        Else
            If Filter_AddFilter_XXXsql_Filter_sb.Length > 0 Then
                Filter_AddFilter_XXXsql_sb.Length = 0
                Filter_AddFilter_XXXsql_sb.Append(Filter_AddFilter_XXXsql_Filter_sb)
            End If
            If Filter_AddFilter_XXXsql_notFilter_sb.Length > 0 Then
                Filter_AddFilter_XXXsql_sb.Length = 0
                Filter_AddFilter_XXXsql_sb.Append("(NOT ").Append(Filter_AddFilter_XXXsql_notFilter_sb).Append(")")
            End If
        End If

        ' Se sql filtro else non aggiunge Nulla
        If Filter_AddFilter_XXXsql_sb.Length > 0 Then
            If SQL_pr.Length > 0 Then
                SQL_pr.Append(" AND ")
            End If
            SQL_pr.Append(Filter_AddFilter_XXXsql_sb)
            If vbCrLfAdd_p Then SQL_pr.Append(ControlChars.CrLf)
        End If

    End Sub

    ''' <summary>
    ''' <para>Aggiunge al SQL_p  la where sql per una stringa di valori separati da ; (OR) o , (AND)</para>
    ''' <example>Tec_ID=*123*;abc LIKE '%123%'OR LIKE '%abc%'</example>
    ''' <para> <paramref name="SqlCur_p"/> Sql condition before video usually empty SqlCur_p="" return ,not empty SqlCur_p= "Generic" return ("Generic AND  Tec_Name.Int.ToString LIKE '%Val1%'")</para>
    ''' <para> <paramref name="SQLOperator_p"/> Sql conditional operator Like "AND" or "OR" </para>
    ''' <para> <paramref name="ColumeName_p"/> Colume sql name"</para>
    ''' <para> <paramref name="WhereSelect_Values_p"/> Value or list of valure separeted by ";" e.g. X=0;A</para>
    ''' </summary>
    ''' <returns>Return a string based sql where</returns>
    ''' <remarks>Use StringWildCard_GetEasyStr_Tsql_ex for  WhereSelect_Values_p formatting</remarks>
    Public Function Filter_AddFilter_LikeSql(ByVal SqlCur_p As String, _
                                        ByVal SQLOperator_p As String, ByVal ColumeName_p As String, ByVal WhereSelect_Values_p As String) As String
        Dim Filter_AddFilter_LikeSql_res As String = ""
        If WhereSelect_Values_p Is Nothing Then WhereSelect_Values_p = String.Empty
        If WhereSelect_Values_p <> "" Then
            If SqlCur_p <> "" Then
                Filter_AddFilter_LikeSql_res = SqlCur_p & " " & SQLOperator_p & "  "
            End If
            Filter_AddFilter_LikeSql_res = Filter_AddFilter_LikeSql_res & ColumeName_p & " LIKE '" & JF_ToolsString.StringWildCard_GetEasyStr_Tsql(WhereSelect_Values_p, "", "", "%") & "'"
        Else
            Filter_AddFilter_LikeSql_res = SqlCur_p
        End If
        Return Filter_AddFilter_LikeSql_res
    End Function

    ''' <summary>
    ''' <para>Aggiunge al SQL_p la where sql per una stringa di valori separati da ; (OR) o , (AND)</para>
    ''' <para> <paramref name="ColumeName_p"/> Colume sql name"</para>
    ''' <para> <paramref name="WhereSelect_Values_p"/> Value or list of valure separeted by ";" e.g. X=0;A</para>
    ''' </summary>
    ''' <returns>Ritorna una string with  the part LIKE sql for the WhereSelect_cls  e numero value selected</returns>
    Private Function Filter_AddFilter_LikeSql(ByVal ColumeName_p As String, _
                                        ByVal WhereSelect_Values_p As String) As String
        Dim Filter_AddFilter_LikeSql_res As String = ""
        If WhereSelect_Values_p Is Nothing Then WhereSelect_Values_p = String.Empty
        If WhereSelect_Values_p = "''" Then
            Filter_AddFilter_LikeSql_res = Filter_AddFilter_LikeSql_res & String.Format("({0}='' or {0} IS Null)", ColumeName_p)
        ElseIf WhereSelect_Values_p <> "" Then
            Filter_AddFilter_LikeSql_res = Filter_AddFilter_LikeSql_res & ColumeName_p & " LIKE '" & JF_ToolsString.StringWildCard_GetEasyStr_Tsql(WhereSelect_Values_p, "", "", "%") & "'"
        End If
        Return Filter_AddFilter_LikeSql_res
    End Function

#Region "Sub classes"
    ''' <summary>
    ''' <para>Return the sql string based on <seealso cref="Sql_WildcardConvert_fromWindowsToSql_ext()"/> with advanced char sql string manipulation </para> 
    ''' </summary>
    ''' <remarks>
    '''<para>File type Wildcard    -> Sql like operator wildcard</para>
    '''<para>Asterisk (*)         -> %</para>
    '''<para>Question mark (?)    -> _</para>
    ''' </remarks>
    Public Class Sql_WildcardConvert_Results
        Private ReadOnly originalString_lp As String

        Private ReadOnly asStringBuilderLp As StringBuilder
        Private asString_lp As String = Nothing

        Private ReadOnly containsWildcards_lp As Boolean
        Private ReadOnly containsEscapedCharacters_lp As Boolean
        Private ReadOnly escapeCharacter_lp As Char

        Friend Sub New(originalString_p As String, asStringBuilderP As StringBuilder, containsWildcards_p As Boolean, containsEscapedCharacters_p As Boolean, escapeCharacter_p As Char)
            originalString_lp = originalString_p
            asStringBuilderLp = asStringBuilderP
            containsWildcards_lp = containsWildcards_p
            containsEscapedCharacters_lp = containsEscapedCharacters_p
            escapeCharacter_lp = escapeCharacter_p
        End Sub

        ''' <summary>Original input string</summary>
        Public ReadOnly Property OriginalString() As String
            Get
                Return originalString_lp
            End Get
        End Property

        ''' <summary>SQL conversion result expressed as a <seealso cref=" System.Text.StringBuilder"/> object</summary>
        Public ReadOnly Property AsStringBuilder() As StringBuilder
            Get
                Return asStringBuilderLp
            End Get
        End Property

        ''' <summary>
        ''' <para>SQL conversion result expressed as normal <seealso cref=" System.String"/> </para>
        ''' </summary>
        ''' <remarks>
        ''' <para>Note: As with the original VALSALOR.Tools.JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql() function, ToString which doubles up single-quote characters when appropriate for SQL</para>
        ''' </remarks>
        Public ReadOnly Property AsString() As String
            Get
                If asString_lp Is Nothing Then
                    asString_lp = If(asStringBuilderLp IsNot Nothing, asStringBuilderLp.ToString(), String.Empty)
                End If
                Return asString_lp
            End Get
        End Property

        ''' <summary>Optional usage - format the SQL code comparison using the appropriate operator (LIKE or =)</summary>
        Public Function FormatSqlComparison(fieldName As String, Optional useEquals As Boolean = True) As String
            If ContainsWildcards Then
                Return String.Format("{0} {1}LIKE '{2}'{3}", fieldName, If(useEquals, "", "NOT "), AsString, If(ContainsEscapedCharacters, String.Format(" ESCAPE '{0}'", EscapeCharacter), ""))
            Else
                Return String.Format("{0}{1}'{2}'", fieldName, If(useEquals, "=", "<>"), AsString)
            End If
        End Function

        ''' <summary>Whether the SQL is a Wildcard (as opposed to just a string constant)</summary>
        Public ReadOnly Property ContainsWildcards() As Boolean
            Get
                Return containsWildcards_lp
            End Get
        End Property

        ''' <summary>Whether the output contains any escaped characters (the reverse of ToEscapedString())</summary>
        Public ReadOnly Property ContainsEscapedCharacters() As Boolean
            Get
                Return containsEscapedCharacters_lp
            End Get
        End Property

        ''' <summary>The escape character to use (please note that if no special characters needed escaping that this still returns a value)</summary>
        Public ReadOnly Property EscapeCharacter() As Char
            Get
                Return escapeCharacter_lp
            End Get
        End Property
    End Class
#End Region
End Module
