Imports devDept.Geometry

Public Class PointLoadTests
    <Fact>
    Public Sub Point_Load_Resultants_Shear_And_Factor()
        Dim Load As New clsPtLoad
        Load.SetAll(1, "Lift", New Point3D(1, 2, 3), 3, 4, 12, 1, 2, 2)
        Assert.Equal({13.0, 5, 3}, New Double() {Load.ForceResultant(), Load.GetFshear("ENGLISH"), Load.MomentResultant()})
        Load.Apply_Fac(2)
        Assert.Equal({6.0, 8, 24, 2, 4, 4}, {Load.Fx, Load.Fy, Load.Fz, Load.Mx, Load.My, Load.Mz})
        Assert.Equal(3, Load.Point.Z)
    End Sub

    ' Insert ignores an index at or past the end; Item there gives Nothing.
    <Fact>
    Public Sub Load_Table_And_Insertion_Rules()
        Dim Loads As New clsPtLoad_Collection, Extra As New clsPtLoad
        Loads.Add(1, "Lift", New Point3D, 3, 4, 12, 0, 0, 0, "ENGLISH")
        Extra.SetAll(2, "Wind", New Point3D, 6, 8, 0, 0, 0, 0)
        Loads.Insert(1, Extra)
        Assert.Equal(1, Loads.Count)
        Loads.Insert(0, Extra)
        Assert.Equal({2, 1}, {Loads(0).LoadCase, Loads(1).LoadCase})
        Assert.Null(Loads(2))
        Dim Text = ReportText(Loads.GenerateOutput("Lug ", "ENGLISH"))
        Assert.Contains("Lug Load Cases", Text)
        Assert.Matches("Wind +6.00 +8.00 +0.00 +10.00", Text)
        Assert.Matches("Lift +3.00 +4.00 +12.00 +13.00", Loads.Load_Table("ENGLISH", New clsTOC_Collection, "").Text)
    End Sub
End Class
