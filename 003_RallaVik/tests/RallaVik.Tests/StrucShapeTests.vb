Public Class StrucShapeTests
    Private Shared ReadOnly Shapes As clsShapes = Loaded()

    Private Shared Function Loaded() As clsShapes
        Loaded = New clsShapes
        Loaded.Setup_Shapes()
    End Function

    <Fact>
    Public Sub Catalogue_Lists_And_Looks_Up_Shapes()
        Assert.Equal("C3X4.1", Shapes.Size_List("American", Shape_Channel)(0))
        Dim C = Shapes.Properties("american_c3x4.1")
        Assert.Equal({3.0, 1.41, 0.27, 0.17}, {C.D, C.Bf, C.Tf, C.Tw})
        Assert.Equal(New Object() {"CHANNEL", "IBEAM", "ANGLE", "TEE", "FLAT", "CUSTOM"}, Shapes.Shape_List("American").ToArray())
        Assert.Contains("AMERICAN_W8X31", Shapes.Size_List(Shape_IBeam).Cast(Of String))
        Assert.Equal("CUSTOM", Shapes.Country_List(True).Cast(Of String).Last())
        ' L4x3x1/2: a 0.5 x 4 leg and a 2.5 x 0.5 leg, 3 in wide overall, area 3.25.
        Dim L = Shapes.StrucShape("American", "L4x3x1/2").Rectangles()
        Assert.Equal(2, L.Count)
        Assert.Equal(3.25, L.Comb_Area, 9)
        Assert.Equal(3, L(1).Xc + L(1).Dx / 2 - (L(0).Xc - L(0).Dx / 2), 9)
    End Sub

    ' A miss returns the first entry; a flat bar is built, not looked up; I-beams are cut into tees.
    <Fact>
    Public Sub Lookup_Rules()
        Assert.Equal("C3X4.1", Shapes.Properties("AMERICAN_NONE").Size)
        Dim Flat = Shapes.StrucShape("American", "", 3, 0.5)
        Assert.Equal({Shape_Flat, "3", "0.5"}, {Flat.Shape, CStr(Flat.D), CStr(Flat.Tf)})
        Dim Tee = Shapes.StrucShape("American", "W8X31 (Cut In Half)")
        Assert.Equal(Shape_Tee, Tee.Shape)
        Assert.Equal(4, Tee.D)
    End Sub

    ' Rows of the I-beam table (AISC W shapes; EN 10365 IPE/HE in mm / 25.4).
    <Theory>
    <InlineData("American", "W8X31", 8, 8, 0.435, 0.285)>
    <InlineData("American", "W14X90", 14, 14.5, 0.71, 0.44)>
    <InlineData("European", "IPE300", 300 / 25.4, 150 / 25.4, 10.7 / 25.4, 7.1 / 25.4)>
    <InlineData("European", "HEA200", 190 / 25.4, 200 / 25.4, 10 / 25.4, 6.5 / 25.4)>
    <InlineData("European", "HEB300", 300 / 25.4, 300 / 25.4, 19 / 25.4, 11 / 25.4)>
    Public Sub IBeam_Rows(Country As String, Size As String, D As Double, Bf As Double, Tf As Double, Tw As Double)
        Dim S = Shapes.Database.Member(Country, Shape_IBeam, Size)
        Assert.Equal({D, Bf, Tf, Tw}.Select(Function(V) Math.Round(V, 6)), {S.D, S.Bf, S.Tf, S.Tw})
    End Sub

    ' Stiffener layouts: W8X31 the hard way is two 0.435 x 8 flanges and a 7.13 x 0.285 web; the
    ' angle with its long leg inward is shifted so its centroid lies on Y = 0.
    <Fact>
    Public Sub Stiffener_Rectangles_And_Dimensions()
        Dim Rects As New clsRectangle_Collection, Dims As New clsLinearDimCollection
        Shapes.StrucShape("American", "W8X31").Setup_Stiffener_Rectangles(Config_IBeam_Hard, Rects, Dims, "ENGLISH")
        Assert.Equal(3, Rects.Count)
        Assert.Equal(2 * 8 * 0.435 + 7.13 * 0.285, Rects.Comb_Area, 9)
        Assert.Equal(4, Dims.Count)
        Rects = New clsRectangle_Collection
        Shapes.StrucShape("American", "L4x3x1/2").Setup_Stiffener_Rectangles(Config_Angle_Long_In, Rects, Dims, "ENGLISH")
        Assert.Equal(1.25 * 1.5 / 3.25, Rects(0).Yc, 9)
        Assert.Equal(-1.5 + 1.25 * 1.5 / 3.25, Rects(1).Yc, 9)
        Assert.Equal(4, Dims.Count)
        Shapes.StrucShape("American", "", 3, 0.5).Setup_Stiffener_Rectangles(Config_None, Rects, Dims, "ENGLISH")
        Assert.Equal(2, Dims.Count)                             ' a flat bar: width and thickness
    End Sub
End Class
