Imports System.ComponentModel
Imports Xunit

Public Class PropertyStoreTests

    <Fact>
    Public Sub Defaults_AChangeEvent_AndAReset()
        Dim job As New Job
        ' Initial values come from the DefaultValue attributes; Retries gets its Integer 5 from
        ' the string "5".
        Assert.Equal("Guest", job.UserName)
        Assert.Equal(5, job.Retries)

        Dim changed As New List(Of String)
        AddHandler job.PropertyChanged, Sub(sender, e) changed.Add(e.PropertyName)
        job.UserName = "Ann"
        ' Assigning the value a property already holds raises no PropertyChanged, so only UserName
        ' is recorded.
        job.Retries = 5
        Assert.Equal({"UserName"}, changed)

        job.ResetPropertyToDefaultValue("UserName")
        Assert.Equal("Guest", job.UserName)
        ' Resetting UserName raises its own change and, through ResetAlso("Retries"), one for
        ' Retries, although Retries already holds 5.
        Assert.Equal({"UserName", "UserName", "Retries"}, changed)
    End Sub

    ''' <summary>
    ''' Each property keeps its value through GetValue and SetValue of the base class, and its
    ''' attributes control defaults, linked resets and the ToString output that the tests check.
    ''' </summary>
    Private Class Job
        Inherits PropertyChangedNotifyingBase

        ''' <summary>
        ''' The constant makes the default today's date, and the next property's constant makes it
        ''' yesterday, as the later date assertion shows.
        ''' </summary>
        <DefaultValue(GetType(DateTime), DefaultDateValueToday)>
        Public Property RunDate As Date
            Get
                Return GetValue(Of Date)()
            End Get
            Set(value As Date)
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' Since is marked with ToStringSettings(True), and none of the ToString results in these
        ''' tests include it.
        ''' </summary>
        <DefaultValue(GetType(DateTime), DefaultDateValueYesterday), ToStringSettings(True)>
        Public Property Since As Date
            Get
                Return GetValue(Of Date)()
            End Get
            Set(value As Date)
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' ToString labels this value "User" and cuts it to 3 characters, so "ANNABEL" shows as
        ''' "ANN".
        ''' </summary>
        <DefaultValue("Guest"), ResetAlso("Retries"), ToStringSettings("User", MaxValueStringLength:=3)>
        Public Property UserName As String
            Get
                Return GetValue(Of String)()
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' ExcludeFromResetToDefaultValue keeps Retries out of a reset of all properties.
        ''' ResetAlso("UserName") and UserName's ResetAlso("Retries") point at each other.
        ''' </summary>
        <DefaultValue("5"), ExcludeFromResetToDefaultValue, ResetAlso("UserName"), ToStringSettings(False, True)>
        Public Property Retries As Integer
            Get
                Return GetValue(Of Integer)()
            End Get
            Set(value As Integer)
                SetValue(value)
            End Set
        End Property

        <ToStringSettings(True)>
        Public Property Note As String
            Get
                Return GetValue(Of String)()
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property

        Public Property Active As Boolean
            Get
                Return GetValue(Of Boolean)()
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property
    End Class

    <Fact>
    Public Sub Events_ReplaceOrCancelValuesAndResetsFollowTheirAttributes()
        Dim job As New Job
        Assert.Equal({Today, Today.AddDays(-1)}, {job.RunDate, job.Since})
        ' At start only Retries appears, as "Retries=5"; the other properties hold their defaults
        ' and do not show.
        Assert.Equal("Retries=5", job.ToString)

        ' Before Note has been set, the getter returns the value supplied by this handler; once
        ' "set" is stored, the stored value is read back.
        AddHandler job.PropertyValueGet, Sub(sender, e) If e.PropertyName = "Note" Then e.Value = "proxy"
        AddHandler job.PropertyValueSet,
            Sub(sender, e)
                ' A set handler can rewrite the incoming value, so the stored name is upper case.
                If e.PropertyName = "UserName" Then e.NewValue = CStr(e.NewValue).ToUpper
                ' Setting Cancel drops the assignment: -1 leaves Retries at 5 and raises no change
                ' event.
                If e.PropertyName = "Retries" Then e.Cancel = CInt(e.NewValue) < 0
            End Sub
        Dim changes As New List(Of String)
        AddHandler job.PropertyValueChanged, Sub(sender, e) changes.Add(e.PropertyName & ":" & CStr(e.OldValue) & ">" & CStr(e.NewValue))

        Assert.Equal("proxy", job.Note)
        job.Note = "set"
        Assert.Equal("set", job.Note)
        job.UserName = "annabel"
        job.Retries = -1
        job.Retries = 2
        job.Active = True
        ' A Nothing old value becomes "" through CStr, so Note's entry has nothing before ">". The
        ' cancelled -1 has no entry.
        Assert.Equal({"Note:>set", "UserName:Guest>ANNABEL", "Retries:5>2", "Active:False>True"}, changes)
        ' Active is a Boolean and shows by its name only, with no "=True". Note is marked with
        ' ToStringSettings(True) and does not appear.
        Assert.Equal("User=ANN; Retries=2; Active", job.ToString)

        job.ResetAllPropertiesToDefafaultValue()
        ' The reset default "Guest" still goes through the set handler, so it becomes "GUEST".
        ' Retries is excluded and stays 2, and Active returns to False.
        Assert.Equal({"GUEST", "2", "False"}, {job.UserName, job.Retries.ToString, job.Active.ToString})
        Assert.Null(job.Note)
        job.Retries = 9
        job.ResetPropertyToDefaultValue("UserName")
        ' A reset that comes through UserName's ResetAlso still resets Retries to 5, even though
        ' Retries is excluded from resetting all properties.
        Assert.Equal(5, job.Retries)

        changes.Clear()
        job.RaisePropertyChangedForAllProprties()
        ' There is one change event for each of the six properties of Job.
        Assert.Equal(6, changes.Count)
    End Sub

    <Fact>
    Public Sub Equality_FollowsTheCurrentValues()
        Dim first As New Job, second As New Job
        ' Equality compares the current property values, so two fresh instances are equal and
        ' share a hash code.
        Assert.True(first = second)
        Assert.Equal(first.GetHashCode, second.GetHashCode)
        second.Retries = 6
        Assert.True(first <> second)
        Assert.False(first.Equals(Nothing))
        first.Retries = 6
        Assert.True(first.Equals(second))
        Assert.Equal(first.GetHashCode, second.GetHashCode)
    End Sub

End Class
