Option Compare Text
Option Explicit On 
Option Strict On
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Threading

Public Module JF_ToolsFile
    Public Const JF_IntegerReset As Integer = -214748364
    Public Const JF_LongReset As Long = -9223372036854775807L
    Public Const JF_DoubleReset As Double = -9.2233720368547758E+18

    Public Class JF_FileProcessing_cls
        'Constructor zur Erzeugung der Klasse
        Public Sub New(ByVal file_DPNE_p As String)
            FileDef.File_DPNE = file_DPNE_p
            ' Field initializers, including FileDef and csv_Obj_lp, run before this body, so the
            ' reset has objects to clear.
            ResetToDefaultVaule()
        End Sub

        'Stellt die Initialwerte für das Objekt wieder her
        Public Sub ResetToDefaultVaule()
            ListOfString.Clear()
            csv_Obj_lp.csvLines.Clear()
            FileRead_processed = False
            ResetToDefaultVaule_TextLinesProcess()
        End Sub

        'Stellt die Initialwerte für das Objekt wieder her
        Public Sub ResetToDefaultVaule_TextLinesProcess()
            ListOfString_TextString_processed = False
            ListOfString_LinesWithOutEmpty_TextLines_processed = False
            ListOfString_LinesWithOutEmptyOrCommentOut_TextLines_processed = False
            ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines_processed = False
        End Sub

        'Eigenschaften für den Text der Datei, prozessual manipuliert
        Dim FileRead_processed As Boolean = False
        Public Property StringTemp As String

        'Eigenschaften für die Definition der Datei (Pfad und Namen)
        Public Property FileDef As JF_FileDef_cls = New JF_FileDef_cls

        'Liste der TextLines ohne Leerzeilen
        Private ListOfString_LinesWithOutEmpty_TextLines_processed As Boolean
        Public ReadOnly Property ListOfString_LinesWithOutEmpty_TextLines As List(Of String)
            Get
                ' A Static local in an instance property is kept per object. The list is handed
                ' out by reference, so changes made by callers alter the cached view itself.
                Static ListOfString_LinesWithOutEmpty_TextLines_lp As New List(Of String)
                If ListOfString_LinesWithOutEmpty_TextLines_processed = False Then
                    ListOfString_LinesWithOutEmpty_TextLines_lp.Clear()
                    If Me.ListOfString IsNot Nothing Then
                        For Each sItem As String In Me.ListOfString
                            If sItem.Trim <> "" Then
                                ListOfString_LinesWithOutEmpty_TextLines_lp.Add(sItem)
                            End If
                        Next
                    End If
                    ListOfString_LinesWithOutEmpty_TextLines_processed = True
                End If
                Return ListOfString_LinesWithOutEmpty_TextLines_lp
            End Get
        End Property
        'Textstring ohne Leerzeilen
        Public ReadOnly Property ListOfString_LinesWithOutEmpty_TextString As String
            Get
                Static ListOfString_LinesWithOutEmpty_TextString_lp As String = ""
                ' Built from the list view on every read, so it matches that view whichever
                ' of the two is read first.
                ListOfString_LinesWithOutEmpty_TextString_lp = ""
                For i As Integer = 0 To Me.ListOfString_LinesWithOutEmpty_TextLines.Count - 1
                    If i > 0 Then
                        ListOfString_LinesWithOutEmpty_TextString_lp &= ControlChars.CrLf
                    End If
                    ListOfString_LinesWithOutEmpty_TextString_lp &= Me.ListOfString_LinesWithOutEmpty_TextLines(i)
                Next
                Return ListOfString_LinesWithOutEmpty_TextString_lp.TrimEnd
            End Get
        End Property

        'Liste der TextLines ohne Leerzeilen, ohne auskommentierten Zeilen (beginnen mit ;)
        Private ListOfString_LinesWithOutEmptyOrCommentOut_TextLines_processed As Boolean
        Public ReadOnly Property ListOfString_LinesWithOutEmptyOrCommentOut_TextLines As List(Of String)
            Get
                Static ListOfString_LinesWithOutEmptyOrCommentOut_TextLines_lp As New List(Of String)
                If ListOfString_LinesWithOutEmptyOrCommentOut_TextLines_processed = False Then
                    ListOfString_LinesWithOutEmptyOrCommentOut_TextLines_lp.Clear()
                    If Me.ListOfString IsNot Nothing Then
                        For Each sItem As String In Me.ListOfString
                            If sItem IsNot Nothing _
                            Then
                                ' Lines whose trimmed text starts with ";" are treated as
                                ' comments. A ";" later in the line is kept here.
                                If sItem.Trim <> "" And sItem.Trim.StartsWith(";") = False Then
                                    ListOfString_LinesWithOutEmptyOrCommentOut_TextLines_lp.Add(sItem)
                                End If
                            End If
                        Next
                    End If
                    ListOfString_LinesWithOutEmptyOrCommentOut_TextLines_processed = True
                End If
                Return ListOfString_LinesWithOutEmptyOrCommentOut_TextLines_lp
            End Get
        End Property
        'Textstring ohne Leerzeilen, ohne auskommentierte Zeilen (beginnen mit ;)
        Public ReadOnly Property ListOfString_LinesWithOutEmptyOrCommentOut_TextString As String
            Get
                Static ListOfString_LinesWithOutEmptyOrCommentOut_TextString_lp As String = ""
                ' Built from the list view on every read, as above.
                ListOfString_LinesWithOutEmptyOrCommentOut_TextString_lp = ""
                For i As Integer = 0 To Me.ListOfString_LinesWithOutEmptyOrCommentOut_TextLines.Count - 1
                    If i > 0 Then
                        ListOfString_LinesWithOutEmptyOrCommentOut_TextString_lp &= ControlChars.CrLf
                    End If
                    ListOfString_LinesWithOutEmptyOrCommentOut_TextString_lp &= Me.ListOfString_LinesWithOutEmptyOrCommentOut_TextLines(i)
                Next
                Return ListOfString_LinesWithOutEmptyOrCommentOut_TextString_lp.TrimEnd
            End Get
        End Property
        'Liste der TextLines ohne Leerzeilen, ohne auskommentierten Zeilen (beginnen mit ;), ohne auskommentierten Text (Nach ersten ; enftefn)
        Private ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines_processed As Boolean
        Public ReadOnly Property ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines As List(Of String)
            Get
                Static ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines_lp As New List(Of String)
                If ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines_processed = False Then
                    ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines_lp.Clear()
                    If ListOfString_LinesWithOutEmptyOrCommentOut_TextLines IsNot Nothing Then
                        For Each sItem As String In ListOfString_LinesWithOutEmptyOrCommentOut_TextLines
                            ' Tabs become spaces, and everything from the first ";" on is dropped.
                            ' For example, "key = 5<Tab>;note" gives "key = 5". Whole-line
                            ' comments were already removed by the list this reads.
                            ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines_lp.Add(sItem.Replace(ControlChars.Tab, " ").Trim.Split(CChar(";"))(0).Trim)
                        Next
                    End If
                    ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines_processed = True
                End If
                Return ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines_lp
            End Get
        End Property
        'Textstring ohne Leerzeilen, ohne auskommentierte Zeilen (beginnen mit ;), ohne auskommentierten Text (Nach ersten ; enftefn)
        Public ReadOnly Property ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextString As String
            Get
                Static ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextString_lp As String = ""
                ' Built from the list view on every read, so it matches that view whichever
                ' of the two is read first.
                ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextString_lp = ""
                For i As Integer = 0 To Me.ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines.Count - 1
                    If i > 0 Then
                        ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextString_lp &= ControlChars.CrLf
                    End If
                    ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextString_lp &= Me.ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines(i)
                Next
                Return ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextString_lp.TrimEnd
            End Get
        End Property

        'List of string
        Private ListOfString_lp As New List(Of String)
        Public ReadOnly Property ListOfString As List(Of String)
            Get
                Return ListOfString_lp
            End Get
        End Property
        Public Property FileStream As Stream
        Private ListOfString_TextString_processed As Boolean
        Public ReadOnly Property ListOfString_TextString As String
            Get
                Static ListOfString_TextString_lp As String = ""
                If ListOfString_TextString_processed = False Then
                    ListOfString_TextString_lp = ""
                    For i As Integer = 0 To Me.ListOfString.Count - 1
                        If i > 0 Then ListOfString_TextString_lp &= ControlChars.CrLf
                        ListOfString_TextString_lp &= Me.ListOfString(i)
                    Next
                    ListOfString_TextString_lp = ListOfString_TextString_lp.TrimEnd
                    ListOfString_TextString_processed = True
                End If
                Return ListOfString_TextString_lp
            End Get
        End Property
        Public Sub ListOfString_AddString(ByVal AddTextLine_p As String)
            If AddTextLine_p IsNot Nothing Then
                ' Each added line invalidates all derived text views. They are rebuilt on their
                ' next read.
                ResetToDefaultVaule_TextLinesProcess()
                ListOfString.Add(AddTextLine_p)
            End If
        End Sub
        Public Sub ListOfString_AddRange(ByVal AddRange_p As List(Of String))
            If AddRange_p IsNot Nothing Then
                ResetToDefaultVaule_TextLinesProcess()
                ListOfString.AddRange(AddRange_p)
            End If
        End Sub
        Public ReadOnly Property nLines As Long
            Get
                Return Me.ListOfString.Count
            End Get
        End Property

        'Ergebnisobjekt (z.B. für das Tracing vorhanden)
        Public Property Result As New JF_Return_cls

        'Setzt den Inhalt aus einem String (der bisherige Inhalt wird ersetzt)
        Public Sub ContentSetByString(ByVal Content_p As String)
            ResetToDefaultVaule()
            ListOfString.AddRange(JF_ToolsString.StringToListOfString(Content_p))
        End Sub

        'Funktionen für das Lesen und Schreiben von File mit UTF8 und Lesen von ANSI
        Public Sub FileReadAllText()
            Me.FileReadAllText(System.Text.Encoding.GetEncoding(codepage:=1252))
        End Sub
        Public Sub FileReadAllText(ByVal Encoding_p As System.Text.Encoding)
            Try
                ResetToDefaultVaule()
                Using File_tr As StreamReader = My.Computer.FileSystem.OpenTextFileReader(Me.FileDef.File_DPNE, Encoding_p)
                    ' Closing the reader closes this base stream too, so FileStream refers to a closed
                    ' stream after a read.
                    Me.FileStream = File_tr.BaseStream
                    Do
                        ' The line is read before EOF is tested. On an empty file ReadLine returns
                        ' Nothing, which ListOfString_AddString ignores, so the list stays empty.
                        Me.ListOfString_AddString(File_tr.ReadLine)
                    Loop Until File_tr.EndOfStream = True
                End Using
                Me.Result.ResetResultValuesToOk()
            Catch ex As Exception
                ' On failure the partly read lines are discarded, and Result carries the
                ' exception.
                ResetToDefaultVaule()
                Me.Result.ReturnBol = False
                Me.Result.Ex = ex
            End Try
        End Sub
        Public Sub FileWriteAllText(ByVal AppendFile As Boolean)
            Me.FileWriteAllText(Me.FileDef.File_DPNE, Me.ListOfString, System.Text.Encoding.GetEncoding(codepage:=1252), AppendFile)
        End Sub
        Public Sub FileWriteAllText(ByVal File_DPNE As String, ByVal AppendFile As Boolean)
            Me.FileWriteAllText(File_DPNE, Me.ListOfString, System.Text.Encoding.GetEncoding(codepage:=1252), AppendFile)
        End Sub
        Public Sub FileWriteAllText(ByVal File_DPNE_p As String, ByVal StringList_p As List(Of String), ByVal Encoding_p As System.Text.Encoding, ByVal AppendFile_p As Boolean)
            Try
                Using FileWriter_lp As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(File_DPNE_p, AppendFile_p, Encoding_p)
                    For Each StringItem As String In StringList_p
                        FileWriter_lp.WriteLine(StringItem)
                    Next
                End Using
            Catch ex As Exception
                ' The lines in memory are kept, so they can be written again. Result is changed
                ' only on failure.
                Me.Result.ReturnBol = False
                Me.Result.Ex = ex
            End Try
        End Sub

        'Funktionen CSV Dateien zu schreiben
        Private csv_Obj_lp As New VALSALOR.Tools.JF_ToolsFile.csv_cls
        Public Property csv_Obj As VALSALOR.Tools.JF_ToolsFile.csv_cls
            Get
                ' Parsing runs lazily on first access while csvLines is empty. If every line was
                ' skipped, it runs again on each access.
                If csv_Obj_lp.csvLines.Count = 0 Then
                    csv_Obj_Gen(csv_SplitChar, csv_SplitString)
                End If
                Return csv_Obj_lp
            End Get
            Set(ByVal value As VALSALOR.Tools.JF_ToolsFile.csv_cls)
                csv_Obj_lp = value
            End Set
        End Property
        Public Sub csvLine_ObjAdd(ByVal csvLine_Obj_p As JF_ToolsFile.csv_cls.csvLine_cls)
            ' The line is joined with its own csvSeperator rather than csv_SplitChar.
            Me.ListOfString_AddString(csvLine_Obj_p.csvRowCellsAsString)
        End Sub
        Public Property csv_SplitChar As Char = CChar(";")
        Public Property csv_SplitString As String() = Nothing
        Public Sub csv_Obj_Gen(Optional ByVal SplitChar_p As Char = CChar(";"), Optional ByVal csv_SplitString_p() As String = Nothing)
            csv_SplitChar = SplitChar_p
            csv_SplitString = csv_SplitString_p
            ' Rows are appended to csvLines without clearing, so a second call adds every row
            ' again.
            For Each listitem As String In Me.ListOfString
                csv_Obj_lp.AddNewLine(csvRawTxt_p:=listitem, SplitChar_p:=SplitChar_p, SplitString_p:=csv_SplitString_p)
            Next
        End Sub

        'Gibt den Inhalt der ListOfString als String zurück
        Public Overrides Function ToString() As String
            Return Me.ListOfString_TextString
        End Function
    End Class

    Public Class csv_cls
        'Konstruktior zur Erzeugung der Klasse
        Public Sub New()
            Me.Clear()
        End Sub
        Public Sub Clear()
            Me.csvLines.Clear()
        End Sub
        Public Property csvLines As New List(Of csvLine_cls)
        Public Sub AddNewLine(ByVal csvRawTxt_p As String, Optional ByVal SplitChar_p As Char = CChar(";"), Optional ByVal SplitString_p() As String = Nothing)
            ' Under VB string rules Nothing equals "", so both null and empty lines are skipped.
            If csvRawTxt_p <> "" Then
                Dim NewItem As New csvLine_cls
                NewItem.csvRawTxt = csvRawTxt_p
                If SplitString_p IsNot Nothing Then
                    Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(New System.IO.StringReader(csvRawTxt_p))
                        MyReader.TextFieldType = FileIO.FieldType.Delimited
                        MyReader.TrimWhiteSpace = True
                        MyReader.SetDelimiters(SplitString_p)
                        ' Only this branch trims fields and honours quotes explicitly. It applies
                        ' when a delimiter array is given.
                        MyReader.HasFieldsEnclosedInQuotes = True
                        Try
                            NewItem.csvRowCell.AddRange(MyReader.ReadFields())
                        Catch ex As Exception
                            ' A line that TextFieldParser cannot read is dropped without any error
                            ' being reported.
                            NewItem = Nothing
                        End Try
                    End Using
                Else
                    Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(New System.IO.StringReader(csvRawTxt_p))
                        MyReader.TextFieldType = FileIO.FieldType.Delimited
                        MyReader.SetDelimiters(SplitChar_p)
                        Try
                            NewItem.csvRowCell.AddRange(MyReader.ReadFields())
                        Catch ex As Exception
                            NewItem = Nothing
                        End Try
                    End Using
                End If
                If NewItem IsNot Nothing Then
                    Me.csvLines.Add(NewItem)
                End If
            End If
        End Sub
        Public Class csvLine_cls
            Public Sub New()
                csvRowCell.Clear()
                csvSeperator = CChar(";")
                Me.csvRawTxt = ""
            End Sub
            Public Sub New(ByVal csvSeperator_p As Char)
                ' Me.New() sets the defaults first, so the separator passed in overrides ";".
                Me.New()
                Me.csvSeperator = csvSeperator_p
            End Sub
            Public Property csvRowCell As New List(Of String)
            Public Property csvSeperator As Char
            Public Property csvRawTxt As String
            Public Function csvRowCellsAsString() As String
                Dim csvString As String = ""
                For Each Item As String In Me.csvRowCell
                    ' Cells are joined without quoting. A cell that contains the separator
                    ' therefore splits into more cells when it is parsed again.
                    csvString &= Item & Me.csvSeperator
                Next
                csvString = JF_ToolsString.StringTrimRNChars(csvString, 1)
                Return csvString
            End Function
        End Class
    End Class

    'Definition einer Datei (Pfad und Namen); die Teile werden aus File_DPNE abgeleitet, "" für einen leeren Pfad
    Public Class JF_FileDef_cls
        Public Property File_DPNE As String = ""
        Public ReadOnly Property File_DP As String
            Get
                Return If(File_DPNE = "", "", ParsePath_DP(File_DPNE))
            End Get
        End Property
        Public ReadOnly Property File_NE As String
            Get
                Return If(File_DPNE = "", "", ParsePath_NE(File_DPNE))
            End Get
        End Property
        Public ReadOnly Property File_E As String
            Get
                Return If(File_DPNE = "", "", ParsePath_E(File_DPNE))
            End Get
        End Property
    End Class

    'Funktion gibt einen Filestream zurück, welcher den Zugriff auf die Datei ermöglicht. (wenn dies einmal klappt ist die Chance 99.99% das es auch beim zweiten Mal klappt)
    Public Function FileStreamGet(ByVal path_p As String, _
                                  Optional ByVal mode_p As System.IO.FileMode? = Nothing, _
                                  Optional ByVal access_p As System.IO.FileAccess? = Nothing, _
                                  Optional ByVal share_p As System.IO.FileShare? = Nothing, _
                                  Optional ByVal timeout_p As TimeSpan? = Nothing) As FileStream
        If mode_p Is Nothing Then mode_p = System.IO.FileMode.Open
        If access_p Is Nothing Then access_p = System.IO.FileAccess.Read
        ' The default share mode is None, so a successful open keeps other handles, including this
        ' process's, off the file until the stream is closed.
        If share_p Is Nothing Then share_p = System.IO.FileShare.None
        If timeout_p Is Nothing Then timeout_p = TimeSpan.FromMilliseconds(1000)

        'Schleifenvariablen
        Dim _FileStream As FileStream
        Dim IOException_t As IOException
        Dim Ex_t As Exception

        'Vorberechnungen: Loop-Ende berechnen
        Dim LoopStart As DateTime = Date.Now
        Dim LoopEnd As DateTime = LoopStart.Add(timeout_p.Value)

        ' The open is retried every 10 ms, but only on IOException. Any other exception escapes at
        ' once. The first attempt always runs, even with a zero or negative timeout. The default
        ' of 1000 ms allows about 100 attempts.
        Do
            Try
                _FileStream = New FileStream(path_p, mode_p.Value, access_p.Value, share_p.Value)
            Catch IOException_t
                Ex_t = IOException_t
                Thread.Sleep(10)
                ' Continue Do jumps to the Loop Until test, so the timeout is checked after each
                ' failed attempt.
                Continue Do
            End Try
            Return _FileStream
        Loop Until Date.Now > LoopEnd
        ' This is reached only after every attempt failed with an IOException, so Ex_t holds the
        ' last one.
        Throw Ex_t
    End Function

    'Funktion, die in einem Verzeichnisbaum nach einer Datei sucht, welche die Eigenschaften des Objektes hat und in dem Pfad in dem die Datei gefunden
    'wurde den Pfad zurück gibt, in dem die Datei welche die Eigeschaften des Objektes hat zu finden ist. Gitb es keine Datei welche die Anforderungen
    'erfüllt, wird ein Leerstring zurückgegeben (kein Exception)
    Public Function FileFindFirstFileInSubDir(ByVal Root_DP As String, ByVal FileMasks() As String, ByVal FileIO_SearchOption_p As Microsoft.VisualBasic.FileIO.SearchOption) As String
        Dim ReadOnlyCollectionOfString_lp As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
        Try
            ' Nothing also equals "" here. Errors and no matches all yield "", and "first" means
            ' the first entry GetFiles returned.
            If Root_DP = "" Then Return ""
            ReadOnlyCollectionOfString_lp = My.Computer.FileSystem.GetFiles(Root_DP, _
                                                                            FileIO_SearchOption_p, _
                                                                            FileMasks)
        Catch ex As Exception
            ReadOnlyCollectionOfString_lp = Nothing
        End Try
        If ReadOnlyCollectionOfString_lp IsNot Nothing Then
            If ReadOnlyCollectionOfString_lp.Count > 0 Then
                Return ReadOnlyCollectionOfString_lp.Item(0)
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function
    Public Function FileFindFirstFileInSubDir(ByVal Root_DP As String, ByVal FileMasks() As String) As String
        Return FileFindFirstFileInSubDir(Root_DP, FileMasks, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories)
    End Function
    Public Function FileFindFirstFileInSubDir(ByVal Root_DP As String, ByVal FileMask As String) As String
        Return FileFindFirstFileInSubDir(Root_DP, New String() {FileMask}, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories)
    End Function
    Public Function FileFindFirstFileInSubDir(ByVal Root_DP As String, ByVal FileMask As String, ByVal FileIO_SearchOption_p As Microsoft.VisualBasic.FileIO.SearchOption) As String
        Return FileFindFirstFileInSubDir(Root_DP, New String() {FileMask}, FileIO_SearchOption_p)
    End Function

    'Funktion, die in einem Verzeichnisbaum nach allen Datei sucht welche die Eigenschaften des Objektes hat und in dem Pfad in dem die Datei gefunden
    'wurden den Pfad zurück gibt, in dem die Datei welche die Eigeschaften des Objektes hat zu finden ist und als Collection zurückgibt. Gibt es keine Datei welche die Anforderungen
    'erfüllt, wird Nothing zurückgegeben (kein Exception)
    Public Function FileFindAllFilesInSubDir(ByVal Root_DP As String, ByVal FileMasks() As String, ByVal FileIO_SearchOption As Microsoft.VisualBasic.FileIO.SearchOption) As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Try
            ' Nothing counts as "" here. Callers get Nothing rather than an empty collection for
            ' no root, no match or any error, and must test for it.
            If Root_DP = "" Then Return Nothing
            FileFindAllFilesInSubDir = My.Computer.FileSystem.GetFiles(Root_DP, _
                                                                        FileIO_SearchOption, _
                                                                        FileMasks)
            If FileFindAllFilesInSubDir IsNot Nothing Then
                If FileFindAllFilesInSubDir.Count < 1 Then
                    FileFindAllFilesInSubDir = Nothing
                End If
            End If
        Catch ex As Exception
            FileFindAllFilesInSubDir = Nothing
        End Try
    End Function
    Public Function FileFindAllFilesInSubDir(ByVal Root_DP_p As String, ByVal FileMask_p As String, ByVal FileIO_SearchOption As Microsoft.VisualBasic.FileIO.SearchOption) As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Return FileFindAllFilesInSubDir(Root_DP_p, New String() {FileMask_p}, FileIO_SearchOption)
    End Function

    'Funkiton, um die Dateien mit der entsprechenden Dateimaske im angegebenen Path zu finden
    Public Function FileFindInPath(ByVal FileMask_NE_p As String, Optional ByVal Path_p As String = "") As String
        If Path_p = "" Then Path_p = "%path%"
        Path_p = JF_ToolsString.StringEnvironValuesGet(Path_p)
        ' Folders are searched in list order. Missing or unreadable entries raise inside the Try
        ' and are skipped, and the first hit wins.
        For Each PathItem As String In Path_p.Split(Path.PathSeparator)
            Try
                If PathItem <> "" Then
                    For Each Foundpath As String In My.Computer.FileSystem.GetFiles(PathItem, FileIO.SearchOption.SearchTopLevelOnly, New String() {FileMask_NE_p})
                        Return Foundpath
                    Next
                End If
            Catch ex As Exception
                'Kann nichts ausführen, Suche einfach fortsetzten
            End Try
        Next
        Return ""
    End Function

    'Funktion, die in einem Verzeichnis nach Dateien sucht, die sich nur in einem Zähler am Datei (resp. Verzeichnis) Ende unterscheiden. Als Eingabe ist 
    'der Pfad, in dem gesucht werden soll, erwartet in FSearchMask_p die Suchmaske, welche den Anfang der Datein bezeichnet. In File_N_p ist der Anfang
    'des Dateinamens gefordert und als NumFormat_p kann das Zählerformat angegeben werden. Aus den gefunden Datein wird die höchste Zahl ermittelt
    'und nach dem Dateinamen angehängt der Kombinierte Pfad zurück gegeben.
    Public Function File_DPN_GetNextNumIn_DP(ByVal Root_DP_p As String, ByVal File_N_p As String, ByVal FSearchMask_p As String, Optional ByVal NumFormat As String = "00") As String
        Dim MaxNumCounter As Integer = 1
        Dim MaxNum As String = MaxNumCounter.ToString(NumFormat)
        Try
            Dim CollectionOfString_lp As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = _
                JF_ToolsFile.FileFindAllFilesInSubDir(Root_DP_p, _
                                                     File_N_p & FSearchMask_p, _
                                                     Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)
            If CollectionOfString_lp IsNot Nothing Then
                Dim Lng As Integer = 0
                For Each CollectionItem_lp As String In CollectionOfString_lp
                    Try
                        ' The offset assumes each returned path is Root_DP_p, one separator, then
                        ' File_N_p. Only the text after that is passed on and converted with CInt.
                        ' Entries that fail to convert are ignored.
                        Lng = Math.Max(Lng, CInt(JF_ToolsString.StringFilterNumBeginnL(CollectionItem_lp.Substring(Root_DP_p.Length + 1 + File_N_p.Length), "")))
                    Catch ex As Exception
                    End Try
                Next
                ' For example, found counters 3 and 7 give 8, so with "00" the result is
                ' Root\Name08. No matching file gives Name01. Matches with no readable counter
                ' also give 01.
                MaxNumCounter = Lng + 1
                MaxNum = MaxNumCounter.ToString(NumFormat)
            End If
        Catch ex As Exception
        End Try
        Return Path.Combine(Root_DP_p, File_N_p & MaxNum)
    End Function

    'Die folgenden Funktionen Parsen einen Pfad und geben nur den spezifizierten Teil zurück
    'Return the Drive of the file path
    Public Function ParsePath_D(ByVal Path_p As String) As String
        ParsePath_D = Path.GetPathRoot(Path_p).TrimEnd(Path.DirectorySeparatorChar)
    End Function
    'Return the Path of the file path
    Public Function ParsePath_P(ByVal Path_p As String) As String
        Dim Len As Integer = Microsoft.VisualBasic.Len(ParsePath_D(Path_p))
        If Len = 0 Then
            Len = 1
        Else
            Len += 2
        End If
        ' Mid is 1-based. For "C:\Data\Sub\f.txt" the drive "C:" gives start 4, returning
        ' "Data\Sub". Without a drive, start 1 returns the whole directory.
        ParsePath_P = Mid(Path.GetDirectoryName(Path_p), Len)
    End Function
    'Return the Extension of the file path
    Public Function ParsePath_E(ByVal Path_p As String) As String
        ParsePath_E = Path.GetExtension(Path_p)
    End Function
    'Return the Name of the file path
    Public Function ParsePath_N(ByVal Path_p As String) As String
        ParsePath_N = Path.GetFileNameWithoutExtension(Path_p)
    End Function
    'Return the Drive and the Path of the file path
    Public Function ParsePath_DP(ByVal Path_p As String) As String
        ParsePath_DP = Path.GetDirectoryName(Path_p)
    End Function
    'Return the parent directory of the Drive and Path of the file path
    Public Function ParsePath_DPMinus1(ByVal Path_p As String, Optional ByVal IsPath As Boolean = False) As String
        ' The trailing separator makes GetDirectoryName treat the last segment as a folder. With
        ' IsPath, "C:\A\B" gives "C:\A". Without it, "C:\A\B" gives "C:".
        If IsPath = True And Path_p.EndsWith(CStr(Path.DirectorySeparatorChar)) = False Then Path_p &= CStr(Path.DirectorySeparatorChar)
        ParsePath_DPMinus1 = ParsePath_DP(ParsePath_DP(Path_p))
    End Function
    'Return the Name and the Extension of the file path
    Public Function ParsePath_NE(ByVal Path_p As String) As String
        ParsePath_NE = Path.GetFileName(Path_p)
    End Function
    'Return the Path + the Name of the file path
    Public Function ParsePath_DPN(ByVal Path_p As String) As String
        ' Only the last extension is removed, so "C:\A\f.tar.gz" gives "C:\A\f.tar".
        ParsePath_DPN = Path.Combine(JF_ToolsFile.ParsePath_DP(Path_p), JF_ToolsFile.ParsePath_N(Path_p))
    End Function

    'Ersetzt den Path-Top mit dem angegebenen Ersetzungstext
    Public Function ParsePath_PTopReplace(ByVal path_p As String, ByVal TopReplace As String) As String
        Dim FileDef_lp As New JF_FileDef_cls
        FileDef_lp.File_DPNE = path_p
        Dim stringPathNew As String = ""
        ' A trailing separator marks a folder: "C:\A\B\" with "X" gives "C:\A\X".
        If path_p.EndsWith(CStr(Path.DirectorySeparatorChar)) = True Then
            stringPathNew = Path.Combine(JF_ToolsFile.ParsePath_DPMinus1(path_p, False), TopReplace)
        Else
            stringPathNew = Path.Combine(JF_ToolsFile.ParsePath_DPMinus1(path_p, False), TopReplace)
            ' For a file the name is kept below the new folder, so "C:\A\B\f.txt" with "X" gives
            ' "C:\A\X\f.txt". The later assignment wins when both tests hold.
            If FileDef_lp.File_DP <> "" And FileDef_lp.File_NE <> "" And FileDef_lp.File_E <> "" Then 'Datei
                stringPathNew = Path.Combine(Path.Combine(JF_ToolsFile.ParsePath_DPMinus1(path_p, False), TopReplace), FileDef_lp.File_NE)
            End If
            If FileDef_lp.File_DP <> "" And FileDef_lp.File_E = "" Then 'Verzeichnis
                stringPathNew = Path.Combine(JF_ToolsFile.ParsePath_DPMinus1(path_p & CStr(Path.DirectorySeparatorChar), False), TopReplace)
            End If
        End If
        Return stringPathNew
    End Function

    'Entfernt den Text im File-Namen, falls er am Ende des Dateinamens angefügt ist
    Public Function Parse_N_StrRemoveFromEnd(ByVal Path_NE_p As String, ByVal RemoveFromEndOfFilename_p As String) As String
        Dim Filename_t As String = JF_ToolsFile.ParsePath_N(Path_NE_p)
        ' The match ignores case. When it hits, only name and extension are returned and any
        ' folder is dropped. Without a hit the input is returned unchanged. For example,
        ' "Report_old.txt" with "_OLD" gives "Report.txt".
        If Filename_t.ToLower.EndsWith(RemoveFromEndOfFilename_p.ToLower) Then
            Dim Extension_t As String = JF_ToolsFile.ParsePath_E(Path_NE_p)
            Path_NE_p = Filename_t.Substring(0, Filename_t.Length - RemoveFromEndOfFilename_p.Length)
            Path_NE_p &= Extension_t
        End If
        Return Path_NE_p
    End Function

    'Funktion, die aus einem bestehenden Dateipfad in einen TOP/Datei zurückgibt
    Public Function ParsePath_PTopNE(ByVal path_p As String) As String
        ' Only the nearest folder is kept: "C:\A\B\f.txt" gives "B\f.txt".
        Dim PathTOP_NE_t As String = ParsePath_PTop(path_p) & IO.Path.DirectorySeparatorChar & ParsePath_NE(path_p)
        If PathTOP_NE_t Is Nothing Then PathTOP_NE_t = ""
        Return PathTOP_NE_t
    End Function

    'Parset aus einem Dateinamen den Top-Folder
    Public Function ParsePath_PTop(ByVal path_p As String) As String
        Return System.IO.Directory.GetParent(path_p).Name
    End Function

    'Fügt einen Platzhalter-Foldername in den Path ein
    Public Function ParsePath_PInsertTP(ByVal Path_p As String, ByVal PP_p As String) As String
        ' This inserts one folder level: "C:\A\f.txt" with "X" gives "C:\A\X\f.txt".
        Return Path.Combine(Path.Combine(ParsePath_DP(Path_p) & CStr(Path.DirectorySeparatorChar), PP_p), ParsePath_NE(Path_p))
    End Function

    'Funktionen zu Ergänzung des Dateinamens
    'Extend the Name of a filepath with the add to the filename
    Public Function ParsePath_NExtendAtEnd(ByVal Path_p As String, ByVal NameExtendAtEnd As String) As String
        ParsePath_NExtendAtEnd = ParsePath_DPN(Path_p) & NameExtendAtEnd & ParsePath_E(Path_p)
    End Function
    'Replace the Extension of a filepath
    Public Function ParsePath_E_Replace(ByVal Path_p As String, ByVal ExtensionNew As String) As String
        ' A leading dot is optional, so "csv" and ".csv" both give "...\f.csv".
        Return (ParsePath_DPN(Path_p) & "." & ExtensionNew.TrimStart("."c))
    End Function
    'Extend the Name of a filepath and replace the Extension
    Public Function ParsePath_NExtendAtEnd_E_Replace(ByVal Path_p As String, ByVal NameExtendAtEnd As String, ByVal ExtensionNew As String) As String
        Return ParsePath_E_Replace(ParsePath_NExtendAtEnd(Path_p, NameExtendAtEnd), ExtensionNew)
    End Function

    'Funktion, die aus dem Filename (optional mit Path) einen Dateinamen generiert, an welchem die Zeit der Datei angehängt wurde
    Public Function ParsePath_NExtendWithDateAndTime(ByVal FileIn_DPNE As String, Optional ByVal DateTime_in As DateTime = JF_DateReset, Optional ByVal DateTimeForFileExtend_ienum As DateTimeFormat_enum = DateTimeFormat_enum.Format_YYMMDDHM) As String
        Return ParsePath_DPN(FileIn_DPNE) & "_" & DateTimeForFileExtend(DateTime_in, DateTimeForFileExtend_ienum) & ParsePath_E(FileIn_DPNE)
    End Function

    'Funktion hängt ein Datum im Format YYMMDD an eine Datei
    Public Function DateTimeForFileExtend(ByVal DateTime_p As DateTime, _
                                          Optional ByVal DateTimeFormat_enum_p As DateTimeFormat_enum = DateTimeFormat_enum.Format_YYMMDDHM) As String
        ' The JF_DateReset value stands for "now". It therefore cannot be stamped as itself.
        If DateTime_p = JF_DateReset Then
            DateTime_p = Now
        End If
        Dim DateTimeFormat_p As String = ""
        ' The two long formats are handled first. The >= chain below relies on the enum values 1,
        ' 2, 4 and 8 growing with detail.
        If DateTimeFormat_enum_p = DateTimeFormat_enum.Format_YYYY_MM_DD_H_M_S Then
            DateTimeFormat_p = DateTime_p.Year.ToString() & "-" & DateTime_p.Month.ToString.PadLeft(2, CChar("0")) & "-" & DateTime_p.Day.ToString.PadLeft(2, CChar("0")) & "_" _
                                & DateTime_p.Hour.ToString.PadLeft(2, CChar("0")) & "h" & DateTime_p.Minute.ToString.PadLeft(2, CChar("0")) & "m" & DateTime_p.Second.ToString.PadLeft(2, CChar("0")) & "s"
        ElseIf DateTimeFormat_enum_p = DateTimeFormat_enum.Format_YYYY_MM_DD Then
            DateTimeFormat_p = DateTime_p.Year.ToString() & "-" & DateTime_p.Month.ToString.PadLeft(2, CChar("0")) & "-" & DateTime_p.Day.ToString.PadLeft(2, CChar("0"))
        Else
            '---------------YY----------------------------------Mth-----------------------------------------------------Day------------------------------------
            DateTimeFormat_p = DateTime_p.Year.ToString.Substring(2) & DateTime_p.Month.ToString.PadLeft(2, CChar("0")) & DateTime_p.Day.ToString.PadLeft(2, CChar("0"))
            ' The default HM format gives six date digits, "_", two hour digits with "h", then two
            ' minute digits with "m".
            If DateTimeFormat_enum_p >= DateTimeFormat_enum.Format_YYMMDDH Then
                '--------------------_HH-----------------------------h
                DateTimeFormat_p &= "_" & DateTime_p.Hour.ToString.PadLeft(2, CChar("0")) & "h"
            End If
            If DateTimeFormat_enum_p >= DateTimeFormat_enum.Format_YYMMDDHM Then
                '--------------MI-----------------------------m
                DateTimeFormat_p &= DateTime_p.Minute.ToString.PadLeft(2, CChar("0")) & "m"
            End If
            If DateTimeFormat_enum_p >= DateTimeFormat_enum.Format_YYMMDDHMS Then
                '--------------S-----------------------------S
                DateTimeFormat_p &= DateTime_p.Second.ToString.PadLeft(2, CChar("0")) & "s"
            End If
        End If
        Return DateTimeFormat_p
    End Function

    'Funktion gibt ein Datum im kompakten Format YYMMDD zurück
    Public Function DateTimeCompact(ByVal DateTime_p As DateTime, _
                                    Optional ByVal DateTimeFormat_enum_p As DateTimeFormat_enum = DateTimeFormat_enum.Format_YYMMDDHM) As String
        If DateTime_p = JF_DateReset Then
            DateTime_p = Now
        End If
        Dim DateTimeFormat_p As String = DateTime_p.Year.ToString.Substring(2) & DateTime_p.Month.ToString.PadLeft(2, CChar("0")) & DateTime_p.Day.ToString.PadLeft(2, CChar("0"))
        If DateTimeFormat_enum_p >= DateTimeFormat_enum.Format_YYMMDDH Then
            '--------------HH-----------------------------h
            DateTimeFormat_p &= DateTime_p.Hour.ToString.PadLeft(2, CChar("0"))
        End If
        If DateTimeFormat_enum_p >= DateTimeFormat_enum.Format_YYMMDDHM Then
            '--------------MI-----------------------------m
            DateTimeFormat_p &= DateTime_p.Minute.ToString.PadLeft(2, CChar("0"))
        End If
        If DateTimeFormat_enum_p >= DateTimeFormat_enum.Format_YYMMDDHMS Then
            '--------------S-----------------------------S
            DateTimeFormat_p &= DateTime_p.Second.ToString.PadLeft(2, CChar("0"))
        End If
        ' Format_YYYY_MM_DD (32) is also >= 16, so it is handled first.
        If DateTimeFormat_enum_p = DateTimeFormat_enum.Format_YYYY_MM_DD Then
            Return DateTime_p.Year.ToString() & "-" & DateTime_p.Month.ToString.PadLeft(2, CChar("0")) & "-" & DateTime_p.Day.ToString.PadLeft(2, CChar("0"))
        End If
        If DateTimeFormat_enum_p >= DateTimeFormat_enum.Format_YYYY_MM_DD_H_M_S Then
            Dim DateTimeFormat_t As String = DateTime_p.Year.ToString() & "-" & DateTime_p.Month.ToString.PadLeft(2, CChar("0")) & "-" & DateTime_p.Day.ToString.PadLeft(2, CChar("0")) & "_" _
                                 & DateTime_p.Hour.ToString.PadLeft(2, CChar("0")) & "-" & DateTime_p.Minute.ToString.PadLeft(2, CChar("0")) & "-" & DateTime_p.Second.ToString.PadLeft(2, CChar("0"))
            Return DateTimeFormat_t
        End If
        Return DateTimeFormat_p
    End Function

    'Funktion, um ein Datum Format DD.MM.YY oder DD.MM.YYYY hh:mm:ss:yyyy zu erzeugen
    Public Function DateTimeFormat(ByVal DateTime_p As DateTime, ByVal DateTimeFormat2_enum_p As DateTimeFormat2_enum, Optional ByVal YearLength As Integer = 2) As String
        ' Any value other than 2 means a four-digit year. Substring(2) keeps the last two digits.
        If YearLength <> 2 Then
            YearLength = 4
        End If
        Dim DateTimeFormatBuilder_lp As New System.Text.StringBuilder
        DateTimeFormatBuilder_lp.AppendFormat("{0}.{1}.{2}", _
                                          DateTime_p.Day.ToString.PadLeft(2, CChar("0")), _
                                          DateTime_p.Month.ToString.PadLeft(2, CChar("0")), _
                                          DateTime_p.Year.ToString.Substring(4 - YearLength))
        ' Each level adds one part, giving at most "DD.MM.YY HH:MM:SS.mmm".
        If DateTimeFormat2_enum_p >= DateTimeFormat2_enum.DDMMYYH Then
            '--------------HH-----------------------------h
            DateTimeFormatBuilder_lp.AppendFormat(" {0}", DateTime_p.Hour.ToString.PadLeft(2, CChar("0")))
        End If
        If DateTimeFormat2_enum_p >= DateTimeFormat2_enum.DDMMYYHM Then
            '--------------MI-----------------------------m
            DateTimeFormatBuilder_lp.AppendFormat(":{0}", DateTime_p.Minute.ToString.PadLeft(2, CChar("0")))
        End If
        If DateTimeFormat2_enum_p >= DateTimeFormat2_enum.DDMMYYHMS Then
            '--------------S-----------------------------S
            DateTimeFormatBuilder_lp.AppendFormat(":{0}", DateTime_p.Second.ToString.PadLeft(2, CChar("0")))
        End If
        If DateTimeFormat2_enum_p >= DateTimeFormat2_enum.DDMMYYHMSMS Then
            '--------------S-----------------------------S
            DateTimeFormatBuilder_lp.AppendFormat(".{0}", DateTime_p.Millisecond.ToString.PadLeft(3, CChar("0")))
        End If
        Return DateTimeFormatBuilder_lp.ToString
    End Function

    'Funkiton, um ein Datum für eine Datei zu setzen
    Public Const JF_DateReset As DateTime = #1/1/1900#
    Public Function JF_Filetouch(ByVal File_DPNE As String, ByVal CreationTimeNew_p As Nullable(Of DateTime), ByVal LastWriteTimeNew_p As Nullable(Of DateTime), ByVal LastAccessTimeNew_p As Nullable(Of DateTime)) As JF_Return_cls
        Dim Return_lp As New JF_Return_cls
        Try
            Dim FileInfo_lp As IO.FileSystemInfo = New FileInfo(File_DPNE)
            ' Only the times that carry a value are changed. A missing file makes the setter
            ' throw, which is returned in Ex.
            If CreationTimeNew_p.HasValue = True Then
                FileInfo_lp.CreationTime = CreationTimeNew_p.Value
            End If
            If LastWriteTimeNew_p.HasValue = True Then
                FileInfo_lp.LastWriteTime = LastWriteTimeNew_p.Value
            End If
            If LastAccessTimeNew_p.HasValue = True Then
                FileInfo_lp.LastAccessTime = LastAccessTimeNew_p.Value
            End If
            FileInfo_lp = Nothing
            Return_lp.Ex = Nothing
            Return_lp.ReturnBol = True
        Catch ex As Exception
            Return_lp.Ex = ex
            Return_lp.ReturnBol = False
        End Try
        Return Return_lp
    End Function

    'Funktion, die eine Datei löscht. Gibt True zurück, wenn die Datei nicht mehr existiert, False wenn Datei noch vorhanden
    Public Function FileDelete(ByVal File_DPNE_p As String) As Boolean
        ' File.Delete does not throw for a file that is already gone, so that case returns True.
        ' Its other exceptions are not caught here.
        System.IO.File.Delete(File_DPNE_p)
        If System.IO.File.Exists(File_DPNE_p) = False Then
            Return True
        Else
            Return False
        End If
    End Function

    'Funktion, welche testet, ob eine Datei einer Suchliste existiert und welche als erstes vorhanden ist gelöscht wird (falls vorhanden). 
    'Ein Dateipfad kann mit %% den Inhalt einer Environmentvariablen enthlaten, welche Aufgelöst wird. Als return wird zurückgegen, ob eines der
    'Files gelöscht werden konnte oder konnte nicht. Handelt es sich bei der Datei um ein "ReadOnly-File" funktioniert das Löschen nicht. 
    'Mit FileFound_r kann abgefragt werden, ob eine der Dateien zum Löschen gefunden wurde.
    Public Function FileDeleteFirstFound(ByRef FileDeleted_DPNE_r As String, ByRef FileFound_r As Boolean, ByVal ParamArray Files_DPNE_p As String()) As Boolean
        FileFound_r = False
        Dim Return_lp As Boolean
        For Each SX As String In Files_DPNE_p
            Try
                ' The ByRef path is overwritten on every try. It names the deleted file only when
                ' True is returned.
                FileDeleted_DPNE_r = JF_ToolsString.StringEnvironValuesGet(SX)
                If FileDeleted_DPNE_r <> "" AndAlso System.IO.File.Exists(FileDeleted_DPNE_r) = True Then
                    FileFound_r = True
                    System.IO.File.Delete(FileDeleted_DPNE_r)
                    ' A file that still exists after a delete without an error does not stop the
                    ' loop, and later entries are still tried.
                    If System.IO.File.Exists(FileDeleted_DPNE_r) = False Then
                        Return_lp = True
                        Exit For
                    End If
                End If
            Catch ex As Exception
                ' Errors before any candidate exists move on to the next entry. Once a file was
                ' found, an error ends the search with False.
                If FileFound_r = False Then
                    Continue For
                Else
                    Return_lp = False
                    Exit For
                End If
            End Try
        Next
        Return Return_lp
    End Function

    'Funktion, um eine Stingliste in Dat zu schreiben
    Public Function StringListWriteToFile(ByVal StringList_p As List(Of String), ByVal File_DPNE As String, ByVal append As Boolean, ByVal encoding_p As Encoding) As JF_Return_cls
        Dim Return_lp As New VALSALOR.Tools.JF_Return_cls
        Try
            Dim FileContent As String = ""
            For Each nData As String In StringList_p
                FileContent &= nData & ControlChars.CrLf
            Next
            FileContent.TrimEnd(ControlChars.Cr, ControlChars.Lf)
            My.Computer.FileSystem.WriteAllText(file:=File_DPNE, text:=FileContent, append:=append, encoding:=encoding_p)
        Catch ex As Exception
            Return_lp.ReturnBol = False
            Return_lp.Ex = ex
        End Try
        Return Return_lp
    End Function

    'Funktion, die die angegebenen Attribute für alle Dateien in einem Directory setzt oder löscht
    Public Function DirAllFilesEditAttr(ByVal Dir_DP_p As String, ByVal SetAttr As Boolean, attributes_p As IO.FileAttributes) As JF_Return_cls
        Dim Return_lp As New JF_Return_cls
        Dim StringCollectionOfAllFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = _
                    FileFindAllFilesInSubDir(Dir_DP_p, _
                                             New String() {"*.*"}, _
                                             Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories)
        ' Only files are changed; folder attributes are left as they are.
        If StringCollectionOfAllFiles IsNot Nothing Then
            For Each sPath As String In StringCollectionOfAllFiles
                Try
                    Dim CurrentFileAttributes_t As IO.FileAttributes = IO.File.GetAttributes(sPath)
                    Dim NewFileAttributes_t As IO.FileAttributes
                    If SetAttr = True Then
                        ' Set ORs the flags in, and clear removes them with AND NOT. The file is
                        ' written only when the value changes.
                        NewFileAttributes_t = CurrentFileAttributes_t Or attributes_p
                    Else
                        NewFileAttributes_t = CurrentFileAttributes_t And (Not attributes_p)
                    End If
                    If CurrentFileAttributes_t <> NewFileAttributes_t Then
                        IO.File.SetAttributes(sPath, NewFileAttributes_t)
                    End If
                Catch ex As Exception
                    ' A per-file error does not stop the loop. Only the last exception is kept.
                    Return_lp.Ex = ex
                End Try
            Next
        End If
        Return Return_lp
    End Function

    'Funktion, um ein Verschiechnis zu kopieren
    Public Function DirCopyUpdate(ByVal sourcePath_p As String, _
                         ByVal destinationPath_p As String, _
                         Optional ByVal IncludeFilesRegex_p As String = Nothing, _
                         Optional ByVal ExcludeFilesOrDirsRegex_p As String = Nothing, _
                         Optional ByVal ChkFileSize_p As Boolean = True, _
                         Optional ByVal ChkFileLastWriteTime_p As Boolean = True _
                         ) As JF_Return_cls
        Dim Return_lp As New JF_Return_cls
        Try
            Dim sourceDir As DirectoryInfo = New DirectoryInfo(sourcePath_p)
            If Return_lp.ResultIsEverythingOk = False Then Exit Try
            If IncludeFilesRegex_p Is Nothing Or IncludeFilesRegex_p = "" Then
                ' This default pattern can match zero characters, so Match succeeds on every name
                ' and all files are copied unless excluded.
                IncludeFilesRegex_p = "[a-zA-Z0-9_ ]*"
            End If
            Dim IncludeFilesRegexConv_lp As New Regex(IncludeFilesRegex_p)
            If ExcludeFilesOrDirsRegex_p = "" Then
                ExcludeFilesOrDirsRegex_p = Nothing
            End If
            Dim ExcludeFilesRegexConv_lp As Regex = Nothing
            If ExcludeFilesOrDirsRegex_p IsNot Nothing Then
                ExcludeFilesRegexConv_lp = New Regex(ExcludeFilesOrDirsRegex_p)
            End If
            If Not Directory.Exists(destinationPath_p) Then
                Directory.CreateDirectory(destinationPath_p)
            End If
            For Each infos As System.IO.FileSystemInfo In sourceDir.GetFileSystemInfos
                ' Exclusion is tested against the bare Name of both files and folders, so a
                ' matching folder is skipped with its whole subtree.
                If ExcludeFilesOrDirsRegex_p IsNot Nothing AndAlso ExcludeFilesRegexConv_lp.Match(infos.Name).Success = True Then Continue For
                Dim IncludeFilesRegexConvMatch_lp As Match = IncludeFilesRegexConv_lp.Match(infos.Name)
                Dim DestinationFileOrDirName_t As String = Path.Combine(destinationPath_p, infos.Name)
                If TypeOf infos Is FileInfo Then
                    If IncludeFilesRegexConvMatch_lp.Success = True Then
                        ' Return_lp is replaced for each copied file until one fails, so the
                        ' returned object holds the first failure, or else the last file copied.
                        Dim FileCopy_res As JF_Return_cls = FileCopySnyc(infos.FullName, DestinationFileOrDirName_t, ChkFileSize_p, ChkFileLastWriteTime_p)
                        If Return_lp.ExUp = False Then Return_lp = FileCopy_res
                    End If
                Else
                    ' A failure in a subfolder reaches the caller too, unless one came before.
                    Dim DirCopy_res As JF_Return_cls = DirCopyUpdate(infos.FullName, DestinationFileOrDirName_t, IncludeFilesRegex_p, ExcludeFilesOrDirsRegex_p, ChkFileSize_p, ChkFileLastWriteTime_p)
                    If Return_lp.ExUp = False AndAlso DirCopy_res.ExUp Then Return_lp = DirCopy_res
                End If
            Next
        Catch ex As Exception
            Return_lp.Ex = ex
        End Try
        Return Return_lp
    End Function

    'Funktion, die eine Datei von A nach B kopiert. Als Ergebnis gibt die Funktion zurück, ob die Datei kopiert wurde oder nicht. Nicht  betrachtet wird
    'der Exception-Status.
    Public Function FileCopySnyc(ByVal Source_DPNE_p As String, ByVal Target_DPNE_p As String, Optional ByVal ChkFileSize_p As Boolean = True, Optional ByVal ChkFileLastWriteTime_p As Boolean = True) As JF_Return_cls
        Dim Return_lp As New JF_Return_cls(False)
        Try
            Dim FileCopy As Boolean
            If System.IO.File.Exists(Target_DPNE_p) Then
                Dim Source_lp As New IO.FileInfo(Source_DPNE_p)
                Dim Target_lp As New IO.FileInfo(Target_DPNE_p)
                ' FileCopy is True when the target already matches on the enabled checks, and then
                ' nothing is copied. With both checks off it stays True, so an existing target is
                ' never overwritten.
                FileCopy = True
                If ChkFileSize_p = True Then
                    FileCopy = (Source_lp.Length = Target_lp.Length)
                End If
                If FileCopy = True And ChkFileLastWriteTime_p = True Then
                    FileCopy = (Source_lp.LastWriteTime = Target_lp.LastWriteTime)
                End If
                ' An unchanged target returns a fresh result with ResultBol False. Callers
                ' can use ResultBol to tell a copy from a skip.
                If FileCopy = True Then Return Return_lp
                System.IO.File.Copy(Source_DPNE_p, Target_DPNE_p, True)
                Return_lp.ResultBol = True
            Else
                System.IO.File.Copy(Source_DPNE_p, Target_DPNE_p)
                Return_lp.ResultBol = True
            End If
        Catch ex As Exception
            Return_lp.Ex = ex
        End Try
        Return Return_lp
    End Function

    'Funktion, die ein Verzeichnis mit allen Dateien löscht
    Public Function DirDelete(ByVal Dir_DP_p As String, ByVal FileIO_RecycleOption_p As Microsoft.VisualBasic.FileIO.RecycleOption) As JF_Return_cls
        Dim Return_lp As New JF_Return_cls
        If My.Computer.FileSystem.DirectoryExists(Dir_DP_p) = False Then
            Return_lp.ReturnBol = True
            Return Return_lp
        End If
        Try
            Try
                ' Only the overloads with a UIOption take the recycle option.
                If FileIO_RecycleOption_p = FileIO.RecycleOption.SendToRecycleBin Then
                    My.Computer.FileSystem.DeleteDirectory(Dir_DP_p, FileIO.UIOption.OnlyErrorDialogs, FileIO_RecycleOption_p)
                Else
                    My.Computer.FileSystem.DeleteDirectory(Dir_DP_p, FileIO.DeleteDirectoryOption.DeleteAllContents)
                End If
                Return_lp.ReturnBol = True
                Return Return_lp
            Catch ex As Exception
                Return_lp.ExUp = True
                Return_lp.Ex = ex
            End Try
            'Es konnten nicht alle Dateien eines Diretories gelöscht werden, weil ein Diretory oder eine Datei als ReadOnly markiert ist
            JF_ToolsFile.DirAllFilesEditAttr(Dir_DP_p, False, FileAttributes.ReadOnly)
            If FileIO_RecycleOption_p = FileIO.RecycleOption.SendToRecycleBin Then
                My.Computer.FileSystem.DeleteDirectory(Dir_DP_p, FileIO.UIOption.OnlyErrorDialogs, FileIO_RecycleOption_p)
            Else
                My.Computer.FileSystem.DeleteDirectory(Dir_DP_p, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
            Return_lp.ResetResultValuesToOk()
        Catch ex As Exception
            Return_lp.ExUp = True
            Return_lp.Ex = ex
        End Try
        ' The outcome is decided by whether the folder still exists, whatever the exceptions
        ' above.
        If My.Computer.FileSystem.DirectoryExists(Dir_DP_p) = False Then
            Return_lp.ReturnBol = True
        Else
            Return_lp.ReturnBol = False
        End If
        Return Return_lp
    End Function

    'Fucntion die ein Dirctory anlegt sofern es noch nicht existiert
    Public Function DirCreate(ByVal Dir_DP As String) As JF_Return_cls
        Dim Return_lp As New JF_Return_cls
        ' An existing folder counts as success without any call to create it.
        If My.Computer.FileSystem.DirectoryExists(Dir_DP) = False Then
            Try
                My.Computer.FileSystem.CreateDirectory(Dir_DP)
                Return_lp.ReturnBol = True
            Catch ex As Exception
                Return_lp.Ex = ex
            End Try
        Else
            Return_lp.ReturnBol = True
        End If
        Return Return_lp
    End Function
    'Dir prüfen und anlegen, wenn nicht vorhanden, Return-String
    Public Function DirCheckCreate_DP(ByVal DirToCreate_p As String, ByRef DirStaticVar_pr As String) As String
        ' Under Option Compare Text this comparison ignores case, so a path differing only in case
        ' counts as already created.
        If DirToCreate_p <> DirStaticVar_pr Then
            ' On failure the cache holds a marker with the current time. The next call with the
            ' same path then differs from it and retries. The marker is returned as well, so
            ' callers must not use the result as a path unless creation succeeded.
            DirStaticVar_pr = String.Format("UNK-{0}", Now.ToString)
            If JF_ToolsFile.DirCreate(DirToCreate_p).ResultIsEverythingOk = True Then
                DirStaticVar_pr = DirToCreate_p
            End If
        End If
        Return DirStaticVar_pr
    End Function
    'Dir prüfen, ob vorhanden, Return-Boolean
    Public Function DirCheckExist_DP(ByVal DirToCheck_p As String, ByRef DirStaticVar_pr As String, ByRef DirCheckExist_DP_r As Boolean, _
                                     Optional ByVal RedoCheck_p As Boolean = False) As Boolean
        ' The ByRef variables act as a cache. The disk is read only when the path changes or
        ' RedoCheck_p is True. Otherwise the previous DirCheckExist_DP_r is returned.
        If RedoCheck_p = True Or DirToCheck_p <> DirStaticVar_pr Then
            DirStaticVar_pr = DirToCheck_p
            DirCheckExist_DP_r = IO.Directory.Exists(DirToCheck_p)
        End If
        Return DirCheckExist_DP_r
    End Function

    'Funktion, welche die Forbidden Zeichen filtert
    Public Function FileNameRemoveForbiddenChars(ByVal FileName_DPNE_p As String, Optional ByVal ReplaceString_p As String = "_") As String
        Dim OutputString_t As New System.Text.StringBuilder
        If String.IsNullOrEmpty(FileName_DPNE_p) Then Return ""
        For Each cItem As Char In FileName_DPNE_p
            ' Only ASCII letters, digits, "_", "." and "-" are kept, so separators and spaces are
            ' replaced as well. For example, "C:\a b.txt" gives "C__a_b.txt".
            Select Case Asc(cItem)
                Case Asc("0") To Asc("9") 'All Numbers
                    OutputString_t.Append(cItem)
                Case Asc("A") To Asc("Z") 'All Captial Letters
                    OutputString_t.Append(cItem)
                Case Asc("a") To Asc("z") 'All Lower Letters
                    OutputString_t.Append(cItem)
                Case Asc("_") 'Underscpre
                    OutputString_t.Append(cItem)
                Case Asc(".") 'Point
                    OutputString_t.Append(cItem)
                Case Asc("-") 'Minus
                    OutputString_t.Append(cItem)
                Case Else
                    OutputString_t.Append(ReplaceString_p)
            End Select
        Next
        Return OutputString_t.ToString
    End Function
    Public Function FileNameRemoveForbiddenChars_REV2017_03(ByVal FileName_DPNE_p As String, Optional ByVal ReplaceString_p As String = "_") As String
        Dim OutputString_t As New System.Text.StringBuilder
        Dim OutputAppendIfCharError_t As New System.Text.StringBuilder
        If String.IsNullOrEmpty(FileName_DPNE_p) Then Return ""
        For Each cItem As Char In FileName_DPNE_p
            Select Case Asc(cItem)
                Case Asc("0") To Asc("9") 'All Numbers
                    OutputString_t.Append(cItem)
                Case Asc("A") To Asc("Z") 'All Captial Letters
                    OutputString_t.Append(cItem)
                Case Asc("a") To Asc("z") 'All Lower Letters
                    OutputString_t.Append(cItem)
                Case Asc("_") 'Underscpre
                    OutputString_t.Append(cItem)
                Case Asc(".") 'Point
                    OutputString_t.Append(cItem)
                Case Asc("-") 'Minus
                    OutputString_t.Append(cItem)
                Case Else
                    OutputString_t.Append(ReplaceString_p)
                    ' Each replaced character's code is collected as hex and appended after the
                    ' extension. For example, "a b.txt" gives "a_b.txt_$0x20".
                    OutputAppendIfCharError_t.Append(Asc(cItem).ToString("X2"))
            End Select
        Next
        If OutputAppendIfCharError_t.Length > 0 Then
            OutputString_t.Append("_$0x").Append(OutputAppendIfCharError_t)
        End If
        Return OutputString_t.ToString
    End Function

    Public Enum DateTimeFormat_enum
        Format_YYMMDD = 1
        Format_YYMMDDH = 2
        Format_YYMMDDHM = 4
        Format_YYMMDDHMS = 8
        Format_YYYY_MM_DD_H_M_S = 16
        Format_YYYY_MM_DD = 32
    End Enum
    Public Enum DateTimeFormat2_enum
        DDMMYY = 1
        DDMMYYH = 2
        DDMMYYHM = 4
        DDMMYYHMS = 8
        DDMMYYHMSMS = 16
    End Enum
End Module
