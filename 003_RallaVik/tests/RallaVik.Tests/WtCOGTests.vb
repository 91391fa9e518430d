Imports RallaVik.Baseplate_Module
Imports RallaVik.MembJointLoads
Imports RallaVik.Module_Guys
Imports RallaVik.Riser_Diameters
Imports RallaVik.Stiffening_Rings
Imports RallaVik.StrucFlanges

Public Class WtCOGTests
    <Fact>
    Public Sub Baseplate_Flange_Ring_And_Guy_Wire_Weights_Centres_And_The_Masses_They_Append()
        Dim Dia As New clsDiameter_Collection
        Dia.Add(100, 2.5)                                                    '30 in shell
        Dim RisMasses As New clsRisMembJointLoad_Collection
        Dim Out As New clsOutput_Collection
        Dim Wt As Double, COG As Double

        ' The single baseplate's annulus is π/4 (60² - 48²) in² at 1 in thick; dividing by 1728
        ' gives ft³, and times 490 gives about 288.6 lb. Its COG is at mid-thickness, 0.5 in =
        ' 1/24 ft.
        Dim BP As New clsBaseplate With {.Type = BP_Type_Single, .OD = 60, .ID = 48, .Tb = 1, .Density = 490, .Pw = 0}
        ' Wt_COG also appends this weight to RisMasses as a joint load at elevation 0.
        BP.Wt_COG(Out, Wt, COG, "ENGLISH", RisMasses, Dia, Nothing, New clsTOC_Collection)
        Assert.Equal(Math.PI / 4 * (60 ^ 2 - 48 ^ 2) / 1728 * 490, Wt, 6)     '288.6 lb
        Assert.Equal(1 / 24, COG, 9)                                         'mid-thickness, ft
        ' Each Wt_COG call appends its mass in call order, so later indices belong to the flange
        ' (1), ring (2) and guy wires (3).
        Assert.Equal(Wt, RisMasses(0).JtLoad)
        Assert.Equal(0, RisMasses(0).Elev)
        Assert.Equal(OutputType_WtCOG, Out(0).OutputType)

        Dim Flanges As New clsStrucFlange_Collection
        Flanges.Add(New clsStrucFlange With {.Type = SFType_No_Gusset, .Elev = 50, .Dod = 40, .Tf = 1})
        Wt = 0
        Flanges.Wt_COG(Out, Wt, COG, "ENGLISH", Dia, Nothing, RisMasses, New clsTOC_Collection)
        ' A no-gusset flange counts two plates, each of 40 in OD around the 30 in shell, 1 in
        ' thick.
        Assert.Equal(2 * Math.PI / 4 * (40 ^ 2 - 30 ^ 2) / 1728 * 490, Wt, 6)     'a pair of plates
        Assert.Equal(50, COG)
        Assert.Equal(50, RisMasses(1).Elev)

        Dim Rings As New clsRiserStiffeningRing_Collection
        Rings.Add(New clsRiserStiffeningRing With {.Elevation = 40, .Ring_Type = Ring_Type_StiffRing})
        Rings(0).Stiffening_Ring.Shape = "CUSTOM"
        ' The custom bar is 4 x 0.5 = 2 in² in area.
        Rings(0).Stiffening_Ring.Custom.AddRect("Bar", 4, 0.5, 2, 0, 0, True)
        Rings.Wt_COG(Out, Wt, COG, Dia, Nothing, RisMasses, "ENGLISH", New clsTOC_Collection)
        ' The weight is that area over 144 in ft², times the circumference π (30 + 2·4) / 12 ft,
        ' times 490.
        Assert.Equal(2 / 144 * Math.PI * (30 + 2 * 4) / 12 * 490, Wt, 3)         'Single precision
        Assert.Equal(40, RisMasses(2).Elev)

        Dim Guys As New clsGuySys With {.GuysPerSet = 3}
        Guys.GuySets.Add(New clsGuySet With {.Elev = 80, .Wt = 1.5, .LenIdeal = New ArrayList From {100.0, 100.0, 100.0}})
        Wt = 0 : COG = 0
        Guys.WtGuyWires_COG(Out, Wt, COG, "ENGLISH", New clsTOC_Collection, RisMasses)
        ' Three 100 ft wires at 1.5 lb/ft give 450 lb, of which half (225 lb) is carried at the 80
        ' ft set.
        Assert.Equal(3 * 100 * 1.5 / 2, Wt)                                    'half of each wire at the stack
        Assert.Equal(80, COG)
        Assert.Equal(Wt, RisMasses(3).JtLoad)
    End Sub

    <Fact>
    Public Sub A_Ring_Whose_Section_Fails_Stops_The_Weight_Sum()
        Dim Dia As New clsDiameter_Collection
        Dia.Add(100, 2.5)
        Dim Rings As New clsRiserStiffeningRing_Collection
        Rings.Add(New clsRiserStiffeningRing With {.Elevation = 40, .Ring_Type = Ring_Type_StiffRing})
        Rings(0).Stiffening_Ring.Shape = "CUSTOM"
        Rings(0).Stiffening_Ring.Custom = Nothing
        ' A CUSTOM ring with no section throws instead of being skipped.
        Assert.ThrowsAny(Of Exception)(Sub() Rings.Wt_COG(New clsOutput_Collection, 0, 0, Dia, Nothing, New clsRisMembJointLoad_Collection, "ENGLISH", New clsTOC_Collection))
    End Sub

    <Fact>
    Public Sub A_Set_Without_A_Lug_Adds_No_Lug_Weight()
        Dim Dia As New clsDiameter_Collection
        Dia.Add(100, 4)
        Dim Guys As New clsGuySys With {.GuysPerSet = 3}
        Guys.GuySets.Add(New clsGuySet With {.Elev = 80})
        ' Only the first set gets a lug through SetSingle, so the COG stays at its 80 ft and a
        ' single mass is appended.
        Guys.GuySets(0).GuyLug.SetSingle(0.5, 0.5, 4, 2.5, 3, 2, 1.9, 0, 0, 0.375, 1)
        Guys.GuySets.Add(New clsGuySet With {.Elev = 60})                   'no lug
        Dim Wt As Double, COG As Double, RisMasses As New clsRisMembJointLoad_Collection
        Guys.WtGuyLug_COG(New clsOutput_Collection, Wt, COG, "ENGLISH", New clsTOC_Collection, Dia, Nothing, RisMasses)
        Assert.Equal(80, COG, 9)
        Assert.Equal(1, RisMasses.Count)
    End Sub
End Class
