Imports RallaVik.Valretro_Cone
Imports RallaVik.ValretroOutput

Public Class ConeTests
    ''' <summary>
    ''' The test riser's cone: 3 ft OD at 30 ft to 4 ft at 20 ft, 1/2 in wall, 1/4 in shell above it.
    ''' </summary>
    Private Function Cones() As clsCone_Collection
        Cones = New clsCone_Collection
        Cones.Add(30, 20, 3, 4, "OD", 0.5, 0, 0)
    End Function

    <Fact>
    Public Sub Cone_analysis_Checks_Both_Junctions_And_The_Cone_On_The_Solved_Riser()
        Dim O = Cones().Cone_analysis(Riser(10000, 40000), Combos(True), New clsTOC_Collection, "ENGLISH", False)
        Assert.Equal(100, Fig(O, "M:", 1), 4)     ' kip-ft, 10 kip over 10 ft to the small end
        Assert.Equal(200, Fig(O, "M:", 3), 4)     ' and 20 ft to the large end
        Assert.Equal(40, Fig(O, "V:", 1), 4)
        ' Small end, 36 x 1/4 in: 40,000 / 28.08 + 1,200,000 / 249.2 against 0.6 x 30.36 ksi (D/t 144).
        Assert.Equal(6.24, Fig(O, "Stot:", 1), 3)
        Assert.Equal(18.214, Fig(O, "Fb:", 1), 3)
        Assert.True(Has(O, "All cone analysis checks Passed And the cone design Is Acceptable"))
    End Sub

    <Fact>
    Public Sub A_Junction_Over_Its_Limit_Needs_A_Ring()
        ' 10 kip (ASD): no ring, MaxRatio is the worst check, 6.240 / 18.214 at the small end.
        ' 40 kip (ASD): 1.42 + 19.26 = 20.68 ksi > 18.21 at the small end, no ring there: 99.
        ' 40 kip (LRFD): 20.68 / (0.9 x 30.36) = 0.757, no ring.
        For Each C In {({10000, 1, 0.3426}), ({40000, 1, 99}), ({40000, 0, 0.7571})}
            Dim FEA = Riser(C(0), 40000)
            Dim MaxRatio As Double
            Dim O = Cones()(0).Cone_Analysis(FEA, C(1) = 1, FEA.MemberEndForces.GetForces(1, ResultsStorage.EndForce, 1, 0), FEA.MemberEndForces.GetForces(2, ResultsStorage.EndForce, 1, 0),
                                             MaxRatio, "ENGLISH", New clsTOC_Collection)
            Assert.Equal(C(2), MaxRatio, 4)
            Assert.Equal(C(2) = 99, Has(O, "A Small end stiffening ring is required, but none has been provided."))
        Next
    End Sub

    <Fact>
    Public Sub A_Cone_Without_Height_Diameter_Or_Stress_Case_Gives_Nothing()
        Dim FEA = Riser(10000, 40000)
        Dim F = FEA.MemberEndForces.GetForces(1, ResultsStorage.EndForce, 1, 0)
        Dim MaxRatio As Double = -1
        For Each C In {({30.0, 30.0, 3.0}), ({30.0, 20.0, 0.0})}
            Dim Cone As New clsCone
            Cone.SetAll(C(0), C(1), C(2), 4, "OD", 0.5, 0, 0)
            Assert.Null(Cone.Cone_Analysis(FEA, True, F, F, MaxRatio, "ENGLISH", New clsTOC_Collection))
        Next
        Assert.Equal(-1, MaxRatio)
        Dim NoStress = Combos(True)
        NoStress(0).Stress = False
        Assert.Equal(0, Cones().Cone_analysis(FEA, NoStress, New clsTOC_Collection, "ENGLISH", False).Count)
        Assert.Equal(3.5, Cones().Find_Dia(25), 4)
    End Sub
End Class
