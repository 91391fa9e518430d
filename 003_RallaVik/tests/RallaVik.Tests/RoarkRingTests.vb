Public Class RoarkRingTests
    ' A 2 x 1 ring bar on the shell OD: Dc 1, I 8/12, S 8/12, A 2, Rm 51; w = F / (2 pi R),
    ' Mpos = 1.5 w Rm² governs, Fb = 1.1 Fy / Nd.
    <Fact>
    Public Sub Case15_Ring_Bending_From_A_Radial_Load()
        Dim Ring As New clsRectangle_Collection, fb, Fb_Allow As Double
        Ring.AddRect("Ring", 2, 1, 1, 0)
        Dim Report = New clsRoark_Ed7_Table9_2_Case15().Calc(50, 0.5, 10000, Ring, 29000000.0, 36000, 1.5, fb, Fb_Allow, "ENGLISH", 0)
        Dim w = 10000 / (100 * Math.PI)
        Assert.Equal(w, Value(Report, "w"), 9)
        Assert.Equal((8 / 12) / (2 * 51 ^ 2), Value(Report, "Alpha"), 12)
        Assert.Equal(1.5 * w * 51 ^ 2 / (8 / 12), fb, 6)
        Assert.Equal(26400, Fb_Allow, 9)
        Assert.Equal("FAIL", Report(0).Result)
    End Sub

    ' In metric the stress and its allowable are both reported in the caller's units.
    <Fact>
    Public Sub Case15_Stress_And_Allowable_Share_The_Units()
        Dim Ring As New clsRectangle_Collection, fb, Fb_Allow As Double
        Ring.AddRect("Ring", 2, 1, 1, 0)
        Dim Report = New clsRoark_Ed7_Table9_2_Case15().Calc(50, 0.5, 10000, Ring, 200000, 250, 1.5, fb, Fb_Allow, "METRIC", 0)
        Dim Item = Function(P As String) Report.Cast(Of clsOutput).First(Function(O) O.Parameter = P)
        Assert.Equal(fb, CDbl(Item("fb").GetValue("METRIC")), 9)
        Assert.Equal(Fb_Allow, CDbl(Item("Fb").GetValue("METRIC")), 9)
    End Sub

    ' Ed. 4 Table 8 Case 19 swept over 0..180 degrees: with the load at the bottom or the top the
    ' largest moment is 1.5 w R² at the load; Fb = 0.6667 Fy.
    <Theory>
    <InlineData(0)>
    <InlineData(180)>
    Public Sub Case19_Ring_Moment_Peaks_At_The_Load(Angle_Load As Double)
        Dim fb, Fb_Allow As Double
        Dim Report = New clsRoark_Ed4_Table8_Case19().Calc(50, 0.5, 10000, Angle_Load, 10, 36000, fb, Fb_Allow, "ENGLISH", 0)
        Assert.Equal(Angle_Load, Value(Report, "Angle"))
        Assert.Equal(1.5 * 10000 / (100 * Math.PI) * 2500 / 10, fb, 6)
        Assert.Equal(24001.2, Fb_Allow, 6)
        Assert.Equal("PASS", Report(0).Result)
    End Sub
End Class
