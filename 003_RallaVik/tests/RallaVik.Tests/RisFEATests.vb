' Checks the frame solver against closed-form beam results. Frame builds the joints and members
' and sizes the load matrix at six rows per joint and one column per load case. Each test then
' adds restraints and loads and calls Solve_Linear before reading deflections, reactions and
' member end forces. Rows follow 6 × (joint − 1) + direction, with X, Y and Z at 0, 1 and 2, so
' row 7 is Y at joint 2. The modal test applies masses, sets up the matrices and solves for modes,
' in that order.
Imports Bluebit.MatrixLibrary
Imports RallaVik.Valretro_FEA
Imports RallaVik.Valretro_RisFEA

Public Class RisFEATests
    Const E As Double = 29000000.0, P As Double = 1000

    ''' <summary>Joints 1.. at (X, Y, 0) in inches; member i runs from joint i to i + 1 with Iz = 100 in^4.</summary>
    Private Shared Function Frame(ByVal X() As Double, ByVal Y() As Double, ByVal LoadCases As Integer, Optional ByVal Iy As Double = 100) As clsRisFEA
        Dim FEA As New clsRisFEA
        For i As Integer = 0 To X.Length - 1
            FEA.Joints.Add(i + 1, X(i), Y(i), 0, 0, "")
        Next
        For i As Integer = 1 To X.Length - 1
            FEA.Members.Add(i, i, i + 1, "RISER", FEA.Joints)
            With FEA.Members(i - 1)
                .E = E : .Ax = 10 : .Iz = 100 : .Iy = Iy : .J = 200
                ' AEOL and GIOL are AE/L and GJ/L with G = 11,200,000 psi; for a 120 in member,
                ' AEOL = 10 × 29,000,000 / 120 ≈ 2,416,667 lb/in.
                .AEOL = .Ax * .E / .Length : .GIOL = 11200000.0 * .J / .Length
            End With
        Next
        FEA.Loads = New Matrix(6 * X.Length, LoadCases)
        Return FEA
    End Function

    <Fact>
    Public Sub Vertical_Cantilever_Tip_Load_Gives_PL3_Over_3EI_Base_Moment_PL_And_Reaction_P()
        ' Joint 1 is the free top at Y = 120, and joint 2 is the fixed base at the origin.
        Dim FEA As clsRisFEA = Frame({0, 0}, {120, 0}, 1)
        FEA.Restraints.Add(2, True, True, True, True, True, True, "Base")
        FEA.Loads(0, 0) = P
        FEA.Solve_Linear()

        Assert.Equal(P * 120 ^ 3 / (3 * E * 100), FEA.Defl(0, 0), 9)     '0.19862 in
        Dim R As clsReactions = FEA.Reactions.Find_Reactions(2, 1, 0)
        ' The base reaction opposes the load, Fx = -1000 lb, and carries Mz = 1000 × 120 = 120,000
        ' lb-in; the member's end force at that joint has the opposite sign.
        Assert.Equal(-P, R.Fx, 6)
        Assert.Equal(P * 120, R.Mz, 4)
        Assert.Equal(-P * 120, FEA.MemberEndForces.GetForce(1, 1, EndsOfElement.MomentZ, ResultsStorage.EndForce, 0), 4)
    End Sub

    <Fact>
    Public Sub Pin_And_Roller_Supports_Solve_Two_Load_Cases_At_Once()
        'Simple span 240 in, loads at midspan: case 1 down in Y (bends on Iz = 100), case 2 along Z (bends on Iy = 400)
        Dim FEA As clsRisFEA = Frame({0, 120, 240}, {0, 0, 0}, 2, 400)
        ' The pin holds X, Y, Z and torsion at joint 1, and the roller holds only Y and Z at joint
        ' 3, so neither end resists bending.
        FEA.Restraints.Add(1, True, True, True, True, False, False, "Pin")
        FEA.Restraints.Add(3, False, True, True, False, False, False, "Roller")
        FEA.Loads(7, 0) = -P
        FEA.Loads(8, 1) = P
        FEA.Solve_Linear()

        ' PL³/48EI = 1000 × 240³ / (48 × 29,000,000 × 100) ≈ 0.0993 in; the Z case uses Iy = 400
        ' and so deflects a quarter as much, and case 1 gives no Z movement.
        Assert.Equal(-P * 240 ^ 3 / (48 * E * 100), FEA.Defl(7, 0), 9)
        Assert.Equal(P * 240 ^ 3 / (48 * E * 400), FEA.Defl(8, 1), 9)
        Assert.Equal(0, FEA.Defl(8, 0), 9)
        For Each Jt As Integer In {1, 3}
            Assert.Equal(P / 2, FEA.Reactions.Find_Reactions(Jt, 1, 0).Fy, 6)
            Assert.Equal(-P / 2, FEA.Reactions.Find_Reactions(Jt, 2, 0).Fz, 6)
            Assert.Equal(0, FEA.Reactions.Find_Reactions(Jt, 1, 0).Mz)
        Next
        Assert.Equal(P * 240 / 4, Math.Abs(FEA.MemberEndForces.GetForce(1, 1, EndsOfElement.MomentZ, ResultsStorage.EndForce, 0)), 4)
    End Sub

    <Fact>
    Public Sub Moment_Release_Carries_No_Moment_At_That_End()
        'Fixed - 120 - load P - 120 - fixed, member 1 hinged at the load: 3EI/L^3 from each side
        Dim FEA As clsRisFEA = Frame({0, 120, 240}, {0, 0, 0}, 1)
        ' The release frees Mz at member 1's end at joint 2, so each side acts as a cantilever of
        ' stiffness 3EI/L³. Each side carries P/2 = 500 lb, with 500 × 120 = 60,000 lb-in at its
        ' fixed end.
        FEA.Members(0).MzRelEnd = True
        FEA.Restraints.Add(1, True, True, True, True, True, True, "Left")
        FEA.Restraints.Add(3, True, True, True, True, True, True, "Right")
        FEA.Loads(7, 0) = -P
        FEA.Solve_Linear()

        Assert.Equal(-P * 120 ^ 3 / (6 * E * 100), FEA.Defl(7, 0), 9)
        Dim Hinge As clsMembEndForce = FEA.MemberEndForces.GetForces(1, ResultsStorage.EndForce, 1, 0)
        Assert.Equal(0, Hinge.Mz, 6)
        Assert.Equal(-P / 2, Hinge.Fy, 6)
        Assert.Equal(P / 2 * 120, FEA.MemberEndForces.GetForces(1, ResultsStorage.StartForce, 1, 0).Mz, 4)
        Dim R As clsReactions = FEA.Reactions.Find_Reactions(1, 1, 0)
        Assert.Equal(P / 2, R.Fy, 6)
        Assert.Equal(P / 2 * 120, R.Mz, 4)
    End Sub

    <Fact>
    Public Sub Load_Vector_Of_A_Uniform_And_A_Joint_Load_Gives_Cantilever_Deflection_Either_Way()
        Dim FEA As clsRisFEA = Frame({0, 0}, {120, 0}, 2)
        FEA.Restraints.Add(2, True, True, True, True, True, True, "Base")
        Dim W As New MembJointLoads.clsMembJointLoad_Collection
        W.AddMembUni_lb_per_in("Wind", 1, 10, "Wind")
        W.AddJointLd("Top", 1, 100, "Wind")
        Dim Dx As New Vector : Dx.Resize(3) : Dx(0) = 2
        Dim Dz As New Vector : Dz.Resize(3) : Dz(2) = 1
        ' Dx has length 2, yet column 0 gives just Tip, while Dz with the factor 2 gives twice
        ' Tip; so the direction vector's length does not scale the loads, and the last argument
        ' does.
        FEA.Loads.SetColumn(0, FEA.Create_Load_Vector(W, Dx))
        FEA.Loads.SetColumn(1, FEA.Create_Load_Vector(W, Dz, 2))
        FEA.Solve_Linear()

        'w L^4 / 8EI + Q L^3 / 3EI
        Dim Tip As Double = 10 * 120 ^ 4 / (8 * E * 100) + 100 * 120 ^ 3 / (3 * E * 100)
        Assert.Equal(Tip, FEA.Defl(0, 0), 9)
        Assert.Equal(2 * Tip, FEA.Defl(2, 1), 9)
        Assert.Equal(-(10 * 120 + 100), FEA.Reactions.Find_Reactions(2, 1, 0).Fx, 6)
    End Sub

    <Fact>
    Public Sub Cantilever_Frequency_Approaches_Closed_Form_With_Mesh_And_Modes_Come_Lowest_First()
        Dim Runs As New clsRisFEA_Collection
        For Each N As Integer In {2, 10}
            Dim X(N) As Double, Y(N) As Double
            For i As Integer = 0 To N : Y(i) = 600 - 600 * i / N : Next    'top joint first
            Dim FEA As clsRisFEA = Frame(X, Y, 1)
            FEA.Restraints.Add(N + 1, True, True, True, True, True, True, "Base")
            For m As Integer = 1 To N : FEA.Masses.AddMembUni_lb_per_in("Wt", m, 10, "Dead") : Next
            FEA.RisElems.Add(New Riser_Elements.clsRisElem With {.Elev = 50})
            FEA.RisElems.Add(New Riser_Elements.clsRisElem With {.Elev = 25})
            FEA.Apply_Masses_to_MembJoints()
            FEA.Setup_Matricies(New Matrix)
            FEA.Solve_Modes(2, False, Nothing)
            Runs.Add(FEA)
        Next
        ' The mass per inch is the 10 lb/in weight divided by g = 386.4 in/s².
        Dim Exact As Double = 1.875 ^ 2 * Math.Sqrt(E * 100 / (10 / 386.4 * 600 ^ 4)) / (2 * Math.PI)    '0.52028 Hz
        Dim Coarse As clsDynMode_Collection = Runs(0).DynModes, Fine As clsDynMode_Collection = Runs(1).DynModes
        ' The 10-member mesh lands within 0.02 % above exact, and the 2-member mesh is stiffer and
        ' so gives a higher frequency.
        Assert.InRange(Fine(0).Frequency / Exact, 1, 1.0002)
        Assert.True(Coarse(0).Frequency > Fine(0).Frequency)
        Assert.Equal(2, Fine(1).ModeNum)
        Assert.Equal(4.694 ^ 2 / 1.875 ^ 2, Fine(1).Frequency / Fine(0).Frequency, 2)
        Assert.Equal(1 / Fine(0).Frequency, Fine(0).Period, 6)
        Assert.Equal(1.0, CDbl(Fine(0).NormalizedModeShapeList(0)), 6)

        ' The lowest first frequency comes from the fine run with 11 joints; for mode 2, the
        ' lowest period comes from the coarse run with 3 joints.
        Assert.Equal(11, Runs.FEA_MinFreq().Joints.Count)
        Assert.Equal(3, Runs.FEA_MinPeriod(2).Joints.Count)
        Dim Summary As clsOutput_Collection = Runs.Summary_Frequency(2, New clsTOC_Collection, "ENGLISH")
        Assert.Equal(Fine(1).Frequency, CDbl(Summary(1).Table.Cols(3).Row(1)), 6)
    End Sub
End Class
