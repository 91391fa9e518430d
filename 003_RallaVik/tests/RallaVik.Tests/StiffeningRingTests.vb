''' <summary>
''' Checks how the stiffening-ring collection is set up and reported. Setup merges rings from
''' stiffener definitions, structural flanges, guy lugs and the baseplate into one list ordered here
''' by descending elevation; it gives each ring its shell spacing and writes Ls onto the riser
''' elements passed in. Riser_Ls reads a length from rings ordered by SortCollection, and
''' Generate_Output groups identical rings. Dia and Wall give a uniform 48 in shell with a 0.5 in
''' wall.
''' </summary>
Public Class StiffeningRingTests
    Private Shared Function Dia() As clsDiameter_Collection
        Dia = New clsDiameter_Collection
        Dia.Add(100, 4)                                          ' 48 in OD all the way down
    End Function

    Private Shared Function Wall() As clsThickness_Collection
        Wall = New clsThickness_Collection
        Wall.Add(100, 0.5)
    End Function

    ' A 3 x 0.5 flat ring at 80, a flange pair at 60 (OD 54: 3 deep, 2 x 0.75 thick), a single guy
    ' lug at 40 (band 0.5 x 7.5 plus ring 6 x 0.5) and a 60/40 single baseplate on the support at 0.
    <Fact>
    Public Sub Setup_Places_Rings_Flanges_Guy_Lug_And_Baseplate()
        Dim Defs As New clsStiffener_Collection
        ' A 3 x 0.5 flat bar in A-36, placed at elevation 80.
        Defs.Add(3, 0.5, "A-36", New ArrayList From {80.0})
        Dim Flanges As New clsStrucFlange_Collection, Flange As New clsStrucFlange
        ' On the 48 in shell a 54 in flange stands out (54 − 48) / 2 = 3 in, and the pair of 0.75
        ' in plates gives the 1.5 in thickness checked below.
        Flange.Elev = 60 : Flange.Dod = 54 : Flange.Tf = 0.75 : Flange.Matl = "A-36"
        Flanges.Add(Flange)
        Dim Guys As New clsGuySys, Guy As New clsGuySet
        Guy.Elev = 40
        With Guy.GuyLug
            .A = 4 : .B = 2 : .D = 3 : .Bt = 1
            .StiffeningRingThickness = 0.5 : .RepadBandThickness = 0.5 : .RepadBandExtensionAboveOrBelowLug = 1
        End With
        Guys.GuySets.Add(Guy)
        ' The single baseplate becomes a flat ring (60 − 40) / 2 = 10 deep and Tb = 1 thick at the
        ' support elevation 0.
        Dim BP As New clsBaseplate With {.Type = BP_Type_Single, .OD = 60, .ID = 40, .Tb = 1}
        Dim Supports As New clsSupport_Collection
        Supports.Add("Base", 0, 1, 1, 1, 1, 1, 1)
        Dim Elems As New clsRisElem_Collection
        For Each Top In {100, 70, 50, 20}
            Elems.Add(RiserElementTests.Elem(Top, 4))
        Next

        Dim Rings As New clsRiserStiffeningRing_Collection
        Rings.Setup(Defs, Flanges, "STS", Guys, Dia(), Wall(), BP, Supports, Elems)

        Dim All = Rings.Cast(Of clsRiserStiffeningRing).ToList()
        Assert.Equal({80.0, 60, 40, 0}, All.Select(Function(R) R.Elevation))
        ' The ring from a definition takes its letter ID; the others take a type label.
        Assert.Equal({"A", Ring_Type_Flange, Ring_Type_GuyLug, "Baseplate Bot"}, All.Select(Function(R) R.Stiff_Ring_ID))
        Assert.Equal({3.0, 1.5}, {All(1).Stiffening_Ring.Flat_Depth, All(1).Stiffening_Ring.Flat_Thk})
        Assert.Equal(0.5 * 7.5 + 6 * 0.5, All(2).Stiffening_Ring.Custom.Comb_Area, 9)
        Assert.Equal({10.0, 1}, {All(3).Stiffening_Ring.Flat_Depth, All(3).Stiffening_Ring.Flat_Thk})
        ' Spacing: the top ring takes the shell up to 100, each ring half of each gap, the lowest
        ' all of it down to 0.
        Assert.Equal({30.0, 20, 30, 20}, Enumerable.Range(0, 4).Select(Function(i) Rings.Stiffener_Spacing(i)))
        ' Setup changes the elements passed in, setting each one's Ls.
        Assert.Equal({30.0, 30, 20, 20}, Elems.Cast(Of clsRisElem).Select(Function(E) E.Ls))
    End Sub

    <Theory>
    <InlineData(90, 100, 0, 0)>
    <InlineData(90, 80, 40, 0)>
    <InlineData(90, 35, 80, 50)>
    <InlineData(60, 35, 80, 50)>
    <InlineData(30, 50, 80, 50)>
    Public Sub Riser_Ls_From_The_Rings_Around_An_Element(Elev As Double, Ls As Double, Ring1 As Double, Ring2 As Double)
        Dim Rings As New clsRiserStiffeningRing_Collection
        ' A zero in the data means no ring, so it is skipped.
        For Each El In {Ring1, Ring2}.Where(Function(R) R > 0)
            Rings.Add(El, New clsStiffener, 4, 0.5, "A")
        Next
        ' Rings are added in any order, so they are sorted before Riser_Ls is read.
        Rings.SortCollection()
        Assert.Equal(Ls, Rings.Riser_Ls(Elev, Dia()), 9)
    End Sub

    ' Two equal rings make one group; each is the 3 x 0.5 bar plus 8 t = 4 in of shell each side:
    ' A 5.5, Xc (2.25 - 1) / 5.5, Iy 1.125 + 2/24 + 1.5 (1.5 - Xc)² + 4 (0.25 + Xc)².
    <Fact>
    Public Sub Report_Groups_Equal_Rings()
        Dim Defs As New clsStiffener_Collection
        Defs.Add(3, 0.5, "A-36", New ArrayList From {80.0, 20.0})
        Dim Rings As New clsRiserStiffeningRing_Collection
        ' Setup accepts Nothing for the flanges.
        Rings.Setup(Defs, Nothing, "STS", New clsGuySys, Dia(), Wall(), New clsBaseplate, New clsSupport_Collection, New clsRisElem_Collection)
        Dim Text = ReportText(Rings.Generate_Output("ENGLISH", New clsTOC_Collection))
        Assert.Contains("Stiffening Ring: [1, 2] A", Text)
        Assert.Contains("El 80.0, 20.0 ft", Text)
        Dim Sect = Rings(0).Rectangles, Xc = 1.25 / 5.5
        Assert.Equal(8, Rings(0).Effective_Shell_Width)
        Assert.Equal(5.5, Sect.Comb_Area, 9)
        Assert.Equal(Xc, Sect.Comb_Xc, 9)
        Assert.Equal(1.125 + 2 / 24 + 1.5 * (1.5 - Xc) ^ 2 + 4 * (0.25 + Xc) ^ 2, Sect.Comb_Iy, 9)
    End Sub

    <Fact>
    Public Sub Ring_Definitions_By_Elevation()
        Dim Defs As New clsStiffener_Collection
        Defs.Add(3, 0.5, "A-36", New ArrayList From {80.0, 20.0})
        ' The second definition is a channel picked by catalogue size.
        Defs.Add(Country_American, Shape_Channel, Config_Channel_Hard, "C3X4.1", "A-36", New ArrayList From {50.0})
        Assert.True(Defs.Elev_Exists(20))
        Assert.False(Defs.Elev_Exists(55))
        ' Definitions are counted from 0: the channel at 50 is number 1, and an elevation with no
        ' definition gives −1.
        Assert.Equal({1, -1}, {Defs.Find_Stiffener_Number(50), Defs.Find_Stiffener_Number(55)})
        Defs.Sort_Rings()
        ' One entry per ring in descending elevation, holding its definition's index: 80 → 0, 50 →
        ' 1, 20 → 0.
        Assert.Equal(New Object() {0, 1, 0}, Defs.Sorted_Rings.ToArray())
        Assert.Equal("CHANNEL, C3X4.1: " & Config_Channel_Hard, Defs.Stiff_Ring_Desc(1, "ENGLISH"))
        Dim Text = ReportText(Defs.Generate_Output(New clsTOC_Collection, "ENGLISH", ""))
        Assert.Contains("Stiffening Rings", Text)
        Assert.Contains("C3X4.1", Text)
    End Sub
End Class
