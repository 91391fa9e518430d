Imports RallaVik.Valretro_Version

Public Class VersionTests
    <Fact>
    Public Sub Packs_Version_And_Builds_Strings_And_Title()
        Dim V As New clsVersion
        ' SetVer packs the four parts as 1000, 100, 10 and 1 times each part: 1,0,0,2 gives 1002.
        ' VerString shows that number plainly and VerNum_String dotted.
        V.SetVer(1, 0, 0, 2, #1/15/2020#)
        Assert.Equal(1002, V.VerNum)
        Assert.Equal("1002", V.VerString)
        Assert.Equal("1.0.0.2", V.VerNum_String)
        Assert.Equal("v1.0.0.2", V.VerStringFull)
        ' The demo flag prefixes "**DEMO** " to the title.
        Assert.Equal("**DEMO** X v1002", V.SoftwareTitle("X", True))
        Assert.Equal("X v1002", V.SoftwareTitle("X", False))
    End Sub

    <Theory>
    <InlineData(2, 3, 1, 4, 2314)>
    <InlineData(1, 10, 0, 0, 2000)>
    <InlineData(2, 0, 0, 0, 2000)>
    Public Sub Packs_Parts_Into_One_Number(V1 As Integer, V2 As Integer, V3 As Integer, V4 As Integer, Packed As Integer)
        Dim V As New clsVersion
        V.SetVer(V1, V2, V3, V4, Date.Today)
        Assert.Equal(Packed, V.VerNum)
    End Sub
End Class
