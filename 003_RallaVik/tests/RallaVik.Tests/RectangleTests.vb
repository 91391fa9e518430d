Public Class RectangleTests
    <Fact>
    Public Sub Built_Up_Sections_Combine_Rectangles()
        Dim Bar As New clsRectangle_Collection
        Bar.AddRect("Bar", 2, 4, 0, 0)
        Assert.Equal({8, 10.66667, 2.66667, 5.33333, 2.66667, 1.1547}, {Bar.Comb_Area, Math.Round(Bar.Comb_Ix, 5), Math.Round(Bar.Comb_Iy, 5), Math.Round(Bar.Comb_Sx, 5), Math.Round(Bar.Comb_Sy, 5), Math.Round(Bar.Comb_rx, 4)})
        ' I-beam D 10, Bf 5, Tf 0.5, Tw 0.25: flanges 2 * (5/96 + 2.5 * 4.75²) + web 0.25 * 9³ / 12.
        Dim Beam As New clsStrucShape
        Beam.SetAll(Country_American, Shape_IBeam, "T", 10, 5, 0.5, 0.25)
        Dim I = Beam.Rectangles()
        Assert.Equal(7.25, I.Comb_Area, 9)
        Assert.Equal(5, I.Comb_Yc, 9)
        Assert.Equal(2 * (5 / 96 + 2.5 * 4.75 ^ 2) + 0.25 * 729 / 12, I.Comb_Ix, 9)
        Assert.Equal((2 * (5 / 96 + 2.5 * 4.75 ^ 2) + 0.25 * 729 / 12) / 5, I.Comb_Sx, 9)
        Assert.Contains("Sx_Tot", ReportText(I.Sect_Prop_Table("ENGLISH")))
        ' A bar's other allowables (Fy 36, Fu 58, Nd 1.5); with no end moments Cb is 1.
        Dim Flat As New clsRectangle
        Flat.SetAll("Bar", 1, 6, 0, 0, 48, 36, 58, 29000, 1.5, "ENGLISH")
        Assert.Equal(30, Flat.Allow_Weak_Bend_Stress().Value, 9)
        Assert.Equal(24, Flat.Ftg_Allow().Value, 9)
        Assert.Equal(58 / 1.8, Flat.Ftn_Allow().Value, 9)
        Assert.Equal(1, Flat.Calc_Cb().Value)
    End Sub

    ' A bar turned by Angle_Deg about its centre: Ix = (A/12)(Dy² cos² + Dx² sin²), with the
    ' extreme fibre at half the projected height.
    <Theory>
    <InlineData(0, 10.666667, 5.333333)>
    <InlineData(30, 8.666667, 3.882827)>
    <InlineData(45, 6.666667, 3.142697)>
    <InlineData(90, 2.666667, 2.666667)>
    Public Sub Rotated_Rectangles(Angle As Double, Ix As Double, Sx As Double)
        Dim Bar As New clsRectangle_Collection
        Bar.AddRect("Bar", 2, 4, 3, -1, Angle)
        Assert.Equal(Ix, Bar(0).Sect_Ix("ENGLISH"), 5)
        Assert.Equal(Sx, Bar(0).Sect_Sx("ENGLISH"), 5)
        Assert.Equal(Ix, Bar.Comb_Ix, 5)
        Assert.Equal(Sx, Bar.Comb_Sx, 5)
    End Sub

    ' A shell of 36 segments: area 2 pi R t, I = 18 t m (R² + (m² + t²) / 12) with m = 2 pi R / 36.
    <Fact>
    Public Sub Cylinder_And_Stiffener_Builders()
        Dim Shell As New clsRectangle_Collection
        Shell.Create_Cylinder(60, 0.5, ArrayList.Repeat(True, 36))
        Assert.Equal(93.462381, Shell.Comb_Area, 5)
        Assert.Equal(41465.98959, Shell.Comb_Ix, 4)
        Assert.Equal(41465.98959, Shell.Comb_Iy, 4)
        ' Four 4 x 0.5 stiffeners 90 degrees apart on a 60 in shell, centred at R 32.
        Dim Stiff As New clsRectangle_Collection
        Stiff.Add_VerStiff(4, 0.5, 0, 4, 60)
        Stiff.Analyze()
        Assert.Equal(8, Stiff.Comb_Area, 9)
        Assert.Equal(2 * (1 / 24 + 8 / 3) + 4096, Stiff.Comb_Ix, 6)
        ' Two 6 x 0.5 baseplate gussets 4 in apart: inner faces at y = +-2.
        Dim Gus As New clsRectangle_Collection
        Gus.Add_BP_2Gus(6, 0.5, 4, 0, 1, 60)
        Gus.Analyze()
        Assert.Equal(Math.Sqrt(896) + 3, Gus.Comb_Xc, 9)
        Assert.Equal(2 * (0.0625 + 3 * 2.25 ^ 2), Gus.Comb_Ix, 9)
        ' A 6 in repad each side of a 12 in hole: 24 arcs 0.5 thick per side, mirrored about it.
        Dim Pad As New clsRectangle_Collection
        Pad.Add_Repad(12, 6, 0.5, 0, 60)
        Pad.Analyze()
        Assert.Equal(48, Pad.Count)
        Assert.Equal(0, Pad.Comb_Yc, 9)
        Assert.Equal(48 * 0.5 * 30.25 * 2 * Math.Asin(0.1) / 24, Pad.Comb_Area, 9)
    End Sub

    ' Lb*d/t² against 0.08 E/Fy = 64.4 and 1.9 E/Fy = 1530.6 (E 29000, Fy 36, Nd 1.5, d 6, t 1).
    <Theory>
    <InlineData(10, 30)>
    <InlineData(48, 30)>
    <InlineData(200, 26.684028)>
    <InlineData(300, 20.407407)>
    Public Sub Allowable_Strong_Axis_Bending_Of_A_Bar(Lb As Double, Fbs As Double)
        Dim Bar As New clsRectangle
        Bar.SetAll("Bar", 1, 6, 0, 0, Lb, 36, 58, 29000, 1.5, "ENGLISH")
        Assert.Equal(Fbs, Bar.Allow_Strong_Bend_Stress_Value(), 5)
    End Sub

    ' Two 2 in breech stiffeners of 4 in² each side of a 12 in hole: 8 arcs each, spanning their width.
    <Fact>
    Public Sub Breech_Stiffener_Spans_Its_Width()
        Dim Stiff As New clsRectangle_Collection
        Stiff.Add_Breech_Stiff(12, 4, 0, 60)
        Stiff.Analyze()
        Assert.Equal(16, Stiff.Count)
        Assert.Equal(2 * 2 * 31 * 2 * Math.Asin(1 / 30), Stiff.Comb_Area, 9)
    End Sub

    ' A 2 x 4 bar in metric is its English value converted once; a short bar reports its rows.
    <Fact>
    Public Sub Bar_Properties_In_Metric_And_Its_Report_Rows()
        Dim Bar As New clsRectangle
        Bar.SetAll("Bar", 2, 4, 0, 0, 10, 36, 58, 29000, 1.5, "ENGLISH")
        Assert.Equal(8 * Unit_Len_2.Metric_Per_English, Bar.Sect_Area("METRIC"), 6)
        Assert.Equal(16 / 3 * Unit_Len_3.Metric_Per_English, Bar.Sect_Sx("METRIC"), 6)
        Assert.Equal(8 / 3 * Unit_Len_3.Metric_Per_English, Bar.Sect_Sy("METRIC"), 6)
        Assert.Equal(Math.Sqrt(1 / 3) * Unit_Len.Metric_Per_English, Bar.Sect_R("METRIC"), 6)
        Bar.Allow_Strong_Bend_Stress()
        Dim Params = Bar.Output_Block.Cast(Of clsOutput).Select(Function(O) O.Parameter).ToList
        Assert.Contains("r", Params) : Assert.Contains("Fbs", Params)
        Dim Turned As New clsRectangle
        Turned.SetAll("Bar", 2, 4, 0, 0, 10, 36, 58, 29000, 1.5, "ENGLISH", 90)
        Assert.Equal(16 / 3, Turned.Sect_Sy("ENGLISH"), 6)
        Turned.Angle_Deg = 135
        Assert.Equal(3.142697, Turned.Sect_Sx("ENGLISH"), 5)
    End Sub

    ' A turned 2 x 4 bar keeps its own principal moments 32/3 and 8/3 along its own axes.
    <Theory>
    <InlineData(30)>
    <InlineData(45)>
    Public Sub Principal_Axes_Of_A_Turned_Bar(Angle As Double)
        Dim Bar As New clsRectangle_Collection
        Bar.AddRect("Bar", 2, 4, 0, 0, Angle)
        Assert.Equal(32 / 3, Bar.Comb_Imax, 4)
        Assert.Equal(8 / 3, Bar.Comb_Imin, 4)
        Assert.Equal(Angle, Bar.Comb_Princ_Angle, 4)
    End Sub
End Class
