' Describes steel cross sections (channel, angle, I-beam, tee and flat bar) by four dimensions, D,
' Bf, Tf and Tw, and turns them into rectangles for section calculations and into drawing
' dimensions. clsStrucShape holds one section. Its Rectangles method builds an upright layout.
' Setup_Stiffener_Rectangles appends a layout, chosen by a configuration string, to a caller's
' rectangle collection and refills a caller's dimension collection with clsLinearDim entries in
' matching coordinates. clsStrucShapeCollection stores sections with upper-cased sizes and looks
' them up by country, shape and size, and clsShapes owns one such collection and calls the Setup_
' routines for shape families. The Shape_ and Config_ constants are the exact strings the branches
' compare against, so changing one changes which branch a value reaches.
Imports System.Math


''' <summary>
''' Module with Tools creating and working with structural shapes
''' </summary>
Partial Public Module Valretro_StrucShapes
#Region "Description of The Cross Section"

    ''' <summary>
    ''' The Types of the cross sections
    ''' </summary>
    Public Const Shape_Channel As String = "CHANNEL"
    Public Const Shape_Angle As String = "ANGLE"
    Public Const Shape_IBeam As String = "IBEAM"
    Public Const Shape_Tee As String = "TEE"
    Public Const Shape_Flat As String = "FLAT"
    ''' <summary>
    ''' CUSTOM has no branch in Rectangles, which then returns Nothing, or in
    ''' Setup_Stiffener_Rectangles, which then does nothing; Country_Custom holds the same text.
    ''' </summary>
    Public Const Shape_Custom As String = "CUSTOM"

    ''' <summary>
    ''' The Country of origin of the cross section
    ''' </summary>
    Public Const Country_Custom As String = "CUSTOM"

    ''' <summary>
    ''' For Angles
    ''' </summary>
    Public Const Config_Angle_Long_In As String = "Unequal Angle w/ Long Leg Inward"
    Public Const Config_Angle_Long_Out As String = "Unequal Angle w/ Long Leg Outward"
    Public Const Config_Angle_Short_In As String = "Unequal Angle w/ Short Leg Inward"
    Public Const Config_Angle_Short_Out As String = "Unequal Angle w/ Short Leg Outward"
    ''' <summary>
    ''' The equal-angle configs share branches with the long-leg configs in
    ''' Setup_Stiffener_Rectangles, since with D = Bf the long and short legs have the same length.
    ''' </summary>
    Public Const Config_Angle_Leg_In As String = "Equal Angle w/ Leg Inward"
    Public Const Config_Angle_Leg_Out As String = "Equal Angle w/ Leg Outward"

    ''' <summary>
    ''' For Channels
    ''' </summary>
    Public Const Config_Channel_Hard As String = "Channel Rolled the Hard Way"
    Public Const Config_Channel_Easy_In As String = "Channel Rolled Easy Way with Flanges Inward"
    Public Const Config_Channel_Easy_Out As String = "Channel Rolled Easy Way with Flanges Outward"
#Region "Welded Configuration"
    ''' <summary>
    ''' Only Config_Channel_Easy_In and Config_Channel_Easy_Out have their own channel branch; these
    ''' three strings and Config_Channel_Hard all reach the hard-way layout.
    ''' </summary>
    Public Const Config_Channel_Strong As String = "Channel in Strong Direction"
    Public Const Config_Channel_WeakWeb As String = "Channel in Weak Direction with web Welded"
    Public Const Config_Channel_WeakFlg As String = "Channel in Weak Direction with Flanges Welded"
#End Region

    ''' <summary>
    ''' For IBeam
    ''' </summary>
    Public Const Config_IBeam_Hard As String = "IBeam Rolled the Hard Way"
    ''' <summary>
    ''' Only Config_IBeam_Hard is tested by name; the other three I-beam strings all take the
    ''' upright, flanges-horizontal layout.
    ''' </summary>
    Public Const Config_IBeam_Easy As String = "Ibeam Rolled the Easy way"
    Public Const Config_IBeam_Strong As String = "IBeam Strong Direction"
    Public Const Config_IBeam_Weak As String = "IBeam Weak Direction"

    ''' <summary>
    ''' FOR TEE
    ''' </summary>
    Public Const Config_Tee_In As String = "Tee with the Web Directed Inward"
    ''' <summary>
    ''' Any tee config other than Config_Tee_In, this one included, gives the web-outward layout.
    ''' </summary>
    Public Const Config_Tee_Out As String = "Tee with the Web Directed Outward"

    ''' <summary>
    ''' FOR No configuration
    ''' </summary>
    Public Const Config_None As String = "Not Applicable"

    '''<summary>
    ''' The different countries
    '''</summary>
    Public Const Country_American As String = "American"
