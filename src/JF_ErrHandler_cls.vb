' Turns application error codes, free text and exceptions into report strings and critical message
' boxes. Appl_ErrMsg_Enum_to_Text is the code-to-text table that MyAppl_ErrToStr, MyAppl_ExToStr
' and both message-box routines go through. MyAppl_ExToStr walks an exception and its inner
' exceptions, and shortens the file paths in their stack lines with stackTraceLine_Parse.
' Message-box titles and info messages start with the text from MyAppl_TitleShortGet. Option
' Compare Text makes the string tests below case-insensitive, including the Like pattern.
Option Compare Text
Option Strict Off
Option Explicit On

<Serializable>
Public Class JF_ErrHandler_cls

    ''' <summary>
    ''' specifies the error number
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum Appl_ErrMsg_Enum
        '--- 0000.. general; xxxx = value of "0" (no error) to "9" (not classified)
        err0000_NoErrorUp = 0
        err0001_NotSpec = 1
        ''' <summary>
        ''' An unnumbered member takes the previous value plus one, so this is 2, err0102 to err0105
        ''' are 102 to 105, and err0502 is 502.
        ''' </summary>
        err0002_GeneralException

        '--- 01xx.. I/O errors
        err0101_FileNotFound = 101
        err0102_DirNotFound
        err0103_FileSystem
        err0104_FileIsEmpty
        err0105_CanNotReadFile

        '--- 02xx.. Sql errors
        err0201_SqlError = 201

        '--- 03xx Backgroudworker
        err0301_BackgroudWorkerError = 301

        '--- 04xx combobox/ listbox
        err0401_ItemSelectNotInList = 401

        '--- 05xx Selected site is not production or inactive site!
        err0501_SiteIsInactive = 501
        err0502_SiteIdNotFound

        '--- 06xx; errors après in sytem core
        err0601_ObjectsToProcessNotdetected = 601

    End Enum

    ''' <summary>
    ''' returns enum with detailed description as string
    ''' </summary>
    ''' <param name="Appl_ErrMsg_inEnum"></param><returns></returns><remarks></remarks>
    Public Shared Function Appl_ErrMsg_Enum_to_Text(ByVal Appl_ErrMsg_inEnum As Appl_ErrMsg_Enum) As String
        '---
        Dim MyMsg As String
        ' Codes 0, 1 and 2 map to an empty string, and callers then omit the code text:
        ' MyAppl_ExToStr drops its Appl.Enum part.
        Select Case Appl_ErrMsg_inEnum

            Case Appl_ErrMsg_Enum.err0000_NoErrorUp : MyMsg = ""
            Case Appl_ErrMsg_Enum.err0001_NotSpec : MyMsg = ""
            Case Appl_ErrMsg_Enum.err0002_GeneralException : MyMsg = ""

            Case Appl_ErrMsg_Enum.err0101_FileNotFound : MyMsg = "0101 file not found!!"
            Case Appl_ErrMsg_Enum.err0102_DirNotFound : MyMsg = "0102 dir not found!!"
            Case Appl_ErrMsg_Enum.err0103_FileSystem : MyMsg = "0103 file system!!"
            Case Appl_ErrMsg_Enum.err0104_FileIsEmpty : MyMsg = "0104 file is empty!!"
            Case Appl_ErrMsg_Enum.err0105_CanNotReadFile : MyMsg = "0105 can not read file!!"

            Case Appl_ErrMsg_Enum.err0201_SqlError : MyMsg = "0201 sql error!!"

            Case Appl_ErrMsg_Enum.err0301_BackgroudWorkerError : MyMsg = "0301 backgroundworker error!!"

            Case Appl_ErrMsg_Enum.err0401_ItemSelectNotInList : MyMsg = "0401 selected item not in list!!"

            Case Appl_ErrMsg_Enum.err0501_SiteIsInactive : MyMsg = "0501 Site is inactive!!"
            Case Appl_ErrMsg_Enum.err0502_SiteIdNotFound : MyMsg = "0502 SiteID not found in SiteDef!!"

            Case Appl_ErrMsg_Enum.err0601_ObjectsToProcessNotdetected : MyMsg = "0601 no objects detected to process!!"

            ' An integer cast to the enum that matches no member, e.g. 999, lands here. ToString
            ' of an undefined enum value yields its number, giving "9999 unkown error code
            ' (999)!!".
            Case Else : MyMsg = "9999 unkown error code (" & Appl_ErrMsg_inEnum.ToString & ")!!"

        End Select
        '---
        Appl_ErrMsg_Enum_to_Text = MyMsg

    End Function


    ''' <summary>
    ''' Shows the MyAppl_ExToStr report with the title exactly as given. With the default
    ''' err0001_NotSpec the report has no Appl.Enum text.
    ''' </summary>
    Public Shared Sub MyAppl_ExceptionMsgbox_Show(ByVal MsgBoxTitle As String, _
                                                  ByVal ex As Exception, _
                                                  Optional ByVal Appl_ErrMsg_inEnum As Appl_ErrMsg_Enum = Appl_ErrMsg_Enum.err0001_NotSpec)
        '---
        MsgBox(MyAppl_ExToStr(Appl_ErrMsg_inEnum, ex), MsgBoxStyle.Critical, MsgBoxTitle)

    End Sub


    ''' <summary>
    ''' If no title is given, the first 60 characters of the error text become the title.
    ''' </summary>
    Public Shared Sub MyAppl_ErrorMsgbox_Show(ByVal ErrorText_instr As String, _
                                              Optional ByVal Appl_ErrMsg_inEnum As Appl_ErrMsg_Enum = Appl_ErrMsg_Enum.err0001_NotSpec, _
                                              Optional ByVal MsgBoxTitle As String = "")
        '---
        If MsgBoxTitle = "" Then MsgBoxTitle = Strings.Left(ErrorText_instr, 60)
        ' The prefix is added after the 60-character cut, so the title can be longer than 60
        ' characters. Line breaks become ".. ->": text "Disk full", a line break and "retry" gives
        ' the title "ApplInf: Disk full.. ->retry".
        MsgBoxTitle = (MyAppl_TitleShortGet() & " " & MsgBoxTitle).Replace(vbNewLine, ".. ->")
        ' For codes that map to "" the body starts with two line breaks before the caller's text.
        ErrorText_instr = Appl_ErrMsg_Enum_to_Text(Appl_ErrMsg_inEnum) & vbNewLine & vbNewLine & ErrorText_instr
        MsgBox(ErrorText_instr, MsgBoxStyle.Critical, MsgBoxTitle)

    End Sub


#Region "   Err & Ex Convert to String for reports/ files etc"

    ''' <summary>
    ''' err0201_SqlError with "timeout" gives "--- Err:0201 sql error!! Msg:[timeout]". An empty
    ''' info text drops the Msg part.
    ''' </summary>
    Public Shared Function MyAppl_ErrToStr(ByVal Appl_ErrMsg_inEnum As Appl_ErrMsg_Enum, _
                                           ByVal ErrInfoText As String) As String
        '---
        Dim JF_ErrMsg As String

        JF_ErrMsg = "--- Err:" & Appl_ErrMsg_Enum_to_Text(Appl_ErrMsg_inEnum)
        If ErrInfoText <> "" Then
            JF_ErrMsg = JF_ErrMsg & " Msg:[" & ErrInfoText & "]"
        End If
        '---
        Return JF_ErrMsg

    End Function


    ''' <summary>
    ''' The "+++ Msg:" prefix sets plain messages apart from the "--- Err:" lines of
    ''' MyAppl_ErrToStr; "done" gives "+++ Msg:done".
    ''' </summary>
    Public Shared Function MyAppl_MsgToStr(ByVal MsgText As String) As String
        '---
        MyAppl_MsgToStr = "+++ Msg:" & MsgText
        '---
        Return MyAppl_MsgToStr

    End Function


    ''' <summary>
    ''' handles the exept.
    '''  - Exeption message is name pointer for response/re.action
    '''  - Message.value  with the detaikls 
    '''  - Detail.identifiebar process/ obkect/ responsible/ admin for the statistic
    '''  - location networkt./directory (maybe relativ pa.).document.for fixing the errors
    ''' </summary>
    ''' <param name="Appl_ErrMsg_Enum_p"></param>
    ''' <param name="Ex_p"></param>
    ''' <param name="AppMsgText_p"></param>
    ''' <returns>returns the <see cref="String">failure items</see></returns>
    ''' <remarks>
    '''     <list type="bullet">
    '''           <item>
    '''           use cases: <br/>
    '''           [Ex.Details: <br/>
    ''' |- Msg.........: [d:\..\RecCtrlSub.cls]<br/>
    ''' |- Time.........: 04.02.2020 11:41:43<br/>
    '''  |- Ex.Type..: ArgumentOutOfRangeException<br/>
    '''  |- Ex.Msg...: Der Wert muss größer oder gleich 0 (null) sein.<br/>
    ''' Der Parameter hat nicht den gültigen Wert.<br/>
    ''' Parametername: length<br/>
    ''' Der tatsächliche Wert lautet 2775.<br/>
    '''  |- Ex.Stack.: returns '8' TraceLine(s)<br/>
    ''' |- [1]    bei System.String.LastIndexOf(String value, Int32 startIndex, Int32 count, StringComparison comparisonType)<br/>
    ''' |-   [2]    bei VALSALOR.Tools.JF_ToolsString.StringFindNextWordBetweenWord(String in_String_p, String WordSearchingBefore_instr_p, String WordSearchingAfter_instr_p, Int32 WordPosition_p, Int32 SetDelimiter, String MaxLenBeforeDelim_p) in C:\_JF_PROJEKTE\_Vorlagen\_JF_PROGLIB_VB\JFProgLib\01_JF_ToolsString.vb:Zeile 277.<br/>
    ''' |-    [3]    bei VALSALOR.Tools.JF_ToolsFile.ParseFN(String FileNamePath_p) in C:\_JF_PROJEKTE\_Vorlagen\_JF_PROGLIB_VB\JFProgLib\01_JF_ToolsFile.vb:Zeile 109.<br/>
    ''' |-    [4]    bei VALSALOR.Tools.JF_ErrHandler_cls.stackTraceLine_Parse(String stackTraceLine_p) in C:\_JF_PROJEKTE\_Vorlagen\_JF_PROGLIB_VB\JFProgLib\04_JF_ErrHandler_cls.vb:Zeile 188.<br/>
    ''' |-    [5]    bei VALSALOR.Tools.JF_ErrHandler_cls.MyAppl_ExToStr(Appl_ErrMsg_Enum Appl_ErrMsg_Enum_p, Exception Ex_p, String AppMsgText_p) in C:\_JF_PROJEKTE\_Vorlagen\_JF_PROGLIB_VB\JFProgLib\04_JF_ErrHandler_cls.vb:Zeile 118.<br/>
    ''' |-    [6]    bei VALSALOR.Tools.JF_ErrHandler_cls.MyAppl_ErrorHandler_ShowMsg(ERR_ErrorHandler_Level_Enum ERR_ErrorHandler_Level_Enum_p, Appl_ErrMsg_Enum Appl_ErrMsg_Enum_p, Exception Ex_p, String AppMsgText_p) in C:\_JF_PROJEKTE\_Vorlagen\_JF_PROGLIB_VB\JFProgLib\04_JF_ErrHandler_cls.vb:Zeile 56.] <br/>
    '''    </item>
    ''' </list>
    ''' </remarks>
    Public Shared Function MyAppl_ExToStr(ByVal Appl_ErrMsg_Enum_p As Appl_ErrMsg_Enum, _
                                          ByVal Ex_p As Exception, _
                                          Optional ByVal AppMsgText_p As String = "") As String

        '--- 
        Dim FailedEx_str As String        'Return value
        Dim SubLine_str As String         'partial line 
        Dim SubSubLine_str As String      'partial line 

        '--- prepare levels text sections
        FailedEx_str = "- Ex.Details:"
        ' Every report line starts with a line break, two spaces and "|- ". The loop below
        ' rebuilds this prefix for each exception level.
        SubLine_str = Environment.NewLine & "  |- "

        '--- set 1. = main = top level texts
        If AppMsgText_p <> "" Then FailedEx_str = FailedEx_str & SubLine_str & "Appl.Msg.: [" & AppMsgText_p & "]"
        ' The code text is appended to the current line, not a new one. It therefore follows the
        ' Appl.Msg entry or, without one, the "- Ex.Details:" header.
        If Appl_ErrMsg_Enum_to_Text(Appl_ErrMsg_Enum_p) <> "" Then FailedEx_str = FailedEx_str & " Appl.Enum: [" & Appl_ErrMsg_Enum_to_Text(Appl_ErrMsg_Enum_p) & "]"

        'Ex de base 
        If Ex_p IsNot Nothing Then
            '--- 
            FailedEx_str = FailedEx_str & SubLine_str & "Time.....: " & Now.ToString

            'Source de base : il y a rarement d'info hors .stacktrace
            If Ex_p.Source IsNot Nothing Then FailedEx_str = FailedEx_str & SubLine_str & "Ex.Source: " & Ex_p.Source.ToString

            ' The loop goes from Ex_p down the InnerException chain, and StackLevel_int32 only
            ' drives indentation. Time and Source are written once, for the outer exception. Do
            ' ... Loop While runs at least once, which holds because Ex_p was checked for Nothing.
            Dim ExLoc_ex As Exception = Ex_p
            Dim StackLevel_int32 As Int32 = 0

            Do

                SubLine_str = Environment.NewLine & "  |- "
                If StackLevel_int32 > 0 Then SubLine_str = SubLine_str & Space(StackLevel_int32 * 2)
                ' Level n indents 2n extra spaces. Replacing " |- " (starting at the second space)
                ' with four blanks turns "  |- " into five blanks. The stack lines, which add
                ' their own "|-[n]", therefore sit three columns right of the Ex.Type line of the
                ' same level.
                SubSubLine_str = SubLine_str.Replace(" |- ", "    ")

                'Type
                FailedEx_str = FailedEx_str & SubLine_str & "Ex.Type..: " & ExLoc_ex.[GetType]().Name.Trim()

                'Message 
                FailedEx_str = FailedEx_str & SubLine_str & "Ex.Msg...: " & ExLoc_ex.Message.Trim()

                '== Stack
                If ExLoc_ex.StackTrace IsNot Nothing Then
                    Dim nbLine As Integer = 0
                    ' RemoveEmptyEntries drops blank lines, so the count in the header covers only
                    ' non-empty trace lines.
                    Dim lines() As String = ExLoc_ex.StackTrace.ToString.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
                    ' This is the digit count of the line count, not a text length: 8 lines give 1
                    ' and 12 lines give 2.
                    Dim linesLength As Integer = lines.Length.ToString.Length
                    For Each line As String In lines
                        nbLine += 1
                        If nbLine = 1 Then
                            FailedEx_str = FailedEx_str & SubLine_str & "Ex.Stack.: returns '" & lines.Length.ToString & "' TraceLine(s)"
                        End If
                        ' Below 10 lines the numbers print as "[1]". From 10 lines up, {1,2}
                        ' right-aligns them in two places, "[ 1]" to "[12]", so the columns line
                        ' up.
                        If linesLength < 2 Then
                            FailedEx_str = FailedEx_str & String.Format("{0}|-[{1}] {2}", SubSubLine_str, nbLine, stackTraceLine_Parse(line))
                        Else
                            FailedEx_str = FailedEx_str & String.Format("{0}|-[{1,2}] {2}", SubSubLine_str, nbLine, stackTraceLine_Parse(line))
                        End If
                    Next
                End If

                '== Ex.Data List 
                If ExLoc_ex.Data IsNot Nothing AndAlso ExLoc_ex.Data.Count > 0 Then
                    ' Data entries follow one per line, and an entry whose key or value is Nothing
                    ' is skipped.
                    FailedEx_str = FailedEx_str & SubLine_str & "Ex.Data..: "
                    For Each de As DictionaryEntry In ExLoc_ex.Data
                        If (de.Key IsNot Nothing AndAlso de.Value IsNot Nothing) Then
                            FailedEx_str = FailedEx_str & SubLine_str & "           - " & de.Key.ToString() & " = " & de.Value.ToString()
                        End If
                    Next
                End If

                StackLevel_int32 = StackLevel_int32 + 1
                ' A chain of three exceptions thus yields three blocks, at depths 0, 1 and 2.
                ExLoc_ex = ExLoc_ex.InnerException
            Loop While (ExLoc_ex IsNot Nothing)
        Else '.Ex_p IsNot Nothing
            ' Without an exception the report keeps only its header and application text, with
            ' this marker appended to the last line.
            FailedEx_str = FailedEx_str & " [ERR:9999 Exeption value is 'nothing' please inform software development!]"
        End If


        'Return value
        Return (FailedEx_str)
    End Function


    ''' <summary>
    ''' Nothing gives "". Lines without a ".vb" source path come back only trimmed.
    ''' </summary>
    Public Shared Function stackTraceLine_Parse(stackTraceLine_p As String) As String
        If stackTraceLine_p Is Nothing Then
            Return ("")
        Else
            Dim stackTraceLine_Tmp As String = stackTraceLine_p.Trim()

            ' The pattern needs a directory separator, then ".vb:", then a later space, as in the
            ' "in <path>.vb:line N" tail of a trace line. The test runs on the untrimmed input,
            ' while the replacement works on the trimmed copy.
            If stackTraceLine_p Like "*" & IO.Path.DirectorySeparatorChar & "*.vb:* *" Then
                ' The text between "in " and ".vb:" is taken as the path. ".vb" is added back so
                ' that the replacement removes the whole path with its extension, leaving ".."
                ' plus the ParsePath_NE result.
                Dim f As String = JF_ToolsString.StringFindNextWordBetweenWord(stackTraceLine_p, "in ", ".vb:", 1, 0, "") & ".vb"
                If Not String.IsNullOrEmpty(f) Then
                    stackTraceLine_Tmp = stackTraceLine_Tmp.Replace(f, ".." & IO.Path.DirectorySeparatorChar & JF_ToolsFile.ParsePath_NE(f))
                End If
            End If

            Return (stackTraceLine_Tmp)

        End If

    End Function

#End Region

#Region "    Info Msg registration and conversion/creat msg for "

    Public Enum MyAppl_InfoMsg_Enum
        '--- 1xx BOM
        WRN_100_BOMAnaylse_LevMax = 100
        WRN_110_BOMAnaylse_CompMax = 110
        WRN_120_BOMAnaylse_TimeMax = 120
        ERR_130_BOM_isSelfRef = 130
        ERR_131_BOM_SubAp_isSelfRef = 132

        '--- 14xx DS
        WRN_140_DSHasMultiIrRefs = 140
        ERR_150_IRHasDsWithSameName = 150

        '--- 2xx IR/DATES
        ERR_200_DateTimeIsNull = 200
        ''' <summary>
        ''' Unnumbered members count on from the one before: 201 to 204 here, 302 and 303 below, and
        ''' 362 to 366 in the last group.
        ''' </summary>
        ERR_201_DateTimeFormatWrong
        WRN_202_RelDateIrToStatusObjDif
        ERR_203_RelDateIrIsMissing
        ERR_204_RelDateWSOIsMissing

        '--- 3xx Doc/... 
        ERR_301_DSIsMissingFile = 301
        ERR_302_DSHasMutiCADFiles
        ERR_303_DSVer

        '--- 36x IR/DATES
        WRN_361_PFMemberFolderRef = 361
        WRN_362_PFMasterFolderRef
        WRN_363_PFMasterNoPFMember
        WRN_364_PFMasterMemberFolderRef
        WRN_365_PFMasterMissing
        WRN_366_PFMasterMemberHasWRN

    End Enum


    ''' <summary>
    ''' Enum ToString gives the member name, so WRN_140_DSHasMultiIrRefs yields
    ''' "ApplInf::WRN_140_DSHasMultiIrRefs". It has two colons because the title already ends in
    ''' one.
    ''' </summary>
    Public Shared Function MyAppl_InfoMsg_Get(ByVal InfoCode As MyAppl_InfoMsg_Enum) As String
        Return MyAppl_TitleShortGet() & ":" & InfoCode.ToString
    End Function
    ''' <summary>
    ''' ERR_200_DateTimeIsNull with "row 5" gives "ApplInf::ERR_200_DateTimeIsNull: row 5".
    ''' </summary>
    Public Shared Function MyAppl_InfoMsg_Get(ByVal InfoCode As MyAppl_InfoMsg_Enum, _
                                              ByVal InfoTextAddAtEnd As String) As String
        Return MyAppl_InfoMsg_Get(InfoCode) & ": " & InfoTextAddAtEnd
    End Function

#End Region

#Region "   TitleShort of Appl. (for msgboxes and error files)"

    Public Shared Function MyAppl_TitleShortGet() As String
        Return "ApplInf:"
    End Function

    ''' <summary>
    ''' Registers the title as a String instance named "MyAppl_TitleShort" in the container from
    ''' JF_Unity.GetUnityContainer. The ContainerControlledLifetimeManager makes the container hold
    ''' that single instance, and a later call with the same name replaces it.
    ''' </summary>
    Public Shared Sub MyAppl_TitleShortSet(ByVal Appl_TitleShort As String)
        Call JF_Unity.GetUnityContainer().RegisterInstance(GetType(String), _
                                                           "MyAppl_TitleShort", _
                                                           Appl_TitleShort, _
                                                           New Microsoft.Practices.Unity.ContainerControlledLifetimeManager)
    End Sub

#End Region


End Class
