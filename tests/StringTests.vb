Imports Xunit

Public Class StringTests

    <Fact>
    Public Sub ObjectText_FillsTheLabelWithDotsOrCutsIt()
        Assert.Equal("Start...: 5", JF_ToolsString.StringFormatForOutput.ObjectText("Start", 5, 10))
        Assert.Equal("A very ~: x", JF_ToolsString.StringFormatForOutput.ObjectText("A very long label", "x", 10))
        Assert.Equal("Empty...: ", JF_ToolsString.StringFormatForOutput.ObjectText("Empty", Nothing, 10))
    End Sub

End Class