#End Region

    ''' <summary> The basic class which describes the cross section of the member</summary>
    Public Class clsStrucShape
        ''' <summary>
        ''' Country, Shape and Size together form the lookup key used by clsStrucShapeCollection;
        ''' Shape also selects the geometry branch in both layout methods.
        ''' </summary>
        Public Size As String
        Public Shape As String
        Public Country As String

        ''' <summary>
        ''' In the I-beam, tee and channel layouts D is the overall depth, Bf the flange width, Tf
        ''' the flange thickness and Tw the web thickness; for angles D and Bf are the two leg
        ''' lengths and Tf the thickness, and for a flat bar D is the width and Tf the thickness.
        ''' </summary>
        Public D As Double
        Public Bf As Double
        Public Tf As Double
        Public Tw As Double

        ''' <summary>
        ''' Copies every field at once; the argument order Country, Shape, Size differs from the
        ''' field order, and no case change is applied here, unlike clsStrucShapeCollection.Add,
        ''' which upper-cases Size before calling this.
        ''' </summary>
        Public Sub SetAll(ByVal _Country As String, ByVal _Shape As String, ByVal _Size As String, ByVal _D As Double, ByVal _Bf As Double, ByVal _Tf As Double, ByVal _Tw As Double)
            Country = _Country
            Shape = _Shape
            Size = _Size
            D = _D
            Bf = _Bf
            Tf = _Tf
            Tw = _Tw
        End Sub

        ''' <summary>
        ''' Returns the subrectangles composing the section.
        ''' </summary>
        Public Function Rectangles() As Module_Rectangle.clsRectangle_Collection
            ' A fresh collection is built on each call, with the shape in upright local
            ' coordinates where y runs from 0 at the bottom to D at the top. Shapes with no branch
            ' (flat, custom or any other string) get Nothing rather than an empty collection, so
            ' callers must check the result.
            Dim ResRecCol As New Module_Rectangle.clsRectangle_Collection

            If Shape = Shape_Angle Then
                Dim Long_Leg As Double = Math.Max(D, Bf)
                Dim Short_Leg As Double = Math.Min(D, Bf)
                ' The vertical leg is Tf wide and D tall, centred on x = 0; the horizontal leg is
                ' only Bf - Tf long so it does not overlap the vertical one, and it sits at the
                ' top. Example: D = 6, Bf = 4, Tf = 0.5 gives a 0.5 x 6 leg centred at (0, 3) and
                ' a 3.5 x 0.5 leg centred at (2, 5.75), spanning x from 0.25 to 3.75.
                ResRecCol.AddRect("Long_Leg", Tf, D, 0, D / 2, 0, True)
                ResRecCol.AddRect("Short_Leg", Bf - Tf, Tf, Tf / 2 + (Bf - Tf) / 2, D - Tf / 2, 0, True)
                Return ResRecCol

            ElseIf Shape = Shape_IBeam Then

                ' Both flanges are full width and centred on x = 0, and the web height D - 2 * Tf
                ' exactly fills the gap between them. Example: D = 10, Tf = 0.5 puts the flanges
                ' at y = 0.25 and 9.75 and a web 9 tall centred at y = 5.
                ResRecCol.AddRect("Base_Flange", Bf, Tf, 0, Tf / 2, 0, True)
                ResRecCol.AddRect("Top_Flange", Bf, Tf, 0, D - Tf / 2, 0, True)
                ResRecCol.AddRect("Web", Tw, D - 2 * Tf, 0, D / 2, 0, True)
                Return ResRecCol

            ElseIf Shape = Shape_Tee Then
                ' With a single flange at the top, the web gets D - Tf and runs from y = 0 up to
                ' the underside of the flange.
                ResRecCol.AddRect("Top_Flange", Bf, Tf, 0, D - Tf / 2, 0, True)
                ResRecCol.AddRect("Web", Tw, D - Tf, 0, (D - Tf) / 2, 0, True)
                Return ResRecCol

            ElseIf Shape = Shape_Channel Then
                ' Unlike the I-beam, the channel is not centred on x = 0: the flanges span x from
                ' 0 to Bf, and the web centre at Tw / 2 puts its back face on x = 0, so the
                ' flanges point toward +x.
                ResRecCol.AddRect("Base_Flange", Bf, Tf, Bf / 2, Tf / 2, 0, True)
                ResRecCol.AddRect("Top_Flange", Bf, Tf, Bf / 2, D - Tf / 2, 0, True)
                ResRecCol.AddRect("Web", Tw, D - 2 * Tf, Tw / 2, D / 2, 0, True)

                Return ResRecCol
            Else
                ' Flat bars get no rectangles here, even though Setup_Stiffener_Rectangles lays
                ' them out.
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Appends the section, laid out for the given Config, to Rect_Collection without clearing
        ''' it, and replaces the contents of Dim_Collection with labelled dimensions in the XY
        ''' plane. Each label is the text from Unit_Len.SendStrToForm for the measured length in
        ''' Units. Rect_Collection.Max_Dim and Comb_Yc are read from the whole collection, so
        ''' rectangles already in it affect text height and shift. A Shape with no branch leaves
        ''' both collections untouched.
        ''' </summary>
        Public Sub Setup_Stiffener_Rectangles(ByVal Config As String, ByRef Rect_Collection As Module_Rectangle.clsRectangle_Collection, ByRef Dim_Collection As clsLinearDimCollection, ByVal Units As String)
            Dim TextHeight As Single

            Try
                If Shape = Shape_Angle Then
                    ' Big_Leg and Small_Leg sort D and Bf, so each config can ask for the longer
                    ' or shorter leg whichever field holds it.
                    Dim Big_Leg As Double = Math.Max(D, Bf)
                    Dim Small_Leg As Double = Math.Min(D, Bf)

                    Dim Dim1, Dim2, Dim3, Dim4 As New clsLinearDim
                    Dim Prim_Length As Double
                    Dim Sec_Length As Double
                    Dim Thickness_Length As Double
                    Dim Yc As Double

                    Dim Comb_Yc As Double
                    Dim YmxDimY As Double
                    Dim XmxDimX As Double

                    Dim Xmin As Double
                    Dim YforDimT As Double


                    Dim_Collection.Clear()

                    If Config = Config_Angle_Long_In Or Config = Config_Angle_Leg_In Then
                        '_ _ _ _ _ _ _ _ _
                        '|       .6      |
                        '|      .         |
                        '|      .5        |
                        '|     .          |
                        '|    .      ______ .4
                        '| 1  .     |  3 |
                        '|   .___________|
                        '|.2   _________
                        '|        |2
                        'CONVENTION
                        ' 1: Long leg
                        ' 2: Short leg
                        ' 3: The Point of interest around which we measure the second area moment

                        Rect_Collection.AddRect("Long_Leg", Big_Leg, Tf, Big_Leg / 2, 0, 0, True)
                        Prim_Length = Big_Leg
                        ' The second leg hangs from the far end of the first: it is Tf wide,
                        ' starts at the first leg's underside y = -Tf / 2 and reaches Small_Leg -
                        ' Tf further down. Example: D = 6, Bf = 4, Tf = 0.5 centres it at (5.75,
                        ' -2), spanning y from -0.25 to -3.75, so the angle is 4 tall overall;
                        ' Xmin = 5.5 is its left edge, where the thickness dimension starts.
                        Rect_Collection.AddRect("Short_Leg", Tf, Small_Leg - Tf, Big_Leg - Tf / 2, -Tf / 2 - (Small_Leg - Tf) / 2, 0, True)
                        Sec_Length = Small_Leg
                        Xmin = Big_Leg - Tf
                        Thickness_Length = Tf

                    ElseIf Config = Config_Angle_Short_In Then

                        Rect_Collection.AddRect("Short_Leg", Small_Leg, Tf, Small_Leg / 2, 0, 0, True)
                        Prim_Length = Small_Leg
                        ' Same layout with the legs swapped: the short leg lies along x and the
                        ' long leg hangs from its far end.
                        Rect_Collection.AddRect("Leg_Leg", Tf, Big_Leg - Tf, Small_Leg - Tf / 2, -Tf / 2 - (Big_Leg - Tf) / 2, 0, True)
                        Sec_Length = Big_Leg
                        Xmin = Small_Leg - Tf
                        Thickness_Length = Tf

                    ElseIf Config = Config_Angle_Long_Out Or Config = Config_Angle_Leg_Out Then

                        Rect_Collection.AddRect("Long_Leg", Big_Leg, Tf, Big_Leg / 2, 0, 0, True)
                        Prim_Length = Big_Leg
                        ' The outward configs keep the first leg along x but hang the second leg
                        ' from x = 0 instead of from the far end, which is why Xmin is 0 here.
                        Rect_Collection.AddRect("Short_Leg", Tf, Small_Leg - Tf, Tf / 2, -Tf / 2 - (Small_Leg - Tf) / 2, 0, True)
                        Sec_Length = Small_Leg
                        Xmin = 0
                        Thickness_Length = Tf

                    Else

                        ' Every other Config, including Config_Angle_Short_Out and any
                        ' unrecognised string, puts the short leg along x with the long leg
                        ' hanging from x = 0.
                        Rect_Collection.AddRect("Short_Leg", Small_Leg, Tf, Small_Leg / 2, 0, 0, True)
                        Prim_Length = Small_Leg
                        Rect_Collection.AddRect("Long_Leg", Tf, Big_Leg - Tf, Tf / 2, -Tf / 2 - (Big_Leg - Tf) / 2, 0, True)
                        Sec_Length = Big_Leg
                        Xmin = 0
                        Thickness_Length = Tf

                    End If

                    ' Comb_Yc is read before the shift, so the same value can move the dimensions
                    ' at the end; after Rect_Collection.Shift the rectangles sit Comb_Yc lower
                    ' than where they were added.
                    Comb_Yc = Rect_Collection.Comb_Yc
                    Rect_Collection.Shift(0, -Comb_Yc)
                    ' Offsets and text height scale with the hanging leg: with Sec_Length = 4,
                    ' YmxDimY is 6 and TextHeight = 0.25 * 6 / 5 = 0.3.
                    YmxDimY = Sec_Length * 1.5
                    XmxDimX = Prim_Length * 1.5
                    TextHeight = 0.25 * YmxDimY / 5
                    Yc = Tf
                    ' YforDimT is the bottom edge of the hanging leg (-3.75 in the example above),
                    ' where Dim3 measures the thickness across from Xmin.
                    YforDimT = -Tf / 2 - (Sec_Length - Tf)

                    '__________________________________PRIMARY LENGTH DIMENSION________________________
                    Dim1.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, Yc), New devDept.Geometry.Point3D(Prim_Length, Yc), New devDept.Geometry.Point3D(Prim_Length / 2, YmxDimY / 4), Unit_Len.SendStrToForm(Prim_Length, Units, True, False), 0, TextHeight)
                    ' Dim2 runs down the line x = Prim_Length from the first leg's top face to the
                    ' bottom of the second leg, so it spans Sec_Length; in the example, from (6,
                    ' 0.25) to (6, -3.75), which is 4.
                    Dim2.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(Prim_Length, Tf / 2), New devDept.Geometry.Point3D(Prim_Length, -Tf / 2 - (Sec_Length - Tf)), New devDept.Geometry.Point3D(Prim_Length + YmxDimY / 4, -Tf / 2 - (Sec_Length - Tf) / 2), Unit_Len.SendStrToForm(Sec_Length, Units, True, False), 0, TextHeight)
                    Dim3.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(Xmin, YforDimT), New devDept.Geometry.Point3D(Xmin + Thickness_Length, YforDimT), New devDept.Geometry.Point3D(Xmin - Prim_Length / 4, YforDimT - Sec_Length / 5), Unit_Len.SendStrToForm(Thickness_Length, Units, True, False), 0, TextHeight)
                    ' Dim4 measures on x = 0 from the Comb_Yc level to the top face at Tf / 2 and
                    ' is labelled with the absolute gap, so it reads positive on either side; its
                    ' text point sits at 0.51 of the sum of the two y values, near their midpoint.
                    Dim4.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, Comb_Yc), New devDept.Geometry.Point3D(0, Tf / 2), New devDept.Geometry.Point3D(-Prim_Length / 4, 0.51 * (Comb_Yc + Tf / 2)), Unit_Len.SendStrToForm(Abs(Comb_Yc - Tf / 2), Units, True, False), 0, TextHeight)
                    '___________________________________'___________________________________'___________________________________
                    Dim_Collection.Add(Dim1)
                    Dim_Collection.Add(Dim2)
                    Dim_Collection.Add(Dim3)
                    Dim_Collection.Add(Dim4)
                    Dim_Collection.Shift(0, -Comb_Yc, 0)

                ElseIf Shape = Shape_IBeam Then

                    Dim Dim0, Dim1, Dim2, Dim3 As New clsLinearDim
                    Dim_Collection.Clear()

                    If Config = Config_IBeam_Hard Then
                        ' Rolled the hard way, depth runs along x: the flanges are Tf wide and Bf
                        ' tall at x = Tf / 2 and D - Tf / 2, and the web lies between them on y =
                        ' 0. The whole section is centred on y = 0, so this branch shifts nothing.
                        Rect_Collection.AddRect("Flange_Near", Tf, Bf, Tf / 2, 0, 0, True)
                        Rect_Collection.AddRect("Flange_Far", Tf, Bf, D - Tf / 2, 0, 0, True)
                        Rect_Collection.AddRect("Web", D - 2 * Tf, Tw, D / 2, 0, 0, True)

                        ' TextHeight is a twentieth of Rect_Collection.Max_Dim, read after the
                        ' rectangles are added; for example, a Max_Dim of 10 gives 0.5.
                        TextHeight = 0.25 * (Rect_Collection.Max_Dim / 5)
                        ' Dim2 measures D along the top edge y = Bf / 2, Dim1 measures Bf down the
                        ' far face x = D, Dim3 measures the near flange thickness on the bottom
                        ' edge, and Dim0 measures the web thickness at 0.66 of the depth.
                        Dim2.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, Bf / 2), New devDept.Geometry.Point3D(D, Bf / 2), New devDept.Geometry.Point3D(D / 2, Bf * 0.75), Unit_Len.SendStrToForm(D, Units, True, False), 0, TextHeight)
                        Dim1.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(D, Bf / 2), New devDept.Geometry.Point3D(D, -Bf / 2), New devDept.Geometry.Point3D(D * 1.25, 0), Unit_Len.SendStrToForm(Bf, Units, True, False), 0, TextHeight)
                        Dim3.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, -Bf / 2), New devDept.Geometry.Point3D(0 + Tf, -Bf / 2), New devDept.Geometry.Point3D(0.25 * Bf, -0.85 * Bf), Unit_Len.SendStrToForm(Tf, Units, True, False), 0, TextHeight)
                        Dim0.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(D * 0.66, Tw / 2), New devDept.Geometry.Point3D(D * 0.66, -Tw / 2), New devDept.Geometry.Point3D(D * 0.66, -Bf / 4), Unit_Len.SendStrToForm(Tw, Units, True, False), 0, TextHeight)

                    Else
                        ' Every other I-beam config stands the section upright and centres it on y
                        ' = 0, with the flanges at plus and minus (D / 2 - Tf / 2) and x running
                        ' from 0 to Bf. Example: D = 10, Tf = 0.5 places the flanges at y = 4.75
                        ' and -4.75 and a web 9 tall at x = Bf / 2.
                        Rect_Collection.AddRect("Flange_Top", Bf, Tf, Bf / 2, D / 2 - Tf / 2, 0, True)
                        Rect_Collection.AddRect("Flange_Bot", Bf, Tf, Bf / 2, -(D / 2 - Tf / 2), 0, True)
                        Rect_Collection.AddRect("Web", Tw, D - 2 * Tf, Bf / 2, 0, 0, True)

                        TextHeight = 0.25 * (Rect_Collection.Max_Dim / 5)
                        Dim2.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(Bf, D / 2), New devDept.Geometry.Point3D(Bf, -D / 2), New devDept.Geometry.Point3D(Bf + Bf / 4, 0), Unit_Len.SendStrToForm(D, Units, True, False), 0, TextHeight)
                        Dim1.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, D / 2), New devDept.Geometry.Point3D(Bf, D / 2), New devDept.Geometry.Point3D(Bf / 2, D * 0.75), Unit_Len.SendStrToForm(Bf, Units, True, False), 0, TextHeight)
                        Dim3.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, D / 2), New devDept.Geometry.Point3D(0, D / 2 - Tf), New devDept.Geometry.Point3D(Bf * -0.5, D * 0.25), Unit_Len.SendStrToForm(Tf, Units, True, False), 0, TextHeight)
                        Dim0.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(Bf / 2 - Tw / 2, 0), New devDept.Geometry.Point3D(Bf / 2 + Tw / 2, 0), New devDept.Geometry.Point3D(Bf * 0.75, -0.75 * D), Unit_Len.SendStrToForm(Tw, Units, True, False), 0, TextHeight)

                    End If

                    ' Added in the order depth, flange width, flange thickness, web thickness for
                    ' both layouts; unlike the angle and hard-way channel branches, no shift is
                    ' applied.
                    Dim_Collection.Add(Dim2)
                    Dim_Collection.Add(Dim1)
                    Dim_Collection.Add(Dim3)
                    Dim_Collection.Add(Dim0)

                ElseIf Shape = Shape_Tee Then
                    Dim Dim0, Dim1, Dim2, Dim3 As New clsLinearDim
                    Dim_Collection.Clear()

                    If Config = Config_Tee_In Then
                        ' With the web inward, depth runs along x: the web spans x from 0 to D -
                        ' Tf on y = 0, and the flange caps the far end at x = D - Tf / 2, centred
                        ' on y = 0.
                        Rect_Collection.AddRect("Flange", Tf, Bf, D - Tf / 2, 0, 0, True)
                        Rect_Collection.AddRect("Web", D - Tf, Tw, (D - Tf) / 2, 0, 0, True)

                        TextHeight = 0.25 * (Rect_Collection.Max_Dim / 5)
                        Dim2.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, Bf / 2), New devDept.Geometry.Point3D(D, Bf / 2), New devDept.Geometry.Point3D(D / 2, Bf * 0.75), Unit_Len.SendStrToForm(D, Units, True, False), 0, TextHeight)
                        Dim1.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(D, Bf / 2), New devDept.Geometry.Point3D(D, -Bf / 2), New devDept.Geometry.Point3D(D * 1.25, 0), Unit_Len.SendStrToForm(Bf, Units, True, False), 0, TextHeight)
                        Dim3.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(D - Tf, -Bf / 2), New devDept.Geometry.Point3D(D, -Bf / 2), New devDept.Geometry.Point3D(1.25 * D, -0.85 * Bf), Unit_Len.SendStrToForm(Tf, Units, True, False), 0, TextHeight)
                        Dim0.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(D * 0.5, Tw / 2), New devDept.Geometry.Point3D(D * 0.5, -Tw / 2), New devDept.Geometry.Point3D(D * 0.5, -Bf / 4), Unit_Len.SendStrToForm(Tw, Units, True, False), 0, TextHeight)


                    Else
                        ' Any other tee config puts the flange at x from 0 to Tf and the web from
                        ' x = Tf to D; with D = 8, Tf = 0.5 the web is 7.5 long and centred at x =
                        ' 4.25.
                        Rect_Collection.AddRect("Flange", Tf, Bf, Tf / 2, 0, 0, True)
                        Rect_Collection.AddRect("Web", D - Tf, Tw, Tf + (D - Tf) / 2, 0, 0, True)

                        TextHeight = 0.25 * (Rect_Collection.Max_Dim / 5)
                        Dim2.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, Bf / 2), New devDept.Geometry.Point3D(D, Bf / 2), New devDept.Geometry.Point3D(D / 2, Bf * 0.75), Unit_Len.SendStrToForm(D, Units, True, False), 0, TextHeight)
                        Dim1.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, Bf / 2), New devDept.Geometry.Point3D(0, -Bf / 2), New devDept.Geometry.Point3D(-Bf / 4, 0), Unit_Len.SendStrToForm(Bf, Units, True, False), 0, TextHeight)
                        Dim3.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, -Bf / 2), New devDept.Geometry.Point3D(Tf, -Bf / 2), New devDept.Geometry.Point3D(D * 0.25, -0.85 * Bf), Unit_Len.SendStrToForm(Tf, Units, True, False), 0, TextHeight)
                        Dim0.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(D / 2, -Tw / 2), New devDept.Geometry.Point3D(D / 2, Tw / 2), New devDept.Geometry.Point3D(D * 1.25, -0.25 * Bf), Unit_Len.SendStrToForm(Tw, Units, True, False), 0, TextHeight)

                    End If

                    ' Same order and same lack of shift as in the I-beam branch.
                    Dim_Collection.Add(Dim2)
                    Dim_Collection.Add(Dim1)
                    Dim_Collection.Add(Dim3)
                    Dim_Collection.Add(Dim0)

                ElseIf Shape = Shape_Channel Then
                    Dim Dim0, Dim1, Dim2, Dim3, Dim4 As New clsLinearDim
                    Dim Comb_Yc As Double
                    Dim_Collection.Clear()

                    If Config = Config_Channel_Easy_In Then

                        ' Both easy layouts are centred on y = 0 with the flanges spanning x from
                        ' 0 to Bf; the inward layout puts the web at the far side, centred at Bf -
                        ' Tw / 2, so the flanges open toward x = 0.
                        Rect_Collection.AddRect("Flange_Top", Bf, Tf, Bf / 2, D / 2 - Tf / 2, 0, True)
                        Rect_Collection.AddRect("Flange_Bot", Bf, Tf, Bf / 2, -(D / 2 - Tf / 2), 0, True)
                        Rect_Collection.AddRect("Web", Tw, D - 2 * Tf, Bf - Tw / 2, 0, 0, True)

                        TextHeight = 0.25 * (Rect_Collection.Max_Dim / 5)
                        Dim1.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(Bf, D / 2), New devDept.Geometry.Point3D(Bf, -D / 2), New devDept.Geometry.Point3D(Bf * 1.25, 0), Unit_Len.SendStrToForm(D, Units, True, False), 0, TextHeight)
                        Dim0.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, D / 2), New devDept.Geometry.Point3D(Bf, D / 2), New devDept.Geometry.Point3D(Bf * 1.25, D * 0.75), Unit_Len.SendStrToForm(Bf, Units, True, False), 0, TextHeight)
                        Dim2.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, -D / 2), New devDept.Geometry.Point3D(0, -D / 2 + Tf), New devDept.Geometry.Point3D(-0.25 * D, -D * 0.25), Unit_Len.SendStrToForm(Tf, Units, True, False), 0, TextHeight)
                        Dim3.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(Bf - Tw, -D / 2), New devDept.Geometry.Point3D(Bf, -D / 2), New devDept.Geometry.Point3D(Bf * 1.25, -D * 0.75), Unit_Len.SendStrToForm(Tw, Units, True, False), 0, TextHeight)

                    ElseIf Config = Config_Channel_Easy_Out Then

                        Rect_Collection.AddRect("Flange_Top", Bf, Tf, Bf / 2, D / 2 - Tf / 2, 0, True)
                        Rect_Collection.AddRect("Flange_Bot", Bf, Tf, Bf / 2, -(D / 2 - Tf / 2), 0, True)
                        ' The outward layout puts the web's back face on x = 0, the same
                        ' arrangement as the channel from Rectangles but centred on y = 0.
                        Rect_Collection.AddRect("Web", Tw, D - 2 * Tf, Tw / 2, 0, 0, True)

                        TextHeight = 0.25 * (Rect_Collection.Max_Dim / 5)
                        Dim1.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, D / 2), New devDept.Geometry.Point3D(0, -D / 2), New devDept.Geometry.Point3D(-D * 0.25, 0), Unit_Len.SendStrToForm(D, Units, True, False), 0, TextHeight)
                        Dim0.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, D / 2), New devDept.Geometry.Point3D(Bf, D / 2), New devDept.Geometry.Point3D(Bf * 0.75, D * 0.75), Unit_Len.SendStrToForm(Bf, Units, True, False), 0, TextHeight)
                        Dim2.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(Bf, -D / 2), New devDept.Geometry.Point3D(Bf, -D / 2 + Tf), New devDept.Geometry.Point3D(1.25 * Bf, -D * 0.25), Unit_Len.SendStrToForm(Tf, Units, True, False), 0, TextHeight)
                        Dim3.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, -0.5 * D), New devDept.Geometry.Point3D(Tw, -0.5 * D), New devDept.Geometry.Point3D(Bf / 2, -D * 0.85), Unit_Len.SendStrToForm(Tw, Units, True, False), 0, TextHeight)

                    Else
                        ' All other channel configs, the welded ones included, lay the depth along
                        ' x with the back face on y = 0: flanges at x = Tf / 2 and D - Tf / 2
                        ' reach down to y = -Bf, and the web lies between them from y = 0 to -Tw.
                        ' Because this layout lies wholly below y = 0, it is the only channel
                        ' layout given a shift.
                        Rect_Collection.AddRect("Flange_Near", Tf, Bf, Tf / 2, -Bf / 2, 0, True)
                        Rect_Collection.AddRect("Flange_Far", Tf, Bf, D - Tf / 2, -Bf / 2, 0, True)
                        Rect_Collection.AddRect("Web", D - 2 * Tf, Tw, D / 2, -Tw / 2, 0, True)
                        TextHeight = 0.25 * (Rect_Collection.Max_Dim / 5)

                        Dim1.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, 0), New devDept.Geometry.Point3D(D, 0), New devDept.Geometry.Point3D(D / 2, 0.25 * Bf), Unit_Len.SendStrToForm(D, Units, True, False), 0, TextHeight)
                        Dim0.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(D, 0), New devDept.Geometry.Point3D(D, -Bf), New devDept.Geometry.Point3D(D * 1.25, -0.5 * Bf), Unit_Len.SendStrToForm(Bf, Units, True, False), 0, TextHeight)
                        Dim2.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(D - Tf, -Bf), New devDept.Geometry.Point3D(D, -Bf), New devDept.Geometry.Point3D(0.75 * D, -Bf * 1.25), Unit_Len.SendStrToForm(Tf, Units, True, False), 0, TextHeight)
                        Dim3.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, 0), New devDept.Geometry.Point3D(0, -Tw), New devDept.Geometry.Point3D(-D * 0.25, Bf * 0.25), Unit_Len.SendStrToForm(Tw, Units, True, False), 0, TextHeight)

                        ' Comb_Yc is read after all three rectangles are in; Dim4 then measures
                        ' from y = 0, the back face before the shift, to that level, labelled with
                        ' its absolute value.
                        Comb_Yc = Rect_Collection.Comb_Yc
                        Rect_Collection.Shift(0, -Comb_Yc)
                        Dim4.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, 0), New devDept.Geometry.Point3D(0, Comb_Yc), New devDept.Geometry.Point3D(-D * 0.5, -Bf * 0.25), Unit_Len.SendStrToForm(Abs(Comb_Yc), Units, True, False), 0, TextHeight)


                    End If

                    Dim_Collection.Add(Dim1)
                    Dim_Collection.Add(Dim0)
                    Dim_Collection.Add(Dim2)
                    Dim_Collection.Add(Dim3)
                    ' Only Config_Channel_Hard adds Dim4. The dimensions are shifted by -Comb_Yc
                    ' like the rectangles; Comb_Yc stays zero for the easy configs.
                    If Config = Config_Channel_Hard Then
                        Dim_Collection.Add(Dim4)
                    End If
                    Dim_Collection.Shift(0, -Comb_Yc, 0)
                ElseIf Shape = Shape_Flat Then
                    Dim Dim0, Dim1, Dim2 As New clsLinearDim
                    Dim_Collection.Clear()
                    ' A flat bar is one D by Tf rectangle lying along x from 0 to D, centred on y
                    ' = 0; Dim1 measures D along its top edge and Dim2 measures Tf at its far end.
                    Rect_Collection.AddRect("Flat_Bar", D, Tf, D / 2, 0, 0, True)
                    TextHeight = 0.25 * (Rect_Collection.Max_Dim / 5)

                    Dim1.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(0, Tf / 2), New devDept.Geometry.Point3D(D, Tf / 2), New devDept.Geometry.Point3D(D / 2, D * 0.5), Unit_Len.SendStrToForm(D, Units, True, False), 0, TextHeight)
                    Dim2.SetAll(devDept.Geometry.Plane.XY, New devDept.Geometry.Point3D(D, -Tf / 2), New devDept.Geometry.Point3D(D, Tf / 2), New devDept.Geometry.Point3D(1.25 * D, 0.5 * D), Unit_Len.SendStrToForm(Tf, Units, True, False), 0, TextHeight)
                    Dim_Collection.Add(Dim1)
                    Dim_Collection.Add(Dim2)
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

    End Class

    ''' <summary>
    ''' Typed wrapper over CollectionBase's List holding clsStrucShape entries. Lookups are linear
    ''' scans in insertion order, and Add does not reject a repeated key, so Member returns the
    ''' first entry of any repeated key.
    ''' </summary>
    Public Class clsStrucShapeCollection
        Inherits CollectionBase

        Public Sub Add(ByVal Country As String, ByVal Shape As String, ByVal Size As String, ByVal D As Double, ByVal Bf As Double, ByVal Tf As Double, ByVal Tw As Double)
            Dim NewMember As New clsStrucShape
            ' Size is upper-cased with UCase before it is stored, so both FindMember overloads and
            ' Member compare queries against the upper-cased text; Country and Shape are stored as
            ' given.
            NewMember.SetAll(Country, Shape, UCase(Size), D, Bf, Tf, Tw)
            List.Add(NewMember)
        End Sub

        Public Sub Remove(ByVal index As Integer)
            ' An out-of-range index shows a message box and returns without removing anything or
            ' throwing; with 3 entries, for example, index 3 or -1 is rejected this way.
            If index > Count - 1 Or index < 0 Then

                System.Windows.Forms.MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        ''' <summary>
        ''' Searches by Size alone, ignoring country and shape, and stops at the first match; an
        ''' empty collection gives False.
        ''' </summary>
        Public Function FindMember(ByVal FindMemb As String) As Boolean

            Dim Found As Boolean = False
            Try
                For i = 0 To List.Count - 1
                    ' List holds Object, so this assignment converts each entry to clsStrucShape.
                    Dim OneMember As clsStrucShape = List(i)
                    If FindMemb = OneMember.Size Then
                        Found = True
                        Exit For
                    End If
                Next
                Return Found
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Tests all three keys with =, the same test Member uses, so this returns True exactly
        ''' when Member would return a shape for the same arguments.
        ''' </summary>
        Public Function FindMember(ByVal Country As String, ByVal Shape As String, ByVal Size As String) As Boolean

            Dim Found As Boolean = False
            Try
                For i = 0 To List.Count - 1
                    Dim OneMember As clsStrucShape = List(i)
                    Dim MemberCountry As String = OneMember.Country
                    Dim MemberShape As String = OneMember.Shape
                    Dim MemberSize As String = OneMember.Size

                    If Country = MemberCountry And Shape = MemberShape And Size = MemberSize Then
                        Found = True
                        Exit For
                    End If
                Next
                Return Found
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' On an empty collection any index returns Nothing; otherwise the index goes straight to
        ''' List, so an out-of-range index raises the list's ArgumentOutOfRangeException.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As clsStrucShape
            Get
                If List.Count > 0 Then
                    Return List(index)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the first shape whose Country, Shape and Size all equal the arguments, or
        ''' Nothing when none does or the collection is empty.
        ''' </summary>
        Public Function Member(ByVal Country As String, ByVal Shape As String, ByVal Size As String) As clsStrucShape
            Try
                For i = 0 To List.Count - 1
                    Dim OneMemb As clsStrucShape = List(i)
                    Dim MembCountry As String = OneMemb.Country
                    Dim MembShape As String = OneMemb.Shape
                    Dim MembSize As String = OneMemb.Size

                    If MembCountry = Country And MembShape = Shape And MembSize = Size Then
                        Return OneMemb
                    End If
                Next
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class

    Partial Public Class clsShapes
        ''' <summary>
        ''' A new, empty collection is created with each clsShapes instance.
        ''' </summary>
        Public Database As New clsStrucShapeCollection

        ''' <summary>
        ''' Setup_Channels and Setup_IBeam run in either case, in that order; Setup_Angle and
        ''' Setup_Tee follow them only when IsChannelBeam is False, which is the default.
        ''' </summary>
        Public Sub Setup_Shapes(Optional ByVal IsChannelBeam As Boolean = False)
            If IsChannelBeam = True Then
                Setup_Channels()
                Setup_IBeam()
            Else
                Setup_Channels()
                Setup_IBeam()
                Setup_Angle()
                Setup_Tee()
            End If
        End Sub

    End Class

End Module
