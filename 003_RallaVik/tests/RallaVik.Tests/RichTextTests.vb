' Renders report items, single parameter rows and tables into a WinForms RichTextBox, then checks
' the visible text, the colour of unity ratios and the entries written to the table of contents.
' Each colour test renders first and then uses ColorOf to find the figure as it was formatted.
Imports RallaVik.ValretroGeneral
Imports RallaVik.ValretroOutput
Imports RallaVik.ValretroRTB
Imports RallaVik.ValretroTables
Imports RallaVik.ValretroUnits

Public Class RichTextTests
    ''' <summary>
    ''' Selects the first occurrence of Text and returns the selection colour as ARGB, so it can be
    ''' compared with Color.Green or Color.Red.
    ''' </summary>
    Private Shared Function ColorOf(Box As RichTextBox, Text As String) As Integer
        Box.Select(Box.Text.IndexOf(Text), Text.Length)
        Return Box.SelectionColor.ToArgb
    End Function

    <Fact>
    Public Sub Renders_Report_With_Units_And_Collects_Contents()
        Dim Out As New clsOutput_Collection
        Out.AddHdr("T1", "Shell Check", "")
        Out.AddLine("Hello")
        Out.Add("t", "Thk", 0.5, "ENGLISH", Unit_Len)
        Dim TOC As New clsTOC_Collection, Box As New RichTextBox
        ' Rendering in METRIC turns the 0.5 in thickness into 12.7 mm, and the header's key T1
        ' becomes the first contents entry.
        Out.RTBAdd("METRIC", TOC, Box)
        Assert.Contains("Shell Check", Box.Text)
        Assert.Equal("    Hello", Box.Lines(1))                  ' each report line ends in a line break
        Assert.Matches("^    t += Thk += 12\.7 mm$", Box.Lines(2))
        Assert.Equal("T1", TOC(0).TOC)
        ' Width 5 with 2 decimals gives an 8-character field, padded on the left, with 12.345
        ' rounded to 12.35.
        Assert.Equal("   12.35", FmtStr(12.345, 5, 2))
    End Sub

    <Theory>
    <InlineData(1.0, "1.000", "Green")>
    <InlineData(1.001, "1.001", "Red")>
    <InlineData(-0.5, "-0.500", "Green")>
    Public Sub Unity_Row_Turns_Red_Only_Above_One(Ratio As Double, Shown As String, Colour As String)
        Dim Box As New RichTextBox
        RTB_Param_Desc_Units(Box, "UR", "Ratio", Ratio, Unit_Unity, "ENGLISH")
        Assert.Equal(Color.FromName(Colour).ToArgb, ColorOf(Box, Shown))
    End Sub

    <Theory>
    <InlineData("ENGLISH", "1.0000", "in")>
    <InlineData("METRIC", "25.4", "mm")>
    Public Sub Table_Shows_Column_Units_And_Colours_Rows_By_Result(Units As String, Shown As String, Label As String)
        Dim T As New clsTableData
        T.SetAll("TT", "Ring Checks", "", 0, 60, Font_Normal, Font_Normal, True, False, True)
        T.Cols.AddCol("L", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {1.0, 2.0}, "ENGLISH", Units)
        T.Cols.AddCol("UR", Unit_Unity, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {0.8, 1.2}, "ENGLISH", Units)
        T.AddNote("From the stress table")
        Dim TOC As New clsTOC_Collection
        Dim Box = T.Table_Create(TOC)
        Assert.Contains("Ring Checks", Box.Text)
        Assert.Matches("\b" & Label & "\b", Box.Text)
        Assert.Contains(Shown, Box.Text)
        Assert.Contains("1. From the stress table", Box.Text)
        Assert.Equal(Color.Green.ToArgb, ColorOf(Box, "0.800"))
        Assert.Equal(Color.Red.ToArgb, ColorOf(Box, "1.200"))
        Assert.Equal("FAIL", TOC(0).Result)
    End Sub

    <Fact>
    Public Sub Table_Pads_Short_Headers_And_Labels_A_Zero_Total()
        Dim T As New clsTableData
        T.SetAll("", "", "", 0, 60, Font_Normal, Font_Normal, True, True, False)
        T.Cols.AddCol("Top", "Mid", "Low", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {1.0, 0.0}, "ENGLISH", "ENGLISH")
        T.Cols.AddCol("Load", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {2.0, 3.0}, "ENGLISH", "ENGLISH")
        T.Cols.AddCol(New ArrayList From {"Ext", "", "", ""}, Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {4.0, 0.0}, "ENGLISH", "ENGLISH")
        Dim Box = T.Table_Create(Nothing)
        Assert.Contains("Low", Box.Text)
        Assert.Matches("Total +3\.0000 *$", Box.Text.TrimEnd)
    End Sub

    <Fact>
    Public Sub Table_Without_Headers_Still_Colours_Its_First_Rows()
        Dim T As New clsTableData
        ' With this SetAll call there are no header rows, yet the single 1.2 ratio is still shown
        ' in red.
        T.SetAll("", "", "", 0, 60, Font_Normal, Font_Normal, False, False, False, False)
        T.Cols.AddCol("UR", Unit_Unity, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {1.2}, "ENGLISH", "ENGLISH")
        Assert.Equal(Color.Red.ToArgb, ColorOf(T.Table_Create(Nothing), "1.200"))
    End Sub

    <Fact>
    Public Sub Formats_Zero_With_Its_Digit_And_Keeps_The_Sign_In_Scientific()
        Assert.Equal("    0.00", FmtStr(0, 5, 2))
        Assert.StartsWith("-", FmtStr(-12345, 8, 0))
    End Sub

    <Fact>
    Public Sub Weight_Line_Is_Written_And_Listed_In_Contents()
        Dim Out As New clsOutput_Collection
        ' The weight line shows weight in lb and the COG elevation to one decimal, and its
        ' contents entry is indented four spaces; Add2Col puts two parameters with their units on
        ' one line.
        Out.AddWtCog("Tank", 1234, 10, Nothing)
        Out.Add2Col("Wt", 2000, Unit_Wt, "COG", 12.5, Unit_Elev, "ENGLISH")
        Dim TOC As New clsTOC_Collection, Box As New RichTextBox
        Out.RTBAdd("ENGLISH", TOC, Box)
        Assert.Contains("Tank: (Wt = 1234 lb, El COG = 10.0)", Box.Text)
        Assert.Matches("Wt += 2000 lb +COG += 12\.5 ft", Box.Text)
        Assert.Equal("    Tank", TOC(0).TOC)
    End Sub
End Class
