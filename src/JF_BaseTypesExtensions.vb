' Groups named stopwatches so that time spent in several code sections can be measured and
' reported as shares of a total, and applies ordered string replacement rules. JF_Stopwatchs_cls
' holds a list of JF_Stopwatch_cls objects and subscribes to each one's StartChanged event, so
' starting one watch through Start stops every watch in the list first and only one runs at a
' time. Duration, StartTime and StopTime aggregate over the list, and ResultsPrint turns them into
' a column-aligned text report. JF_Replace_cls runs its ReplaceRule_cls entries in list order,
' each on the previous result.
Option Compare Text

Imports System.EventArgs
Imports System.Diagnostics

Public Class JF_Stopwatchs_cls
   Implements IDisposable

   Private StopWatchs_Objs As New List(Of JF_Stopwatch_cls)

   Sub New(Titel_p As String)
      Me.New
      Title = Titel_p
   End Sub

   Sub New()
      Title = "Stopwatches"
      ProcessCurTitleDetails = ""
      ' The list is still empty here, so this loop does nothing during construction.
      ResetToDefaultValue()
   End Sub

   Property Title As String
   Property ProcessCurTitleDetails As String


   Sub ResetToDefaultValue()
      For Each StopWatch_Obj In StopWatchs_Objs
         StopWatch_Obj.ResetToDefaultValue()
      Next
   End Sub

   Public Function AddNewStopWatch(name As String) As JF_Stopwatch_cls
      Dim StopWatch_Obj As New JF_Stopwatch_cls(name)
      Me.StopWatchs_Objs.Add(StopWatch_Obj)
      ' Starting this watch with the event enabled stops all listed watches, itself included,
      ' before it begins; adding the same instance twice lists it twice and counts its time twice
      ' in Duration and ResultsPrint.
      AddHandler StopWatch_Obj.StartChanged, Sub() StopAll()
      Return StopWatch_Obj
   End Function

   Public Function AddStopWatch(Stopwatch_p As JF_Stopwatch_cls) As JF_Stopwatch_cls
      Me.StopWatchs_Objs.Add(Stopwatch_p)
      AddHandler Stopwatch_p.StartChanged, Sub() StopAll()
      Return Stopwatch_p
   End Function

   Public Sub StartAll()
      For Each StopWatch In Me.StopWatchs_Objs
         ' False suppresses StartChanged, otherwise each start would stop the watches started
         ' before it.
         StopWatch.Start(False)
      Next
   End Sub

   Public Sub StopAll()
      For Each StopWatch In Me.StopWatchs_Objs
         StopWatch.Stop()
      Next
   End Sub


   Public Sub ResetAll()
      For Each StopWatch In Me.StopWatchs_Objs
         StopWatch.Reset()
      Next
   End Sub


   Public ReadOnly Property Duration(Optional PrintStopWatchInfos_IfTimeTickesGEQ_p As Long = -1) As TimeSpan
      Get
         Dim SumTicks As Long = 0
         For Each StopWatch_obj In Me.StopWatchs_Objs
            With StopWatch_obj
               ' Only watches with more ticks than the threshold count; the default -1 includes
               ' all, since elapsed ticks are never negative. With threshold 1000 and watches at
               ' 500, 2000 and 3000 ticks the sum is 5000.
               If .TimeTicks > PrintStopWatchInfos_IfTimeTickesGEQ_p Then
                  SumTicks += .TimeTicks
               End If
            End With
         Next
         Return New TimeSpan(SumTicks)
      End Get
   End Property

   Public Readonly Property StartTime As DateTime
      Get
         Dim CurrentStartTime As DateTime = DateTime.MaxValue
         For Each StopWatch_obj In Me.StopWatchs_Objs
            With StopWatch_obj
               ' A reset or never started watch has StartTime DateTime.MinValue, which wins here
               ' and is then raised to JF_DateReset below, so TimeGetForPrint shows it as not set;
               ' with no watches at all the result stays DateTime.MaxValue.
               If .StartTime < CurrentStartTime Then CurrentStartTime = .StartTime
            End With
         Next
         If CurrentStartTime < JF_ToolsFile.JF_DateReset Then CurrentStartTime = JF_ToolsFile.JF_DateReset
         Return CurrentStartTime
      End Get
   End Property

   Function TimeGetForPrint(Time_p As Date) As String
      If Time_p <= JF_ToolsFile.JF_DateReset Then Return "!!-- not set --!!"
      Return JF_ToolsFile.DateTimeFormat(Time_p, JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHMSMS, 2)
   End Function

   Public Readonly Property StopTime As DateTime
      Get
         ' Stays at JF_DateReset when no stopwatch was stopped, which TimeGetForPrint prints as not
         ' set.
         Dim CurrentStopTime As DateTime = JF_ToolsFile.JF_DateReset
         For Each StopWatch_obj In Me.StopWatchs_Objs
            With StopWatch_obj
               If .StopTime > CurrentStopTime Then CurrentStopTime = .StopTime
            End With
         Next
         Return CurrentStopTime
      End Get
   End Property


   Public Function ResultsPrint(Optional PrintStopWatchInfos_IfTimeTickesGEQ_p As Long = -1, Optional PrintInfoCol1With_p As Integer = 34) As String
      Dim ResultStr As String = ""
      ' Uses the same threshold as the per-watch lines below, so the printed percentages are
      ' shares of exactly the listed watches; watches of 1 and 3 seconds print 25 and 75 percent
      ' and a total of 4.0000 seconds.
      Dim SumTicks As Long = Me.Duration(PrintStopWatchInfos_IfTimeTickesGEQ_p).Ticks

      ResultStr = JF_ToolsString.StringFormatForOutput.ObjectText("Perf Results from", Title, PrintInfoCol1With_p)
      If Me.ProcessCurTitleDetails <> "" Then
         ' Continuation lines of the details are indented by the column width so they line up
         ' under the value column.
         ResultStr = ResultStr & vbCrLf &
            JF_ToolsString.StringFormatForOutput.ObjectText("addtitional info", Me.ProcessCurTitleDetails.Replace(vbCrLf, vbCrLf & StrDup(PrintInfoCol1With_p, " "c)), PrintInfoCol1With_p)
      End If
      ResultStr = ResultStr & vbCrLf &
         JF_ToolsString.StringFormatForOutput.ObjectText("Start time:", TimeGetForPrint(Me.StartTime), PrintInfoCol1With_p)

      ResultStr = ResultStr & vbCrLf &
         JF_ToolsString.StringFormatForOutput.ObjectText("Stop time:", TimeGetForPrint(Me.StopTime), PrintInfoCol1With_p)

      For Each StopWatch_obj In Me.StopWatchs_Objs
         With StopWatch_obj
            If .TimeTicks > PrintStopWatchInfos_IfTimeTickesGEQ_p Then
               ResultStr = ResultStr & vbCrLf & .TimeDuraAsProzentAnteil_str(SumTicks, PrintInfoCol1With_p)
            End If
         End With
      Next
      ResultStr = ResultStr & vbCrLf &
         JF_ToolsString.StringFormatForOutput.ObjectText("Total Time (TT)",
                                              $"[{New TimeSpan(SumTicks).TotalSeconds:F4}(sec)]", PrintInfoCol1With_p)
      Return ResultStr & vbCrLf
   End Function

   Overrides Function ToString() As String
      Return Me.ResultsPrint
   End Function

   Public Sub Dispose() Implements IDisposable.Dispose
      ' No resources are released; only finalization is suppressed.
      GC.SuppressFinalize(Me)
   End Sub

