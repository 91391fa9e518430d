Imports RallaVik.Module_Guys
Imports RallaVik.Valretro_FEA

''' <summary>
''' One guy set at 80 ft on a 4 ft stack, 3/4 in EHS strand from GuyWireSTRAND.xml pretensioned to
''' 10 % of its breaking strength, to deadmen at elevation 0. Shared by the guy tests.
''' </summary>
Friend Module GuyFixture

    Function Stack() As Riser_Diameters.clsDiameter_Collection
        Return New Riser_Diameters.clsDiameter_Collection From {{100, 4}, {0, 4}}
    End Function

    ''' <summary>Two SA-36 stack elements, 300 F hot, growing 0.6 in hot at the guy elevation.</summary>
    Function RisElems() As Riser_Elements.clsRisElem_Collection
        RisElems = New Riser_Elements.clsRisElem_Collection
        For Each El As Double In {100.0, 80.0}
            RisElems.Add(New Riser_Elements.clsRisElem With {.Elev = El, .OD = 4, .Thk = 0.5, .TempH = 300, .MatlSpec = "SA-36", .Expansion_Hot = 0.6})
        Next
    End Function

    Function GuySystem(Orien() As Double, Radius() As Double, Symmetrical As Boolean) As clsGuySys
        Dim n As Integer = Orien.Length
        Dim DMs As New clsDMSet_Collection
        DMs.Add("A", 0, ArrayList.Repeat(0.0, n), New ArrayList(Radius), New ArrayList(Orien))
        Dim Sets As New clsGuySet_Collection
        Sets.Add(80, 0, 0, 0.75, Guy_Type_Strand, 5.83, 0, 0, 0, 0, 0, 0, 0, 0, 0)
        Sets(0).GetWtAreaBS()
        GuySystem = New clsGuySys
        GuySystem.SetAll(n, Symmetrical, Sets, DMs)
        GuySystem.GuysPerSet = n
        GuySystem.GuyPTandThermal(Stack, Nothing, RisElems)
    End Function

    ''' <summary>The stack as one member fixed at its base, plus the guys' joints and members.</summary>
    Function Model(Sys As clsGuySys, Tensions As clsGuyTension_Collection) As Valretro_RisFEA.clsRisFEA
        Model = New Valretro_RisFEA.clsRisFEA With {.GuySys = Sys, .GuyTensions = Tensions, .RisElems = RisElems()}
        Model.Joints.Add(1, 0, 0, 0, 0, "Base")
        Model.Joints.Add(2, 0, 960, 0, 0, "Guy")
        Model.Members.Add(1, 2, 1, "RISER", Model.Joints)
        With Model.Members(0)
            .Ax = 30 : .Iy = 5000 : .Iz = 5000 : .J = 10000 : .E = 29000000.0 : .AEOL = .Ax * .E / .Length : .GIOL = 0.4 * .E * .J / .Length
        End With
        Sys.Add_Joints_DM(Model.Joints)
        Sys.Add_Joints_Dummy(Model.Joints, Stack)
        Sys.Add_Membs_Guy(Model.Members, Model.Joints, False, Tensions)
        Sys.Add_Membs_Dummy(Model.Members, Model.Joints)
        Sys.GuySets.Set_Guy_Memb_Props(Model.Members, 0, Tensions)
        Sys.GuySets.Set_Dummy_Memb_Props(Model.Members, 0, Tensions)
        For Each Jt As clsJoint In Model.Joints
            If Jt.Num = 1 Or Jt.Desc.StartsWith("Deadman") Then Model.Restraints.Add(Jt.Num, True, True, True, True, True, True, "")
        Next
    End Function

End Module

Public Class GuySystemTests

    <Fact>
    Public Sub Guy_Geometry_Pretension_Thermal_Change_And_FE_Part()
        Dim Sys As clsGuySys = GuySystem({0.0, 120.0, 240.0}, {60.0, 60.0, 60.0}, True)
        Dim G As clsGuySet = Sys.GuySets(0)
        Assert.Equal({58.3, 0.3358, 1.155}, {G.BS, G.Area, G.Wt})
        Sys.CalcGuyLen(Stack, Nothing)
        ' From the stack face (radius 2 ft, no lug) to the deadman: sqrt(80^2 + 58^2), atan(80 / 58).
        Assert.Equal(98.813, G.LenIdeal(0), 3)
        Assert.Equal(0.9435, G.AngIdeal(0), 4)
        Assert.Equal({5.83, 5.83, 5.83}, G.PT.Cast(Of Double))
        ' The 0.6 in hot growth stretches each guy by 0.6 sin(angle); the tension rise found gives it.
        Dim Stretch As Double = G.DeltaGuy(0, CSng((5.83 + G.GuyTh_Hot(0)) * 1000))
        Assert.InRange(Stretch - 0.6 * Math.Sin(G.AngIdeal(0)), -0.01, 0.01)
        Assert.Equal(0, G.Guy_Tension_Thermal_Expansion(0, 0))

        Dim Tensions As New clsGuyTension_Collection
        Dim FEA = Model(Sys, Tensions)
        Assert.Equal(8, FEA.Joints.Count)
        Assert.Equal(7, FEA.Members.Count)
        Dim Guy As clsMemb = FEA.Members.FindInst(G.MembNum_Guy(1))
        Assert.Equal(G.LenIdeal(1) * 12, Guy.Length, 1)
        Assert.Equal(5830, Tensions.LastIteration(0, 1, 0).Tension)
        ' Sag (Ernst) softens the cable below A E / L.
        Assert.InRange(Guy.AEOL, 0.9 * G.Area * G.Modulus * 1000 / Guy.Length, G.Area * G.Modulus * 1000 / Guy.Length)
        Assert.Equal(1.155 / 12, Sys.Masses()(2).Load, 9)
    End Sub

    <Fact>
    Public Sub Hot_Stack_Growth_Lengthens_The_Guy()
        Dim Sys As clsGuySys = GuySystem({0.0, 120.0, 240.0}, {60.0, 60.0, 60.0}, True)
        Model(Sys, New clsGuyTension_Collection)
        Dim G As clsGuySet = Sys.GuySets(0)
        ' The 0.6 in hot growth lifts the lug end, so the guy gets longer by about 0.6 sin(angle).
        Assert.Equal(0.6 * Math.Sin(G.AngIdeal(0)), G.Guy_Length(0, 1, 0) - G.Guy_Length(0), 3)
    End Sub

    <Fact>
    Public Sub NonSymmetric_3_And_4_Guy_Pretensions_Balance_The_Stack()
        For Each Set_ In {({0.0, 100.0, 230.0}, {60.0, 50.0, 70.0}), ({0.0, 80.0, 170.0, 275.0}, {60.0, 55.0, 65.0, 50.0})}
            Dim G As clsGuySet = GuySystem(Set_.Item1, Set_.Item2, False).GuySets(0)
            Dim Fx As Double = 0, Fz As Double = 0
            For o As Integer = 0 To G.PT.Count - 1
                Fx += G.PT(o) * G.Xvector(o)
                Fz += G.PT(o) * G.Zvector(o)
            Next
            Assert.Equal(0, Fx, 9)
            Assert.Equal(0, Fz, 9)
            ' The first guy (and the fourth) keep the set pretension; the others are solved.
            Assert.Equal(5.83, G.PT(0))
            If G.PT.Count = 4 Then Assert.Equal(5.83, G.PT(3))
            Assert.All(G.PT.Cast(Of Double), Sub(P) Assert.True(P > 0))
        Next
    End Sub

End Class
