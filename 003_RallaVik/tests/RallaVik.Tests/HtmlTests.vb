Imports RallaVik.ValretroHtml
Imports RallaVik.ValretroOutput
Imports RallaVik.ValretroUnits

Public Class HtmlTests
    Private SB As New StringBuilder, HtIndex As New Hashtable, Ht As New Hashtable, HtCount As New Hashtable, HtValue As New StringBuilder

    Private Sub Render(Out As clsOutput_Collection, Optional TOC As clsTOC_Collection = Nothing)
        Out.HTMLAdd("ENGLISH", If(TOC, New clsTOC_Collection), SB, HtIndex, Ht, HtCount, HtValue)
    End Sub

    <Fact>
    Public Sub Writes_Report_As_Html_Page()
        Dim Out As New clsOutput_Collection
        Out.AddHdr("T", "Title", "")
        Out.AddLine("abc")
        Render(Out)
        Dim Path = IO.Path.GetTempFileName
        Out.HTMLCreate(Path, SB)
        Dim Html = File.ReadAllText(Path).TrimEnd
        Assert.StartsWith("<!DOCTYPE html>", Html)
        Assert.EndsWith("</body></html>", Html)
        Assert.Matches("<div id=""Title""[^>]*><B>(&nbsp;){4}Title</B></div><pre [^>]*>(&nbsp;){4}abc</pre>", Html)
        Assert.Equal("&nbsp;&nbsp;&nbsp;", HtmlSpace(2))
    End Sub

    <Fact>
    Public Sub Empty_Report_Writes_No_File()
        Dim Path = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString & ".html")
        Call New clsOutput_Collection().HTMLCreate(Path, New StringBuilder("  "))
        Assert.False(File.Exists(Path))
    End Sub

    <Fact>
    Public Sub Sections_Keep_Their_Order_Text_And_Line_Counts()
        Dim Out As New clsOutput_Collection, TOC As New clsTOC_Collection
        Out.AddHdr("A", "Shell", "") : Out.AddLine("s1") : Out.AddLine("s2")
        Out.AddHdr("B", "Head", "", "PASS") : Out.AddLine("h1")
        Render(Out, TOC)
        Assert.Equal("Shell", HtIndex("0"))
        Assert.Equal("Head", HtIndex("1"))
        Assert.DoesNotContain("h1", Ht("Shell").ToString)
        Assert.Equal(3, HtCount("Shell"))
        Assert.Matches("s1.*s2.*Head.*h1", SB.ToString)
        Assert.Equal({"A", "B"}, TOC.Cast(Of clsTOC).Select(Function(E) E.TOC))
        Assert.Equal("PASS", TOC(1).Result)
    End Sub

    <Fact>
    Public Sub Duplicate_Section_Title_Is_Reported()
        Dim Out As New clsOutput_Collection
        Out.AddHdr("A", "Shell", "") : Out.AddLine("first")
        Out.AddHdr("B", "Shell", "") : Out.AddLine("second")
        Assert.Equal({"Duplicate Title"}, Dialogs.Closed(Sub() Render(Out)))
        Assert.Equal(1, Ht.Count)
        Assert.Equal(2, HtIndex.Count)
    End Sub

    <Theory>
    <InlineData(HtmlFontMedium)>
    <InlineData(HtmlFontSmall)>
    <InlineData(HtmlFontHdr)>
    <InlineData(HtmlFontTitle)>
    <InlineData(HtmlFontNormBold)>
    <InlineData(HtmlFontNormUnderline)>
    Public Sub Each_Font_Writes_Its_Text_In_A_Closed_Block(FontName As String)
        SB_Norm_Line(SB, HorizontalAlignment.Left, "abc", Ht, HtValue, FontName)
        Assert.Matches("^<pre [^>]*>(<[BIU]>|<table><tr><td><U>)*(&nbsp;){4}abc(</[BIU]>|</U></td></tr></table>)*</pre></br>$", HtValue.ToString)
    End Sub

    <Theory>
    <InlineData("Unit_Unity", 1.0, "Green")>
    <InlineData("Unit_Unity", 1.001, "Red")>
    <InlineData("Unit_Difference", 0, "Green")>
    <InlineData("Unit_Difference", -0.1, "Red")>
    <InlineData("Unit_Len", -0.1, "Black")>
    Public Sub Check_Rows_Are_Coloured_By_Their_Limit(Name As String, Value As Double, Colour As String)
        SB_Param_Desc_Units(SB, "C", "Check", Value, UnitsTests.U(Name), "ENGLISH", Ht, HtValue)
        Assert.StartsWith("<pre Style=""color:" & Colour & ";", HtValue.ToString)
    End Sub

    <Fact>
    Public Sub Table_Pads_Short_Headers_And_Labels_A_Zero_Total()
        Dim T As New RallaVik.ValretroTables.clsTableData
        T.SetAll("", "", "", 0, 60, RallaVik.ValretroGeneral.HtmlFont_Normal, RallaVik.ValretroGeneral.HtmlFont_Normal, True, True, False)
        T.Cols.AddCol("Top", "Mid", "Low", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {1.0, 0.0}, "ENGLISH", "ENGLISH")
        T.Cols.AddCol("Load", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {2.0, 3.0}, "ENGLISH", "ENGLISH")
        T.Cols.AddCol(New ArrayList From {"Ext", "", "", ""}, Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {4.0, 0.0}, "ENGLISH", "ENGLISH")
        T.HTML_Table_Create(Nothing, HtIndex, Ht, HtCount, HtValue, SB)
        Assert.Contains("Low", HtValue.ToString)
        Assert.Matches("<pre> *Total +3\.0000 *</pre>", HtValue.ToString)
    End Sub

    <Fact>
    Public Sub Table_Rows_Are_Coloured_And_Its_Result_Listed()
        Dim T As New RallaVik.ValretroTables.clsTableData
        T.SetAll("TT", "Ring Checks", "", 0, 60, RallaVik.ValretroGeneral.HtmlFont_Normal, RallaVik.ValretroGeneral.HtmlFont_Normal, True, False, True)
        T.Cols.AddCol("UR", Unit_Unity, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {0.8, 1.2}, "ENGLISH", "ENGLISH")
        Dim Out As New clsOutput_Collection, TOC As New clsTOC_Collection
        Out.AddHdr("A", "Rings", "")
        Out.AddTable(T)
        Render(Out, TOC)
        Assert.Matches("color:Green;[^>]*><pre> *0\.800 *</pre>", SB.ToString)
        Assert.Matches("color:Red;[^>]*><pre> *1\.200 *</pre>", SB.ToString)
        Assert.Equal("FAIL", TOC(1).Result)
    End Sub
End Class
