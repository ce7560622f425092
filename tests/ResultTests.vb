Imports System.Data
Imports Xunit

Public Class ResultTests

    <Fact>
    Public Sub Result_EvaluatesOkAnErrorAndAnException()
        Dim ok As New JF_Return_cls With {.Name = "Load"}
        ok.ResultMsgAdd("3 rows")
        Assert.True(ok.ResultIsEverythingOk)
        ' The evaluation text is the Name, then "OK", then the collected messages.
        Assert.Equal("Load OK 3 rows", ok.ResultMsgEvaluate)
        Dim stream As New IO.MemoryStream
        Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        ' A BinaryFormatter round trip in memory shows that the object serializes and that its
        ' evaluation text survives.
        formatter.Serialize(stream, ok)
        stream.Position = 0
        Assert.Equal("Load OK 3 rows", CType(formatter.Deserialize(stream), JF_Return_cls).ResultMsgEvaluate)

        Dim failed As New JF_Return_cls With {.ErrMsg_enum = JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0101_FileNotFound, .ErrMsg = "missing.txt"}
        Assert.False(failed.ResultIsEverythingOk)
        ' An error is written as "--- Err:", then the code text, then " Msg:" with the message in
        ' brackets.
        Assert.Equal("--- Err:0101 file not found!! Msg:[missing.txt]", failed.ResultMsgEvaluate)

        Dim thrown As New JF_Return_cls With {.Ex = New InvalidOperationException("boom")}
        ' Assigning Ex also sets ExUp, and the evaluation then begins with the exception details
        ' block.
        Assert.True(thrown.ExUp)
        Assert.StartsWith("- Ex.Details:", thrown.ResultMsgEvaluate)
        Assert.Contains("Ex.Msg...: boom", thrown.ToString)
    End Sub

    <Fact>
    Public Sub Result_CodesMessagesDurationAndDefaults()
        Dim codes As New JF_Return_cls With {.ResultCode = 5, .ResultCodeAsString = "E5", .ResultBol = False}
        ' Each failure field is shown by its own label, here the non-zero code, the code string
        ' and the false boolean.
        Assert.Equal("ERRCode:[5] ERRCodeStr:[E5] ERRResBolean:[False]", codes.ResultMsgEvaluate)
        ' A code string of "0" still counts as OK.
        Assert.True(New JF_Return_cls With {.ResultCodeAsString = "0"}.ResultIsEverythingOk)
        Assert.Equal("ERRCodeStr:[] ERRResBolean:[False]", New JF_Return_cls(False).ResultMsgEvaluate)
        ' This constructor gives the bare "--- Err:" prefix, the same text MyAppl_ErrToStr gives
        ' for err0001_NotSpec with an empty message.
        Assert.Equal("--- Err:", New JF_Return_cls(True, True).ResultMsgEvaluate)
        ' When both ErrMsg and Ex are set, the exception details come first in the text.
        Assert.StartsWith("- Ex.Details:", New JF_Return_cls With {.ErrMsg = "error", .Ex = New Exception("exception")}.ResultMsgEvaluate)
        ' A fresh stopwatch is shown with its name and a tick count of 0.
        Assert.Equal("OK duration:[Step:  0(ticks)]", New JF_Return_cls With {.DurationStopWatch = New JF_Stopwatch_cls("Step")}.ResultMsgEvaluate)

        Dim messages As New JF_Return_cls
        messages.ResultMsgAdd("A")
        messages.ResultMsgAdd("B", "|")
        messages.ResultMsgAddToBegin("C")
        messages.ResultMsgAdd(" ")
        ' Messages are joined with vbCrLf by default, and a given separator such as "|" keeps B on
        ' A's line. ResultMsgAddToBegin puts C at the front, followed by a line break.
        Assert.Equal("C" & vbCrLf & "A|B" & vbCrLf & " ", messages.ResultMsg)
        Assert.Equal(" ", messages.ResultMsgLast)
        ' ResultMsgLast returns the last added text even when it is blank. ResultMsgLastNotEmpty
        ' skips blank text and returns C, the last non-blank message added, not the last line of
        ' the text.
        Assert.Equal("C", messages.ResultMsgLastNotEmpty)

        messages.ReturnString = "kept"
        messages.ReturnBol = True
        messages.ErrMsg = "error"
        messages.ResultCode = 3
        ' This reset clears the error state but keeps ReturnString and the collected messages.
        messages.ResetResultValuesToOk()
        Assert.True(messages.ResultIsEverythingOk)
        Assert.Equal({"kept", "C" & vbCrLf & "A|B" & vbCrLf & " "}, {messages.ReturnString, messages.ResultMsg})
        messages.ResetToDefaultValues()
        ' The full reset clears the strings, sets ReturnBol to False and ResultBol to True.
        Assert.Equal({"", ""}, {messages.ReturnString, messages.ResultMsg})
        Assert.False(messages.ReturnBol)
        Assert.True(messages.ResultBol)
    End Sub

    <Fact>
    Public Sub Copy_CopiesDataSetAndDataTableAndKeepsTheFlags()
        Dim table As New DataTable("Rows")
        table.Columns.Add("Id", GetType(Integer))
        table.Rows.Add(1)
        Dim data As New DataSet
        data.Tables.Add(table.Copy)
        Dim source As New JF_Return_cls With {.ReturnDataTable = table, .ReturnDataSet = data, .ReturnString = "s", .ResultCode = 2}
        source.Ex = New Exception("x")
        ' Setting Ex raised ExUp, so it is lowered here to check that Copy takes the flag as it
        ' stands rather than working it out from Ex.
        source.ExUp = False
        source.ErrMsg = "e"
        source.ErrUp = False

        Dim copy = source.Copy
        ' The DataTable and DataSet are copied to new instances that keep their rows, while the
        ' exception is shared by reference.
        Assert.NotSame(table, copy.ReturnDataTable)
        Assert.NotSame(data, copy.ReturnDataSet)
        Assert.Equal(1, copy.ReturnDataTable.Rows(0)("Id"))
        Assert.Equal(1, copy.ReturnDataSet.Tables("Rows").Rows.Count)
        Assert.Same(source.Ex, copy.Ex)
        Assert.False(copy.ExUp)
        Assert.False(copy.ErrUp)
        Assert.Equal({"s", "e"}, {copy.ReturnString, copy.ErrMsg})
        Assert.Equal(2, copy.ResultCode)
        ' A missing DataSet stays Nothing in the copy.
        Assert.Null(New JF_Return_cls().Copy.ReturnDataSet)
    End Sub

    ''' <summary>
    ''' Recursion puts depth + 1 frames of this method on the stack, so depth 12 gives the 13 trace
    ''' lines checked below.
    ''' </summary>
    Private Shared Sub ThrowAtDepth(depth As Integer)
        If depth = 0 Then Throw New ApplicationException("deep")
        ThrowAtDepth(depth - 1)
    End Sub

    <Fact>
    Public Sub ErrorText_OfAThrownExceptionWithAnInnerOne()
        Dim text As String = Nothing
        Try
            Try
                Throw New IO.FileNotFoundException("inner")
            Catch inner As Exception
                Dim outer As New InvalidOperationException("outer", inner)
                outer.Data("File") = "a.txt"
                ' Data entries whose value is Nothing are left out of the text; only "File"
                ' appears, and the total stays at 14 lines.
                outer.Data("Empty") = Nothing
                Throw outer
            End Try
        Catch ex As Exception
            text = JF_ErrHandler_cls.MyAppl_ExToStr(JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0101_FileNotFound, ex, "Loading")
        End Try

        ' The outer exception's lines come first. The inner exception follows, indented by two
        ' more spaces, with its own type, message and stack, but no source or time lines.
        Dim lines = text.Split({Environment.NewLine}, StringSplitOptions.None)
        Assert.Equal("- Ex.Details:", lines(0))
        Assert.Equal("  |- Appl.Msg.: [Loading] Appl.Enum: [0101 file not found!!]", lines(1))
        Assert.StartsWith("  |- Time.....: ", lines(2))
        ' The source line shows the name of the assembly that threw, which here is the test
        ' assembly.
        Assert.Equal("  |- Ex.Source: VALSALORTools.Tests", lines(3))
        Assert.Equal("  |- Ex.Type..: InvalidOperationException", lines(4))
        Assert.Equal("  |- Ex.Msg...: outer", lines(5))
        ' The stack covers only the frames between the throw and this method's catch, which is one
        ' line.
        Assert.Equal("  |- Ex.Stack.: returns '1' TraceLine(s)", lines(6))
        Assert.StartsWith("     |-[1] at VALSALOR.Tools.Tests.ResultTests.ErrorText_", lines(7))
        Assert.Equal("  |- Ex.Data..: ", lines(8))
        Assert.Equal("  |-            - File = a.txt", lines(9))
        Assert.Equal("  |-   Ex.Type..: FileNotFoundException", lines(10))
        Assert.Equal("  |-   Ex.Msg...: inner", lines(11))
        Assert.Equal("  |-   Ex.Stack.: returns '1' TraceLine(s)", lines(12))
        Assert.StartsWith("       |-[1] at ", lines(13))
        Assert.Equal(14, lines.Length)
    End Sub

    <Fact>
    Public Sub ErrorTexts_CodesMessagesStackLinesAndTheShortTitle()
        Assert.Equal("0102 dir not found!!", JF_ErrHandler_cls.Appl_ErrMsg_Enum_to_Text(JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0102_DirNotFound))
        Assert.Equal("0502 SiteID not found in SiteDef!!", JF_ErrHandler_cls.Appl_ErrMsg_Enum_to_Text(JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0502_SiteIdNotFound))
        ' err0002_GeneralException maps to an empty text.
        Assert.Equal("", JF_ErrHandler_cls.Appl_ErrMsg_Enum_to_Text(JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0002_GeneralException))
        ' A value outside the enum gives the 9999 text with the raw number in parentheses.
        Assert.Equal("9999 unkown error code (999)!!", JF_ErrHandler_cls.Appl_ErrMsg_Enum_to_Text(CType(999, JF_ErrHandler_cls.Appl_ErrMsg_Enum)))
        Assert.Equal("--- Err:0201 sql error!! Msg:[timeout]", JF_ErrHandler_cls.MyAppl_ErrToStr(JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0201_SqlError, "timeout"))
        Assert.Equal("--- Err:", JF_ErrHandler_cls.MyAppl_ErrToStr(JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0001_NotSpec, ""))
        Assert.Equal("+++ Msg:hi", JF_ErrHandler_cls.MyAppl_MsgToStr("hi"))
        ' A Nothing exception gives a fixed single-line text and no details block.
        Assert.Equal("- Ex.Details: [ERR:9999 Exeption value is 'nothing' please inform software development!]",
                     JF_ErrHandler_cls.MyAppl_ExToStr(JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0002_GeneralException, Nothing))

        Try
            ThrowAtDepth(12)
        Catch ex As Exception
            Dim text = JF_ErrHandler_cls.MyAppl_ExToStr(JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0001_NotSpec, ex)
            Assert.StartsWith("- Ex.Details:" & Environment.NewLine & "  |- Time", text)
            Assert.Contains("|-[ 1] at ", text)
            ' With 13 trace lines, every index is padded to two places, from "[ 1]" to "[13]".
            Assert.Contains("|-[13] at ", text)
        End Try

        Dim sep = IO.Path.DirectorySeparatorChar
        ' The line is trimmed, and the folders before the file name are replaced by "..", so
        ' "/src/File.vb" becomes "../File.vb".
        Assert.Equal("at X.Y() in .." & sep & "File.vb:line 12", JF_ErrHandler_cls.stackTraceLine_Parse("   at X.Y() in " & sep & "src" & sep & "File.vb:line 12"))
        ' A line without a file path is only trimmed.
        Assert.Equal("at X.Y () [0x0001] in <abc>:0", JF_ErrHandler_cls.stackTraceLine_Parse(" at X.Y () [0x0001] in <abc>:0 "))
        Assert.Equal("", JF_ErrHandler_cls.stackTraceLine_Parse(Nothing))

        Assert.Equal("ApplInf::ERR_130_BOM_isSelfRef", JF_ErrHandler_cls.MyAppl_InfoMsg_Get(JF_ErrHandler_cls.MyAppl_InfoMsg_Enum.ERR_130_BOM_isSelfRef))
        ' The text is "ApplInf::" and the enum name, then ": " and the detail when a detail is
        ' given.
        Assert.Equal("ApplInf::WRN_100_BOMAnaylse_LevMax: 7 levels", JF_ErrHandler_cls.MyAppl_InfoMsg_Get(JF_ErrHandler_cls.MyAppl_InfoMsg_Enum.WRN_100_BOMAnaylse_LevMax, "7 levels"))
        JF_ErrHandler_cls.MyAppl_TitleShortSet("MyApp")
        ' The short title is registered in the JF_Unity container under the name
        ' "MyAppl_TitleShort".
        Assert.Equal("MyApp", JF_Unity.Resolve(Of String)(JF_Unity.GetUnityContainer(), "MyAppl_TitleShort"))
    End Sub

End Class
