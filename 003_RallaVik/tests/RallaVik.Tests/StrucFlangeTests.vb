Imports RallaVik.StrucFlanges
Imports RallaVik.Riser_Thickness
Imports RallaVik.ValretroOutput

Public Class StrucFlangeTests
    ''' <summary>
    ''' A plate flange at 10 ft on the 4 ft shell of the test riser: 12 bolts of 1 in (Fu 58 ksi,
    ''' 70 % preload) on a 52 in circle, 56 in OD, gussets 6 x 1/2 in with 1 in flats.
    ''' </summary>
    Private Function Flange(ByVal Type As String, ByVal Tf As Double, Optional ByVal ASD As Boolean = True) As clsOutput_Collection
        Dim SF As New clsStrucFlange_Collection
        SF.Add(Type, 10, 12, "A-36", 1, 58000, 56, 48, 52, 36000, "A307", 29000000.0, 29000000.0, 6, 0.5, 1, 70000, Tf, 0.375, 70, Plate_Flange, 0)
        Return SF.StrucFlg_Analysis(Riser(10000, 40000), Combos(ASD), "", New clsTOC_Collection, "ENGLISH", False)
    End Function

    <Fact>
    Public Sub StrucFlg_Analysis_Checks_The_Flange_On_The_Solved_Riser()
        Dim O = Flange(SFType_No_Gusset, 0.75)
        ' Member end forces 30 ft below the 10 kip load (ft-lb), 40 kip down.
        Assert.Equal(300000, Fig(O, "Moment on Flange"), 3)
        Assert.Equal(-40000, Fig(O, "Vertical Load"), 3)
        Assert.Equal(10000, Fig(O, "Shear Load"), 3)
        Assert.Equal(19743.59, Fig(O, "Bolt Load due to"), 2)     ' 4 x 3,600,000 / (12 x 52) - 40,000 / 12
        Assert.Equal(10299.55, Fig(O, "Bolt Initial Load"), 2)    ' 22,040 x 0.85 x 0.70 x 0.7854
        Assert.Equal(171.66, Fig(O, "Torque"), 2)                 ' 0.2 Fi d / 12
        ' No prying (Tf > Tc = 0.695): (8 P B' / (Lg Fb (1 + delta alpha')))^0.5, alpha' = -0.1152.
        Assert.Equal(0.775, Fig(O, "Required Flange Thickness"), 4)
    End Sub

    <Fact>
    Public Sub Lrfd_Raises_The_Bolt_Plate_And_Weld_Allowables()
        For Each ASD As Boolean In {True, False}
            Dim O = Flange(SFType_No_Gusset, 0.75, ASD)
            Assert.Equal(If(ASD, 22.04, 32.48), Fig(O, "Allowable Bolt Tensile Stress"), 6)
            Assert.Equal(If(ASD, 11.6, 17.4), Fig(O, "Allowable Bolt Shear Stress"), 6)
            Assert.Equal(If(ASD, 32.4, 48.6), Fig(O, "Allowable Weak Bending"), 6)
            Assert.Equal(If(ASD, 21000, 31500), Fig(O, "Allowable Weld Stress"), 6)
        Next
    End Sub

    <Fact>
    Public Sub Gussets_Drop_Prying_And_Size_The_Flange_As_A_Beam()
        ' Tf 1/2 < Tc 0.695, so the flange without gussets pries: Q = 11,261 lb a bolt; CC = 0.2759.
        Dim No = Flange(SFType_No_Gusset, 0.5), W = Flange(SFType_W_Gussets, 0.5)
        Assert.Equal(11261, Fig(No, "Prying Force"), 0)
        Assert.Equal(24694.7, Fig(No, "Min. Force"), 1)             ' 1.1 (P + Q) (1 - CC)
        Assert.Equal(15725.5, Fig(W, "Min. Force"), 1)              ' 1.1 P (1 - CC)
        Assert.Equal(18854.5, Fig(No, "Actual Resultant"), 1)       ' CC (P + Q) + Fi
        Assert.Equal(15747.3, Fig(W, "Actual Resultant"), 1)
        ' Mmax = P (pi Dbc / N) / 8 / 12 = 2,799.8; t = (6 x 12 Mmax / ((Do - Ds) Fb))^0.5.
        Assert.Equal(0.8819, Fig(W, "Required Flange Thickness"), 4)
        ' Gusset: effective length tan(theta) es = 5/3 x 2, fa / Fa + |fb| / Fb = 11,674 / 20,406 + 4,568 / 21,600.
        Assert.Equal(3.3333, Fig(W, "Eff Length of Gusset"), 4)
        Assert.Equal(0.7836, Fig(W, "fa / Fa + fb / Fb"), 4)
        ' The input report names the shell and the gussets only when there are gussets.
        Dim Thk As clsThickness_Collection = Nothing
        Dim Dia = Diameters(Thk)
        Dim SF As New clsStrucFlange_Collection
        SF.Add(SFType_W_Gussets, 10, 12, "A-36", 1, 58000, 56, 48, 52, 36000, "A307", 29000000.0, 29000000.0, 6, 0.5, 1, 70000, 0.5, 0.375, 70, Plate_Flange, 0)
        Assert.Equal(48, SF(0).Ds(Dia, Thk), 6)
        Assert.Equal(6, Fig(SF.Generate_Output("ENGLISH", Dia, Thk), "Height of Gusset"), 6)
        SF(0).Type = SFType_No_Gusset
        Assert.Throws(Of ArgumentException)(Function() Fig(SF.Generate_Output("ENGLISH", Dia, Thk), "Height of Gusset"))
    End Sub

    ' A project file without the preload key reads back as the 70 % flange above.
    <Fact>
    Public Sub A_File_Without_The_Preload_Reads_As_A_70_Percent_Flange()
        Dim SF As New clsStrucFlange_Collection, Back As New clsStrucFlange_Collection, Path = IO.Path.GetTempFileName
        SF.Add(SFType_No_Gusset, 10, 12, "A-36", 1, 58000, 56, 48, 52, 36000, "A307", 29000000.0, 29000000.0, 6, 0.5, 1, 70000, 0.75, 0.375, 70, Plate_Flange, 0)
        Using Sw As New StreamWriter(Path) : SF.FileIO("R", Nothing, Sw, "WRITE", False, 0, 0) : End Using
        File.WriteAllLines(Path, File.ReadAllLines(Path).Where(Function(L) Not L.StartsWith("""R_STRUCFLG_0_FP""")))
        Using Sr As New StreamReader(Path) : Back.FileIO("R", Sr, Nothing, "READ", False, 0, 0) : End Using
        Dim O = Back.StrucFlg_Analysis(Riser(10000, 40000), Combos(True), "", New clsTOC_Collection, "ENGLISH", False)
        Assert.Equal(10299.55, Fig(O, "Bolt Initial Load"), 2)
    End Sub
End Class
