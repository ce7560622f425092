' Decides whether a job may run at a given moment by reading a schedule string of bracketed
' segments, each holding KEY=VALUE items separated by blanks or semicolons (TS, TP, DA, WD,
' REBOOT, TRW, TWW, JOBSMAX, REDO). ScheduleString_Valid_by_Time stores the compare time and the
' string, moves REBOOT segments to the front, then resets per-segment state and turns the items
' into the Result flags until time, weekday and date all hold or a reboot window is hit. TP items
' and active redo intervals go through DateTimeCheckIf_Run, CalcRedo and
' CheckIf_DateTimeCompare_IsValid, which narrow the window and allow one start per slot measured
' against the last start. ScheduleString_is_AtEndOfTime and ToString read the fields left by the
' last call. Option Compare Text makes the = and Select Case string tests ignore case.
Option Compare Text

Public Class TimeScheduler_cls

   Property Result_Obj As New JF_Return_cls
   Property JobClientControl_Obj As New JobClientControl_cls

   Private Property ScheduleTimeSpann As System.TimeSpan
   ''' <summary>
   ''' Set by the second constructor or by a TRW item. ResetToDefaultValues does not touch it, so a
   ''' value read in one segment carries into later segments and later calls.
   ''' </summary>
   Property TWR As Integer = 4
   ''' <summary>
   ''' Set by the second constructor or by a TWW item, and kept across segments and calls just like
   ''' TWR.
   ''' </summary>
   Property TWW As Integer = 30

   ''' <summary>
   ''' After ScheduleString_Valid_by_Time this holds the segment where the loop stopped: the first
   ''' valid one, or the last segment when none matched.
   ''' </summary>
   Property ScheduleSegmentLastAnalysed As String = ""
   ''' <summary>
   ''' The segment after the current one. A TP item reads the TP of this segment to find where its
   ''' own window ends.
   ''' </summary>
   Property ScheduleSegmentNext As String
   ''' <summary>
   ''' Messages are only appended and are never cleared by ResetToDefaultValues, so they pile up
   ''' over repeated calls on the same instance.
   ''' </summary>
   Property ScheduleAnalyseComment As New Text.StringBuilder

   ReadOnly Property ScheduleIsDateSpan As Boolean
      Get
         ' True only after a DA item with two parsed ends in the current segment. A single-date DA
         ' sets only the left day, so it stays False.
         Return ScheduleDatumDay1Left <> JF_DateReset And ScheduleDatumDay2Right <> JF_DateReset
      End Get
   End Property

   ' Parameter-Result
   Public ResultTimeOk, ResultWeekDayOk, ResultDateOk As Boolean
   ''' <summary>
   ''' ResetToDefaultValues clears these, so a DA range holds only for its own segment.
   ''' </summary>
   Public ScheduleDatumDay1Left As Date = JF_DateReset
   Public ScheduleDatumDay2Right As Date = JF_DateReset

   ' Parameter
   Public DateTimeCompare_p As Date = JF_DateReset
   ''' <summary>
   ''' The last start passed to the most recent ScheduleString_Valid_by_Time call; ToStringShort2
   ''' shows "- -" while it equals JF_DateReset.
   ''' </summary>
   Public PLastStart_DateTime As Date
   Public TimeScheduleString As String = ""
   Public TimeScheduleDescripton_p As String = ""
#Region "New"
   ''' <summary>
   ''' Resetting here puts the flags, the DA bounds and the JobClientControl_Obj and Result_Obj
   ''' state into their defaults before the first evaluation.
   ''' </summary>
   Public Sub New(TimeScheduleDescripton_p As String)
      MyBase.New()
      Me.TimeScheduleDescripton_p = TimeScheduleDescripton_p
      ResetToDefaultValues()
   End Sub
   Public Sub New(TimeScheduleDescripton_p As String, TWR_p As Integer, TWW_p As Integer)
      ' Chains to the first constructor, so the reset runs before TWR and TWW are overwritten with
      ' the given values.
      Me.New(TimeScheduleDescripton_p)
      Me.TWR = TWR_p
      Me.TWW = TWW_p
   End Sub
   ''' <summary>
   ''' Clears only the per-segment results. TWR, TWW, ScheduleAnalyseComment, TimeScheduleString,
   ''' DateTimeCompare_p and PLastStart_DateTime are kept.
   ''' </summary>
   Public Sub ResetToDefaultValues()   ' reset every parameter for the next round
      ResultIsDatePoint = False
      ResultIsTimeSpan = False
      ResultIsTimePoint = False
      ResultIsDateDependent = False
      ResultScheduldeDateTimeIsValid = False
      ResultSchedulerTimePoint = JF_DateReset

      TS_TimeL_DT = JF_DateReset
      TS_TimeR_DT = JF_DateReset
      ScheduleDatumDay1Left = JF_DateReset
      ScheduleDatumDay2Right = JF_DateReset

      ResultTimeOk = False
      ResultWeekDayOk = False
      ResultDateOk = False

      JobClientControl_Obj.ResetToDefaultValue()
      Result_Obj.ResetToDefaultValues()

   End Sub

#End Region

#Region "Check: Ticket nach Schedule befehlen ausführen"
   Property ResultIsDatePoint As Boolean
   Property ResultIsTimeSpan As Boolean
   Property TS_TimeL_DT As Date
   Property TS_TimeR_DT As Date
   Property ResultIsTimePoint As Boolean

   Property ResultSchedulerTimePoint As Date    ' setze den Schedulertimepoint für die Berechnung des Ticket-Timout wenn Zeitspanne angegeben ist (z.B ": TP=05:00")
   Property ResultIsDateDependent As Boolean
   Property ResultScheduldeDateTimeIsValid As Boolean

   ''' <summary>
   ''' This gives the latest end of all segments: the latest DA date plus the latest TS/TP time of
   ''' that segment. A segment without DA contributes only JF_DateReset plus its time, so a schedule
   ''' with no DA reports True for any later compare time.
   ''' </summary>
   Function ScheduleString_is_AtEndOfTime() As Boolean    ' nur für die Fehlerbehandlung DatetimePoint,can't be Datetimspanne or Weekday, Daydate
      ' Works only on local variables, so it can run from ToStringShort2 without changing the
      ' evaluation results.
      Dim TS_EndDateTime As Date = JF_DateReset
      Dim TS_EndDate As Date = JF_DateReset
      Dim TS_EndTime As Date = JF_DateReset
      Dim DateTS_TSRight As Date = JF_DateReset
      ' Uses the stored string as given, not upper-cased; Par.ToUpper below handles the key case.
      ' Line breaks are not replaced here, but blank segments between brackets are skipped by the
      ' Trim test.
      Dim ScheduleString_strArray = TimeScheduleString.Trim.Split({"[", "]"}, System.StringSplitOptions.RemoveEmptyEntries)

      For Each ScheduleSegment As String In ScheduleString_strArray
         ' The per-segment values start from JF_DateReset, while TS_EndTime keeps the maximum over
         ' all segments.
         TS_EndDateTime = JF_DateReset
         TS_EndDate = JF_DateReset
         DateTS_TSRight = JF_DateReset

         If (ScheduleSegment.Trim <> "") Then        '  ScheduleString muss mindestens ein nicht leere Zeichenfolge enthalten
            Dim TS_StringSegment_SingleItem_strArray() As String = ScheduleSegment.Trim.Split({";", " "}, StringSplitOptions.RemoveEmptyEntries)

            For Each ScheduleSegmentLastAnalysedSingleItem As String In TS_StringSegment_SingleItem_strArray

               Dim TS_SingleItem_ParKeySeparatorValue_strArray() As String = ScheduleSegmentLastAnalysedSingleItem.Split({"="}, StringSplitOptions.RemoveEmptyEntries)

               ' Only items that split into exactly two non-empty parts are read. "A=B=C" or a
               ' bare "REBOOT" is skipped.
               If TS_SingleItem_ParKeySeparatorValue_strArray.GetUpperBound(0) = 1 Then
                  Dim Par As String = TS_SingleItem_ParKeySeparatorValue_strArray(0)
                  Dim Value As String = TS_SingleItem_ParKeySeparatorValue_strArray(1)

                  If Par.Trim <> "" And Value.Trim <> "" Then   ' Key und Wert muss angegeben sein

                     Select Case Par.ToUpper
                        Case "TS"
                           Dim TimeSpan_strArray() As String = Value.Split({"-"}, StringSplitOptions.RemoveEmptyEntries)
                           ' As in ScheduleString_Valid_by_Time, only a TS with both ends counts.
                           If TimeSpan_strArray.GetUpperBound(0) = 1 Then
                              DateTS_TSRight = TimeGetMax(DateTS_TSRight, JF_Tools.CTypeTryDefault(Of Date)(TimeSpan_strArray(0), JF_DateReset))
                              DateTS_TSRight = TimeGetMax(DateTS_TSRight, JF_Tools.CTypeTryDefault(Of Date)(TimeSpan_strArray(1), JF_DateReset))
                           End If
                        Case "TP"
                           DateTS_TSRight = TimeGetMax(DateTS_TSRight, JF_Tools.CTypeTryDefault(Of Date)(Value, JF_DateReset))
                        Case "DA"
                           ' "-" is the range separator, so the dates themselves must not contain
                           ' hyphens, or a single date is cut into range ends.
                           Dim DateDependent_strArray() As String = Value.Split({"-"}, StringSplitOptions.RemoveEmptyEntries)
                           Select Case DateDependent_strArray.Length
                              Case 1
                                 TS_EndDate = DateTimeGetMax(TS_EndDate, JF_Tools.CTypeTryDefault(Of Date)(Value, JF_DateReset))
                              Case Is > 1
                                 TS_EndDate = DateTimeGetMax(TS_EndDate, JF_Tools.CTypeTryDefault(Of Date)(DateDependent_strArray(0), JF_DateReset))
                                 TS_EndDate = DateTimeGetMax(TS_EndDate, JF_Tools.CTypeTryDefault(Of Date)(DateDependent_strArray(1), JF_DateReset))
                           End Select
                     End Select
                  End If
               End If
            Next
            ' Combines the latest DA date with the latest time of day. Example: "DA=D1-D2
            ' TS=08:00-10:00" gives D2 at 10:00 as this segment's end.
            TS_EndDateTime = TS_EndDate.AddTicks(DateTS_TSRight.TimeOfDay.Ticks)
            TS_EndTime = DateTimeGetMax(TS_EndTime, TS_EndDateTime)
         End If
      Next
      ' DateTimeCompare_p is the value stored by the last ScheduleString_Valid_by_Time call;
      ' before any call it is still JF_DateReset.
      Return DateTimeCompare_p >= TS_EndTime
   End Function

   ''' <summary>
   ''' The full date and time are compared here. The JF_DateReset value never wins.
   ''' </summary>
   Private Function DateTimeGetMax(DateTimeMaxCurr As Date, DateTimeNew As Date) As Date
      Return If(DateTimeNew <> JF_DateReset And DateTimeNew > DateTimeMaxCurr, DateTimeNew, DateTimeMaxCurr)
   End Function
   ''' <summary>
   ''' Only the time of day is compared here. The JF_DateReset value returned for an unparsed entry
   ''' never wins.
   ''' </summary>
   Private Function TimeGetMax(DateTimeMaxCurr As Date, DateTimeNew As Date) As Date
      Return If(DateTimeNew <> JF_DateReset And DateTimeNew.TimeOfDay > DateTimeMaxCurr.TimeOfDay, DateTimeNew, DateTimeMaxCurr)
   End Function
   ''' <summary>
   ''' Each matching item is lifted to index 0 and the ones above it shift down by one. Later
   ''' matches end up in front, e.g. [A, R1, B, R2] becomes [R2, R1, A, B]. ItemName must be upper
   ''' case because the item is upper-cased before the ordinal Contains test.
   ''' </summary>
   Private Sub TimeSchedule_strArray_Item_MoveToTop(ByRef TimeSchedule_strArray As String(), ItemName As String)       ' verschiebe Starteinträge an den Anfang der Liste
      Dim i As Integer = 0
      Dim i2 As Integer = 0
      Dim iMax As Integer = TimeSchedule_strArray.Length - 1
      Dim itemTemp As String

      For i = 0 To iMax
         ' After a move, index i holds the former item i-1, which was already checked, so no item
         ' is tested twice.
         If TimeSchedule_strArray(i).ToUpper.Contains(ItemName) Then
            itemTemp = TimeSchedule_strArray(i)
            i2 = i
            While i2 >= 1       'Platz nach unten machen
               TimeSchedule_strArray(i2) = TimeSchedule_strArray(i2 - 1)
               i2 -= 1
            End While
            TimeSchedule_strArray(0) = itemTemp          ' Aktuellen Steuereintrag nach oben verschieben
         End If
      Next

   End Sub
   Public Overrides Function ToString() As String

      ' ToStringShort2 re-parses the schedule through ScheduleString_is_AtEndOfTime, so each
      ' ToString call walks the whole string once more.
      Return ToStringShort1() & vbNewLine &
             ToStringShort2() & vbNewLine &
             StringFormatForOutput.ObjectText("- Has:TimeSpan", ResultIsTimeSpan, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Has:DateSpan", ScheduleIsDateSpan, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Has:TimePoint", ResultIsTimePoint, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Has:DateDependent", ResultIsDateDependent, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Has:DatePoint", ResultIsDatePoint, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Has:SchedulerTimePoint", If(ResultSchedulerTimePoint <> JF_DateReset, ResultSchedulerTimePoint.ToString, "- -"), 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Res:Action.RebootDo", JobClientControl_Obj.RebootDo, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Res:Action.JobExecuteMax", JobClientControl_Obj.JobExecuteMax, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Res:TWR.Time.Wait.Run", TWR, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Res:TWW.Time.Wait.Wait", TWW, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Res:DateOk", ResultDateOk, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Res:WeekDayOk", ResultWeekDayOk, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Res:TimeOk", ResultTimeOk, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Res:IsAllVaild", ResultScheduldeDateTimeIsValid, 34)
   End Function
   Function ToStringShort1() As String

      Return StringFormatForOutput.ObjectText("- Par:Descripton", TimeScheduleDescripton_p, 34)
   End Function
   Function ToStringShort2() As String

      ' Continuation lines of a multi-line schedule string are indented by 28 blanks so they line
      ' up under the first line of the value.
      Return StringFormatForOutput.ObjectText("- Par:TimeScheduleString", TimeScheduleString.Trim.TrimEnd(ControlChars.Cr).TrimEnd(ControlChars.Lf), 34).Replace(vbNewLine, vbNewLine & StrDup(28, " ")) & vbNewLine &
             StringFormatForOutput.ObjectText("- Par:DateTimeCompare", DateTimeCompare_p, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Par:DateTimePointLastRun", If(PLastStart_DateTime <> JF_DateReset, PLastStart_DateTime.ToString, "- -"), 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Res:LastAnalysedSegment", ScheduleSegmentLastAnalysed, 34) & vbNewLine &
             StringFormatForOutput.ObjectText("- Res:Schedule isAtEndOfTime", ScheduleString_is_AtEndOfTime.ToString, 34)
   End Function

#End Region

   ''' <summary>
   ''' Returns True when some segment matches TimePointCompare_p, or when a reboot window hits. As
   ''' side effects it leaves the Result flags, TWR/TWW, the segment fields and JobClientControl_Obj
   ''' set for callers and for ToString.
   ''' </summary>
   Function ScheduleString_Valid_by_Time(TimePointCompare_p As Date, LastStart_DateTime_p As Date, ScheduleString_p As String, ScheduleTimeSpann_p As TimeSpan, TRW_WaitTimeForNextServerConnection_DefaultValue_p As Integer, TWW_WaitWaitTime_DefaultValue_p As Integer) As Boolean
      ScheduleTimeSpann = ScheduleTimeSpann_p
      TimeScheduleString = ScheduleString_p
      ' Upper-casing lets the ordinal Contains tests below find "DA=", "WD=", "JOBSMAX=" and so on
      ' whatever case was written. TimeScheduleString keeps the original text.
      ScheduleString_p = ScheduleString_p.Trim.ToUpper
      Dim ScheduleString_strArray As String()

      Me.DateTimeCompare_p = TimePointCompare_p   ' this value is used out side of this function for time schedule analyse
      Me.PLastStart_DateTime = LastStart_DateTime_p

      ' An empty schedule always allows the job, with the result flags at their defaults.
      If ScheduleString_p.Trim = "" Then
         ResetToDefaultValues()
         Return True
      End If

      ' Line breaks and double blanks become single blanks and "] [" is joined, so the brackets
      ' alone delimit segments and the blanks still separate items.
      ScheduleString_strArray = ScheduleString_p.Replace(vbNewLine, " ").Replace("  ", " ").Replace("] [", "][").Trim.Split({"[", "]"}, System.StringSplitOptions.RemoveEmptyEntries)
      ' REBOOT segments are evaluated first, so a reboot window is still seen when a later time
      ' segment would end the loop.
      TimeSchedule_strArray_Item_MoveToTop(ScheduleString_strArray, "REBOOT") ' verschiebe Startbedingung nach oben

      For i = 0 To ScheduleString_strArray.Length - 1
         ScheduleSegmentLastAnalysed = ScheduleString_strArray(i)
         ' Math.Min makes the last segment its own next one. The TP logic then finds its own time
         ' point, which counts as having no following TP.
         ScheduleSegmentNext = ScheduleString_strArray(Math.Min(ScheduleString_strArray.Length - 1, i + 1))

         If (ScheduleSegmentLastAnalysed.Trim <> "") Then '  ScheduleString muss mindestens ein Zeichen enthalten
            ' Each segment starts from clean flags and bounds, so a partial match in an earlier
            ' segment cannot carry over.
            ResetToDefaultValues()
            ' sicherstellen, dass Datumsabhänge ein falsches ergebnis aufwise, solange es kein gefundenes Datum gibt
            If ScheduleSegmentLastAnalysed.Contains("DA=") Then
               ResultDateOk = False
               ResultIsDateDependent = True
            Else
               ResultDateOk = True
               ResultIsDateDependent = False
            End If

            ' sicherstellen, dass eine Zeitablhaguig ein falsches ergebnis aufwise, solange es kein gefundenes Datum gibt
            ResultTimeOk = False

            If ScheduleSegmentLastAnalysed.Contains("WD=") Then
               ResultWeekDayOk = False
            Else
               ResultWeekDayOk = True
            End If

            ' JOBSMAX and REDO are read from the whole segment before the item loop, so CalcRedo
            ' sees the interval whatever the item order. The fallbacks are 1 for JOBSMAX and 0 for
            ' REDO.
            If ScheduleSegmentLastAnalysed.Contains("JOBSMAX=") Then
               Me.JobClientControl_Obj.JobExecuteMax = JF_Tools.CTypeTryDefault(Of Integer)(JF_ToolsString.StringFindNextWordBetweenWord(ScheduleSegmentLastAnalysed, "JOBSMAX=", " ", 1, 0, ""), 1)
            End If

            If ScheduleSegmentLastAnalysed.Contains("REDO=") Then
               Me.JobClientControl_Obj.RedoIntervall = JF_Tools.CTypeTryDefault(Of Integer)(JF_ToolsString.StringFindNextWordBetweenWord(ScheduleSegmentLastAnalysed, "REDO=", " ", 1, 0, ""), 0)
            End If

            Dim TS_StringSegment_SingleItem_strArray As String() = ScheduleSegmentLastAnalysed.Trim.Split({";", " "}, StringSplitOptions.RemoveEmptyEntries)

            For Each ScheduleSegmentLastAnalysedSingleItem As String In TS_StringSegment_SingleItem_strArray

               Dim TS_SingleItem_ParKeySeparatorValue_strArray() As String = ScheduleSegmentLastAnalysedSingleItem.Split({"="}, StringSplitOptions.RemoveEmptyEntries)

               If TS_SingleItem_ParKeySeparatorValue_strArray.GetUpperBound(0) = 1 Then
                  Dim Par As String = TS_SingleItem_ParKeySeparatorValue_strArray(0)
                  Dim Value As String = TS_SingleItem_ParKeySeparatorValue_strArray(1)

                  If Par.Trim <> "" And Value.Trim <> "" Then   ' Key und Wert muss angegeben sein

                     ' Par is already upper case. Items with keys not listed here are ignored.
                     Select Case Par

                        ' The key TRW sets the TWR property; a value that does not convert falls
                        ' back to the caller's default, not to the current TWR.
                        Case "TRW"
                           TWR = JF_Tools.CTypeTryDefault(Of Integer)(Value, TRW_WaitTimeForNextServerConnection_DefaultValue_p)

                        Case "TWW"
                           TWW = JF_Tools.CTypeTryDefault(Of Integer)(Value, TWW_WaitWaitTime_DefaultValue_p)

                        Case "WD"        ' Day of the Week, auswerten erst, später Ausführen
                           If Value = "*" Then
                              ResultWeekDayOk = True
                           Else
                              Dim WeekDayMin As Integer = -1
                              Dim WeekDayMax As Integer = -1

                              Dim WeekDay_strArray() As String = Value.Split("-"c)
                              If WeekDay_strArray.Length > 0 Then
                                 ' Only the first character of each side is used, so "1-5" gives 1
                                 ' and 5. A non-digit leaves -1, which fails the 1..7 test or
                                 ' drops the range check.
                                 WeekDayMin = JF_Tools.CTypeTryDefault(Of Integer)(WeekDay_strArray(0).Substring(0, 1), -1)
                                 If WeekDay_strArray.Length > 1 AndAlso WeekDay_strArray(1).Length > 0 Then
                                    WeekDayMax = JF_Tools.CTypeTryDefault(Of Integer)(WeekDay_strArray(1).Substring(0, 1), -1)
                                 End If
                              End If
                              ' DayOfWeek counts Sunday as 0; mapping it to 7 gives Monday=1
                              ' through Sunday=7 to match the WD numbers.
                              Dim WeekNr As Integer = If(CInt(TimePointCompare_p.DayOfWeek) = 0, 7, CInt(TimePointCompare_p.DayOfWeek))

                              If WeekDayMin >= 1 And WeekDayMin <= 7 Then
                                 If WeekNr = WeekDayMin Then
                                    ResultWeekDayOk = True
                                 End If
                                 If WeekDayMax > -1 Then      ' nur wenn ein Zeichen (-) vorhanden ist, prüfe auf Zeitspanne, ohne ist es ein Zeitpunkt, der WeekDayMin entsprechen muss
                                    If WeekDayMax > WeekDayMin Then
                                       If WeekNr >= WeekDayMin And WeekNr <= WeekDayMax Then
                                          ResultWeekDayOk = True
                                       End If
                                    Else
                                       ' When the second day is not above the first, the code
                                       ' accepts days between the two inclusive with the ends
                                       ' swapped: "5-2" accepts 2, 3, 4 and 5.
                                       If WeekNr <= WeekDayMin And WeekNr >= WeekDayMax Then
                                          ResultWeekDayOk = True
                                       End If
                                    End If
                                 End If
                              End If
                           End If

                        Case "TS"        ' day Time Scheduler TS, auswerten erst, später Ausführen
                           Dim TimeSpan_strArray() As String = Value.Split({"-"}, StringSplitOptions.RemoveEmptyEntries)
                           ' A TS needs both ends. With one side only, ResultTimeOk stays False
                           ' for this item.
                           If TimeSpan_strArray.GetUpperBound(0) = 1 Then
                              TS_TimeL_DT = JF_Tools.CTypeTryDefault(Of Date)(TimeSpan_strArray(0), JF_DateReset)
                              TS_TimeR_DT = JF_Tools.CTypeTryDefault(Of Date)(TimeSpan_strArray(1), JF_DateReset)
                              ResultIsTimeSpan = True
                              ResultIsDatePoint = False

                              If TS_TimeL_DT <> JF_DateReset And TS_TimeR_DT <> JF_DateReset Then
                                 ' When the left end is not before the right one, the window wraps
                                 ' midnight: 22:00-02:00 accepts 23:30 and 01:00 but not 12:00.
                                 If TS_TimeL_DT < TS_TimeR_DT Then
                                    If TimePointCompare_p.TimeOfDay >= TS_TimeL_DT.TimeOfDay And TimePointCompare_p.TimeOfDay <= TS_TimeR_DT.TimeOfDay Then
                                       ResultTimeOk = True
                                    End If
                                 Else
                                    If TimePointCompare_p.TimeOfDay >= TS_TimeL_DT.TimeOfDay Or TimePointCompare_p.TimeOfDay <= TS_TimeR_DT.TimeOfDay Then
                                       ResultTimeOk = True
                                    End If
                                 End If
                              End If
                              If ResultTimeOk = True Then         ' nur wenn die Zeitspanne OK ist, führt es zu ergebnis
                                 ' The time-only bounds are placed on the compare date, so the
                                 ' redo slots count from the left time of that day.
                                 TS_TimeL_DT = DateTimeCompare_p.Date.Add(TS_TimeL_DT.TimeOfDay)
                                 TS_TimeR_DT = DateTimeCompare_p.Date.Add(TS_TimeR_DT.TimeOfDay)
                                 CalcRedo(DateTimeCompare_p, TS_TimeL_DT, TS_TimeR_DT)

                                 ' With a redo interval active, a time inside the span is only
                                 ' enough when the last start lies before the current redo slot,
                                 ' so the job runs once per slot.
                                 If JobClientControl_Obj.RedoIntervallActiv <> 0 Then
                                    ResultTimeOk = CheckIf_DateTimeCompare_IsValid(LastStart_DateTime_p, DateTimeCompare_p, TS_TimeL_DT, TS_TimeR_DT)
                                 End If

                              End If
                           End If

                        Case "TP"        ' day Time Pouint TR
                           Dim TS_TimePoint As Date = JF_Tools.CTypeTryDefault(Of Date)(Value, JF_DateReset)
                           If TS_TimePoint <> JF_DateReset Then

                              Dim TimeSt_Next As Date = JF_DateReset

                              ' A time-only TP (year 1 or earlier) is placed on the compare date,
                              ' or on today's date when the compare value has no date.
                              If TS_TimePoint.Year <= 1 Then
                                 If DateTimeCompare_p.Year > 1 Then      ' compare date != Default datetime ; so hade another date saved
                                    TS_TimePoint = DateTimeCompare_p.Date.AddTicks(TS_TimePoint.TimeOfDay.Ticks)
                                 Else
                                    TS_TimePoint = Now.Date.AddTicks(TS_TimePoint.TimeOfDay.Ticks)
                                 End If
                              End If

                              ' Consecutive TP segments form back-to-back windows: in
                              ' "[TP=08:00][TP=12:00]" the first window runs from 08:00 to 12:00.
                              If ScheduleSegmentNext.Contains("TP=") Then
                                 Dim TimeSt_Next_str = JF_ToolsString.StringFindNextWordBetweenWord(ScheduleSegmentNext.Trim, "TP=", " ", 1, 0, "")
                                 TimeSt_Next = JF_Tools.CTypeTryDefault(Of Date)(TimeSt_Next_str, JF_DateReset)
                                 If TimeSt_Next.Year <= 1 Then
                                    TimeSt_Next = TS_TimePoint.Date.AddTicks(TimeSt_Next.TimeOfDay.Ticks)
                                 End If
                              End If

                              ' Without a distinct following TP, the window is the time point plus
                              ' ScheduleTimeSpann. This covers the last segment, whose next
                              ' segment is itself.
                              If TimeSt_Next = JF_DateReset Or TimeSt_Next = TS_TimePoint Then
                                 TimeSt_Next = TS_TimePoint.Add(ScheduleTimeSpann)
                              Else  ' DateTime zusammen bauen
                                 If TimeSt_Next.Year <= 1 Then
                                    TimeSt_Next = TS_TimePoint.Date.Add(TimeSt_Next.TimeOfDay)
                                 End If
                              End If
                              ' ResultWeekDayOk and ScheduleIsDateSpan are passed as they stand at
                              ' this item, so WD and DA items must come before TP in the segment
                              ' to shape this check.
                              ResultTimeOk = DateTimeCheckIf_Run(TimePointCompare_p, LastStart_DateTime_p, TS_TimePoint, TimeSt_Next, ResultWeekDayOk, ScheduleIsDateSpan, ScheduleDatumDay1Left, ScheduleDatumDay2Right)
                              If ResultTimeOk Then
                                 ResultSchedulerTimePoint = TS_TimePoint
                              End If
                           End If

                        Case "DA"        ' Datum DA, auswerten erst, später Ausführen
                           ' Each DA item starts from False, so only the last DA item of a segment
                           ' decides ResultDateOk.
                           ResultDateOk = False
                           Dim DateDependent_strArray() As String = Value.Split({"-"}, StringSplitOptions.RemoveEmptyEntries)
                           Select Case DateDependent_strArray.Length
                              Case 1
                                 ScheduleDatumDay1Left = JF_Tools.CTypeTryDefault(Of Date)(Value, JF_DateReset)
                                 If ScheduleDatumDay1Left <> JF_DateReset Then
                                    ResultIsDatePoint = True
                                    ' Only the date parts are compared, so any time on that day
                                    ' matches.
                                    If TimePointCompare_p.Date = ScheduleDatumDay1Left.Date Then
                                       ResultDateOk = True    ' nur wenn ein treffer
                                    End If
                                 End If
                              Case Is > 1
                                 ScheduleDatumDay1Left = JF_Tools.CTypeTryDefault(Of Date)(DateDependent_strArray(0), JF_DateReset)
                                 ScheduleDatumDay2Right = JF_Tools.CTypeTryDefault(Of Date)(DateDependent_strArray(1), JF_DateReset)

                                 If ScheduleDatumDay1Left <> JF_DateReset And ScheduleDatumDay2Right <> JF_DateReset Then
                                    ResultIsDatePoint = False
                                    ' Both ends are included when the parsed dates carry no time
                                    ' of day, since the compare value is cut to its date.
                                    If TimePointCompare_p.Date >= ScheduleDatumDay1Left And TimePointCompare_p.Date <= ScheduleDatumDay2Right Then
                                       ResultDateOk = True    ' nur wenn ein treffer
                                    End If
                                 End If
                           End Select

                        Case "REBOOT"        ' Reboot , auswerten erst, später Ausführen
                           ' RebootDo is cleared at each REBOOT item and set only when the compare
                           ' time lies in the window (wrapping midnight like TS) and the weekday
                           ' already holds. A WD placed after REBOOT has not been evaluated yet.
                           JobClientControl_Obj.RebootDo = False
                           Dim BootTimeSpan_strArray() As String = Value.Split({"-"}, StringSplitOptions.RemoveEmptyEntries)

                           Dim BootTimeL_DT As Date = JF_DateReset
                           Dim BootTimeR_DT As Date = JF_DateReset

                           If BootTimeSpan_strArray.GetUpperBound(0) = 1 Then
                              BootTimeL_DT = JF_Tools.CTypeTryDefault(Of Date)(BootTimeSpan_strArray(0), JF_DateReset)
                              BootTimeR_DT = JF_Tools.CTypeTryDefault(Of Date)(BootTimeSpan_strArray(1), JF_DateReset)
                              ResultIsTimeSpan = True
                              ResultIsDatePoint = False

                              If BootTimeL_DT <> JF_DateReset And BootTimeR_DT <> JF_DateReset Then
                                 If BootTimeL_DT < BootTimeR_DT Then
                                    If TimePointCompare_p.TimeOfDay >= BootTimeL_DT.TimeOfDay And TimePointCompare_p.TimeOfDay <= BootTimeR_DT.TimeOfDay Then
                                       If ResultWeekDayOk Then
                                          JobClientControl_Obj.RebootDo = True
                                       End If
                                    End If
                                 Else
                                    If TimePointCompare_p.TimeOfDay >= BootTimeL_DT.TimeOfDay Or TimePointCompare_p.TimeOfDay <= BootTimeR_DT.TimeOfDay Then
                                       If ResultWeekDayOk Then
                                          JobClientControl_Obj.RebootDo = True
                                       End If
                                    End If
                                 End If
                              End If
                           End If
                     End Select
                  End If
               End If
               ' Checked after every item, so the first item that makes the segment valid ends the
               ' loop. TRW, TWW or other items written after it in that segment are not read.
               ResultScheduldeDateTimeIsValid = ((ResultTimeOk And ResultWeekDayOk And ResultDateOk)) Or JobClientControl_Obj.RebootDo
               If ResultScheduldeDateTimeIsValid Then Exit For
            Next
            If ResultScheduldeDateTimeIsValid Then Exit For
         End If
      Next

      If Not ResultScheduldeDateTimeIsValid Then
         ' Both a failed schedule and a pending reboot force JobExecuteMax to 0. The reboot case
         ' does this even though the method still returns True.
         JobClientControl_Obj.JobExecuteMax = 0
         ScheduleAnalyseComment.AppendLine("No valid time segment found.")
      End If
      If JobClientControl_Obj.RebootDo Then
         JobClientControl_Obj.JobExecuteMax = 0
         ScheduleAnalyseComment.AppendLine("Reboot Do")
      End If
      Return ResultScheduldeDateTimeIsValid

   End Function

   Function ScheduleString_Valid_by_Time(TimePointCompare_p As Date, TimeScheduleString_p As String, TimePointTimeSpann_p As TimeSpan, TRW_WaitTimeForNextServerConnection_DefaultValue_p As Integer, TWW_WaitWaitTime_DefaultValue_p As Integer) As Boolean

      ' A last start of JF_DateReset lies before any window start after 1900, so the first window
      ' always qualifies.
      Return ScheduleString_Valid_by_Time(TimePointCompare_p, JF_DateReset, TimeScheduleString_p, TimePointTimeSpann_p, TRW_WaitTimeForNextServerConnection_DefaultValue_p, TWW_WaitWaitTime_DefaultValue_p)

   End Function
   ''' <summary>
   ''' Marks the result as a time point. It returns True only when CheckIf_DateTimeCompare_IsValid
   ''' accepts the window, which may first be narrowed to a redo slot. Inside a DA range, the
   ''' compare time must also fall in that range and the weekday must already be true.
   ''' </summary>
   Function DateTimeCheckIf_Run(TimePoint_Comp_p As Date, StartLast_p As Date, TimePoint_Left_p As Date, TimePoint_Right_p As Date, ResultWeekDayOk_p As Boolean, ScheduleIsDateSpan_P As Boolean, ScheduleDatumsDay1Left_p As Date, ScheduleDatumsDay2Right_p As Date) As Boolean
      ResultIsTimePoint = True
      ResultIsTimeSpan = False

      ' The date-span bounds run from the left day at the window's start to the right day at the
      ' window's end plus ScheduleTimeSpann.
      ScheduleDatumsDay1Left_p = ScheduleDatumsDay1Left_p.Date.Add(TimePoint_Left_p.TimeOfDay)
      ScheduleDatumsDay2Right_p = ScheduleDatumsDay2Right_p.Date.Add(TimePoint_Right_p.TimeOfDay)
      ScheduleDatumsDay2Right_p = ScheduleDatumsDay2Right_p.Add(Me.ScheduleTimeSpann)

      ' Prüfe bei Date Scheduler, ob es einen Treffer gibt
      If ScheduleIsDateSpan_P Then
         If ScheduleDatumsDay1Left_p <= TimePoint_Comp_p And TimePoint_Comp_p <= ScheduleDatumsDay2Right_p Then
            ResultIsTimeSpan = True
            If ResultWeekDayOk_p Then          ' nur wenn Timerange und dayofWeek ein treffer sind, bereite den Befehl zur Ausführung vor, aber führe ihn nicht hier aus
               ' setzen von Timepoint_p1 und Timepoint_p2 ,  wenn nur ein (Timepoint_p1 oder Timepoint_p2) angegeben wurde
               CalcRedo(DateTimeCompare_p, TimePoint_Left_p, TimePoint_Right_p)

               Return CheckIf_DateTimeCompare_IsValid(StartLast_p, TimePoint_Comp_p, TimePoint_Left_p, TimePoint_Right_p)
            End If
         End If
         ' Inside a DA range, a compare time outside the widened range or a weekday miss rejects
         ' the TP.
         Return False
      End If
      ' setzen von Timepoint_p1 und Timepoint_p2 ,  wenn nur ein (Timepoint_p1 oder Timepoint_p2) angegeben wurde
      CalcRedo(DateTimeCompare_p, TimePoint_Left_p, TimePoint_Right_p)

      Return CheckIf_DateTimeCompare_IsValid(StartLast_p, TimePoint_Comp_p, TimePoint_Left_p, TimePoint_Right_p)

   End Function
   ''' <summary>
   ''' Accepts when the compare time is in [left, right) and the last start is before left. Example:
   ''' slot 09:00-09:15 with last start 09:02 rejects 09:10, while the next slot from 09:30 accepts
   ''' again.
   ''' </summary>
   Function CheckIf_DateTimeCompare_IsValid(StartLast_p As Date, TimePoint_Comp_p As Date, TimePoint_Left_p As Date, TimePoint_Right_p As Date) As Boolean

      If StartLast_p < TimePoint_Left_p And TimePoint_Comp_p >= TimePoint_Left_p And TimePoint_Comp_p < TimePoint_Right_p Then
         Return True
      End If
      Return False
   End Function
   ''' <summary>
   ''' Does nothing when no redo interval is active, so the caller's bounds stay unchanged.
   ''' </summary>
   Public Sub CalcRedo(DateTimeCompare_p As Date, ByRef TimePoint_Left_pr As Date, ByRef TimePoint_Right_pr As Date)
      ' setzen von Timepoint_p1 und Timepoint_p2 ,  wenn nur ein (Timepoint_p1 oder Timepoint_p2) angegeben wurde
      If JobClientControl_Obj.RedoIntervallActiv <> 0 Then

         Dim SecondsLeftSpan As Long = JF_Time_cls.Time_ToSeconds(TimePoint_Left_pr)            ' in seconds
         ' Picks the slot that holds the compare time. If Time_ToSeconds gives seconds of the day,
         ' left 08:00, RedoIntervall 1800 and compare 09:10 give floor(4200/1800)+1 = 3.
         Dim Redo_i As Long = Math.Floor((JF_Time_cls.Time_ToSeconds(DateTimeCompare_p) - SecondsLeftSpan) / JobClientControl_Obj.RedoIntervall) + 1

         ' Slot 3 starts 2 intervals after left: 08:00 + 3600 s = 09:00. The right end is that
         ' start plus ScheduleTimeSpann, not the original right bound.
         Dim Timepoint_p1_n As Date = TimePoint_Left_pr.AddSeconds(JobClientControl_Obj.RedoIntervall * (Redo_i - 1))      '  TimeOfDay;;
         Dim Timepoint_p2_n As Date = Timepoint_p1_n.Add(Me.ScheduleTimeSpann)

         TimePoint_Left_pr = Timepoint_p1_n
         TimePoint_Right_pr = Timepoint_p2_n

      End If
   End Sub

End Class
