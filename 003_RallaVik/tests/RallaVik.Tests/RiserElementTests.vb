''' <summary>
''' Checks the riser element's tube section properties, with OD in feet and wall in inches. It also
''' covers the corroded and hot values chosen by the Boolean argument, the rectangle override
''' switched on by Use_Composite, and the collection's lookups, averages and report by elevation.
''' Elem builds every element here and is shared with the stiffening-ring tests, so its material
''' values feed both.
''' </summary>
Public Class RiserElementTests
    ' OD (ft), thickness and corrosion allowance (in); hot and cold E, Fy and alpha differ.
    Friend Shared Function Elem(Elev As Double, OD As Double, Optional Thk As Double = 0.5, Optional CA As Double = 0) As clsRisElem
        Elem = New clsRisElem
        ' Each hot/cold pair is passed with the value the True flag returns first: E(True) reads
        ' 27,000,000, Fy(True) 30,000, Allow(True) 18,000 and Temp(True) 500.
        Elem.SetAll(Elev, OD, Thk, CA, 490, 30000, 36000, 27000000.0, 29000000.0, 0.0000065, 0.0000063, 18000, 20000, 500, 70, 70, 0, 1, 1, OD, Nothing, "SA-36", "OD")
    End Function

    <Fact>
    Public Sub Tube_Section_Properties()
        Dim E = Elem(20, 10)
        ' OD 10 ft is 120 in, and a 0.5 in wall leaves 119 in inside, so the area is pi/4 (120² −
        ' 119²) = pi/4 × 239.
        Assert.Equal(Math.PI / 4 * 239, E.Area(False), 6)                     ' 187.71 in²
        Assert.Equal(Math.PI / 64 * 6826079, E.MomOfInertia(False), 3)        ' 335,074.6 in⁴
        Assert.Equal(Math.PI / 64 * 6826079 / 60, E.SecMod(False), 4)          ' 5,584.6 in³
        ' A tube's plastic modulus is (D³ − d³) / 6 = (1,728,000 − 1,685,159) / 6.
        Assert.Equal(42841 / 6, E.Zplastic(False), 6)                           ' 7,140.2 in³
        ' 120² + 119² = 28,561 = 169², so the radius is exactly 169 / 4.
        Assert.Equal(42.25, E.RadOfGyration(False), 9)                         ' √((120² + 119²) / 16)
        Assert.Equal(2 * Math.PI / 64 * 6826079, E.PolarMomofInertia(False), 3)
        ' Area in in² times 490 lb/ft³ over 144 in²/ft² gives weight per foot.
        Assert.Equal(Math.PI / 4 * 239 * 490 / 144, E.WtUni(False), 6)        ' 638.7 lb/ft
        ' ID is in feet: two 0.5 in walls make 1 in, or 1/12 ft.
        Assert.Equal(10 - 1 / 12, E.ID(False), 9)
    End Sub

    <Fact>
    Public Sub Corroded_Hot_And_Cold_Variants()
        Dim E = Elem(20, 10, 0.5, 0.125)
        ' Corrosion comes off the inside only: the wall drops to 0.375 in, the OD stays 120 in and
        ' the bore grows to 119.25 in.
        Assert.Equal(Math.PI / 4 * (14400 - 119.25 ^ 2), E.Area(True), 6)     ' 140.93 in²
        Assert.Equal(0.375, E.Thick(True))
        Assert.Equal(10 - 0.75 / 12, E.ID(True), 9)
        Assert.Equal({27000000.0, 29000000.0, 30000, 36000, 18000, 20000, 500, 70}, {E.E(True), E.E(False), E.Fy(True), E.Fy(False), E.Allow(True), E.Allow(False), E.Temp(True), E.Temp(False)})
        E.Leff = 240
        ' The second argument multiplies Leff, so slenderness here is 2 × 240 over the corroded
        ' radius of gyration.
        Assert.Equal(2 * 240 / E.RadOfGyration(True), E.Slenderness(True, 2), 9)
    End Sub

    ' With Use_Composite the rectangles replace the tube: a 2 x 2 bar gives A 4, I 4/3, S 4/3,
    ' and Zplastic keeps the tube's plastic-to-elastic ratio; the polar moment stays the tube's.
    <Fact>
    Public Sub Composite_Rectangles_Replace_The_Tube()
        Dim E = Elem(20, 10)
        E.Composite_Uncorroded.AddRect("Bar", 2, 2, 0, 0)
        E.Use_Composite = True
        Assert.Equal(4, E.Area(False), 9)
        Assert.Equal(4 / 3, E.MomOfInertia(False), 9)
        Assert.Equal(4 / 3, E.SecMod(False), 9)
        Assert.Equal(Math.Sqrt(1 / 3), E.RadOfGyration(False), 9)
        Assert.Equal(42841 / 6 * (4 / 3) / (Math.PI / 64 * 6826079 / 60), E.Zplastic(False), 9)
        Assert.Equal(2 * Math.PI / 64 * 6826079, E.PolarMomofInertia(False), 3)
    End Sub

    <Fact>
    Public Sub Collection_Lookups_And_Output_Table()
        Dim Elems As New clsRisElem_Collection
        Elems.Add(Elem(100, 8)) : Elems.Add(Elem(60, 10))
        Assert.Equal(60, Elems.ElBot(Elems(0)))
        Assert.Equal(40, Elems.RisLen(Elems(0)))
        Assert.Same(Elems(1), Elems.FindElem(60))
        Assert.Same(Elems(1), Elems.FindElem_ElBot(0))
        Assert.Equal(1, Elems.FindIndex(55))                    ' no match: the base element
        Assert.Equal(8, Elems.Find_OD(70, False))
        Assert.Equal(10, Elems.Find_OD(60, False))              ' a joint belongs to the element below
        ' Length-weighted over the stack: (8 × 40 + 10 × 60) / 100 = 9.2.
        Assert.Equal(9.2, Elems.AvgOD(Avg_WholeStack, DiaType_OD), 9)
        Assert.Equal(100, Elems.StackHt())
        Assert.Equal(8, Elems.TopOD())
        Dim Text = ReportText(Elems.Output(False, "ENGLISH", New clsTOC_Collection))
        Assert.Contains("Section Properties", Text)
        Assert.Contains("Ideal", Text)
        ' Giving the base element a composite section adds a numerical methods part to the report.
        Elems(1).Composite_Uncorroded.AddRect("Bar", 2, 2, 0, 0)
        Elems(1).Use_Composite = True
        Text = ReportText(Elems.Output(False, "ENGLISH", New clsTOC_Collection))
        Assert.Contains("Numerical Methods", Text)
    End Sub

    ' With a wind OD of 9 on the top element, the plain OD average over 100-0 stays (8 * 40 + 10 * 60) / 100.
    <Fact>
    Public Sub Plain_OD_Average_And_Load_Case_Copies()
        Dim Elems As New clsRisElem_Collection
        Elems.Add(Elem(100, 8)) : Elems.Add(Elem(60, 10))
        Elems(0).WindOD = 9
        Assert.Equal(9.2, Elems.AvgODRange(100, 0, DiaType_OD), 9)
        Dim Cases As New clsLoadCase_Collection
        Cases.Add(New clsLoadCase With {.Desc = 1})
        ' Changing the copy's item leaves the original's Desc at 1, so Clone gives the copy its
        ' own items.
        Dim Copy = Cases.Clone()
        Copy(0).Desc = 2
        Assert.Equal(1, Cases(0).Desc)
    End Sub
End Class
