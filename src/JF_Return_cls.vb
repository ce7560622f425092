Option Compare Text
Option Explicit On
Option Strict On
Imports System.Data
Imports NLog

''' <summary>
''' To give back different values AFTER a call to a procedure/funktion
''' </summary>
<Serializable()> Public Class JF_Return_cls

    '''<summary>Duration of an operation if required</summary>
    <NonSerialized()> Private DurationStopWatch_lp As New JF_Stopwatch_cls("")

    Public Property DurationStopWatch As JF_Stopwatch_cls
        Get
            ' The stop watch is not serialized, so a deserialized result gets a new one here.
            If DurationStopWatch_lp Is Nothing Then DurationStopWatch_lp = New JF_Stopwatch_cls("")
            Return DurationStopWatch_lp
        End Get
        Set(value As JF_Stopwatch_cls)
            DurationStopWatch_lp = value
        End Set
    End Property

    '''<summary> keeps a name to get an understanding of where the JF_Return has its origin</summary> 
    Public Property Name As String

    '''<summary> primary result code</summary>
    Public Property ResultCode As Integer

    ''' <summary>Returns a warning flag</summary>
    Public Property ResultHasWarning As Boolean

    '''<summary>alphanumeric result code if needed.  Is just taken as is, no other checks enforeceid. </summary>
    Public Property ResultCodeAsString As String

    ''' <summary>
    ''' Summary of the LAST messages text for this entry of return JF_Return_cls 
    ''' </summary>
    Public ReadOnly Property ResultMsgLast As String
        Get
            Return ResultMsgLast_lp
        End Get
    End Property
    Private ResultMsgLast_lp As String = ""

    ''' <summary>
    ''' Summary of the LAST NOT EMPTY messages text for this entry of return JF_Return_cls 
    ''' </summary>
    Public ReadOnly Property ResultMsgLastNotEmpty As String
        Get
            Return ResultMsgLastNotEmpty_lp
        End Get
    End Property
    Private ResultMsgLastNotEmpty_lp As String = ""

    ''' <summary>Adds a result message and handles seperators</summary>
    Sub ResultMsgAdd(MsgText_p As String, Optional AddSeperator_op As String = vbCrLf)

        ' MsgText_p must not be Nothing, because Trim would throw. ResultMsgLast takes every text,
        ' even an empty one. ResultMsgLastNotEmpty changes only when the trimmed text has content.
        ResultMsgLast_lp = MsgText_p
        If MsgText_p.Trim = "" = False Then ResultMsgLastNotEmpty_lp = MsgText_p

        ' A ResultMsg of Nothing also compares equal to "", so the first message gets no leading
        ' separator. For example, "A" then "B" gives "A" & vbCrLf & "B".
        If ResultMsg = "" Then
            ResultMsg &= MsgText_p
        Else
            ResultMsg &= AddSeperator_op & MsgText_p
        End If

    End Sub

    ''' <summary>Adds a result message but puts message to begin</summary>
    Sub ResultMsgAddToBegin(MsgText_p As String, Optional AddSeperator_op As String = vbCrLf)

        ResultMsgLast_lp = MsgText_p
        If MsgText_p.Trim = "" = False Then ResultMsgLastNotEmpty_lp = MsgText_p

        If ResultMsg = "" Then
            ResultMsg = MsgText_p
        Else
            ' New text goes in front. For example, "B" added to "A" gives "B" & vbCrLf & "A".
            ResultMsg = MsgText_p & AddSeperator_op & ResultMsg
        End If

    End Sub


    '''<summary>Message of the result</summary>
    Public Property ResultMsg As String

    ''' <summary>Evaluates the result message based content with content verifications</summary>
    Public ReadOnly Property ResultMsgEvaluate As String
        Get
            Dim MsgText_ens As String = ""

            '--- basic content
            If ResultIsEverythingOk Then
                MsgText_ens = "OK"
            Else

                ' Only a nonzero code is shown, so the "#" format never has to render 0.
                If ResultCode <> 0 Then MsgText_ens = String.Format("ERRCode:[{0}]", ResultCode.ToString("#"))
                ' This is appended whenever the string is not exactly "0".
                If Me.ResultCodeAsString = "0" = False Then MsgText_ens &= String.Format(" ERRCodeStr:[{0}]", Me.ResultCodeAsString)
                If ResultBol = False Then MsgText_ens &= String.Format(" ERRResBolean:[{0}]", ResultBol)

                ' These assignments replace the code texts built above rather than adding to them.
                ' The exception runs last, so it wins over the error.
                If ErrUp = True Then MsgText_ens = JF_ErrHandler_cls.MyAppl_ErrToStr(ErrMsg_enum, ErrMsg)
                If ExUp = True Then MsgText_ens = JF_ErrHandler_cls.MyAppl_ExToStr(ErrMsg_enum, Ex, ExMsg)
                ' This fallback keeps a failed result from ever rendering as empty text.
                If MsgText_ens = "" Then MsgText_ens = String.Format("ERR:{0}", "-9999 !undefined ERROR!")

                MsgText_ens = MsgText_ens.Trim
            End If

            '--- if duration message
            If DurationStopWatch.Name = "" = False Then
                MsgText_ens &= String.Format(" duration:[{0}]", DurationStopWatch.TimeUsed_str)
            End If

            '--- if there is a message, than add
            If ResultMsg = "" = False Then MsgText_ens &= " " & ResultMsg

            '--- if there is a name, than add
            If Me.Name = "" = False Then
                ' The name is added last so that it leads the text. For example, Name "Load", OK
                ' and ResultMsg "3 rows" give "Load OK 3 rows".
                MsgText_ens = Name & " " & MsgText_ens
            End If


            '---
            ResultMsgEvaluate = MsgText_ens
        End Get
    End Property


    ''' <summary>returns true if everything is ok</summary>
    Public ReadOnly Property ResultIsEverythingOk As Boolean
        Get
            ' All five conditions must hold. A ResultCodeAsString of Nothing compares equal to ""
            ' and passes. ResultHasWarning does not affect this.
            If Me.ResultBol = True And
                Me.ErrUp = False And
        Me.ExUp = False And
         Me.ResultCode = 0 And (Me.ResultCodeAsString = "" Or Me.ResultCodeAsString = "0") Then
                ResultIsEverythingOk = True
            Else
                ResultIsEverythingOk = False
            End If
        End Get
    End Property


    '''<Summary>logical result of processing if the overall process was done correctly Tru or False</Summary>
    Public Property ResultBol As Boolean
        Get
            Return ResultBol_lp
        End Get
        Set(value As Boolean)
            ResultBol_lp = value
        End Set
    End Property
    Private ResultBol_lp As Boolean

    '''<Summary>Exception</Summary>
    Public Property Ex As Exception
        Set(value As Exception)
            ' Only a non-Nothing exception raises ExUp. Setting Nothing leaves the flag as it was.
            If value Is Nothing = False Then ExUp = True
            Ex_lp = value
        End Set
        Get
            Return Ex_lp
        End Get
    End Property
    Private Ex_lp As System.Exception

    '''<summary>Flag if there is a Exception or not</summary>
    Public Property ExUp As Boolean
        Get
            Return ExUp_lp
        End Get
        Set(value As Boolean)
            ExUp_lp = value
        End Set
    End Property
    Private ExUp_lp As Boolean

    '''<summary>Ex Message if needed</summary>
    Public Property ExMsg As String
        Get
            Return ExMsg_lp
        End Get
        Set(value As String)
            ExMsg_lp = value
        End Set
    End Property
    Private ExMsg_lp As String

    '''<summary>Exit Msg</summary>
    Public Property ExitMsg As String
        Get
            Return ExitMsg_lp
        End Get
        Set(value As String)
            ExitMsg_lp = value
        End Set
    End Property
    Private ExitMsg_lp As String

    Public ReadOnly Property ExitMsgExist As Boolean
        Get
            ' A value of Nothing counts as empty here.
            If ExitMsg = "" Then Return False Else Return True
        End Get
    End Property

    '''<summary>Flag if there is a Error or not</summary>
    Public Property ErrUp As Boolean
        Get
            Return ErrUp_lp
        End Get
        Set(value As Boolean)
            ErrUp_lp = value
        End Set
    End Property
    Private ErrUp_lp As Boolean

    '''<Summary>Error Message if needed</Summary>
    Public Property ErrMsg As String
        Set(ByVal Value As String)
            ErrorMsg_lp = Value
            ' Nothing and "" both leave ErrUp unchanged, and clearing the text never lowers the
            ' flag.
            If Value <> "" Then ErrUp = True
        End Set
        Get
            ErrMsg = ErrorMsg_lp
        End Get
    End Property
    Private ErrorMsg_lp As String

    '''<summary>String value if it is needed to provide the calling function back this string</summary>
    Public Property ReturnString As String
        Get
            Return ReturnString_lp
        End Get
        Set(value As String)
            ReturnString_lp = value
        End Set
    End Property
    Private ReturnString_lp As String

    '''<summary>
    '''long value if you need a long value back
    '''</summary>
    Public Property ReturnLong As Long
        Get
            Return ReturnLong_lp
        End Get
        Set(value As Long)
            ReturnLong_lp = value
        End Set
    End Property
    Private ReturnLong_lp As Long

    ''' <summary>If their is a process ID to be returned</summary>
    Public Property ReturnProcessId As Long
        Get
            Return ReturnProcessId_lp
        End Get
        Set(value As Long)
            ReturnProcessId_lp = value
        End Set
    End Property
    Private ReturnProcessId_lp As Long

    '''<summary> boolean value to return a true or false</summary>
    Public Property ReturnBol As Boolean
        Get
            Return ReturnBol_lp
        End Get
        Set(value As Boolean)
            ReturnBol_lp = value
        End Set
    End Property
    Private ReturnBol_lp As Boolean

    '''<summary>DataTable to return tables</summary>
    Public Property ReturnDataTable As System.Data.DataTable
        Get
            Return ReturnDataTable_lp
        End Get
        Set(value As System.Data.DataTable)
            ReturnDataTable_lp = value
        End Set
    End Property
    Private ReturnDataTable_lp As System.Data.DataTable

    '''<summary>Datarow to return tables</summary>
    Public Property ReturnDataRow As System.Data.DataRow
        Get
            Return ReturnDataRow_lp
        End Get
        Set(value As System.Data.DataRow)
            ReturnDataRow_lp = value
        End Set
    End Property
    ''' <summary>
    ''' DataRow is not serializable, so it is excluded and is Nothing after deserialization.
    ''' </summary>
    <NonSerialized()> Private ReturnDataRow_lp As System.Data.DataRow

    '''<summary>Dataset to return datasets</summary>
    Public Property ReturnDataSet As System.Data.DataSet
        Get
            Return ReturnDataSet_lp
        End Get
        Set(value As System.Data.DataSet)
            ReturnDataSet_lp = value
        End Set
    End Property
    Private ReturnDataSet_lp As System.Data.DataSet

    '''<summary>Error message as enum is stored in the return structure to be forwarded on the calling fuctions if needed</summary>
    Public Property ErrMsg_enum As JF_ErrHandler_cls.Appl_ErrMsg_Enum
        Get
            Return ReturnErrMsg_enum_lp
        End Get
        Set(value As JF_ErrHandler_cls.Appl_ErrMsg_Enum)
            ReturnErrMsg_enum_lp = value
        End Set
    End Property
    Private ReturnErrMsg_enum_lp As JF_ErrHandler_cls.Appl_ErrMsg_Enum

    ''' <summary>
    ''' output of the whole structure in one line if needed for debug
    ''' </summary>
    Public Overrides Function ToString() As String
        ToString = Me.ResultMsgEvaluate
    End Function

    ' === constructors ==============================
    Public Sub New()
        ResetToDefaultValues()
    End Sub

    Public Sub New(ReturnBolDefault As Boolean)
        ' The reset sets ResultBol to True first, and the default passed in then overrides it.
        ResetToDefaultValues()
        Me.ReturnBol = ReturnBolDefault
        Me.ResultBol = ReturnBolDefault
    End Sub

    ''' <summary>
    ''' This does not call ResetToDefaultValues, so members not set here keep their type defaults:
    ''' codes are 0 and strings are Nothing.
    ''' </summary>
    Public Sub New(ReturnBolDefault As Boolean, ErrUpDefault As Boolean)
        ReturnBol = ReturnBolDefault
        Me.ResultBol = ReturnBolDefault
        ' ErrUp is raised without any ErrMsg.
        ErrUp = ErrUpDefault
    End Sub


    ''' <summary>
    ''' Returns a copy of the current return
    ''' </summary>
    Function Copy() As JF_Return_cls
        Dim Temp_ret As New JF_Return_cls
        With Temp_ret
            ' ErrMsg and Ex are assigned before their flags. The copied ErrUp and ExUp then
            ' override the flags those setters raised on their own.
            .ErrMsg = Me.ErrMsg
            .ErrMsg_enum = Me.ErrMsg_enum
            .ErrUp = Me.ErrUp
            .Ex = Me.Ex
            .ExitMsg = Me.ExitMsg
            .ExMsg = Me.ExMsg
            .ExUp = Me.ExUp
            .ResultCode = Me.ResultCode
            .ResultCodeAsString = Me.ResultCodeAsString
            .ResultBol = Me.ResultBol
            .ResultMsg = Me.ResultMsg
            .ReturnBol = Me.ReturnBol
            ' The DataRow and the exception are shared by reference.
            .ReturnDataRow = Me.ReturnDataRow
            If Me.ReturnDataSet Is Nothing = False Then
                ' DataSet.Copy and DataTable.Copy copy both structure and data, so the copy can be
                ' changed without touching the source.
                .ReturnDataSet = Me.ReturnDataSet.Copy
            Else
                .ReturnDataSet = Nothing
            End If
            If Me.ReturnDataTable Is Nothing = False Then
                .ReturnDataTable = Me.ReturnDataTable.Copy
            Else
                .ReturnDataTable = Nothing
            End If
            .ReturnLong = Me.ReturnLong
            .ReturnProcessId = Me.ReturnProcessId
            .ReturnString = Me.ReturnString
            .DurationStopWatch = Me.DurationStopWatch
            .ResultHasWarning = Me.ResultHasWarning
            .Name = Me.Name
            .ResultMsgLast_lp = Me.ResultMsgLast_lp
            .ResultMsgLastNotEmpty_lp = Me.ResultMsgLastNotEmpty_lp
        End With
        Return Temp_ret
    End Function

    '''<Summary>resets all result values to OK values, means: no error, no exception, result code = 0, result msg is empty string ("")</Summary>
    Sub ResetResultValuesToOk()
        ' Setting Ex to Nothing does not lower ExUp, so the next line is required.
        Me.Ex = Nothing
        Me.ExUp = False
        Me.ExMsg = ""
        ' ResultMsg and the Return values are left untouched.
        Me.ErrMsg_enum = JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0001_NotSpec
        Me.ErrUp = False
        ' An empty ErrMsg does not raise ErrUp again, so this order keeps the flag False.
        Me.ErrMsg = ""
        Me.ResultCode = 0
        Me.ResultCodeAsString = ""
        Me.ResultBol = True
        ResultHasWarning = False
    End Sub

    '''<Summary>resets to default values</Summary>
    Sub ResetToDefaultValues()

        ' ResultBol ends as True here, and ReturnBol is set to False.
        ResetResultValuesToOk()
        Me.ReturnString = ""
        Me.ReturnDataTable = Nothing
        Me.ReturnDataRow = Nothing
        Me.ReturnDataSet = Nothing
        Me.ReturnBol = False
        Me.ReturnLong = 0
        Me.ReturnProcessId = 0
        Me.ResultMsgClear()
        ResultMsgLast_lp = ""
        ResultMsgLastNotEmpty_lp = ""
        DurationStopWatch.Stop()

    End Sub

    '''<Summary>cleares Result message</Summary>
    Sub ResultMsgClear()
        Me.ResultMsg = ""
    End Sub


End Class
