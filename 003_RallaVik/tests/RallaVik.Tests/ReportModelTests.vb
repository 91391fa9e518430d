' Checks the report item collection: values keep the unit system they were entered in and are
' converted on read, a blank line takes a slot of its own, the summary collection keeps only the
' largest ratio for each description, and a cloned collection can be changed without touching its
' source.
Imports RallaVik.ValretroOutput
Imports RallaVik.ValretroUnits

Public Class ReportModelTests
    <Fact>
    Public Sub Collects_Items_With_Values_In_Either_System()
        Dim Out As New clsOutput_Collection
        Out.Add("t", "Thk", 0.5, "ENGLISH", Unit_Len)
        Out.AddBlank()
        Assert.Equal(2, Out.Count)
        ' 0.5 entered in ENGLISH as a length reads back in METRIC as 0.5 × 25.4 = 12.7, both as a
        ' number and as formatted text.
        Assert.Equal(12.7, CDbl(Out(0).GetValue("METRIC")), 10)
        Assert.Equal("12.7", Out(0).GetValueFormat("METRIC"))
        Assert.Equal(OutputType_BlankLine, Out(1).OutputType)
    End Sub

    <Theory>
    <InlineData("METRIC", "Unit_Len", 25.4, "ENGLISH", 1.0)>
    <InlineData("ENGLISH", "Unit_None2", 5, "METRIC", 5)>
    <InlineData("METRIC", "Unit_Len", 3, "METRIC", 3)>
    Public Sub Value_Is_Converted_Only_Between_Different_Systems(UnitsIn As String, Name As String, Value As Double, UnitsOut As String, Expected As Double)
        Dim Out As New clsOutput_Collection
        Out.Add("p", "d", Value, UnitsIn, UnitsTests.U(Name))
        Assert.Equal(Expected, CDbl(Out(0).GetValue(UnitsOut)), 5)
    End Sub

    <Fact>
    Public Sub Summary_Keeps_The_Governing_Ratio_Per_Description()
        ' Four ratios under two descriptions leave two entries; Shell keeps its first slot but
        ' takes load case 2's ratio of 0.8.
        Dim S As New clsOutSummaryCollectiontion
        S.Add(1, "Shell", 0.5)
        S.Add(2, "Shell", 0.8)
        S.Add(3, "Shell", 0.6)
        S.Add(4, "Base", 0.3)
        Assert.Equal(2, S.Count)
        Assert.Equal(2, S(0).Load_Case)
        Assert.Equal(0.8, S(0).Unity_Ratio)
    End Sub

    <Fact>
    Public Sub Clone_Is_Independent_And_Keeps_The_Result()
        Dim Out As New clsOutput_Collection
        Out.Add("t", "Thk", 0.5, "ENGLISH", Unit_Len)
        Out.AddOut(Out(0).Clone)
        Out.Result = "FAIL"
        Dim Copy = Out.Clone
        Copy(0).Value = 2.0
        Assert.Equal(1, Out.Count)
        Assert.Equal(0.5, Out(0).Value)
        Assert.Equal("FAIL", Copy.Result)
    End Sub
End Class
