Imports RallaVik.Module_Guys
Imports RallaVik.Valretro_FEA
Imports RallaVik.Valretro_LoadInfo
Imports RallaVik.Valretro_Loading
Imports RallaVik.ValretroOutput
Imports Bluebit.MatrixLibrary

Public Class GuyTensionTests

    <Fact>
    Public Sub Tensions_From_An_FE_Solve_And_The_Guy_Wire_Report()
        Dim Sys As clsGuySys = GuySystem({0.0, 120.0, 240.0}, {60.0, 60.0, 60.0}, True)
        Dim Tensions As New clsGuyTension_Collection
        Dim FEA = Model(Sys, Tensions)
        ' Load 3, a combination: the guy pretension plus 2 kip at the guy joint toward deadman 1 (+X).
        Dim Factors As New clsLoadFac_Collection
        Factors.Add("Guy Pretension", 1)
        Dim Combos As New clsLoadCombo_Collection
        Combos.Add("Wind", "W", Nothing, True, True, 1, Factors, Nothing)
        Dim LI As New clsLoadInfo
        LI.SetAll(3, "W", "Wind", 0, 0, 0, False)
        Sys.Set_Initial_Tensions(LI, Combos, Tensions)
        Assert.Equal(5830, Tensions.LastIteration(0, 1, 3).Tension, 6)

        Sys.GuySets.Set_Guy_Memb_Props(FEA.Members, 3, Tensions)
        Dim Loads As New Matrix(FEA.Joints.Count * 6, 1)
        FEA.Apply_Cable_Preload_Forces(3, Loads)
        Loads(FEA.Joints.FindIndex(2) * 6, 0) += 2000
        FEA.Loads = Loads
        FEA.Solve_Linear()
        ' The one-column solve is stored as load 1, where Calc_New_Tensions reads every load's forces.
        Sys.Calc_New_Tensions(3, FEA.MemberEndForces, FEA.Joints, Tensions, False)
        Dim T = Enumerable.Range(0, 3).Select(Function(j) Tensions.LastIteration(0, j, 3)).ToArray
        Dim Memb As Integer = Sys.GuySets(0).MembNum_Guy(0)
        Assert.Equal(5830 - FEA.MemberEndForces.GetForce(Memb, 1, EndsOfElement.AxialForce, ResultsStorage.StartForce, 0), T(0).Tension, 6)
        Assert.Equal(2, T(0).Iteration)
        Assert.Equal(2, Tensions.MaxIterations(0, 0, 3))
        ' The stack leans toward deadman 1: guy 1 slackens, guys 2 and 3 tighten alike.
        Assert.True(T(0).Tension < 5830 And T(1).Tension > 5830)
        Assert.Equal(T(1).Tension, T(2).Tension, 6)

        Dim LIs As New clsLoadInfo_Collection
        LIs.Add(LI)
        Dim Report As clsOutput_Collection = Sys.GuyWire_Results(LIs, -1, New clsTOC_Collection, "ENGLISH", Tensions)
        Assert.Equal(T(1).Tension / 1000, Sys.GuySets(0).MaxTension(1))
        ' Allowable = BS * Eff / SF (ASD) = 58.3 * 1 / 3; the worst case is the largest guy tension.
        Dim Worst As ValretroTables.clsTableData = Report(2).Table
        Assert.Equal(58.3 / 3, Worst.Cols(8).Row(0), 9)
        Assert.Equal(T(1).Tension / 1000 / (58.3 / 3), Worst.Cols(9).Row(0), 9)
    End Sub

    <Fact>
    Public Sub A_Combination_Tension_Stops_At_Zero_A_Primary_One_May_Go_Negative()
        Dim Sys As clsGuySys = GuySystem({0.0, 120.0, 240.0}, {60.0, 60.0, 60.0}, True)
        Dim Tensions As New clsGuyTension_Collection
        Dim FEA = Model(Sys, Tensions)
        Dim Forces As New clsMembEndForce_Collection
        For j As Integer = 0 To 2
            Forces.AddAllForces(Sys.GuySets(0).MembNum_Guy(j), 1, 1, 10000, 0, 0, 0, 0, 0, 0)
        Next
        For Each Primary As Boolean In {True, False}
            Dim LI As New clsLoadInfo
            LI.SetAll(If(Primary, 5, 6), "P", "Guy Pretension", 0, 0, 0, Primary)
            Dim Factors As New clsLoadFac_Collection
            Factors.Add("Guy Pretension", 1)
            Dim Combos As New clsLoadCombo_Collection
            Combos.Add("C", "C", Nothing, True, True, 1, Factors, Nothing)
            Sys.Set_Initial_Tensions(LI, Combos, Tensions)
            Sys.Calc_New_Tensions(LI.LoadNum, Forces, FEA.Joints, Tensions, Primary)
            Assert.Equal(If(Primary, 5830 - 10000, 0), Tensions.LastIteration(0, 2, LI.LoadNum).Tension, 6)
        Next
    End Sub

End Class
