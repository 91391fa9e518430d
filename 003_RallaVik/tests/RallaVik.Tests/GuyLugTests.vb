Imports RallaVik.Module_Guys
Imports RallaVik.ValretroOutput

Public Class GuyLugTests

    ''' <summary>20 kip on the GuyFixture set, spelter socket at the lug, 1-1/2 in turnbuckle and clips at the deadman.</summary>
    Private ReadOnly Sys As clsGuySys = GuySystem({0.0, 120.0, 240.0}, {60.0, 60.0, 60.0}, True)
    Private ReadOnly FEA As Valretro_RisFEA.clsRisFEA = Model(Sys, New clsGuyTension_Collection)
    Private ReadOnly G As clsGuySet = Sys.GuySets(0)

    Public Sub New()
        G.MaxTension = New ArrayList({20.0, 12.0, 12.0})
        G.Hardware.SetAll(GuyTerm_Spelter, GW_Turnbuckle, GuyTerm_RopeClips, "1.5X18", GW_JawJaw)
        G.GuyLug.SetSingle(0.5, 0.5, 4, 2.5, 3, 2, 1.9, 0, 0, 0.375, 1)
    End Sub

    <Fact>
    Public Sub Single_Lug_Check()
        G.GuyLug.Tp = 0.5                                   ' a double lug's cheek plates, unused here
        Dim Out As clsOutput_Collection = Sys.GuyLugAnal(FEA, True, "ENGLISH", New clsTOC_Collection)
        Assert.Equal(G.GuyLug.Pt, Value(Out, "Pt"))
        Assert.Equal(20 * Math.Cos(G.AngIdeal(0)), Value(Out, "HL"), 9)
        Assert.Equal(20 * Math.Sin(G.AngIdeal(0)), Value(Out, "HV"), 9)
        ' SA-36 at the stack's 300 F: Fy 31.9 ksi; ASD allowables 0.6, 0.4, 0.66 and 1.0 Fy.
        Assert.Equal({31.9, 19.14, 12.76, 21.054, 31.9}, {"Fy", "Ft", "Fv", "Fb", "Fbr"}.Select(Function(P) Math.Round(Value(Out, P), 9)))
        ' Ring radius in inches: 48 / 2 + (A + B) / 2 + Rt1.
        Assert.Equal(27.75, Value(Out, "r"))
        ' Bearing on the 1-3/4 in spelter pin; the turnbuckle's 21.4 kip working load.
        Assert.Equal(20 / 1.75, Value(Out, "fbr"), 9)
        Assert.Equal(21.4, Value(Out, "TCp"))
    End Sub

    <Fact>
    Public Sub Single_Against_Double_Lug_And_No_Lug()
        Dim SingleOut As clsOutput_Collection = Sys.GuyLugAnal(FEA, True, "ENGLISH", New clsTOC_Collection)
        G.GuyLug.SetDouble(10, 3, 2.5, 1.9, 0, 4, 4, 0.5, 0.375, 1)
        Dim DoubleOut As clsOutput_Collection = Sys.GuyLugAnal(FEA, True, "ENGLISH", New clsTOC_Collection)
        Assert.StartsWith("Guy Single Lug", SingleOut(0).Description)
        Assert.StartsWith("Guy Double Lug", DoubleOut(0).Description)
        ' The same pull on two sections: the single plate through its hole, (B + D - Hd) Bt = 3.6,
        ' whose 3/8 in welds fail (28.25 > 21 ksi); the double plate between its stiffeners, 9 x 1.
        Assert.Equal(Value(SingleOut, "HV"), Value(DoubleOut, "HV"))
        Assert.Equal(3.6, Value(SingleOut, "Aaa"), 9)
        Assert.Equal(28.253, Value(SingleOut, "fw"), 3)
        Assert.Equal(9, Value(DoubleOut, "Ax"))
        Assert.Equal(Value(DoubleOut, "HV") * (4 / 2 + 4), Value(DoubleOut, "Mz"), 9)  ' HV (Pd / 2 + Hs)
        Assert.Equal({"FAIL", "PASS"}, {SingleOut(0).Result, DoubleOut(0).Result})
        ' A lug without thickness is no lug: nothing is checked.
        G.GuyLug.SetDouble(10, 3, 2.5, 1.9, 0, 0, 4, 0.5, 0.375, 0)
        Assert.Equal(0, Sys.GuyLugAnal(FEA, True, "ENGLISH", New clsTOC_Collection).Count)
        ' Back to single: the hole and cheek plate are kept as the single lug's.
        G.GuyLug.SetSingle(0.5, 0.5, 4, 2.5, 3, 2, 2.1, 0, 0.5, 0.375, 1)
        Assert.Equal({2.1, 0.5}, {G.GuyLug.Hd, G.GuyLug.Pt})
    End Sub

End Class
