Imports RallaVik.Baseplate_Module
Imports RallaVik.Riser_Thickness
Imports RallaVik.ValretroOutput

Public Class BaseplateTests
    ''' <summary>
    ''' A chair under the 4 ft base of the test riser: 12 bolts of 1-1/2 in (Fu 58 ksi) on a 56 in
    ''' circle, plate 44 to 62 in x 1-1/2 in, gussets 3 in apart, 3/8 in welds.
    ''' </summary>
    Private Function Chair(ByVal Type As String) As clsBaseplate
        Return New clsBaseplate With {.Type = Type, .ID = 44, .OD = 62, .BCD = 56, .Dbolt = 1.5, .Dbh = 1.75, .Wg = 3,
                                      .Tb = 1.5, .Tt = 1.5, .Hg = 12, .Tg = 0.75, .Fbolt = 58000, .Fw = 0.375}
    End Function

    Private Function Run(ByVal BP As clsBaseplate, Optional ByVal ASD As Boolean = True) As clsOutput_Collection
        Return BP.Calculation_All(Riser(10000, 40000), Combos(ASD), ASD, New clsTOC_Collection, "ENGLISH")
    End Function

    <Fact>
    Public Sub Calculation_All_Checks_The_Chair_On_The_Solved_Riser()
        Dim O = Run(Chair(BP_Type_ChairCont))
        ' Only load 1 is a stress case: 10 kip at 40 ft gives 400 kip-ft, with 40 kip down.
        Assert.Equal("Baseplate Analysis, Worst Case Load #  1 - Dead + Wind", O.Item(0).Description)
        Assert.Equal(400, Fig(O, "Moment on Baseplate"), 6)
        Assert.Equal(40, Fig(O, "Vertical Load"), 6)
        Assert.Equal(10, Fig(O, "Shear Load"), 6)
        ' Brownell & Young iteration (Eqns 10.3 to 10.27) settles at pass 10; bolt root area 1.2938 in2.
        Assert.Equal(17268.5, Fig(O, "Max Bolt Load"), 1)
        Assert.Equal(509.1, Fig(O, "fc*(2*k*Dbc+tt3)"), 1)
        ' Shell at the chair, a = (Dbc - Ds) / 2 = 4: 1.76 (17,268 x 4 / (14.66 x 12 x 32,400))^(2/3) 24^(1/3).
        Assert.Equal(0.2678, Fig(O, "1.76*(Pbolt*a"), 4)
        Assert.Equal(3, Fig(O, "(Do - Dbc) / 2"), 6)
    End Sub

    <Fact>
    Public Sub Lrfd_Raises_The_Bolt_Plate_Gusset_And_Weld_Allowables()
        For Each ASD As Boolean In {True, False}
            Dim O = Run(Chair(BP_Type_ChairCont), ASD)
            Assert.Equal(If(ASD, 19.14, 29), Fig(O, "Allowable Bolt Tensile Stress"), 6)
            Assert.Equal(If(ASD, 32.4, 48.6), Fig(O, "Allowable weak axis"), 6)
            Assert.Equal(If(ASD, 21, 31.5), Fig(O, "Allowable Weld Stress"), 6)
            ' Pbolt / (Ngus x 18,000 or 27,000 x L), Pbolt 17,268 or 17,259 lb, L = 7 in.
            Assert.Equal(If(ASD, 0.06853, 0.04566), Fig(O, "Reqd Gusset Thk"), 5)
        Next
    End Sub

    <Fact>
    Public Sub Each_Type_Sizes_Its_Own_Parts()
        ' Single plate: bearing governs, 7 (3 x 509.1 / 32,400)^0.5 = 1.520; weld on the shell
        ' 4,800 kip-in / (pi 48^2 / 4 x 0.707 x 0.375) = 10.0 ksi.
        Dim O = Run(Chair(BP_Type_Single))
        Assert.Equal(1.5198, Fig(O, "Required Baseplate Thickness"), 4)
        Assert.Equal(10.005, Fig(O, "Weld Stress"), 3)
        ' A new baseplate's own 1/4 in weld: 10.005 x 0.375 / 0.25.
        Dim OwnWeld = Chair(BP_Type_Single) : OwnWeld.Fw = New clsBaseplate().Fw
        Assert.Equal(15.008, Fig(Run(OwnWeld), "Weld Stress"), 3)
        ' Single plate with gussets: bolt pull 3 in down the gusset, 6 x 8,634 x 4 x 3 / (2.636^2 x 21,600 x 12).
        Assert.Equal(0.3451, Fig(Run(Chair(BP_Type_SingleGus)), "Required Thickness of Gussets"), 4)
        ' Segmented chair: the shell is loaded over 2 At = 12 in only.
        O = Run(Chair(BP_Type_ChairSeg))
        Assert.Equal(12, Fig(O, "2 * At"), 6)
        Assert.Equal(0.3061, Fig(O, "1.76*(Pbolt*a"), 4)
        ' No type, or data missing, gives no check.
        Assert.Null(Run(Chair(BP_Type_None)))
        Dim NoCircle = Chair(BP_Type_ChairCont) : NoCircle.BCD = 0
        Assert.Null(Run(NoCircle))
        Dim Thk As clsThickness_Collection = Nothing
        Dim Dia = Diameters(Thk)
        Assert.Equal(6, Fig(Chair(BP_Type_ChairSeg).Generate_Output("ENGLISH", Dia, Thk), "Width of Top Segmented Plate"), 6)
        Assert.Equal(0, Chair(BP_Type_None).Generate_Output("ENGLISH", Dia, Thk).Count)
    End Sub

    <Fact>
    Public Sub A_Clone_Keeps_The_Sts_Bolt_Tension_Method()
        Dim STS = Chair(BP_Type_ChairCont) : STS.TensionSTS = True
        Assert.Equal(Fig(Run(STS), "Max Bolt Load"), Fig(Run(STS.Clone), "Max Bolt Load"))
    End Sub

    <Fact>
    Public Sub Tables_Interpolate_Clamp_Invert_And_Step()
        Dim BP As New clsBaseplate
        Dim k As Single = 0.325
        Assert.Equal(1.575, BP.Ccval(k), 4)
        k = 0.7
        Assert.Equal(1.765, BP.Ctval(k), 4)
        Assert.Equal(0.6F, k)                         ' clamped in the caller's variable
        k = 0.5 : Assert.Equal(0.393, BP.Zval(k), 4)
        k = 0.05 : Assert.Equal(0.76, BP.Jval(k), 4)
        Dim lb As Single = 0.75
        Assert.Equal(0.06621, BP.CC1val(lb), 5)
        lb = 4 : Assert.Equal(0.125, BP.CC2val(lb), 5) ' flat from 3 up
        Dim bl As Single = 1.5
        Assert.Equal(0.168, BP.Gama1(bl), 4)
        bl = 1 / 1.5                                  ' inverted to 1.5, the other column is read
        Assert.Equal(0.071, BP.Gama1(bl), 4)
        bl = 1.5 : Assert.Equal(0.071, BP.Gama2(bl), 4)
        Assert.Equal(0.8125, BP.BoltELookup(1.0F), 6)
        Assert.Equal(0.90625, BP.BoltELookup(1.1F), 6) ' next size up, 1-1/8
        Assert.Equal(2.3125 * 3.5 / 3, BP.BoltELookup(3.5F), 4)
    End Sub

    <Fact>
    Public Sub Anchor_Chair_Catalogue_Ships_Beside_The_Library()
        Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AnchorChair.xml")))
        ' Reads the AnchorChair table and filters it on Dia_bolt; either missing throws.
        Call New clsBaseplate().GetAnchorChairData(1.5)
    End Sub
End Class
