' Collects string helpers used across the program: joining values with a separator only when both
' are filled, cutting text before or after a key, reading quoted or unquoted parameter values,
' wildcard matching with include and exclude lists, padding, and number formatting. Option Compare
' Text makes string =, <>, Like, Select Case and InStr calls without an explicit compare method
' case-insensitive in this module, so most results ignore letter case. Many helpers build on each
' other; for example StringParamParseValue cuts the text after a key with StringTrimOnWordL and
' then reads a quoted value with StringFindNextWordBetweenChar. VB string comparison treats
' Nothing as equal to "", which the empty checks rely on to choose a fallback.
Option Compare Text

Imports System.Text
Imports System.Text.RegularExpressions

Public Module JF_ToolsString

    ''' <summary>
    ''' Default separator for the join and list-position helpers.
    ''' </summary>
    Private Const JFLIBgstrSep = ";"
    ''' <summary>
    ''' Chooses which end of the split result StringParse_StrPart returns.
    ''' </summary>
    Enum StringParse_enum
        Left
        Right
    End Enum

    ''' <summary>
    ''' Uses invariant-culture rules instead of Option Compare Text. String.Compare orders Nothing
    ''' before any string, so Nothing and "" are not equal here, although they are under VB =.
    ''' </summary>
    Function StringEqualsIgnoringCase(s1 As String, s2 As String) As Boolean
        Return String.Compare(s1, s2, StringComparison.InvariantCultureIgnoreCase) = 0
    End Function
    ''' <summary>
    ''' Because the join skips empty parts, ("a", "") gives "a" and no trailing blank line is added.
    ''' </summary>
    Function StringAddvbcrlf(ByVal StringIn1 As String, ByVal StringIn2 As String) As String
        Return StringAddWithSepIfElementNotEmpty(StringIn1, StringIn2, vbNewLine)
    End Function
    ''' <summary>
    ''' Nothing also counts as empty, so it yields the second argument.
    ''' </summary>
    Public Function StringEmpty(ByVal str1_p As String, ByVal str2_If_str1_is_empty_p As String) As String
        If str1_p <> "" Then
            Return str1_p
        Else
            Return str2_If_str1_is_empty_p
        End If
    End Function
    ''' <summary>
    ''' Case-insensitive through Option Compare Text: ("Abc", "abc") gives True, while an empty side
    ''' always gives False.
    ''' </summary>
    Function StringIsNotEmptyAndisEqualTo(str1_p As String, str2_p As String) As Boolean
        If str1_p = "" Then Return False
        If str2_p = "" Then Return False
        If str1_p = str2_p Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Both sides must be filled; ("Abc", "ABC") gives False because the comparison ignores case.
    ''' </summary>
    Function StringIsNotEmptyAndisNotEqualTo(str1_p As String, str2_p As String) As Boolean
        If str1_p = "" Then Return False
        If str2_p = "" Then Return False
        If str1_p <> str2_p Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Example with the default separator: ("a", "b") gives "a;b", ("", "b") gives "b" and ("a",
    ''' "") gives "a". When both are empty str1_p is returned as it is.
    ''' </summary>
    Function StringAddWithSepIfElementNotEmpty(str1_p As String, str2_p As String, Optional sep_p As String = JFLIBgstrSep) As String
        If str1_p <> "" And str2_p <> "" Then
            Return str1_p & sep_p & str2_p
        ElseIf str2_p <> "" Then
            Return str2_p
        Else
            Return str1_p
        End If
    End Function
    ''' <summary>
    ''' String.Contains is case-sensitive, unlike the rest of the module. An empty str2_p is always
    ''' contained, so str1_p comes back unchanged; ("a;b", "b") also returns "a;b".
    ''' </summary>
    Function StringAddIfNotContained(str1_p As String, str2_p As String, Optional sep_p As String = "") As String
        If str1_p.Contains(str2_p) Then Return str1_p
        Return StringAddWithSepIfElementNotEmpty(str1_p, str2_p, sep_p)
    End Function
    ''' <summary>
    ''' Wraps a value only when it exists: ("(", "x", ")") gives "(x)", while an empty middle part
    ''' gives "" and drops prefix and suffix too.
    ''' </summary>
    Function StringAddIfNotEmpty(StringToAddBeginIfNotEmpty As String, StringCheckIfEmpty As String, StringToAddEndIfNotEmpty As String) As String
        If Not StringCheckIfEmpty = "" Then Return StringToAddBeginIfNotEmpty & StringCheckIfEmpty & StringToAddEndIfNotEmpty
        Return ""
    End Function
    ''' <summary>
    ''' A filled check value is replaced by the alternative when one is given; an empty check value
    ''' always gives "".
    ''' </summary>
    Function StringAddIfNotEmpty(StringCheckIfEmpty As String, Optional StringToReturnAlternative As String = "") As String
        If Not StringCheckIfEmpty = "" Then
            If Not StringToReturnAlternative = "" Then
                Return StringToReturnAlternative
            Else
                Return StringCheckIfEmpty
            End If
        End If
        Return ""
    End Function
    Function DoubleGetNachKommaStellen(doub_p As Double) As Integer
        '3.926.2011, neu
        Return Len(Format(doub_p, "")) - Len(Format(doub_p, "."))
    End Function
    ''' <summary>
    ''' Nothing is answered with "" because ExpandEnvironmentVariables rejects null; %NAME%
    ''' references of unknown variables stay in the text.
    ''' </summary>
    Function StringEnvironValuesGet(String_p As String) As String
        '6.10.2011, neu für CSV_DataReader.
        If String_p Is Nothing Then Return ""
        Return Environment.ExpandEnvironmentVariables(String_p)
    End Function
    ''' <summary>
    ''' Takes the first left marker and the last right marker, so "a[b]c[d]e" with "[" and "]" gives
    ''' "b]c[d" (start 2, end 8, length 8-2-1 = 5). A missing left marker, or a right marker before
    ''' the left one, gives "".
    ''' </summary>
    Function StringFindNextWordBetweenCharLR(ByVal str_p As String, ByVal strCharBetweenL_p As String, ByVal strCharBetweenR_p As String) As String
        Dim lngIStart = InStr(1, str_p, strCharBetweenL_p, CompareMethod.Text)
        Dim lngIEnde = InStrRev(str_p, strCharBetweenR_p, , CompareMethod.Text)
        Dim lngLength = Math.Max(lngIEnde - lngIStart - 1, 0)
        If lngIStart = 0 Then lngLength = 0
        Return Mid(str_p, lngIStart + 1, lngLength)
    End Function
    ''' <summary>
    ''' NMax_p defaults to Nothing, which is 0 for an Integer, so 0 means "search to the end of the
    ''' string".
    ''' </summary>
    Function StringFindNextWordBetweenChar(ByVal str_p As String, strCharBetweenL_p As String, strCharBetweenR_p As String, Optional Start_p As Integer = 1, Optional NMax_p As Integer = Nothing) As String
        If NMax_p = Nothing Then NMax_p = Len(str_p)
        ' Walks forward to the next left marker; Mid past the end returns "" so the loop also
        ' stops once Start_p passes NMax_p.
        While Not strCharBetweenL_p = Mid(str_p, Start_p, 1) And Start_p <= NMax_p
            Start_p = Start_p + 1
        End While
        ' Steps over the left marker so the result starts with the first character inside.
        Start_p = Start_p + 1
        Dim lngEnd = Start_p
        ' An empty right marker only matches Mid past the end of the string, so the scan then runs
        ' to the end of the text.
        While Not strCharBetweenR_p = Mid(str_p, lngEnd, 1) And lngEnd <= NMax_p
            lngEnd = lngEnd + 1
        End While
        ' Example: "ab'cd'ef" with "'" gives start 4, end 6 and result "cd". Without a closing
        ' marker the result is "", except with an empty right marker, which returns all text after
        ' the left marker, as RealToStringLB uses with Str(3.14) = " 3.14" giving "14".
        StringFindNextWordBetweenChar = If(Mid(str_p, lngEnd, 1) = strCharBetweenR_p Or strCharBetweenR_p = "", Mid(str_p, Start_p, lngEnd - Start_p), "")
    End Function
    ''' <summary>
    ''' Returns the text after the first case-insensitive occurrence of the word: ("x=1;y=2", "y=")
    ''' gives "2". The default is used only when the word is missing; a word at the very end gives
    ''' "".
    ''' </summary>
    Function StringTrimOnWordL(ByVal str_p As String, ByVal TrimLOnWord_p As String, Optional strDefaultIfResultIsEmpty_p As String = "") As String
        'Left 22.7.2008, alle vor dem "Start"
        Dim lngPosLeft = InStr(str_p, TrimLOnWord_p, CompareMethod.Text)
        If lngPosLeft > 0 Then
            lngPosLeft = lngPosLeft + Len(TrimLOnWord_p)
            Return Mid(str_p, lngPosLeft)
        Else
            Return strDefaultIfResultIsEmpty_p
        End If
    End Function
    ''' <summary>
    ''' Example with "=": "a=b=c" gives "a" for Left and "c" for Right. Text without any separator
    ''' splits into one element and yields the default, as does an empty end element.
    ''' </summary>
    Function StringParse_StrPart(ByVal str_p As String, StringParse_enum_p As StringParse_enum, strDefaultIfResultIsEmpty_p As String, ByVal ParamArray SplitStr_args() As String) As String
        Dim ReturnResult As String = ""
        Dim strStringArray As String() = str_p.Split(SplitStr_args, StringSplitOptions.None)
        If strStringArray.Length > 1 Then
            If StringParse_enum_p = StringParse_enum.Left Then
                ReturnResult = strStringArray(0)
            Else
                ReturnResult = strStringArray(strStringArray.Length - 1)
            End If
        End If
        If ReturnResult.Equals("") Then ReturnResult = strDefaultIfResultIsEmpty_p
        Return ReturnResult
    End Function
    ''' <summary>
    ''' Reads the text between the first two SignensLR_p characters after ParamStr_p;
    ''' StringParamParseValue also handles double quotes and unquoted values.
    ''' </summary>
    <Obsolete("StringParseParam ist ersetzt durch StringParamParseValue. 6.10.2011/M.Muster")>
    Function StringParseParam(ByVal ParseFromString_p As String, ByVal ParamStr_p As String, Optional ByVal SignensLR_p As Char = "'") As String
        Return StringFindNextWordBetweenChar(StringTrimOnWordL(ParseFromString_p, ParamStr_p), SignensLR_p, SignensLR_p, 1)
    End Function
    Function StringParamParseValue(
                                    ByVal ParametersString_p As String,
                                    ByVal Param_p As String,
                                    ByVal ValueIfResultIsEmpty As String,
                                    Optional ReturnWithBackets As Boolean = False
                                    ) As String
        '19.10.2011 neu nach regnächlitchem Absturz. Sollte erstatz aller Param_Value_Get- umschreibungen aus cls_Runtime_1 Läufern sein... erledigt.
        Dim ResultValue As String = ""
        ' A blank marks "no quote found" for the checks below.
        Dim ParamSing As Char = " "
        ' The key is found case-insensitively at its first occurrence, so a key that is also the
        ' end of a longer key or part of an earlier value matches there.
        Dim ResultStringAfterParam As String = StringTrimOnWordL(ParametersString_p, Param_p)
        If ResultStringAfterParam.Trim.StartsWith("""") Then ParamSing = """"
        If ResultStringAfterParam.Trim.StartsWith("'") Then ParamSing = "'"
        ' Unquoted value: "A=x B=y" with "A=" leaves "x B=y" and gives "x". The split is on the
        ' untrimmed text, so "A= x" yields "" and then the fallback value.
        If ParamSing = " "c Then 'no Single or Double: no Singles or Doubls: "First Word After Tripped: ParamValue1 Param2=ParamValue2.
            ResultValue = ResultStringAfterParam.Split(" ")(0)
        Else
            ' Quoted value: "A='x y' B=2" with "A=" gives "x y", since blanks inside the quotes
            ' are kept.
            ResultValue = StringFindNextWordBetweenChar(ResultStringAfterParam, ParamSing, ParamSing)
        End If
        If ResultValue = "" Then
            ResultValue = ValueIfResultIsEmpty
        ElseIf ReturnWithBackets And Not ParamSing = " "c Then
            ResultValue = ParamSing & ResultValue & ParamSing
        End If
        Return ResultValue
    End Function
    ''' <summary>
    ''' Reversing both strings makes InStr find the last occurrence. Example "a;b;c" with ";": the
    ''' reversed match is at 2, so 5-2-1+1 = 3 and the result is "a;b". A missing word gives the
    ''' default.
    ''' </summary>
    Function StringTrimOnWordR(ByVal str_p As String, ByVal strStartTrimOnWord_p As String, Optional strDefaultIfResultIsEmpty_p As String = "") As String
        'Right 22.7.2008, alle nach dem "Start"

        Dim lngPosCopy = InStr(StrReverse(str_p), StrReverse(strStartTrimOnWord_p), CompareMethod.Text)

        If lngPosCopy > 0 Then
            lngPosCopy = Len(str_p) - lngPosCopy - Len(strStartTrimOnWord_p) + 1
            Return Left(str_p, lngPosCopy)
        Else
            Return strDefaultIfResultIsEmpty_p
        End If
    End Function
    Function StringFindNextWordBetweenWord(ByVal str_p As String, ByVal strWordL_p As String, Optional ByVal strWordR_p As String = "", Optional ByVal lngIStart_p As Integer = 1, Optional lngNMax_p As Integer = Nothing, Optional strDefault_p As String = "") As String
        'ACHTUNG!: Case Insensitiv!!
        If strWordR_p = "" Then strWordR_p = strWordL_p
        ' Case-insensitive search starting at lngIStart_p.
        Dim lngIStart = InStr(lngIStart_p, str_p, strWordL_p, CompareMethod.Text)
        Dim lngIEnde As Integer
        If lngIStart > 0 Then
            lngIStart = lngIStart + Len(strWordL_p)
            lngIEnde = InStr(lngIStart, str_p, strWordR_p, CompareMethod.Text)
            ' InStr returns 0 (Nothing) when the right word is missing, so the value then runs to
            ' the end: "key=val;x" with "key=" and ";" gives "val", and "key=val" alone also gives
            ' "val".
            If lngIStart > 0 And lngIEnde = Nothing Then
                lngIEnde = Len(str_p) + 1
            End If
            StringFindNextWordBetweenWord = Mid(str_p, lngIStart, Math.Max(lngIEnde - lngIStart, 0))
        Else
            StringFindNextWordBetweenWord = strDefault_p
        End If
    End Function
    ''' <summary>
    ''' Case-insensitive substring test through CompareMethod.Text.
    ''' </summary>
    Function StringIsStringInString(str_p As String, strSearch_p As String) As Boolean
        If InStr(str_p, strSearch_p, CompareMethod.Text) > 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Treats a line as commented out when, after trimming, it is empty or starts with ";", "'",
    ''' "REM" or "\\". The "REM" test is a plain prefix check, so a line such as "Remark" also
    ''' counts.
    ''' </summary>
    Function StringIsStringRemarked(ByVal str_p As String) As Boolean
        'strRemarkSigns, 17.02.2008 :: Generator und Wizard... vor 2.6.2011
        Dim bolGestrichen = False
        Dim str2Test = Trim(str_p)
        If Left(str2Test, 1) = ";" Or
            Left(str2Test, 1) = "'" Or
            UCase(Left(str2Test, 3)) = "REM" Or
            UCase(Left(str2Test, 2)) = "\\" Or
            str2Test = "" Then
            bolGestrichen = True
        End If
        Return bolGestrichen
    End Function

    ''' <summary>
    ''' Runs of three are first shrunk to pairs, then each pair becomes the replacement, so any run
    ''' of two or more ends as one character: with "-" and "_", "a----b" goes "a---b", "a--b", then
    ''' "a_b". A single character stays.
    ''' </summary>
    Function StringReplaceMultipleCharsWithOneChar(ByVal strIn_p As String, ByVal multipleChar_p As Char, ByVal charReplace_p As Char) As String
        'source: http://msdn.microsoft.com/en-us/library/e7z06ztb.aspx
        While strIn_p.Contains(StrDup(3, multipleChar_p))
            strIn_p = strIn_p.Replace(StrDup(3, multipleChar_p), StrDup(2, multipleChar_p))
        End While
        While strIn_p.Contains(StrDup(2, multipleChar_p))
            strIn_p = strIn_p.Replace(StrDup(2, multipleChar_p), charReplace_p)
        End While
        Return strIn_p
    End Function
    ''' <summary>
    ''' String.Replace makes one pass, so the loop repeats until no pair is left: "a,,,b" becomes
    ''' "a,,b" and then "a,b".
    ''' </summary>
    Function StringRemoveMultipleChars(ByVal str_p As String, ByVal char_p As Char) As String
        While str_p.Contains(char_p & char_p)
            str_p = str_p.Replace(char_p & char_p, char_p)
        End While
        Return str_p
    End Function
    ''' <summary>
    ''' Replacements run in list order and are case-sensitive, so an earlier replacement can create
    ''' or hide matches for a later one. A Nothing list leaves the text unchanged.
    ''' </summary>
    Function StringReplaceMultiple(ByVal str_p As String, ByVal strReplaceList_p As String(), ByVal strReplaceWith_p As String) As String
        If strReplaceList_p Is Nothing Then Return str_p
        For Each strReplace In strReplaceList_p
            str_p = str_p.Replace(strReplace, strReplaceWith_p)
        Next
        Return str_p
    End Function
    Function StringReplaceAllStringParst(ByVal str_p As String, ByVal varStrReplaceTo_p As String, ByVal varStrReplaceBy As String, Optional ByVal bolOnlyFirst_p As Boolean = False, Optional ByVal CompareMethod_p As CompareMethod = CompareMethod.Text) As String
        Dim strResult As String = str_p
        Dim lngLen As Integer
        ' Returns the input as it is when the search text is not present.
        If InStr(1, str_p, varStrReplaceTo_p, CompareMethod_p) = 0 Then Return strResult
        lngLen = Len(varStrReplaceTo_p)
        Dim lngLenRepl As Integer = Len(varStrReplaceBy)
        ' A replacement equal to the search text (ignoring case) leaves the text alone, since the
        ' loop would otherwise find the inserted text again forever.
        Select Case varStrReplaceBy
            Case varStrReplaceTo_p
            Case Else
                Dim intStartposition As Integer = InStr(1, str_p, varStrReplaceTo_p, CompareMethod_p)
                ' The length check stops the loop for an empty search text, which InStr would
                ' otherwise report at position 1 every time.
                While intStartposition > 0 And lngLen > 0
                    strResult = Left(strResult, Math.Max(intStartposition - 1, 0)) & varStrReplaceBy & Mid(strResult, intStartposition + lngLen)
                    If bolOnlyFirst_p Then Exit While
                    ' Each search starts again at position 1 of the updated text, so text produced
                    ' by a replacement is searched again: replacing "ab" by "a" in "abb" gives
                    ' "ab" and then "a".
                    intStartposition = InStr(1, strResult, varStrReplaceTo_p, CompareMethod_p)
                End While
        End Select
        Return strResult
    End Function
    ''' <summary>
    ''' Character codes below 32 (tab, CR, LF) and above 126 (accented letters, other scripts)
    ''' become ReplaceChar_p.
    ''' </summary>
    Function StringRemoveSpecialChars(ByVal [String_p] As String, Optional ByVal ReplaceChar_p As Char = "_"c) As String

        'Ansi ... ascii < 127...
        Dim s As New StringBuilder
        ' Nothing and "" both give "".
        If String.IsNullOrEmpty([String_p]) Then Return ""
        For Each ch As Char In [String_p]
            ' AscW reads UTF-16 code units, so a character outside the basic plane is two units
            ' and becomes two replacement characters.
            Dim i As Integer = AscW(ch)
            If (i >= 32 And i <= 126) Then
                s.Append(ch)
            Else
                s.Append(ReplaceChar_p)
            End If
        Next
        Return s.ToString
    End Function
    ''' <summary>
    ''' Splits only on vbCrLf, so lines separated by a bare LF are trimmed as one line. The argument
    ''' is ByRef but is not changed.
    ''' </summary>
    Function TextTrimEnd(ByRef Text_p As String) As String
        '12.05.2011
        Dim pstrLine = Text_p.Split(New String() {vbCrLf}, StringSplitOptions.None)
        Dim stb As New StringBuilder
        For jj = 0 To pstrLine.Length - 1
            If jj = pstrLine.Length - 1 Then
                stb.Append(pstrLine(jj).TrimEnd)
            Else
                ' Every line except the last gets a line break back, so the text keeps its line
                ' count and no trailing break is added.
                stb.AppendLine(pstrLine(jj).TrimEnd)
            End If
        Next
        Return stb.ToString

    End Function
    ''' <summary>
    ''' Each pass cuts the text after the next separator; the remainder is then cut before its
    ''' following separator. Example "a;b;c" at position 2: one pass leaves "b;c" and the result is
    ''' "b". Position 1 gives "a".
    ''' </summary>
    Public Function StringStrSep_GetPosI(ByVal str_p As String, ByVal PosN_p As Integer, Optional ByVal strSep_p As String = JFLIBgstrSep) As String
        'GET ListString Positions from Values Seperated by "strSep_p" String.
        'Public neu 11.10.2009
        Dim lenSep = Len(strSep_p)
        Dim strWork As String = str_p
        Dim LngPos = InStr(strWork, strSep_p, CompareMethod.Text)
        Dim i As Integer = 1
        While LngPos > 0 And i < PosN_p
            LngPos = InStr(strWork, strSep_p, CompareMethod.Text)
            strWork = Mid(strWork, LngPos + lenSep)
            i = i + 1
        End While
        Return Left(strWork, Math.Max(InStr(strWork, strSep_p, CompareMethod.Text) - 1, 0))
    End Function
    Public Function StringIsLikeOneElementInString(ByVal String_p As String, ByVal StringInSplittByChar_p As Char(), ByVal CompareElemWithStr_p As String,
                                                   ByVal ExcludeViaNot_Is_ExcludeDominant_p As Boolean) As JF_Return_cls
        'Compares if CompareElemWithStr contains a Element of a String (Element1;Elemen2,!Not!Element3)...
        '05.09.2014 ...mit !NOT!-Behandlung
        Dim strInclude, strExlucde As String, bolInclude, bolExclude As Boolean
        ' Text before the last "!NOT!" is the include list and text after the first "!NOT!" the
        ' exclude list. The Contains test is case-sensitive, while the trims ignore case.
        If String_p.Contains("!NOT!") Then
            strInclude = StringTrimOnWordR(String_p, "!NOT!")
            strExlucde = StringTrimOnWordL(String_p, "!NOT!")
            bolInclude = StringIsLikeOneElementInString(strInclude, StringInSplittByChar_p, CompareElemWithStr_p).ReturnBol
            bolExclude = StringIsLikeOneElementInString(strExlucde, StringInSplittByChar_p, CompareElemWithStr_p).ReturnBol
            ' Example "*.txt;*.log!NOT!secret*" split on ";" against "secret.txt": both lists
            ' match, so the result is False when exclusion dominates and True otherwise. Without
            ' dominance the exclude list has no effect on the result.
            If ExcludeViaNot_Is_ExcludeDominant_p Then
                If bolExclude Then Return New JF_Return_cls(False)
                Return New JF_Return_cls(bolInclude)
            ElseIf bolInclude Then
                Return New JF_Return_cls(True)
            End If
            Return New JF_Return_cls(False)
        Else
            ' Without the marker the whole text is one include list.
            Return StringIsLikeOneElementInString(String_p, StringInSplittByChar_p, CompareElemWithStr_p)
        End If
    End Function
    ''' <summary>
    ''' Splits on any of the given characters and tests each element against the compare text.
    ''' </summary>
    Public Function StringIsLikeOneElementInString(ByVal String_p As String, ByVal StringInSplittByChar_p As Char(), ByVal CompareElemWithStr_p As String) As JF_Return_cls
        'Compares if CompareElemWithStr contains a Element of a String Array  (Element1|Elemen2|Element3...).
        Return StringIsLikeOneElementInStringArray(String_p.Split(StringInSplittByChar_p), CompareElemWithStr_p)
    End Function
    ''' <summary>
    ''' Returns the result of the first element that matched; if none matched, the result of the
    ''' last element tested comes back. A Nothing or empty array gives a new False result.
    ''' </summary>
    Public Function StringIsLikeOneElementInStringArray(ByVal StringArray_p As String(), ByVal StrCompare_p As String) As JF_Return_cls
        Dim ReturnCls As JF_Return_cls = Nothing
        If StringArray_p IsNot Nothing Then
            For Each StrBase In StringArray_p
                ReturnCls = StringIsLikeString(StrBase, StrCompare_p)
                ' Stops at the first element whose result reports ResultIsEverythingOk.
                If ReturnCls.ResultIsEverythingOk Then Exit For
            Next
        End If
        If ReturnCls Is Nothing Then ReturnCls = New JF_Return_cls(False)

        Return ReturnCls
    End Function

    ''' <summary>
    ''' Tries three tests in order: equal ignoring case, then the compare text against the base
    ''' element as a Like pattern, then the reverse, so wildcards may sit on either side.
    ''' ReturnString always holds the base element, which tells the caller which list entry matched.
    ''' </summary>
    Public Function StringIsLikeString(StrCompareBase_p As String, StrCompareWith_p As String) As JF_Return_cls
        Dim ReturnCls As New JF_Return_cls(False)

        If StrCompareBase_p.ToUpper = StrCompareWith_p.ToUpper Then
            ReturnCls.ReturnBol = True
            ReturnCls.ResetResultValuesToOk()
            ReturnCls.ReturnString = StrCompareBase_p
            Return ReturnCls
        End If

        ' Like throws on an invalid pattern such as an unclosed "[", which is caught so the next
        ' test still runs.
        Try
            If StrCompareWith_p.ToUpper Like StrCompareBase_p.ToUpper Then
                ReturnCls.ReturnBol = True
                ReturnCls.ResetResultValuesToOk()
                ReturnCls.ReturnString = StrCompareBase_p
                Return ReturnCls
            End If
        Catch ex As Exception
            'NOP
        End Try

        Try
            If StrCompareBase_p.ToUpper Like StrCompareWith_p.ToUpper Then
                ReturnCls.ReturnBol = True
                ReturnCls.ResetResultValuesToOk()
                ReturnCls.ReturnString = StrCompareBase_p
                Return ReturnCls
            End If
        Catch ex As Exception
            'NOP
        End Try

        Return ReturnCls
    End Function
    ''' <summary>
    ''' The comparison ignores case: ("REM x", "rem") gives " x" and ("; a", ";") gives " a". A text
    ''' that does not start with the word comes back unchanged.
    ''' </summary>
    Function StringTrimLIfWordIstOnFirstPos(ByVal str_p As String, ByVal StringToCutLeft_p As String) As String
        'Left 16.02.2008, Cut Left if chars are on pos 1...for ";" and  "'"
        'True
        If StringToCutLeft_p = Left(str_p & StrDup(Len(StringToCutLeft_p), "§"), Len(StringToCutLeft_p)) Then
            StringTrimLIfWordIstOnFirstPos = Right(str_p, Len(str_p) - Len(StringToCutLeft_p))
        Else 'false
            StringTrimLIfWordIstOnFirstPos = str_p
        End If
    End Function
    ''' <summary>
    ''' Clamped to 0, so cutting more characters than the text has gives "" and not an error:
    ''' ("abc", 5) gives "".
    ''' </summary>
    Function StringTrimRNChars(ByVal Value_p As String, ByVal CutRightCharsN_p As Integer) As String
        Return Left(Value_p, Math.Max(Len(Value_p) - CutRightCharsN_p, 0))
    End Function
    ''' <summary>
    ''' Same clamp as the right-side variant: ("abc", 2) gives "c" and ("abc", 5) gives "".
    ''' </summary>
    Function StringTrimLNChars(ByVal Value_p As String, ByVal CutLeftCharsN_p As Integer) As String
        Return Right(Value_p, Math.Max(Len(Value_p) - CutLeftCharsN_p, 0))
    End Function
    Public Function StringFilterNumBeginnL(ByVal str_p As String, Optional ByVal onEmptyResultUseString_p As String = "") As String
        '27.11.2010...Filtert versalzene Floats-Strings wie z.Bsp.('234,1231   .........--' usw mit Nachkommastellen.

        Dim ReturnString As String = ""
        ' The lazy prefix skips to the first number: an optional minus, digits, one optional "."
        ' or "," and more digits. "abc -12,5xyz" gives "-12,5".
        Dim strPattern = ".*?(-?[0-9]+[\.,]?[0-9]*).*"
        Dim m = Regex.Match(str_p, strPattern)
        If m.Groups.Count > 1 Then
            ReturnString = m.Groups(1).Value
        Else
            ReturnString = onEmptyResultUseString_p
        End If
        Return ReturnString

    End Function
    ''' <summary>
    ''' Only blanks, CR and LF are removed from the end; tabs stay.
    ''' </summary>
    Function StringTrimEndBlankCrLf(ByVal str_p As String) As String
        'Old Name: TrimCrLfSpace(ByVal str_p As String) As String
        Return str_p.TrimEnd(" "c, vbCr, vbLf)
    End Function
    ''' <summary>
    ''' Each pass replaces every pair of the character by one blank, for at most nine passes. For
    ''' blanks this collapses runs: five blanks become three, then two, then one.
    ''' </summary>
    Function StringRemoveDoubledChar(ByVal str_p As String, ByVal charDublRemove_p As Char) As String
        Dim pass = 0
        Do
            pass = pass + 1
            If Not (str_p.Contains(charDublRemove_p & charDublRemove_p) And pass < 10) Then Exit Do
            str_p = str_p.Replace(charDublRemove_p & charDublRemove_p, " ")
        Loop
        Return str_p
    End Function
    Function StringRemoveDoubledBlank(ByVal str_p As String) As String
        Return StringRemoveDoubledChar(str_p, " "c)
    End Function
    Function StringRemoveDoubledQuotationMarkSingle(ByVal str_p As String) As String
        Return StringRemoveDoubledChar(str_p, "'"c)
    End Function
    Function StringRemoveDoubledQuotationMarkDouble(ByVal str_p As String) As String
        Return StringRemoveDoubledChar(str_p, """"c)
    End Function
    ''' <summary>
    ''' Example: "abc" gives "*abc*", "a*c" or "a?c" stays unchanged, and "" gives "*".
    ''' </summary>
    Function StringWildCard_GetEasyStr(ByVal str_p As String, Optional strIfstr_p_IsBlank_p As String = "*", Optional AutoWildcardBegin_p As String = "*", Optional AutoWildcardEnd_p As String = "*") As String
        If Not str_p = "" Then
            If StringIsStringInString(str_p, "*") Or StringIsStringInString(str_p, "?") Then
                Return str_p
            Else
                Return AutoWildcardBegin_p & str_p & AutoWildcardEnd_p
            End If
        Else
            Return strIfstr_p_IsBlank_p
        End If
    End Function
    ''' <summary>
    ''' Converts "*" and "?" to the SQL wildcards "%" and "_" and then wraps the text: "ab*c?" gives
    ''' "%ab%c_%", and "*abc" gives "%%abc%", whose doubled "%" collapses to "%abc%". Text that
    ''' already holds "%" is returned unchanged.
    ''' </summary>
    Function StringWildCard_GetEasyStr_Tsql(ByVal str_p As String, Optional strIfstr_p_IsBlank_p As String = "%", Optional AutoWildcardBegin_p As String = "%", Optional AutoWildcardEnd_p As String = "%") As String
        If Not str_p = "" Then
            If StringIsStringInString(str_p, "%") Then
                Return str_p
            Else
                Dim strReturn = str_p.Replace("*", "%").Replace("?", "_")
                strReturn = AutoWildcardBegin_p & strReturn & AutoWildcardEnd_p
                Return strReturn.Replace("*%", "%").Replace("%%", "%")
            End If
        Else
            Return strIfstr_p_IsBlank_p
        End If
    End Function
    ''' <summary>
    ''' A count of zero or less gives "".
    ''' </summary>
    Function StringVbcrlfGetNTimes(Optional ByVal copyNTimes_p As Integer = 2) As String
        Dim strReturn As String = ""
        For i = 1 To copyNTimes_p
            strReturn = strReturn & vbCrLf
        Next

        Return strReturn
    End Function
    ''' <summary>
    ''' Counts non-overlapping, case-insensitive occurrences, since each search resumes after the
    ''' previous match: ("aaaa", "aa") finds 1 and 3 and gives 2.
    ''' </summary>
    Function StringSubStringsInStringCound(ByVal instrTest As String, ByVal instrToCount As String) As Integer
        Dim lngResultAnzahl As Integer, lngPosLast As Integer
        lngPosLast = InStr(instrTest, instrToCount, CompareMethod.Text)
        If lngPosLast > 0 Then
            lngResultAnzahl = 1
        Else
            lngResultAnzahl = 0
        End If
        While lngPosLast > 0
            lngPosLast = InStr(lngPosLast + Len(instrToCount), instrTest, instrToCount, CompareMethod.Text)
            If lngPosLast > 0 Then lngResultAnzahl = lngResultAnzahl + 1
        End While
        Return lngResultAnzahl
    End Function
    ''' <summary>
    ''' Returns True for any text IsNumeric accepts, including decimals such as "1.5".
    ''' </summary>
    Function StringTestifStringIsLongNumber(ByVal instrTest As String) As Boolean
        Return IsNumeric(instrTest)
    End Function
    ''' <summary>
    ''' Each pass removes left marker, content and right marker. The loop stops once the text
    ''' between the markers is empty, or when a left marker without a right one is left.
    ''' </summary>
    Public Function StringRemoveAllWordsBetweenWords(ByVal strIn As String, ByVal strLeft As String, ByVal strRight As String, Optional ByVal bolOnlyFirst As Boolean = False) As String
        Dim strResult As String = strIn
        While Not Len(StringFindNextWordBetweenWord(strResult, strLeft, strRight)) = 0
            Dim strBefore As String = strResult
            ' Removes every copy of the found block, left marker, content and right marker
            ' together: "a[x]b[y]c" with "[" and "]" becomes "ab[y]c" and then "abc".
            strResult = StringReplaceAllStringParst(strResult, strLeft & StringFindNextWordBetweenWord(strResult, strLeft, strRight) & strRight, "", bolOnlyFirst)
            ' Stops once a pass changes nothing, so a block that cannot be removed does not repeat
            ' forever.
            If bolOnlyFirst OrElse strResult = strBefore Then Exit While
        End While
        Return strResult
    End Function
    ''' <summary>
    ''' Inner quotes are not doubled or escaped.
    ''' </summary>
    Public Function StringAddChr34(ByVal inString As String) As String
        StringAddChr34 = """" & inString & """"
    End Function
    ''' <summary>
    ''' The result is exactly StrLen_p long with RightLastString_p at the end: ("Name", 10, ".", ":
    ''' ") gives "Name....: ". Longer text is cut and marked: "LongLabelText" keeps 10-1-2 = 7
    ''' characters and gives "LongLab~: ".
    ''' </summary>
    Public Function StringPadRight(ByVal String_p As String, ByVal StrLen_p As Integer, Optional ByVal paddingChar_p As Char = " "c, Optional ByVal RightLastString_p As String = "", Optional ByVal toLongTrailingChar_p As Char = "~"c) As String
        '09.05.2012. Zu langer Text wird mit toLongTrailingChar_p dargestellt.
        If String_p.Length + RightLastString_p.Length > StrLen_p Then
            Return String_p.Substring(0, Math.Max(StrLen_p - 1 - RightLastString_p.Length, 0)) & toLongTrailingChar_p & RightLastString_p
        Else
            Return String_p.PadRight(Math.Max(StrLen_p - RightLastString_p.Length, 0), paddingChar_p) & RightLastString_p
        End If


    End Function
    ''' <summary>
    ''' Appending the fill and cutting with Left both pads and truncates: ("ab", 4, ".") gives
    ''' "ab.." and ("abcdef", 4) gives "abcd". StrDup uses only the first character of TrailingChar.
    ''' </summary>
    Function StringPadLeft(ByVal StringIn As String, ByVal LengthAofString As Integer, Optional ByVal TrailingChar As String = " ") As String
        '10.10.07 Gibt einen String mit der Mindestlänge von "LengthOfStringMin" aus "String"...Alternative zu Format"".
        'Bsp.:Datenblatt erzeugung.
        Return Left(StringIn & StrDup(LengthAofString, TrailingChar), LengthAofString)
    End Function
    Function StringSqlRemoveSemicolon(ByVal strSQL_p As String) As String
        ' Trailing CR, LF and blanks are stripped first so a ";" before them is found; Trim also
        ' removes leading blanks.
        Do While Right(strSQL_p, 1) = vbLf Or Right(strSQL_p, 1) = vbCr Or Right(strSQL_p, 1) = " "
            strSQL_p = Trim(Left(strSQL_p, Len(strSQL_p) - 1))
        Loop
        ' One trailing ";" is replaced by a single blank.
        If Right(strSQL_p, 1) = ";" Then strSQL_p = Trim(Left(strSQL_p, Len(strSQL_p) - 1)) & " "
        Return strSQL_p
    End Function
    Function DoubleParseDecimalPart(ByVal doub_p As Double) As Double
        ' Fix truncates toward zero, so the sign is kept: -2.75 gives about -0.75.
        DoubleParseDecimalPart = doub_p - Fix(doub_p)
    End Function
    ''' <summary>
    ''' Example (3.14159, 4, 2) gives "   3.14", 3.0 gives "   3.00" and -0.5 gives "  -0.50".
    ''' Math.Round rounds exact midpoints to even: with 0 places 2.5 gives 2. Str always uses "."
    ''' and a leading blank, so the decimals are taken after the ".".
    ''' </summary>
    Function RealToStringLB(ByVal Real_p As Double, ByVal nStellenVorKomma_p As Integer, ByVal nStellenNachKomma_p As Integer)
        'Z.B. Datei/Uebersicht.vbs
        Dim x = Math.Round(Real_p, nStellenNachKomma_p)
        ' Values between -1 and 0 have Fix 0, which would lose the minus sign, so "-0" is built by
        ' hand.
        Dim strL = If(x < 0 AndAlso Fix(x) = 0, "-0", CType(Fix(x), String))
        strL = Space(Math.Max(nStellenVorKomma_p - Len(strL), 0)) & strL
        ' Uses an empty right marker to take every digit after "." in Str(x); a whole number has
        ' no "." and gives "".
        Dim strR = StringFindNextWordBetweenChar(Str(x), ".", "", 1)
        ' Pads the decimals with zeros to the requested count.
        strR = strR & StrDup(Math.Max(nStellenNachKomma_p - Len(strR), 0), "0")
        If nStellenNachKomma_p = 0 Then
            Return strL
        Else
            Return strL & "." & strR
        End If
    End Function
    ''' <summary>
    ''' Only a "." counts as a decimal mark: ("5", 2) gives "5.00", while "1.5" is returned without
    ''' extra zeros.
    ''' </summary>
    Function StringAddNullStellen(ByVal inString As String, ByVal nStellenNachKomma As Integer) As String
        '13.3.2011

        If Not StringIsStringInString(inString, ".") Then
            Return inString & "." & StrDup(nStellenNachKomma, "0")
        Else
            Return inString
        End If


    End Function
    ''' <summary>
    ''' Longer text is never cut: ("ab", 5, ".", "|") gives 5-2-1 = 2 dots and "ab..|", while
    ''' "abcdef" comes back unchanged.
    ''' </summary>
    Function StringFillToLengthR(ByVal str_p As String, ByVal LengthNew_p As Integer, Optional ByVal fillStrLeft_p As String = " ", Optional ByVal fillStrEnd_p As String = "") As String
        Dim lngAnz As Integer = LengthNew_p - Len(str_p) - Len(fillStrEnd_p)
        If lngAnz >= 0 Then
            Return str_p & StrDup(lngAnz, fillStrLeft_p) & fillStrEnd_p
        Else
            Return str_p
        End If
    End Function
    ''' <summary>
    ''' The "." is turned into "," before CDbl, which parses with the current culture, so "1.5" is
    ''' read as "1,5".
    ''' </summary>
    Function StringToDouble(ByVal str_p As String) As Double
        Return CDbl(StringReplaceAllStringParst(str_p, ".", ","))
    End Function
    Function StringToListOfString(ByVal String_p As String) As List(Of String)
        Dim lines As New List(Of String)
        ' CRLF is listed first so it is taken as one break; "a\r\nb\nc" gives three lines, and a
        ' trailing break adds a final empty entry.
        For Each line In String_p.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)
            lines.Add(line)
        Next
        Return lines 'Speicher problem, memory usage
    End Function
    Function StringToTextStringBuilder(ByVal String_p As String) As StringBuilder
        Dim textBuilder As New StringBuilder
        For Each line In String_p.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)
            ' AppendLine adds Environment.NewLine after each line, including the last, so the
            ' result always ends with a line break.
            textBuilder.AppendLine(line)
        Next
        Return textBuilder 'Speicher problem, memory usage
    End Function

    ''' <summary>
    ''' Output lines "label.......: value", the label filled with dots to the first column.
    ''' </summary>
    Public Class StringFormatForOutput
        ''' <summary>
        ''' col1Width_p includes the ": " part; Convert.ToString turns Nothing into "". Example
        ''' ("Count", 10, 5) gives "Count...: 5".
        ''' </summary>
        Public Shared Function ObjectText(ByVal label_p As String, ByVal value_p As Object, ByVal col1Width_p As Integer) As String
            Return StringPadRight(label_p, col1Width_p, "."c, ": ", "~"c) & Convert.ToString(value_p)
        End Function
    End Class

End Module