End Class


Public Class JF_Stopwatch_cls
   Private _StopWatch_Obj_lp As New Stopwatch

   Public Shared PrintInfoCol1With As Integer = 34

   Sub New(Name_p As String)
      Me.Name = Name_p
      Me.ResetToDefaultValue()
   End Sub

   Sub ResetToDefaultValue()
      Me.StartTime = New DateTime
      Me.StopTime = New DateTime
      Me.StopWatch_Obj_lp.Stop()
      Me.StopWatch_Obj_lp.Reset()
   End Sub

   Private Property StopWatch_Obj_lp As Stopwatch
      Set(value As Stopwatch)
         _StopWatch_Obj_lp = value
      End Set
      Get
         Return _StopWatch_Obj_lp
      End Get
   End Property

   Public Property StartTime As DateTime
   Public Property StopTime As DateTime


   Public Property Name As String

   Public Sub Start(Optional TriggerStartChanged As Boolean = True)
      If TriggerStartChanged Then
         ' Raised before the watch starts, so a handler that stops all watches cannot stop this
         ' one after it has begun.
         RaiseEvent StartChanged(Me)
      End If
      Me.StartTime = Now
      Me.StopWatch_Obj_lp.Start()
   End Sub

   Public Event StartChanged(Stopwatch_Obj As JF_Stopwatch_cls)

   Public Sub [Stop]()
      ' Sets StopTime even when the watch was not running, which StopAll does to every listed
      ' watch.
      Me.StopTime = Now
      Me.StopWatch_Obj_lp.Stop()
   End Sub

   Public Sub Reset()
      Me.StartTime = New DateTime
      Me.StopTime = New DateTime
      ' Stopwatch.Reset also stops the watch and zeroes its elapsed time.
      Me.StopWatch_Obj_lp.Reset()
   End Sub

   Public Sub StartReset()
      Me.Reset()
      ' Start with its default argument raises StartChanged, so inside a JF_Stopwatchs_cls this
      ' also stops the other watches.
      Me.Start()
   End Sub

   Public ReadOnly Property TimeTicks As Long
      Get
         ' Includes the running interval when the watch has not been stopped.
         Return Me.StopWatch_Obj_lp.Elapsed.Ticks
      End Get
   End Property

   Public ReadOnly Property StopWatchProp As Stopwatch
      Get
         Return Me.StopWatch_Obj_lp
      End Get
   End Property


   Public Function TimeUsed_str() As String
      Return Me.Name & ":" & JF_Time_cls.DurationOfTimeSpann_toStr(Me.StopWatch_Obj_lp.Elapsed, 3, "0.00", "(", ")")
   End Function

   Public Function TimeElapsed_str() As String
      Return JF_Time_cls.DurationOfTimeSpann_toStr(Me.StopWatch_Obj_lp.Elapsed, 3, "0.00", "(", ")")
   End Function

   Public Function TimeDuraAsProzentAnteil_str(TimeSum_Ticks_p As Long, Optional PrintInfoCol1With_p As Integer = 34) As String
      ' The ratio is a Double from Long division, formatted as a percentage: 1,000,000 of
      ' 4,000,000 ticks prints as 25.00 percent.
      Return JF_ToolsString.StringPadRight(Me.Name, PrintInfoCol1With_p, "."c, ": ", "~"c) &
         String.Format("[{0,9:F4}(sec) = {2,7:P2}]", Me.StopWatch_Obj_lp.Elapsed.TotalSeconds, New TimeSpan(TimeSum_Ticks_p).TotalSeconds, Me.StopWatch_Obj_lp.Elapsed.Ticks / TimeSum_Ticks_p)
   End Function

   Overrides Function ToString() As String
      Return Me.TimeUsed_str
   End Function

