Imports System.IO
Imports Xunit

''' <summary>
''' Checks JF_ToolsFile on real files in new temp folders, which each test deletes at its end.
''' </summary>
Public Class FileTests

    ''' <summary>
    ''' Joins parts with the platform separator; a leading empty part makes the path rooted, e.g.
    ''' PathOf("", "data") gives "\data" on Windows.
    ''' </summary>
    Private Shared Function PathOf(ParamArray parts As String()) As String
        Return String.Join(Path.DirectorySeparatorChar, parts)
    End Function

    ''' <summary>A new empty folder under the temp path.</summary>
    Friend Shared Function NewFolder() As String
        ' A random name under the temp path, so parallel runs never share a folder.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    <Fact>
    Public Sub FileProcessing_WritesReadsAndFiltersATextFile()
        Dim folder = NewFolder()
        Dim file = Path.Combine(folder, "app.ini")
        Dim writer As New JF_ToolsFile.JF_FileProcessing_cls(file)
        ' The content mixes CRLF and a lone LF, an empty line, a blank-only line, a ";" comment
        ' line and a tab plus ";" trailing comment, so each filtered view drops something
        ' different.
        writer.ContentSetByString("[main]" & vbCrLf & vbCrLf & "; comment" & vbCrLf & "key = 5" & vbTab & ";note" & vbLf & "  " & vbCrLf & "name=Müller")
        writer.FileWriteAllText(False)

        Dim reader As New JF_ToolsFile.JF_FileProcessing_cls(file)
        reader.FileReadAllText()
        Assert.True(reader.Result.ResultIsEverythingOk)
        ' nLines counts all six lines, empty and blank-only ones included; the lone LF counts as a
        ' line break as well.
        Assert.Equal(6, reader.nLines)
        ' Empty and blank-only lines are dropped here, comment lines are kept.
        Assert.Equal({"[main]", "; comment", "key = 5" & vbTab & ";note", "name=Müller"}, reader.ListOfString_LinesWithOutEmpty_TextLines)
        ' Lines starting with ";" are dropped as well.
        Assert.Equal({"[main]", "key = 5" & vbTab & ";note", "name=Müller"}, reader.ListOfString_LinesWithOutEmptyOrCommentOut_TextLines)
        ' The trailing tab plus ";note" is cut as well, so "key = 5<tab>;note" becomes "key = 5".
        Assert.Equal({"[main]", "key = 5", "name=Müller"}, reader.ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines)
        Assert.Equal("[main]" & vbCrLf & "; comment" & vbCrLf & "key = 5" & vbTab & ";note" & vbCrLf & "name=Müller", reader.ListOfString_LinesWithOutEmpty_TextString)
        Assert.Equal("[main]" & vbCrLf & "key = 5" & vbTab & ";note" & vbCrLf & "name=Müller", reader.ListOfString_LinesWithOutEmptyOrCommentOut_TextString)
        Assert.Equal("[main]" & vbCrLf & "key = 5" & vbCrLf & "name=Müller", reader.ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextString)
        ' ToString keeps every line and joins them with CRLF, so the line that ended in LF comes
        ' back with CRLF.
        Assert.Equal("[main]" & vbCrLf & vbCrLf & "; comment" & vbCrLf & "key = 5" & vbTab & ";note" & vbCrLf & "  " & vbCrLf & "name=Müller", reader.ToString)

        ' An added line shows at once in the filtered text views, without a new read.
        reader.ListOfString_AddString("added")
        Assert.EndsWith("name=Müller" & vbCrLf & "added", reader.ListOfString_LinesWithOutEmptyOrCommentOut_TextString)
        reader.ListOfString_AddRange(New List(Of String) From {"x"})
        ' True appends to the file: it held 6 lines, the reader now holds 8 (6, "added", "x"), so
        ' the file ends with 14.
        reader.FileWriteAllText(file, True)
        Assert.Equal(14, IO.File.ReadAllLines(file).Length)

        ' Reading a file that does not exist clears earlier content ("old" is gone) and reports
        ' the FileNotFoundException in Result instead of throwing it.
        Dim missing As New JF_ToolsFile.JF_FileProcessing_cls(Path.Combine(folder, "missing.ini"))
        missing.ListOfString_AddString("old")
        missing.FileReadAllText()
        Assert.Equal(0, missing.nLines)
        Assert.False(missing.Result.ReturnBol)
        Assert.IsType(Of FileNotFoundException)(missing.Result.Ex)
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub FileProcessing_ReadsWithTheGivenEncodingAndKeepsFailedWritesInResult()
        Dim folder = NewFolder()
        Dim file = Path.Combine(folder, "utf8.txt")
        ' UTF-8 without a byte order mark, so only the encoding passed to FileReadAllText decides
        ' how the umlauts are read.
        IO.File.WriteAllText(file, "Grüße", New Text.UTF8Encoding(False))
        Dim reader As New JF_ToolsFile.JF_FileProcessing_cls(file)
        reader.FileReadAllText(Text.Encoding.UTF8)
        Assert.Equal("Grüße", reader.ToString)
        ' The read without an encoding decodes these bytes differently.
        reader.FileReadAllText()
        Assert.NotEqual("Grüße", reader.ToString)

        ' A write into a folder that does not exist fails into Result, and the content in memory
        ' stays as it was (one line).
        reader.FileWriteAllText(Path.Combine(folder, "no", "such", "dir.txt"), False)
        Assert.False(reader.Result.ReturnBol)
        Assert.NotNull(reader.Result.Ex)
        Assert.Equal(1, reader.nLines)
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub Csv_SplitsLinesByCharAndByDelimiterStringsAndDropsUnreadableLines()
        ' With content set from a string, csv_Obj splits by ";": the empty line gives no row, and
        ' the quoted "x;y" stays one cell without its quotes.
        Dim bySemicolon As New JF_ToolsFile.JF_FileProcessing_cls("")
        bySemicolon.ContentSetByString("a;b;c" & vbCrLf & vbCrLf & "1;""x;y"";3")
        Dim lines = bySemicolon.csv_Obj.csvLines
        Assert.Equal(2, lines.Count)
        Assert.Equal({"a", "b", "c"}, lines(0).csvRowCell)
        Assert.Equal({"1", "x;y", "3"}, lines(1).csvRowCell)
        ' The cells are joined again with ";" but not quoted again, so the row reads "1;x;y;3".
        Assert.Equal("1;x;y;3", lines(1).csvRowCellsAsString)

        Dim byString As New JF_ToolsFile.JF_FileProcessing_cls("")
        byString.ContentSetByString(" x , ""y, z""" & vbCrLf & "bad,""open")
        ' Regenerated with "," as the delimiter: cells are trimmed (" x " gives "x"), and the line
        ' with an unclosed quote is dropped, so one row remains.
        byString.csv_Obj_Gen(","c, {","})
        Assert.Equal(1, byString.csv_Obj.csvLines.Count)
        Assert.Equal({"x", "y, z"}, byString.csv_Obj.csvLines(0).csvRowCell)

        ' A row with its own "|" separator; adding it appends its joined text to the content and
        ' to ListOfString.
        Dim line As New JF_ToolsFile.csv_cls.csvLine_cls("|"c)
        line.csvRowCell.AddRange({"p", "q"})
        Assert.DoesNotContain("p|q", byString.ToString)
        byString.csvLine_ObjAdd(line)
        Assert.EndsWith("p|q", byString.ToString.TrimEnd)
        Assert.Equal("p|q", byString.ListOfString.Last)
    End Sub

    <Fact>
    Public Sub ParsePath_GivesThePartsAndReplacesTheTopFolderOfAFileAndOfAFolder()
        ' Only the last extension counts: N is "f.tar" and E is ".gz" with its dot.
        Dim file = PathOf("", "data", "old", "f.tar.gz")
        Assert.Equal(PathOf("", "data", "old"), JF_ToolsFile.ParsePath_DP(file))
        Assert.Equal("f.tar", JF_ToolsFile.ParsePath_N(file))
        Assert.Equal(".gz", JF_ToolsFile.ParsePath_E(file))
        Assert.Equal("f.tar.gz", JF_ToolsFile.ParsePath_NE(file))
        Assert.Equal(PathOf("", "data", "old", "f.tar"), JF_ToolsFile.ParsePath_DPN(file))
        ' PTopNE gives the innermost folder and the file name with its extension.
        Assert.Equal(PathOf("old", "f.tar.gz"), JF_ToolsFile.ParsePath_PTopNE(file))

        ' For a file the innermost folder is replaced; for a folder, with or without a trailing
        ' separator, its last part is replaced and no trailing separator is returned.
        Assert.Equal(PathOf("", "data", "new", "f.tar.gz"), JF_ToolsFile.ParsePath_PTopReplace(file, "new"))
        Assert.Equal(PathOf("", "data", "new"), JF_ToolsFile.ParsePath_PTopReplace(PathOf("", "data", "old", ""), "new"))
        Assert.Equal(PathOf("", "data", "new"), JF_ToolsFile.ParsePath_PTopReplace(PathOf("", "data", "old"), "new"))
    End Sub

    <Fact>
    Public Sub FileNames_AreExtendedCutAndCleaned()
        Dim file = PathOf("", "data", "f.txt")
        ' The name gets "_", a two-digit year, month and day, "_", then hours with "h" and minutes
        ' with "m"; seconds are dropped.
        Assert.Equal(PathOf("", "data", "f_261215_08h05m.txt"), JF_ToolsFile.ParsePath_NExtendWithDateAndTime(file, #12/15/2026 8:05:09 AM#))
        Assert.Equal(PathOf("", "data", "f_v2.csv"), JF_ToolsFile.ParsePath_NExtendAtEnd_E_Replace(file, "_v2", ".csv"))
        ' The extension may be given without its dot.
        Assert.Equal(PathOf("", "data", "f.csv"), JF_ToolsFile.ParsePath_E_Replace(file, "csv"))
        ' The folder is inserted between the directory and the file name.
        Assert.Equal(PathOf("", "data", "X", "f.txt"), JF_ToolsFile.ParsePath_PInsertTP(file, "X"))
        ' A rooted path with True gives its parent; a relative two-part path with False gives an
        ' empty string.
        Assert.Equal(PathOf("", "data"), JF_ToolsFile.ParsePath_DPMinus1(PathOf("", "data", "sub"), True))
        Assert.Equal("", JF_ToolsFile.ParsePath_DPMinus1(PathOf("data", "sub"), False))

        ' The suffix matches without regard to case ("_OLD" against "_old"); on a match only the
        ' name with extension is returned, without the folder.
        Assert.Equal("Report.txt", JF_ToolsFile.Parse_N_StrRemoveFromEnd(PathOf("dir", "Report_old.txt"), "_OLD"))
        ' Without a match the input comes back whole, folder included.
        Assert.Equal(PathOf("dir", "Report.txt"), JF_ToolsFile.Parse_N_StrRemoveFromEnd(PathOf("dir", "Report.txt"), "_OLD"))

        ' ":", "\" and space each become "_", while "-" is kept.
        Assert.Equal("C__a_b-1.txt", JF_ToolsFile.FileNameRemoveForbiddenChars("C:\a b-1.txt"))
        ' This variant also replaces the space and appends a suffix after the extension; a name
        ' with nothing to replace comes back as given.
        Assert.Equal("a_b.txt_$0x20", JF_ToolsFile.FileNameRemoveForbiddenChars_REV2017_03("a b.txt"))
        Assert.Equal("ab.txt", JF_ToolsFile.FileNameRemoveForbiddenChars_REV2017_03("ab.txt"))
        ' Nothing gives an empty string.
        Assert.Equal("", JF_ToolsFile.FileNameRemoveForbiddenChars(Nothing))
    End Sub

    <Fact>
    Public Sub FileSearch_FindsFilesInATreeAndTheNextFreeNumber()
        Dim root = NewFolder()
        Directory.CreateDirectory(Path.Combine(root, "sub"))
        ' Four .txt files (two of them numbered Log files) and one .log file, spread over the root
        ' and "sub".
        For Each name In {"a.txt", PathOf("sub", "b.txt"), PathOf("sub", "c.log"), "Log03.txt", "Log07.txt"}
            IO.File.WriteAllText(Path.Combine(root, name), name)
        Next

        ' The search goes into subfolders unless told to stay at the top level, where no .log file
        ' exists and "" is returned.
        Assert.Equal(Path.Combine(root, "sub", "c.log"), JF_ToolsFile.FileFindFirstFileInSubDir(root, "*.log"))
        Assert.Equal("", JF_ToolsFile.FileFindFirstFileInSubDir(root, "*.log", FileIO.SearchOption.SearchTopLevelOnly))
        Assert.Equal(4, JF_ToolsFile.FileFindAllFilesInSubDir(root, "*.txt", FileIO.SearchOption.SearchAllSubDirectories).Count)
        ' No match, and an empty root, give Nothing rather than an empty list.
        Assert.Null(JF_ToolsFile.FileFindAllFilesInSubDir(root, "*.doc", FileIO.SearchOption.SearchAllSubDirectories))
        Assert.Null(JF_ToolsFile.FileFindAllFilesInSubDir("", "*.txt", FileIO.SearchOption.SearchAllSubDirectories))

        ' Folders are split by the path list separator and tried in order; the folder that does
        ' not exist is skipped, and b.txt is found only in the third entry.
        Dim searchPath = Path.Combine(root, "none") & Path.PathSeparator & root & Path.PathSeparator & Path.Combine(root, "sub")
        Assert.Equal(Path.Combine(root, "sub", "b.txt"), JF_ToolsFile.FileFindInPath("b.txt", searchPath))
        Assert.Equal("", JF_ToolsFile.FileFindInPath("z.txt", searchPath))

        ' The highest existing number is 07, so the next is 08; the result has no extension.
        Assert.Equal(Path.Combine(root, "Log08"), JF_ToolsFile.File_DPN_GetNextNumIn_DP(root, "Log", "*.txt"))
        ' With no matching files the count starts at 1, written in the given format "000".
        Assert.Equal(Path.Combine(root, "Trace001"), JF_ToolsFile.File_DPN_GetNextNumIn_DP(root, "Trace", "*", "000"))
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub FileStreamGet_RetriesALockedFileUntilItIsFreeOrTheTimeoutEnds()
        ' The file is held open with FileShare.None, so every attempt fails until the timeout.
        Dim file = Path.Combine(NewFolder(), "locked.txt")
        IO.File.WriteAllText(file, "x")
        Dim started = Date.Now
        Using New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.None)
            Assert.Throws(Of IOException)(Function() JF_ToolsFile.FileStreamGet(file, timeout_p:=TimeSpan.FromMilliseconds(200)))
        End Using
        ' The elapsed time shows that the call kept retrying for the whole timeout before
        ' throwing.
        Assert.True(Date.Now - started >= TimeSpan.FromMilliseconds(200))

        ' The lock is released on another thread after 150 ms, well within the 5 s timeout, so the
        ' retry succeeds and reads the file's first byte.
        Dim lock As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.None)
        Threading.Tasks.Task.Delay(150).ContinueWith(Sub(t) lock.Dispose())
        Using stream = JF_ToolsFile.FileStreamGet(file, timeout_p:=TimeSpan.FromSeconds(5))
            Assert.Equal(AscW("x"c), stream.ReadByte())
        End Using
        Directory.Delete(Path.GetDirectoryName(file), True)
    End Sub

    <Fact>
    Public Sub DirCopyUpdate_CopiesATreeAndSkipsUnchangedFiles()
        Dim source = NewFolder(), target = NewFolder()
        Directory.CreateDirectory(Path.Combine(source, "sub"))
        Directory.CreateDirectory(Path.Combine(source, "skip"))
        For Each name In {"a.txt", "b.log", PathOf("sub", "c.txt"), PathOf("skip", "d.txt")}
            IO.File.WriteAllText(Path.Combine(source, name), name)
        Next

        ' The regex is matched against folder names, so "skip" is left out with its content.
        JF_ToolsFile.DirCopyUpdate(source, target, ExcludeFilesOrDirsRegex_p:="^skip$")
        Assert.True(IO.File.Exists(Path.Combine(target, "b.log")))
        Assert.True(IO.File.Exists(Path.Combine(target, "sub", "c.txt")))
        Assert.False(Directory.Exists(Path.Combine(target, "skip")))
        Directory.CreateDirectory(Path.Combine(source, "more"))
        IO.File.WriteAllText(Path.Combine(source, "more", "e.txt"), "e")
        ' A file sits where the "more" folder must be created; the failure comes back in the
        ' result's Ex, not as an exception.
        IO.File.WriteAllText(Path.Combine(target, "more"), "a file where the folder goes")
        Assert.NotNull(JF_ToolsFile.DirCopyUpdate(source, target, ExcludeFilesOrDirsRegex_p:="^skip$").Ex)

        Dim onlyText = NewFolder()
        ' The third argument selects the files to copy, so b.log is left out at the top level.
        JF_ToolsFile.DirCopyUpdate(source, onlyText, "\.txt$")
        Assert.Equal({"a.txt"}, Directory.GetFiles(onlyText).Select(Function(f) Path.GetFileName(f)))
        IO.File.WriteAllText(Path.Combine(source, "sub", "c.txt"), "changed")
        ' With the size and time checks off, an existing target file is never overwritten, so the
        ' changed source does not reach the target.
        JF_ToolsFile.DirCopyUpdate(source, target, ExcludeFilesOrDirsRegex_p:="^skip$", ChkFileSize_p:=False, ChkFileLastWriteTime_p:=False)
        Assert.Equal(PathOf("sub", "c.txt"), IO.File.ReadAllText(Path.Combine(target, "sub", "c.txt")))

        Dim sourceFile = Path.Combine(source, "a.txt"), targetFile = Path.Combine(target, "a.txt")
        IO.File.WriteAllText(targetFile, "A.TXT")
        ' "a.txt" and "A.TXT" have the same size, and with equal write times the file counts as
        ' unchanged and is not copied.
        IO.File.SetLastWriteTime(sourceFile, #1/2/2020 3:04:05 AM#)
        IO.File.SetLastWriteTime(targetFile, #1/2/2020 3:04:05 AM#)
        Assert.False(JF_ToolsFile.FileCopySnyc(sourceFile, targetFile).ResultBol)
        Assert.Equal("A.TXT", IO.File.ReadAllText(targetFile))

        IO.File.WriteAllText(sourceFile, "changed")
        ' "changed" differs in size, but with both checks off no copy is made; with the default
        ' checks it is.
        Assert.False(JF_ToolsFile.FileCopySnyc(sourceFile, targetFile, ChkFileSize_p:=False, ChkFileLastWriteTime_p:=False).ResultBol)
        Assert.True(JF_ToolsFile.FileCopySnyc(sourceFile, targetFile).ResultBol)
        Assert.Equal("changed", IO.File.ReadAllText(targetFile))
        ' A missing source file is reported in Ex.
        Assert.NotNull(JF_ToolsFile.FileCopySnyc(Path.Combine(source, "none.txt"), targetFile).Ex)
        For Each folder In {source, target, onlyText}
            Directory.Delete(folder, True)
        Next
    End Sub

    <Fact>
    Public Sub Housekeeping_MakesAndRemovesFoldersAndFiles()
        Dim root = NewFolder()
        Dim folder = Path.Combine(root, "new", "deep")
        Dim cache As String = Nothing
        ' Creates every missing folder on the way and returns the folder path.
        Assert.Equal(folder, JF_ToolsFile.DirCheckCreate_DP(folder, cache))
        Assert.True(Directory.Exists(folder))
        ' Creating a folder that already exists still reports success.
        Assert.True(JF_ToolsFile.DirCreate(folder).ReturnBol)

        Dim checkedPath As String = Nothing, exists As Boolean
        ' The result is cached for the last checked path: after the folder is deleted the same
        ' call still says True until RedoCheck_p forces a new check.
        Assert.True(JF_ToolsFile.DirCheckExist_DP(folder, checkedPath, exists))
        Directory.Delete(folder)
        Assert.True(JF_ToolsFile.DirCheckExist_DP(folder, checkedPath, exists))
        Assert.False(JF_ToolsFile.DirCheckExist_DP(folder, checkedPath, exists, RedoCheck_p:=True))

        Dim file = Path.Combine(root, "list.txt")
        Assert.True(JF_ToolsFile.StringListWriteToFile(New List(Of String) From {"a", "b"}, file, False, Text.Encoding.ASCII).ResultIsEverythingOk)
        ' Every line, the last one too, ends with CRLF.
        Assert.Equal("a" & vbCrLf & "b" & vbCrLf, IO.File.ReadAllText(file))
        ' Only the write time is given; a folder that does not exist makes the touch fail with
        ' False.
        Assert.True(JF_ToolsFile.JF_Filetouch(file, Nothing, #1/2/2020 3:04:05 AM#, Nothing).ReturnBol)
        Assert.Equal(#1/2/2020 3:04:05 AM#, IO.File.GetLastWriteTime(file))
        Assert.False(JF_ToolsFile.JF_Filetouch(Path.Combine(root, "none", "x.txt"), Nothing, Date.Now, Nothing).ReturnBol)

        ' Sets, and then clears, the attribute on the files under root, subfolders included.
        JF_ToolsFile.DirAllFilesEditAttr(root, True, FileAttributes.ReadOnly)
        Assert.True(IO.File.GetAttributes(file).HasFlag(FileAttributes.ReadOnly))
        JF_ToolsFile.DirAllFilesEditAttr(root, False, FileAttributes.ReadOnly)
        Assert.False(IO.File.GetAttributes(file).HasFlag(FileAttributes.ReadOnly))

        Environment.SetEnvironmentVariable("JF_TEST_ROOT", root)
        Dim deleted As String = Nothing, found As Boolean
        ' Environment variables in each candidate are expanded and "/" is accepted; the first file
        ' that exists is deleted and its full path returned.
        Assert.True(JF_ToolsFile.FileDeleteFirstFound(deleted, found, "%JF_TEST_ROOT%/none.txt", "%JF_TEST_ROOT%/list.txt"))
        Assert.Equal(Path.Combine(root, "list.txt"), deleted)
        Assert.True(found)
        ' When no candidate exists the call returns False and found is False.
        Assert.False(JF_ToolsFile.FileDeleteFirstFound(deleted, found, "%JF_TEST_ROOT%/list.txt"))
        Assert.False(found)
        ' Deleting a file that is already gone still returns True.
        Assert.True(JF_ToolsFile.FileDelete(file))

        IO.File.WriteAllText(Path.Combine(root, "new", "ro.txt"), "x")
        ' A read-only file does not stop DirDelete, and deleting a folder that no longer exists
        ' still reports success.
        IO.File.SetAttributes(Path.Combine(root, "new", "ro.txt"), FileAttributes.ReadOnly)
        Assert.True(JF_ToolsFile.DirDelete(root, FileIO.RecycleOption.DeletePermanently).ReturnBol)
        Assert.False(Directory.Exists(root))
        Assert.True(JF_ToolsFile.DirDelete(root, FileIO.RecycleOption.DeletePermanently).ReturnBol)
    End Sub

End Class
