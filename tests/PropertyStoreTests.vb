Imports System.ComponentModel
Imports Xunit

Public Class PropertyStoreTests

    Private Class Settings
        Inherits PropertyChangedNotifyingBase

        <DefaultValue("Guest")>
        Public Property UserName As String
            Get
                Return GetValue(Of String)()
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property

        <DefaultValue("5")>
        Public Property Retries As Integer
            Get
                Return GetValue(Of Integer)()
            End Get
            Set(value As Integer)
                SetValue(value)
            End Set
        End Property
    End Class

    <Fact>
    Public Sub Defaults_AChangeEvent_AndAReset()
        Dim settings As New Settings
        Assert.Equal("Guest", settings.UserName)
        Assert.Equal(5, settings.Retries)

        Dim changed As New List(Of String)
        AddHandler settings.PropertyChanged, Sub(sender, e) changed.Add(e.PropertyName)
        settings.UserName = "Ann"
        settings.Retries = 5
        Assert.Equal({"UserName"}, changed)
        Assert.Equal("UserName=Ann", settings.ToString)

        settings.ResetPropertyToDefaultValue("UserName")
        Assert.Equal("Guest", settings.UserName)
        Assert.Equal({"UserName", "UserName"}, changed)
    End Sub

End Class