End Class


Public Class JF_Replace_cls

   Public Sub New()
      Me.ResetToDefaultValue()
   End Sub
   Public Sub New(ReplaceRules_p As List(Of ReplaceRule_cls))
      Me.New
      ' The caller's list is stored as the same reference, so later ResetToDefaultValue calls
      ' clear that list.
      Me.ReplaceRules = ReplaceRules_p
   End Sub
   Public Sub ResetToDefaultValue()
      ReplaceRules.Clear
   End Sub


   Property ReplaceRules As New List(Of ReplaceRule_cls)

   Public Function ReplaceExecute(String_p As String) As String
      For Each ReplaceRule_Obj As ReplaceRule_cls In Me.ReplaceRules
         With ReplaceRule_Obj
            ' A rule is skipped when the text already begins with its replacement text, compared
            ' case-insensitively through ToUpper, while the Replace itself is case-sensitive. Rule
            ' a to b turns xa into xb but leaves bxa unchanged.
            If .Active And Not (String_p.ToUpper.StartsWith(.ReplToStr.ToUpper)) Then
               String_p = String_p.Replace(.ReplFromStr, .ReplToStr)
            End If
         End With
      Next
      Return String_p
   End Function


   Public Class ReplaceRule_cls
      Public Sub New()
         Me.ResetToDefaultValue()
      End Sub

      Public Sub ResetToDefaultValue()
         Me.Active = True
         Me.ReplFromStr = ""
         Me.ReplToStr = ""
         Me.Description = ""
      End Sub

      Property Active As Boolean
      Property Description As String
      Property ReplFromStr As String
      Property ReplToStr As String

      Overrides Function ToString() As String
         Return $"Act:{Me.Active}/Desc:{Me.Description}/Repl:'{Me.ReplFromStr}'>'{Me.ReplToStr}'"
      End Function

   End Class
End Class
