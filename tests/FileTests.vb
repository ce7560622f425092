Imports System.IO
Imports Xunit

Public Class FileTests

    Private Shared Function PathOf(ParamArray parts As String()) As String
        Return String.Join(Path.DirectorySeparatorChar, parts)
    End Function

    <Fact>
    Public Sub ParsePath_GivesThePartsAndReplacesTheTopFolderOfAFileAndOfAFolder()
        Dim file = PathOf("", "data", "old", "f.tar.gz")
        Assert.Equal(PathOf("", "data", "old"), JF_ToolsFile.ParsePath_DP(file))
        Assert.Equal("f.tar", JF_ToolsFile.ParsePath_N(file))
        Assert.Equal(".gz", JF_ToolsFile.ParsePath_E(file))
        Assert.Equal("f.tar.gz", JF_ToolsFile.ParsePath_NE(file))
        Assert.Equal(PathOf("", "data", "old", "f.tar"), JF_ToolsFile.ParsePath_DPN(file))
        Assert.Equal(PathOf("old", "f.tar.gz"), JF_ToolsFile.ParsePath_PTopNE(file))

        Assert.Equal(PathOf("", "data", "new", "f.tar.gz"), JF_ToolsFile.ParsePath_PTopReplace(file, "new"))
        Assert.Equal(PathOf("", "data", "new"), JF_ToolsFile.ParsePath_PTopReplace(PathOf("", "data", "old", ""), "new"))
        Assert.Equal(PathOf("", "data", "new"), JF_ToolsFile.ParsePath_PTopReplace(PathOf("", "data", "old"), "new"))
    End Sub

End Class
