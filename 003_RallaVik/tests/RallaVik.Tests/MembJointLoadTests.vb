Imports Bluebit.MatrixLibrary
Imports RallaVik.MembJointLoads
Imports RallaVik.Valretro_RisFEA

Public Class MembJointLoadTests

    ''' <summary>Riser joints at 100, 50 and 0 ft, members 1 and 2 from top to bottom.</summary>
    Private Shared Function Riser() As clsRisFEA
        Dim FEA As New clsRisFEA
        For i As Integer = 0 To 2
            FEA.Joints.Add(i + 1, 0, 1200 - 600 * i, 0, 0, "")
        Next
        FEA.Members.Add(1, 1, 2, "RISER", FEA.Joints)
        FEA.Members.Add(2, 2, 3, "RISER", FEA.Joints)
        Return FEA
    End Function

    <Fact>
    Public Sub Riser_Masses_By_Elevation_Average_And_Map_Onto_The_Model()
        Dim RisMasses As New clsRisMembJointLoad_Collection
        RisMasses.AddMembUni_lb_per_ft("Shell", 100, 0, 50, "Dead", 0)
        RisMasses.AddJointLd("Platform", 50, 100, "Dead", 0)
        Assert.Equal(100, RisMasses.StackHt())
        Assert.Equal(50, RisMasses.Avg_Weight_of_Range(40, 30, False))
        Assert.Equal(52.5, RisMasses.Avg_Weight_of_Range(60, 40, False))     '(50 * 20 + 100 / 2) / 20

        Dim FEA As clsRisFEA = Riser()
        Dim Masses As clsMembJointLoad_Collection = RisMasses.ConvertToMembJointLoads(FEA, False)
        Assert.Equal(3, Masses.Count)
        Assert.Equal(50 / 12, Masses(1).Load, 9)
        Assert.Equal(LoadType_Joint, Masses(2).LoadingType)
        Assert.Equal(2, Masses(2).Number)
        Assert.Equal(50 / 12 * 1200 + 100, Masses.TotalLoad(FEA.Members), 6)
        FEA.Masses = Masses
        FEA.Apply_Masses_to_MembJoints()
        Assert.Equal(50 / 12 * 600 + 100, Masses.EffJointMass_lb(2, FEA.Members, FEA.Joints), 6)
        Assert.Equal(50 / 12 + 100 / 2 / 600, Masses.EffMembMass_lb_per_in(1, FEA.Members, FEA.Joints), 9)
        Dim Report As ValretroOutput.clsOutput_Collection = Masses.Output(FEA, 0, "Masses", "Riser Masses", "", "ENGLISH", New clsTOC_Collection)
        Assert.Equal(50 / 12 * 12 * 100, CDbl(Report(1).Table.Cols(3).Row(2)), 6)     'uniform total, lb
        Assert.Equal(100, CDbl(Report(3).Table.Cols(1).Row(1)))                     'joint total, lb
    End Sub

    <Fact>
    Public Sub Loads_In_Each_Unit_And_Their_StaadPro_Deck_With_And_Without_Consolidation()
        Dim Loads As New clsMembJointLoad_Collection
        Loads.AddMembUni_lb_per_ft("Wind", New ArrayList From {1, 2}, 120, "Wind")
        Loads.AddMembUni_N_per_m("Snow", 2, 1000, "Live")
        Loads.AddJointLd("Lug", 2, 3, 250, "Dead")
        Assert.Equal(10, Loads(0).Load)
        Assert.Equal(1000 * 0.06852186150446359 / 12, Loads(2).Load, 9)
        Assert.Equal(3, Loads(4).Number)
        Dim MembTypes As New ArrayList From {"GUY"}
        Assert.Equal(500, Loads.TotalLoad(Riser().Members, MembTypes))
        Dim Report = Loads.Generate_Output(Riser(), 0, "Loads", "Loads", "", "ENGLISH", New clsTOC_Collection)
        Assert.Equal(50, CDbl(Report(4).Table.Cols(0).Row(0)))                     'joint 2, Y 600 in, in ft

        Dim Deck = Function(Consolidate As Boolean)
                       Dim Lines As New List(Of String)
                       For Each O As ValretroOutput.clsOutput In Loads.StaadPro_Out(1, 0, 0, "ENGLISH", Consolidate)
                           Lines.Add(O.Description)
                       Next
                       Return String.Join("|", Lines)
                   End Function
        Assert.Equal("MEMBER LOAD|1 UNI GX 10.00|2 UNI GX 10.00|2 UNI GX 5.71||JOINT LOAD|2  FX 250|3  FX 250|", Deck(False))
        Assert.Equal("MEMBER LOAD|* Wind|1 TO 2 UNI GX 10.00|* Snow|2 UNI GX 5.71||JOINT LOAD|* Lug|2 TO 3 FX 250|", Deck(True))
    End Sub
End Class
