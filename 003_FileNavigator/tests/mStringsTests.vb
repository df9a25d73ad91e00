Imports Xunit

Public Class mStringsTests

    <Fact>
    Public Sub PathFunctionsFollowTheirDocumentedExamples()
        ' Drive nodes map to their letter, so "Local Disk (C:)\Windows" becomes "C:\Windows\"; a
        ' leading "Desktop" or "My Computer" is dropped.
        Assert.Equal("C:\Windows\", GetUNCExplorerPath("My Computer\Local Disk (C:)\Windows"))
        Assert.Equal("C:\", GetUNCExplorerPath("Desktop\My Computer\Local Disk (C:)"))
        Assert.Equal("Z:\Docs\", GetUNCExplorerPath("My Network Drives\Data (Z:)\Docs"))
        ' A share written in parentheses becomes its UNC path; a computer node without a share
        ' keeps its display path plus a backslash.
        Assert.Equal("\\HOST\share\", GetUNCExplorerPath("Desktop\My Network Drives\HOST\(\\HOST\share)"))
        Assert.Equal("Desktop\My Network Drives\HOST\", GetUNCExplorerPath("Desktop\My Network Drives\HOST"))
        ' Nodes that are not folders map to "".
        Assert.Equal("", GetUNCExplorerPath("Desktop\Recycle Bin"))
        Assert.Equal("", GetUNCExplorerPath("Desktop\My Computer"))

        Assert.Equal("C:\Windows\", StripUNCExtension("C:\Windows\System32"))
        Assert.Equal("C:\", StripUNCExtension("C:\"))
        Assert.Equal("System32", ftnGetUNCExtension("C:\Windows\System32\"))
        Assert.Equal("plain", ftnGetUNCExtension("plain"))
        Assert.Equal("Windows\System32", CDInserted("D:\Windows\System32"))
        Assert.Equal("", CDInserted("nothing"))
        ' "¬" separates the path before a rename from the path after it.
        Assert.Equal("C:\old", GetUNCRenameBefAftPaths("C:\old¬C:\new", "FIRST_PART"))
        Assert.Equal("C:\new", GetUNCRenameBefAftPaths("C:\old¬C:\new", "SECOND_PART"))
        Assert.Equal("", GetUNCRenameBefAftPaths("C:\old¬C:\new", "OTHER"))
    End Sub
End Class
