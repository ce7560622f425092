Imports System.Globalization
Imports System.Threading
Imports Xunit

Public Class StringTests

    <Fact>
    Public Sub ObjectText_FillsTheLabelWithDotsOrCutsIt()
        ' The third argument is the full width including ': '. 'Start' is filled with dots to 8
        ' characters, while the long label is cut to 7 characters and marked with '~', so the
        ' label part still takes 8.
        Assert.Equal("Start...: 5", JF_ToolsString.StringFormatForOutput.ObjectText("Start", 5, 10))
        Assert.Equal("A very ~: x", JF_ToolsString.StringFormatForOutput.ObjectText("A very long label", "x", 10))
    End Sub

    <Fact>
    Public Sub Extraction_CutsValuesFromTextsAndParameterStrings()
        ' The start and end characters bound the value. With no closing quote the result is empty,
        ' and an empty end character returns everything after the start, as the next two lines
        ' show.
        Assert.Equal("ab", JF_ToolsString.StringFindNextWordBetweenChar("x='ab' y", "'", "'"))
        Assert.Equal("", JF_ToolsString.StringFindNextWordBetweenChar("x='ab y", "'", "'"))
        Assert.Equal("b y", JF_ToolsString.StringFindNextWordBetweenChar("a:b y", ":", ""))
        ' The LR variant spans from the first opening character to the last closing one, so
        ' nesting survives as 'a(b)'. When the closing character only occurs before the opening
        ' one, the result is empty.
        Assert.Equal("a(b)", JF_ToolsString.StringFindNextWordBetweenCharLR("f(a(b))", "(", ")"))
        Assert.Equal("", JF_ToolsString.StringFindNextWordBetweenCharLR("f)a(", "(", ")"))
        ' Start words match without regard to case. With no end word, the start word also ends the
        ' value. A missing end word returns the rest, and strDefault_p is returned when the start
        ' word is absent.
        Assert.Equal("x", JF_ToolsString.StringFindNextWordBetweenWord("<B>x<b>y", "<b>"))
        Assert.Equal("y z", JF_ToolsString.StringFindNextWordBetweenWord("JOBSMAX=y z", "jobsmax=", "]"))
        Assert.Equal("none", JF_ToolsString.StringFindNextWordBetweenWord("abc", "x=", strDefault_p:="none"))

        ' StringTrimOnWordL returns what follows the word, ignoring case. StringTrimOnWordR keeps
        ' the text before '!NOT!', where the lower-case '!not!' does not end the result, and it
        ' returns the third argument when the word is absent.
        Assert.Equal("2", JF_ToolsString.StringTrimOnWordL("a=1 B=2", "b="))
        Assert.Equal("a!not!b", JF_ToolsString.StringTrimOnWordR("a!not!b!NOT!c", "!NOT!"))
        Assert.Equal("-", JF_ToolsString.StringTrimOnWordR("abc", "!NOT!", "-"))
        ' With ':' as separator, Right gives the part after the last separator and Left the part
        ' before the first. Text without the separator yields the given default.
        Assert.Equal("c", JF_ToolsString.StringParse_StrPart("a:b:c", JF_ToolsString.StringParse_enum.Right, "-", ":"))
        Assert.Equal("a", JF_ToolsString.StringParse_StrPart("a:b:c", JF_ToolsString.StringParse_enum.Left, "-", ":"))
        Assert.Equal("-", JF_ToolsString.StringParse_StrPart("abc", JF_ToolsString.StringParse_enum.Left, "-", ":"))

        ' Values may be wrapped in single or double quotes, which are stripped unless the fourth
        ' argument is True. Unquoted values end at the next blank, so '/e= x' counts as empty and,
        ' like the absent '/z=', yields the default.
        Dim parameters = "/f='my file' /x=1 /q=""a b"" /e= x"
        Assert.Equal("my file", JF_ToolsString.StringParamParseValue(parameters, "/f=", ""))
        Assert.Equal("'my file'", JF_ToolsString.StringParamParseValue(parameters, "/f=", "", True))
        Assert.Equal("a b", JF_ToolsString.StringParamParseValue(parameters, "/q=", ""))
        Assert.Equal("1", JF_ToolsString.StringParamParseValue(parameters, "/x=", "", True))
        Assert.Equal("none", JF_ToolsString.StringParamParseValue(parameters, "/e=", "none"))
        Assert.Equal("none", JF_ToolsString.StringParamParseValue(parameters, "/z=", "none"))

        ' Positions are 1-based over ';'-terminated elements. In 'a;b' the 'b' has no closing ';',
        ' so position 2 gives an empty string.
        Assert.Equal("b", JF_ToolsString.StringStrSep_GetPosI("a;b;c;", 2))
        Assert.Equal("a", JF_ToolsString.StringStrSep_GetPosI("a;b;c;", 1))
        Assert.Equal("", JF_ToolsString.StringStrSep_GetPosI("a;b", 2))
        ' The first number in the text is taken with its sign and decimal comma. In '1.234,5' only
        ' '1.234' is kept, and text without digits yields the default.
        Assert.Equal("-234,1231", JF_ToolsString.StringFilterNumBeginnL("abc -234,1231 ..--"))
        Assert.Equal("1.234", JF_ToolsString.StringFilterNumBeginnL("1.234,5"))
        Assert.Equal("none", JF_ToolsString.StringFilterNumBeginnL("abc", "none"))
        Assert.True(JF_ToolsString.StringTestifStringIsLongNumber("123"))
        Assert.False(JF_ToolsString.StringTestifStringIsLongNumber("abc"))
        ' Counting ignores case and does not overlap: 'aAaa' holds 'aa' twice, starting at
        ' characters 1 and 3.
        Assert.Equal(2, JF_ToolsString.StringSubStringsInStringCound("aAaa", "aa"))
        Assert.Equal(0, JF_ToolsString.StringSubStringsInStringCound("abc", "x"))

        ' A line counts as remarked when, after leading blanks, it starts with ';' or 'rem', and
        ' an empty line counts too. A ';' later in the line does not.
        Assert.True(JF_ToolsString.StringIsStringRemarked("  ; x"))
        Assert.True(JF_ToolsString.StringIsStringRemarked("rem x"))
        Assert.True(JF_ToolsString.StringIsStringRemarked(""))
        Assert.False(JF_ToolsString.StringIsStringRemarked("x ; y"))

        ' Set variables inside %...% are expanded and unset ones are left as written. Nothing
        ' yields an empty string.
        Environment.SetEnvironmentVariable("JF_TEST_VALUE", "v1")
        Assert.Equal("v1/x %JF_TEST_UNSET%", JF_ToolsString.StringEnvironValuesGet("%JF_TEST_VALUE%/x %JF_TEST_UNSET%"))
        Assert.Equal("", JF_ToolsString.StringEnvironValuesGet(Nothing))
        ' Lines split at CRLF and at a lone LF. A lone CR stays in the text, and the final CRLF
        ' leaves a trailing empty entry.
        Assert.Equal({"a", "b", "c" & vbCr, ""}, JF_ToolsString.StringToListOfString("a" & vbCrLf & "b" & vbLf & "c" & vbCr & vbCrLf))
    End Sub

    <Fact>
    Public Sub Matching_IncludeAndExcludeListsAgainstSeveralNames()
        ' Patterns before '!NOT!' include and those after it exclude, with case ignored. The last
        ' argument decides whether the exclusions apply, so 'BXY' fails with True and passes with
        ' False. The lower-case '!not!' also acts as the divider.
        Dim list = "A*;B*!NOT!BX*"
        Dim separators = {";"c}
        Assert.True(JF_ToolsString.StringIsLikeOneElementInString(list, separators, "abc", True).ReturnBol)
        Assert.False(JF_ToolsString.StringIsLikeOneElementInString(list, separators, "BXY", True).ReturnBol)
        Assert.True(JF_ToolsString.StringIsLikeOneElementInString(list, separators, "BXY", False).ReturnBol)
        Assert.False(JF_ToolsString.StringIsLikeOneElementInString(list, separators, "CX", False).ReturnBol)
        Assert.True(JF_ToolsString.StringIsLikeOneElementInString("C;D", separators, "d", True).ReturnBol)
        Assert.False(JF_ToolsString.StringIsLikeOneElementInString("A*!not!AB", separators, "AB", True).ReturnBol)

        ' The array variant reports in ReturnString which pattern matched. An unbalanced '['
        ' pattern gives False, and so does a Nothing array.
        Dim match = JF_ToolsString.StringIsLikeOneElementInStringArray({"X", "AB*"}, "abc")
        Assert.True(match.ReturnBol)
        Assert.Equal("AB*", match.ReturnString)
        Assert.True(JF_ToolsString.StringIsLikeString("ABC", "a?c").ReturnBol)
        Assert.False(JF_ToolsString.StringIsLikeString("ABC", "a[").ReturnBol)
        Assert.False(JF_ToolsString.StringIsLikeOneElementInStringArray(Nothing, "abc").ReturnBol)

        ' Text without wildcards is wrapped in '*' on both sides, and an empty text becomes '*'.
        ' The T-SQL form turns '*' into '%' and '?' into '_' and wraps the result in '%'. Text
        ' already holding '%' is left unchanged.
        Assert.Equal("*abc*", JF_ToolsString.StringWildCard_GetEasyStr("abc"))
        Assert.Equal("a?c", JF_ToolsString.StringWildCard_GetEasyStr("a?c"))
        Assert.Equal("*", JF_ToolsString.StringWildCard_GetEasyStr(""))
        Assert.Equal("%abc%", JF_ToolsString.StringWildCard_GetEasyStr_Tsql("*abc"))
        Assert.Equal("%a_c%", JF_ToolsString.StringWildCard_GetEasyStr_Tsql("a?c"))
        Assert.Equal("50%", JF_ToolsString.StringWildCard_GetEasyStr_Tsql("50%"))

        ' Two Nothing values count as equal. StringIsNotEmptyAndisEqualTo compares without case
        ' and is False for two empty texts. StringIsNotEmptyAndisNotEqualTo is False when the
        ' second text is empty.
        Assert.True(JF_ToolsString.StringEqualsIgnoringCase("Abc", "aBC"))
        Assert.True(JF_ToolsString.StringEqualsIgnoringCase(Nothing, Nothing))
        Assert.True(JF_ToolsString.StringIsNotEmptyAndisEqualTo("a", "A"))
        Assert.False(JF_ToolsString.StringIsNotEmptyAndisEqualTo("", ""))
        Assert.True(JF_ToolsString.StringIsNotEmptyAndisNotEqualTo("a", "b"))
        Assert.False(JF_ToolsString.StringIsNotEmptyAndisNotEqualTo("a", ""))
    End Sub

    <Fact>
    Public Sub Building_PadsAndCleansTextsAndAppliesReplaceRulesInOrder()
        ' German culture is set so the asserts below show that output keeps '.' as decimal
        ' separator whatever the thread culture.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        ' The width includes the end mark: 'Hello World' is cut to 'Hello ' plus '~', and the '|'
        ' makes 8. A short text is padded with blanks.
        Assert.Equal("Hello ~|", JF_ToolsString.StringPadRight("Hello World", 8, , "|"))
        Assert.Equal("Hi   ", JF_ToolsString.StringPadRight("Hi", 5))
        ' StringPadLeft keeps the text at the left, cutting 'abcdef' to 3 characters or filling
        ' 'ab' on the right with the given character. StringFillToLengthR never cuts a longer
        ' text.
        Assert.Equal("abc", JF_ToolsString.StringPadLeft("abcdef", 3))
        Assert.Equal("ab--", JF_ToolsString.StringPadLeft("ab", 4, "-"))
        Assert.Equal("ab...|", JF_ToolsString.StringFillToLengthR("ab", 6, ".", "|"))
        Assert.Equal("abcdef", JF_ToolsString.StringFillToLengthR("abcdef", 4, ".", "|"))
        ' The second argument is the width before the point and the third the decimals: 3.14159
        ' with 4 and 2 becomes '   3' plus '.14', 7 characters. 2.5 with no decimals becomes 2, so
        ' halves round to even, and the minus sign falls inside the integer width.
        Assert.Equal("   3.14", JF_ToolsString.RealToStringLB(3.14159, 4, 2))
        Assert.Equal("  3.00", JF_ToolsString.RealToStringLB(3.0, 3, 2))
        Assert.Equal("  2", JF_ToolsString.RealToStringLB(2.5, 3, 0))
        Assert.Equal("  -0.50", JF_ToolsString.RealToStringLB(-0.5, 4, 2))

        ' The ';' is only placed between two non-empty parts.
        Assert.Equal("a;b", JF_ToolsString.StringAddWithSepIfElementNotEmpty("a", "b"))
        Assert.Equal("b", JF_ToolsString.StringAddWithSepIfElementNotEmpty("", "b"))
        Assert.Equal("a", JF_ToolsString.StringAddWithSepIfElementNotEmpty("a", ""))
        Assert.Equal("a" & vbCrLf & "b", JF_ToolsString.StringAddvbcrlf("a", "b"))
        ' The containment check is case-sensitive, so 'B' is added to 'a,b'.
        Assert.Equal("a,b", JF_ToolsString.StringAddIfNotContained("a,b", "b", ","))
        Assert.Equal("a,b,B", JF_ToolsString.StringAddIfNotContained("a,b", "B", ","))
        ' Prefix and suffix are only added around a non-empty value. An empty value yields an
        ' empty string.
        Assert.Equal("[x]", JF_ToolsString.StringAddIfNotEmpty("[", "x", "]"))
        Assert.Equal("", JF_ToolsString.StringAddIfNotEmpty("[", "", "]"))
        Assert.Equal("set", JF_ToolsString.StringAddIfNotEmpty("x", "set"))
        Assert.Equal("""q""", JF_ToolsString.StringAddChr34("q"))
        ' Two zero decimals are appended with '.', even under the German culture set above.
        Assert.Equal("12.00", JF_ToolsString.StringAddNullStellen("12", 2))
        Assert.Equal("b", JF_ToolsString.StringEmpty("", "b"))

        ' Replacement repeats until the pattern is gone, so 'aaa' becomes 'aa' and then 'a'. Case
        ' is ignored by default, True replaces only the first hit, and CompareMethod.Binary makes
        ' the match case-sensitive.
        Assert.Equal("a", JF_ToolsString.StringReplaceAllStringParst("aaa", "aa", "a"))
        Assert.Equal("x x", JF_ToolsString.StringReplaceAllStringParst("Hello hello", "HELLO", "x"))
        Assert.Equal("x hello", JF_ToolsString.StringReplaceAllStringParst("Hello hello", "HELLO", "x", True))
        Assert.Equal("Hello", JF_ToolsString.StringReplaceAllStringParst("Hello", "HELLO", "x", CompareMethod_p:=CompareMethod.Binary))
        ' Each pattern is replaced in turn. A run of one character collapses to a single
        ' replacement or a single copy, and doubled single quotes and runs of blanks each become
        ' one blank.
        Assert.Equal("a b c", JF_ToolsString.StringReplaceMultiple("a-b_c", {"-", "_"}, " "))
        Assert.Equal("a-b", JF_ToolsString.StringReplaceMultipleCharsWithOneChar("a____b", "_"c, "-"c))
        Assert.Equal("a-b", JF_ToolsString.StringRemoveMultipleChars("a---b", "-"c))
        Assert.Equal("a b", JF_ToolsString.StringRemoveDoubledQuotationMarkSingle("a''b"))
        Assert.Equal("a b", JF_ToolsString.StringRemoveDoubledBlank("a    b"))
        ' Tab, line feed and the non-ASCII 'é' each become '_'.
        Assert.Equal("a_b__", JF_ToolsString.StringRemoveSpecialChars("a" & vbTab & "b" & vbLf & "é"))
        Assert.Equal("ac", JF_ToolsString.StringRemoveAllWordsBetweenWords("a<x>b</x>c<x>d</x>", "<x>", "</x>"))
        ' Runs on a task with a 5-second wait, so a call that never returns fails the test instead
        ' of stalling the run. The unclosed '<x>d' is kept as written.
        Dim unclosed = Task.Run(Function() JF_ToolsString.StringRemoveAllWordsBetweenWords("a<x>b</x>c<x>d", "<x>", "</x>"))
        Assert.True(unclosed.Wait(5000))
        Assert.Equal("ac<x>d", unclosed.Result)
        ' Trailing blanks and tabs are trimmed on every line, and the lines are rejoined with
        ' Environment.NewLine.
        Assert.Equal("a" & Environment.NewLine & "b", JF_ToolsString.TextTrimEnd("a  " & vbCrLf & "b" & vbTab))
        ' The semicolon and the trailing line break are removed, but the blank before the break
        ' stays.
        Assert.Equal("SELECT 1 ", JF_ToolsString.StringSqlRemoveSemicolon("SELECT 1; " & vbCrLf))
        Assert.Equal("a b", JF_ToolsString.StringTrimEndBlankCrLf("a b " & vbCrLf))
        ' '1.5' reads as one and a half even under the German culture.
        Assert.Equal(1.5, JF_ToolsString.StringToDouble("1.5"))
        Assert.Equal("a, b", JF_ToolsList.ListOfStringAsString(New List(Of String) From {"a", "b"}, ", "))
        Assert.Equal("", JF_ToolsList.ListOfStringAsString(Nothing, ", "))

        ' Active rules run in list order, each on the result of the one before. 'Data' first
        ' becomes 'C:\Data', and then every '\' becomes '/'. The inactive third rule is skipped,
        ' which keeps the '/' from turning into '#'.
        Dim rules As New JF_Replace_cls(New List(Of JF_Replace_cls.ReplaceRule_cls) From {
            New JF_Replace_cls.ReplaceRule_cls With {.ReplFromStr = "Data", .ReplToStr = "C:\Data"},
            New JF_Replace_cls.ReplaceRule_cls With {.ReplFromStr = "\", .ReplToStr = "/"},
            New JF_Replace_cls.ReplaceRule_cls With {.ReplFromStr = "/", .ReplToStr = "#", .Active = False}})
        Assert.Equal("C:/Data/in", rules.ReplaceExecute("Data\in"))
        ' 'Data' matches case-sensitively, so lower-case 'data' is untouched and only the slashes
        ' change.
        Assert.Equal("c:/data/in", rules.ReplaceExecute("c:\data\in"))
    End Sub

    <Fact>
    Public Sub ProgressCounter_GivesBracketedMessagesWithPercentage()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        ' The counter is raised by one eight times. The count is padded to the width of the
        ' maximum, and 100 gives 3 digits.
        Dim counter As New JF_ToolsList.INC_cls(100)
        For i = 1 To 7
            counter.Iincr()
        Next
        counter.Iincr(1)
        Assert.Equal("(  8/100)", counter.ToString)
        ' The bracket character picks the pair, and True adds the percentage, 8 of 100 giving
        ' 8.0%. A character that opens no known pair gives the bare count. The invariant culture
        ' keeps '.' in the percentage.
        Assert.Equal("[  8/100/  8.0%]", counter.StatMsg("["c, True))
        Assert.Equal("{  8/100}", counter.StatMsg("{"c))
        Assert.Equal("(  8/100/  8.0%)", counter.StatMsg(True))
        Assert.Equal("  8/100", counter.StatMsg("x"c))
        ' The second constructor argument sets the start count, and a maximum of 10 pads to 2
        ' digits.
        Assert.Equal("( 5/10)", New JF_ToolsList.INC_cls(10, 5).StatMsg())
    End Sub

End Class
