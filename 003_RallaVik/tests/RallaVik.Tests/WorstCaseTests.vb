Imports RallaVik.ValretroUnits
Imports RallaVik.Valretro_CheckOutput
Imports RallaVik.Valretro_WorstCase
Imports RallaVik.Valretro_WorstDefl

Public Class WorstCaseTests
    <Fact>
    Public Sub Governing_Checks_Keep_The_Worst_Per_Description_And_Summarise()
        Dim W As New clsWorstCase_Collection
        ' Entries merge by description, so later calls with "Shell", "Thk" or "Bolt" replace or
        ' keep the existing entry rather than adding one.
        W.AddMaxStress("Shell", 150, 200, Unit_Stress, 1)
        W.AddMinDim("Thk", 9, 10, Unit_Len, 1)
        W.AddMinDim("Thk", 8, 10, Unit_Len, 3)                  'required / actual 1.25 governs over 1.11
        W.AddMaxStress("Shell", 180, 200, Unit_Stress, 2)       'larger actual replaces
        W.AddMaxStress("Shell", 170, 200, Unit_Stress, 4)
        W.AddMinCap("Bolt", 5000, 4000, Unit_Force, 2)
        W.AddMinCap("Bolt", 4000, 4000, Unit_Force, 5)          'a lower load / capacity does not replace
        W.AddMaxForce("Lug", 300, 600, Unit_Force, 2)
        W.AddRatio("Defl", 0.4, 1, 2)
        ' Five descriptions remain (Shell, Thk, Bolt, Lug, Defl), in the order they were first
        ' added.
        Assert.Equal(5, W.Count)
        ' Shell's kept entry is 180 / 200 = 0.9.
        Assert.Equal(0.9, W(0).Ratio(), 9)
        ' Thk fails because its required 10 over actual 8 gives 1.25, above 1.
        Assert.Equal("FAIL", W(1).Result())
        Assert.Equal(Worst_MaxStress, W(3).WorstType)          'a force is kept as a stress check
        ' The overall maximum of 1.25 is shared by Thk and Bolt.
        Assert.Equal(1.25, W.FindMaxRatio(), 9)
        Assert.Equal(1.25, W.FindMaxRatio_for_LC(2), 9)         'Bolt: 5000 / 4000
        ' Shell's governing 180 came from load 2.
        Assert.Equal(2, W.FindWorst_LoadNum("Shell"))
        ' Only entries whose worst case came from load 2 are listed, so Thk, which came from load
        ' 3, is absent.
        Assert.Equal("Shell, Bolt, Lug, Defl", W.Controlling(2))

        ' In the summary table, row 1 is Thk with its load number 3 in column 2, and row 3 is Lug
        ' (300 / 600), which passes in column 6.
        Dim Table As ValretroTables.clsTableData = W.Summarize_Worst_by_Desc().Create_Table("Worst", "Governing", "", "ENGLISH", True)
        Assert.Equal("PASS", Table.Cols(6).Row(3))
        Assert.Equal(3, Table.Cols(2).Row(1))
        W.AddBoolean("Weld OK", True)                           'appended, not merged
        W.AddBoolean("Weld OK", True)
        Assert.Equal(7, W.Count)

        Dim Check As New clsCheckOutput_Collection
        ' Thk's unity ratio of 1.25 is written under the variable Thk|UR.
        W.Add_To_CheckOut(Check)
        Assert.Equal("Thk|UR", Check(3).Variable)
        Assert.Equal(1.25, CDbl(Check(3).Value), 9)
        W.AddMaxDim("Gap", 3, 2, Unit_Len, 2)                   'actual / allowed maximum 1.5 governs
        Assert.Equal(1.5, W.FindMaxRatio(), 9)
        ' Gap's 1.5 also comes from load 2, so it raises that load's maximum as well.
        Assert.Equal(1.5, W.FindMaxRatio_for_LC(2), 9)
    End Sub

    <Fact>
    Public Sub Min_Capacity_Keeps_The_Highest_Load_And_Booleans_Tabulate()
        Dim W As New clsWorstCase_Collection
        W.AddMinCap("Turnbuckle Min Capacity", 5000, 4000, Unit_Force, 2)
        ' For a minimum capacity the higher load 6000 replaces 5000 and brings its load number 5;
        ' 6000 / 4000 = 1.5.
        W.AddMinCap("Turnbuckle Min Capacity", 6000, 4000, Unit_Force, 5)
        W.AddBoolean("Weld OK", True)
        Assert.Equal(5, W(0).LoadNum)
        Assert.Equal(1.5, W.FindMaxRatio(), 9)
        ' The boolean check becomes the second row, with its description in the first column.
        Dim Table As ValretroTables.clsTableData = W.Create_Table("Worst", "Governing", "", "ENGLISH")
        Assert.Equal("Weld OK", Table.Cols(0).Row(1))
    End Sub

    <Fact>
    Public Sub Worst_Deflection_Per_Elevation_Keeps_The_Highest_Ratio()
        Dim D As New clsWorstDefl_Collection
        ' Initialize(2) creates two elevation slots; the second is never used and reports load 0.
        D.Initialize(2)
        Dim First As New clsWorstDefl, Second As New clsWorstDefl, Lower As New clsWorstDefl
        First.SetAll(100, 1, "Wind", 2, 4, 0.5, "PASS")
        Second.SetAll(100, 2, "Wind 90", 3, 4, 0.75, "PASS")
        Lower.SetAll(100, 3, "Seismic", 1, 4, 0.25, "PASS")
        ' CheckWorst returns True when the entry replaces the slot's current one: 0.5, then 0.75,
        ' replace it, while 0.25 does not, leaving load 2.
        Assert.True(D(0).CheckWorst(First))
        Assert.True(D(0).CheckWorst(Second))
        Assert.False(D(0).CheckWorst(Lower))
        Assert.Equal(2, D(0).LoadNum)
        ' Report item 1 carries the table, whose column 5 holds the governing ratio.
        Dim Table As ValretroTables.clsTableData = D.Report("ENGLISH", New clsTOC_Collection)(1).Table
        Assert.Equal(0.75, CDbl(Table.Cols(5).Row(0)))
        Assert.Equal(0, CInt(Table.Cols(1).Row(1)))            'an elevation no load reached
    End Sub
End Class
