Public Class SupportWindRefElevTests
    ' The baseplate sits at the lowest support; with none, at the 9E+99 sentinel.
    <Fact>
    Public Sub Supports_Find_The_Baseplate_Elevation()
        Dim Supports As New clsSupport_Collection
        Assert.Equal(9.0E+99, Supports.FindBaseplateEl())
        Supports.Add("Guide", 50, 1, 0, 1, 0, 0, 0)
        Supports.Add("Base", 10, 1, 1, 1, 1, 1, 1)
        Assert.Equal(10, Supports.FindBaseplateEl())
        Assert.Equal(New Object() {50.0, 10.0}, Supports.Arraylist_Elev().ToArray())
        Assert.Same(Supports(1), Supports.Clone()(1))           ' the clone shares the supports
    End Sub

    ' An entry's total is its six areas; the report bands run down to the next entry
    ' (40 -> 10 -> 0), so the total area is 2.75 * 30 + 1 * 10 = 92.5.
    <Fact>
    Public Sub Wind_Areas_Total_And_Report()
        Dim Areas As New clsWindArea_Collection
        Areas.Add(40, 2, 0.5, 0.25, 0, 0, 0, 0.7, 0.7, 1.2, 0, 1.2)
        Areas.Add(10, 1, 0, 0, 0, 0, 0, 0.7, 0.7, 1.2, 0, 1.2)
        Assert.Equal(2.75, Areas(0).Total())
        Assert.Equal(2 * 3.75, Areas.Total(2))
        Assert.Matches("Total +3.00( +[0-9.]+){3} +92\.50", Areas.RTBOutput("ASCE 7-10", "ENGLISH", New clsTOC_Collection).Text)
        Areas.Setup(3)
        Assert.Equal(3, Areas.Count)
        Assert.Equal(0, Areas.Total())
    End Sub

    ' A chair adds Cf_LandP * OD - Cf_Riser * stack OD (1.2 * 5 - 0.7 * 4 ft) to the element at
    ' the gusset top (Hg 12 in = 1 ft); a plain single baseplate adds nothing.
    <Theory>
    <InlineData(BP_Type_ChairCont, 3.2)>
    <InlineData(BP_Type_Single, 0)>
    Public Sub Baseplate_Wind_Area_Goes_Into_Attachments(Type As String, Attach As Double)
        Dim Elems As New clsRisElem_Collection
        For Each Top In {20, 1}
            Dim E = RiserElementTests.Elem(Top, 4)
            E.WindAreas = New clsWindArea With {.Cf_Riser = 0.7, .Cf_LandP = 1.2}
            Elems.Add(E)
        Next
        Dim BP As New clsBaseplate With {.Type = Type, .OD = 60, .Hg = 12}
        Dim Out = BP.WindArea(Elems, New clsRefElevs, "ENGLISH")
        Assert.Equal(Attach, Elems(1).WindAreas.Attach, 9)
        Assert.Equal(0, Elems(0).WindAreas.Attach)
        Assert.Contains("Attachment", ReportText(Out))
        Assert.Equal({0.7, 1.2}, {Value(Out, "Cf_Riser"), Value(Out, "Cf_LandP")})
    End Sub

    ' Plant elevations put the base at grade + base distance.
    <Theory>
    <InlineData(True, 362.5)>
    <InlineData(False, 0)>
    Public Sub Reference_Elevations(Plant As Boolean, Adj As Double)
        Dim Ref As New clsRefElevs
        Ref.SetAll(35, 0, 327.5, Plant)
        Assert.Equal(Adj, Ref.Elev_Adj())
        Assert.Equal(Adj + 10, Ref.ElevAdj(10))
        Assert.Equal(Adj, CDbl(Ref.Generate_Output()(2).Value))
        Assert.EndsWith(Adj.ToString("0.0") & " ft", Ref.Elev_Adj_Note("ENGLISH"))
    End Sub
End Class
