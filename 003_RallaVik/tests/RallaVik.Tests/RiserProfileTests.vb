''' <summary>
''' Checks diameter and thickness profiles keyed by elevation: diameters interpolate between points,
''' thicknesses step, and cones form between unequal diameters. It also checks that ranges are
''' extracted relative to their bottom and that elevation lists gain cone divisions. Profile and
''' Wall build new two-point profiles on each call, so a test that changes one leaves the others
''' untouched.
''' </summary>
Public Class RiserProfileTests
    Private Shared Function Profile(Optional LowerDia As Double = 6) As clsDiameter_Collection
        Profile = New clsDiameter_Collection
        Profile.Add(100, 4)
        Profile.Add(50, LowerDia)
    End Function

    Private Shared Function Wall() As clsThickness_Collection
        Wall = New clsThickness_Collection
        Wall.Add(100, 0.5)
        Wall.Add(50, 0.375)
    End Function

    <Fact>
    Public Sub Profiles_Give_Diameter_Thickness_And_Cone_By_Elevation()
        Dim Dia = Profile(), Thk = Wall()
        ' Halfway between 4 at 100 and 6 at 50.
        Assert.Equal(5, Dia.FindDia(75), 5)
        ' Thickness is not interpolated: 75 takes the 0.5 set at 100.
        Assert.Equal(0.5, Thk.FindThk(75))
        Dia.Setup_Cones(Thk, New clsRiserStiffeningRing_Collection)
        Assert.Equal(1, Dia.Cones.Count)
        Assert.Equal({100.0, 50.0, 4.0, 6.0, 0.5}, {Dia.Cones(0).Elev_Top, Dia.Cones(0).Elev_Bot, Dia.Cones(0).Dia_Top, Dia.Cones(0).Dia_Bot, Dia.Cones(0).Thk})
        Assert.Equal(5, Dia.Cones.Find_Dia(75), 5)
    End Sub

    ' Each point covers down to the next one and may be passed by 1 % above it; the last runs to 0.
    <Theory>
    <InlineData(100, 4)>
    <InlineData(101, 3.96)>
    <InlineData(102, 0)>
    <InlineData(30, 6)>
    <InlineData(0, 6)>
    Public Sub FindDia_Interpolates_Within_Its_Ends(Elev As Double, Expected As Double)
        ' The 100–50 slope is 2 ft over 50 ft, so at 101 the diameter extends to 4 − 0.04 = 3.96;
        ' 102 lies beyond the 1 ft allowed above 100 and gives 0.
        Assert.Equal(Expected, Profile().FindDia(Elev), 4)
    End Sub

    <Fact>
    Public Sub FindDia_Turns_An_Inside_Diameter_Into_The_Outside_One()
        Dim Dia = Profile()
        Dia.Dia_Type = Dia_Type_ID
        Dim Thk As New clsThickness_Collection
        Thk.Add(100, 0.5)
        ' For inside diameters, two 0.5 in walls (1/12 ft) are added to the interpolated 5;
        ' passing True returns the inside value instead.
        Assert.Equal(5 + 1 / 12, Dia.FindDia(75, Thk), 5)
        Assert.Equal(5, Dia.FindDia(75, Thk, True), 5)
    End Sub

    ' A boundary belongs to the lower segment; above the top point there is no wall.
    <Theory>
    <InlineData(75, 0.5)>
    <InlineData(50, 0.375)>
    <InlineData(30, 0.375)>
    <InlineData(120, 0)>
    Public Sub FindThk_Takes_The_Segment_Below_Each_Point(Elev As Double, Expected As Double)
        Assert.Equal(Expected, Wall().FindThk(Elev))
    End Sub

    <Fact>
    Public Sub Extraction_Keeps_The_Range_Measured_From_Its_Bottom()
        Dim Thk As New clsThickness_Collection, Els As New ArrayList, Vals As New ArrayList
        Thk.Add(120, 0.5) : Thk.Add(80, 0.4) : Thk.Add(30, 0.3)
        ' Within 100–50 the points are 100 and 80, stored as 50 and 30 above the range bottom; the
        ' point at 30 lies below the range and is dropped.
        Thk.Extraction(100, 50, Els, Vals)
        Assert.Equal(New Object() {50.0, 30.0}, Els.ToArray())
        Assert.Equal(New Object() {0.5, 0.4}, Vals.ToArray())
        ' The same lists are reused and hold only this call's results; the top value is the
        ' point's own 4, not the 4.8 interpolation would give at 80.
        Profile().Extraction(80, 40, Els, Vals)
        Assert.Equal(New Object() {40.0, 10.0}, Els.ToArray())
        Assert.Equal(New Object() {4.0, 6.0}, Vals.ToArray())
    End Sub

    ' Cones are split into Cone_Num_Elem (3 by default) elements; diameters within 0.1 make no cone.
    <Fact>
    Public Sub Arraylist_Elev_Adds_The_Cone_Divisions()
        Dim Dia = Profile()
        Dim Els = Dia.Arraylist_Elev(True, Dia, Wall(), New clsRiserStiffeningRing_Collection)
        Assert.Equal(4, Els.Count)
        ' Three elements over 50 ft put divisions 50/3 apart, at 83.33 and 66.67, after the two
        ' profile points.
        Assert.Equal(100 - 50 / 3, CDbl(Els(3)), 6)
        Assert.Equal(50 + 50 / 3, CDbl(Els(2)), 6)
        Dim Straight = Profile(4.05)
        Assert.Equal(2, Straight.Arraylist_Elev(True, Straight, Wall(), New clsRiserStiffeningRing_Collection).Count)
    End Sub
End Class
