Public Class AllowableStressTests
    ' A 2 ft OD shell in ksi: E 29000, Fy 50 cold; t gives D/t.
    Private Shared Function Shell(Thk As Double, Optional OD As Double = 2) As clsRisElem
        Shell = RiserElementTests.Elem(20, OD, Thk)
        Shell.EC = 29000 : Shell.FyC = 50 : Shell.Leff = 20
    End Function

    ' D/t 48 lies between 0.07 E/Fy = 40.6 and 0.31 E/Fy = 179.8: Mn = (0.021 E / (D/t) + Fy) S,
    ' with S = pi/64 (24^4 - 23^4) / 12; Slend = 240 / r, r = 8.3104, Fcr = 0.658^(Fy/Fe) Fy.
    <Fact>
    Public Sub Cylinder_Allowables_ASD_And_LRFD()
        Assert.Equal(30000, AISCAllowAxial(50000, 29000000.0, 0), 6)          ' Fy / (5/3)
        Dim S = Math.PI / 64 * (24 ^ 4 - 23 ^ 4) / 12, Mn = (0.021 * 29000 / 48 + 50) * S
        Dim Fcr = 0.658 ^ (50 / (Math.PI ^ 2 * 29000 / (240 / Math.Sqrt(1105 / 16)) ^ 2)) * 50
        For Each ASD In {True, False}
            Dim Allow As New clsAISCAllow With {.ASD = ASD}
            Dim E = Shell(0.5)
            Allow.Calc_AISC_Cylinder(E, New clsRisElem_Collection From {E}, False, False)
            Assert.Equal(48, Allow.Dt)
            Assert.Equal("NONCOMPACT", Allow.Classification)
            Assert.Equal(Mn, Allow.Mn, 6)                                     ' 13,317.7
            Assert.Equal(If(ASD, Mn / 1.67, Mn * 0.9), Allow.Mc, 6)           ' 7,974.7 / 11,985.9
            Assert.Equal(If(ASD, Mn / 1.67, Mn * 0.9) / S, Allow.FbAllow, 6)  ' 37.54 / 56.42
            Assert.Equal(Fcr, Allow.Fcr, 6)                                   ' 47.04
            Assert.Equal(If(ASD, Fcr / 1.67, Fcr * 0.9), Allow.FaAllow, 6)
        Next
    End Sub

    ' Compact below D/t 40.6 (Mn = Fy Zp), slender above 179.8 (Q = 0.038 E / (Fy D/t) + 2/3).
    <Theory>
    <InlineData(0.6, "COMPACT", 1)>
    <InlineData(0.5, "NONCOMPACT", 1)>
    <InlineData(0.12, "SLENDER", 0.038 * 29000 / (50 * 200) + 2 / 3)>
    Public Sub Section_Classification_Limits(Thk As Double, Classification As String, Q As Double)
        Dim Allow As New clsAISCAllow, E = Shell(Thk)
        Allow.Calc_AISC_Cylinder(E, New clsRisElem_Collection From {E}, False, False)
        Assert.Equal(Classification, Allow.Classification)
        Assert.Equal(Q, Allow.Q, 9)
        If Classification = "COMPACT" Then Assert.Equal(50 * (24 ^ 3 - 22.8 ^ 3) / 6, Allow.Mn, 6)
        If Classification = "SLENDER" Then Assert.Equal(0.33 * 29000 / 200, Allow.FcrB, 9)
    End Sub

    ' Inelastic E2-4 below sm = sqrt(2 pi² E / Fy) = 126.1, elastic 12 pi² E / (23 Slend²) above.
    <Theory>
    <InlineData(100, 12977.78)>
    <InlineData(200, 3733.29)>
    Public Sub AISCAllowAxial_Branches(Slend As Single, Expected As Double)
        Assert.Equal(Expected, AISCAllowAxial(36000, 29000000.0, Slend), 1)
    End Sub

    ' Mean radius (12 OD - t) / 2; Ao = 0.83 / sqrt(1 + R/t / 100) up to R/t 212, 0.7 / ... above.
    <Theory>
    <InlineData(100, 0.83 / 1.4142135623731)>
    <InlineData(250, 0.7 / 1.6124515496597)>
    Public Sub API_Limit_States(Rt As Double, Ao As Double)
        Dim Limits As New clsAPI_Limit_Collection
        Limits.Add(Shell(0.5, (2 * Rt * 0.5 + 0.5) / 12), True, False)
        Dim L = Limits(0)
        Assert.Equal(Rt, L.Rt(), 9)
        Assert.Equal(Ao, L.Ao(), 9)
        Assert.Equal(0.1887 + 0.8113 * Ao, L.Ah(), 9)
        Assert.Equal(0.605 * 27000000.0 / Rt, L.Scr(), 4)              ' hot E
        Assert.Contains(Rt.ToString("0.00"), Limits.RTBOut_Allow("ENGLISH", New clsTOC_Collection).Text)
    End Sub
End Class
