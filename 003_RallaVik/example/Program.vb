Imports Bluebit.MatrixLibrary
Imports RallaVik.MembJointLoads
Imports RallaVik.Riser_Elements
Imports RallaVik.Valretro_FEA
Imports RallaVik.Valretro_Loading
Imports RallaVik.Valretro_RisFEA
Imports RallaVik.ValretroOutput
Imports RallaVik.ValretroTables
Imports RallaVik.ValretroUnits

''' <summary>
''' A 60 ft self-supporting riser, 3 ft OD by 3/8 in, in three elements on a fixed base: its
''' dead load and a 30 lb/ft wind are solved with clsRisFEA, then its first three modes, and the
''' results are written as an HTML report (argument 1, default report.html).
''' </summary>
Module Program
    Sub Main(ByVal Args() As String)
        ' Elevations in feet, top first. Joints are numbered 1 to 4 in this order, so joint 4 is
        ' the base.
        Dim Elevs() As Double = {60, 40, 20, 0}
        Dim RisElems As New clsRisElem_Collection
        Dim RisMasses As New clsRisMembJointLoad_Collection
        Dim FEA As New clsRisFEA
        For i As Integer = 0 To 3
            ' Y is the elevation times 12, so the model works in inches. X and Z are zero, which
            ' gives a vertical line of joints.
            FEA.Joints.Add(i + 1, 0, Elevs(i) * 12, 0, 0, "El " & Elevs(i))    'top joint first
        Next
        ' All six degrees of freedom are fixed at joint 4.
        FEA.Restraints.Add(4, True, True, True, True, True, True, "Base")
        For i As Integer = 0 To 2
            Dim R As New clsRisElem With {.Elev = Elevs(i), .OD = 3, .Thk = 0.375, .Dens = 490, .EC = 29000000.0}
            RisElems.Add(R)
            ' Each element's shell weight per foot becomes a uniform dead mass over its span, from
            ' Elevs(i) down to Elevs(i + 1).
            RisMasses.AddMembUni_lb_per_ft("Shell", Elevs(i), Elevs(i + 1), R.WtUni(False), LoadType_Dead, 0)
            ' Member i + 1 joins joint i + 1 to joint i + 2, so the members run from the top down.
            FEA.Members.Add(i + 1, i + 1, i + 2, "RISER", FEA.Joints)
            With FEA.Members(i)
                .E = R.E(False) : .Ax = R.Area(False) : .Iz = R.MomOfInertia(False) : .Iy = .Iz : .J = R.PolarMomofInertia(False)
                ' Shear modulus is taken as E / 2.6. With E = 29,000,000 that is about 11,150,000.
                .AEOL = .Ax * .E / .Length : .GIOL = .E / 2.6 * .J / .Length
            End With
        Next
        ' A 2000 lb dead point mass is placed at elevation 60, the top joint.
        RisMasses.AddJointLd("Platform", 60, 2000, LoadType_Dead, 0)
        FEA.PassParams(RisMasses, RisElems)
        FEA.Config = New clsConfig With {.Desc = "Cold"}
        ' Masses must be converted and applied to the joints before Create_Mass_Load_Vector builds
        ' the dead load from them.
        FEA.Masses = RisMasses.ConvertToMembJointLoads(FEA, False)
        FEA.Apply_Masses_to_MembJoints()

        Dim Wind As New clsMembJointLoad_Collection
        Wind.AddMembUni_lb_per_ft("Wind", New ArrayList From {1, 2, 3}, 30, LoadType_Wind)
        ' Index 1 is Y, so Down points against the elevation axis. AlongX puts the wind in X.
        Dim Down As New Vector : Down.Resize(3) : Down(1) = -1
        Dim AlongX As New Vector : AlongX.Resize(3) : AlongX(0) = 1
        Dim Primaries As New clsLoadPrimary_Collection
        Primaries.Add("Dead Load", "D", LoadType_Dead, FEA.Create_Mass_Load_Vector(Down, 1))
        Primaries.Add("Wind 0 deg", "W", LoadType_Wind, FEA.Create_Load_Vector(Wind, AlongX))
        ' Load cases follow the Primaries order: dead is load 1 and wind is load 2, which matches
        ' LoadNum and Primaries(LoadNum - 1) further down.
        FEA.Loads = Primaries.Matrix()
        FEA.Solve_Linear()
        FEA.Solve_Modes(3, False, Nothing)

        Dim Units As String = "ENGLISH"
        Dim Out As New clsOutput_Collection
        Out.AddHdr("Riser", "Riser FE Analysis", "60 ft riser, 3 ft OD x 3/8 in, fixed base")
        Out.Add(Primaries.Generate_Output(New clsTOC_Collection, Units))
        Dim El As New ArrayList, DX As New ArrayList, DY As New ArrayList
        For i As Integer = 0 To 3
            ' Defl has six rows per joint. Row 6i + 1 is joint i's Y in the dead case (column 0),
            ' and row 6i is its X in the wind case (column 1).
            El.Add(Elevs(i)) : DY.Add(FEA.Defl(6 * i + 1, 0)) : DX.Add(FEA.Defl(6 * i, 1))
        Next
        Dim Defl As New clsTableData
        Defl.Cols.AddCol("Elevation", "", Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, El, "ENGLISH", Units)
        Defl.Cols.AddCol("Dead", "Y", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, DY, "ENGLISH", Units)
        Defl.Cols.AddCol("Wind", "X", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, DX, "ENGLISH", Units)
        Defl.SetAll("Deflections", "Joint Deflections", "", 4, 85, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, False, True)
        Out.AddTable(Defl)
        For LoadNum As Integer = 1 To 2
            ' Reactions are read at joint 4, the fixed base, for each load case.
            Dim Base As clsReactions = FEA.Reactions.Find_Reactions(4, LoadNum, 0)
            Out.AddLine("Base reactions, " & Primaries(LoadNum - 1).Desc_Long & ": Fx = " & Unit_Force.SendStrToForm(Base.Fx, Units, True) &
                        ", Fy = " & Unit_Force.SendStrToForm(Base.Fy, Units, True) & ", Mz = " & Unit_Moment_lb_in.SendStrToForm(Base.Mz, Units, True))
        Next
        Dim Runs As New clsRisFEA_Collection
        Runs.Add(FEA)
        Out.Add(Runs.Summary_Frequency(3, New clsTOC_Collection, Units))
        Out.Add(FEA.Summary_Mode(3, New clsTOC_Collection, Units))

        Dim SB As New System.Text.StringBuilder, Section As New System.Text.StringBuilder
        Out.HTMLAdd(Units, New clsTOC_Collection, SB, New Hashtable, New Hashtable, New Hashtable, Section)
        ' The first argument, if any, is the output path.
        Dim File As String = If(Args.Length > 0, Args(0), "report.html")
        Out.HTMLCreate(File, SB)
        Console.WriteLine("Wrote " & File)
    End Sub
End Module
