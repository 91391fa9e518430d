''' <summary>
''' Computes line properties for common fillet weld outlines and uses them in two checks, weld
''' stress and Bednar local shell stress, writing every step into output collections. A
''' clsLineModulus method builds a clsLineModulusValues for one outline from its width and depth.
''' DefinePropAxis must then be called on that result to copy its strong, weak and polar values onto
''' the axis-keyed Sx, Sy and Sz fields. Weld_Stress reads the strong, weak and polar values
''' directly, mapped by its own axis arguments, and uses Sx, Sy and Sz only for its listing;
''' Local_Stress_Line takes its Zl and Zt from Sx, Sy and Sz. Both checks set PASS when their unity
''' ratio is at most 1 and FAIL otherwise, and return a header entry followed by the detail lines.
''' </summary>
Module Module_WeldStress

#Region "Classes"

    ''' <summary>
    ''' Holds the properties of a weld treated as a line of unit thickness: length, strong and weak
    ''' line moduli, polar modulus, centroid offsets and torsion radius, plus formula strings used
    ''' as report labels. The factory methods or SetAll fill the values for each role. Sx, Sy and Sz
    ''' stay zero until DefinePropAxis maps the roles onto axis letters. Output carries the
    ''' outline's input dimensions so the stress checks can copy them into their own reports.
    ''' </summary>
    Public Class clsLineModulusValues

        Private Len, SectModStrong, SectModWeak, PolarMod As Double
        Public SectModStrong_Desc, SectModWeak_Desc, PolarMod_Desc, Len_Desc As String
        Public Axis_Strong, Axis_Weak, Axis_Polar As String
        Private VertCentroid, HorizCentroid As Double
        ''' <summary>
        ''' Divides the polar modulus in Weld_Stress to give a torsional section modulus; the
        ''' factory methods set it, SetAll does not.
        ''' </summary>
        Public Torsion_Radius As Double

        ''' <summary>
        ''' Filled only by DefinePropAxis; Local_Stress_Line reads them as Zl and Zt, and
        ''' Weld_Stress lists only the non-zero ones.
        ''' </summary>
        Public Sx, Sy, Sz As Double
        ''' <summary>
        ''' An empty description marks the axis that received the polar modulus, and Weld_Stress
        ''' uses that mark to choose the label with the /r divisor.
        ''' </summary>
        Public Sx_Desc, Sy_Desc, Sz_Desc As String

        Public Output As New clsOutput_Collection

        ''' <summary>
        ''' Replaces the six role-based values in one call but leaves Torsion_Radius, the
        ''' descriptions and the axis-keyed fields unchanged, so DefinePropAxis must be run again
        ''' before Sx, Sy and Sz reflect the new values.
        ''' </summary>
        Public Sub SetAll(ByVal Length As Double, ByVal Section_Modulus_Strong As Double, ByVal Section_Modulus_Weak As Double, ByVal Polar_Modulus As Double, ByVal Vertical_Centroid As Double, ByVal Horizontal_Centroid As Double)
            Len = Length
            SectModStrong = Section_Modulus_Strong
            SectModWeak = Section_Modulus_Weak
            PolarMod = Polar_Modulus
            VertCentroid = Vertical_Centroid
            HorizCentroid = Horizontal_Centroid
        End Sub

        Public Property Length() As Double
            Get
                Return Len
            End Get
            Set(ByVal Value As Double)
                Len = Value
            End Set
        End Property

        Public Property Section_Modulus_Strong() As Double
            Get
                Return SectModStrong
            End Get
            Set(ByVal Value As Double)
                SectModStrong = Value
            End Set
        End Property

        Public Property Section_Modulus_Weak() As Double
            Get
                Return SectModWeak
            End Get
            Set(ByVal Value As Double)
                SectModWeak = Value
            End Set
        End Property

        Public Property Polar_Modulus() As Double
            Get
                Return PolarMod
            End Get
            Set(ByVal Value As Double)
                PolarMod = Value
            End Set
        End Property

        Public Property Horizontal_Centroid() As Double
            Get
                Return HorizCentroid
            End Get
            Set(ByVal Value As Double)
                HorizCentroid = Value
            End Set
        End Property

        Public Property Vertical_Centroid() As Double
            Get
                Return VertCentroid
            End Get
            Set(ByVal Value As Double)
                VertCentroid = Value
            End Set
        End Property

        ''' <summary>
        ''' Copies the strong, weak and polar values, with their descriptions, onto the fields for
        ''' the named axes. Letters are upper-cased first, so lower case works, and any letter other
        ''' than X or Y selects Z. Roles are assigned in the order strong, weak, polar, so if two
        ''' roles name the same axis the later one wins. Example: ("x", "z", "y") gives Sx = strong,
        ''' Sz = weak, and Sy = polar with an empty Sy_Desc. It reads the current values, so call it
        ''' once values and descriptions are final.
        ''' </summary>
        Public Sub DefinePropAxis(ByVal _Axis_Strong As String, ByVal _Axis_Weak As String, _Axis_Polar As String)

            Dim Ixx As Double = Section_Modulus_Strong
            Dim Iyy As Double = Section_Modulus_Weak
            Dim Izz As Double = PolarMod

            _Axis_Strong = UCase(_Axis_Strong)
            _Axis_Weak = UCase(_Axis_Weak)
            _Axis_Polar = UCase(_Axis_Polar)

            Axis_Strong = _Axis_Strong
            Axis_Weak = _Axis_Weak
            Axis_Polar = _Axis_Polar

            ' An axis that no role names keeps its earlier value, which is zero on a new object.
            If Axis_Strong = "X" Then
                Sx = Section_Modulus_Strong
                Sx_Desc = SectModStrong_Desc
            ElseIf Axis_Strong = "Y" Then
                Sy = Section_Modulus_Strong
                Sy_Desc = SectModStrong_Desc
            Else
                Sz = Section_Modulus_Strong
                Sz_Desc = SectModStrong_Desc
            End If

            If Axis_Weak = "X" Then
                Sx = Section_Modulus_Weak
                Sx_Desc = SectModWeak_Desc
            ElseIf Axis_Weak = "Y" Then
                Sy = Section_Modulus_Weak
                Sy_Desc = SectModWeak_Desc
            Else
                Sz = Section_Modulus_Weak
                Sz_Desc = SectModWeak_Desc
            End If

            ' The polar axis description is cleared rather than copied, and the weld report relies
            ' on that mark.
            If Axis_Polar = "X" Then
                Sx = Polar_Modulus
                Sx_Desc = ""
            ElseIf Axis_Polar = "Y" Then
                Sy = Polar_Modulus
                Sy_Desc = ""
            Else
                Sz = Polar_Modulus
                Sz_Desc = ""
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Each method builds and returns a new clsLineModulusValues from its arguments, so one
    ''' instance can serve any number of outlines. Every method applies the same METRIC rule: only
    ''' the three moduli are divided by 100, while length, centroids and torsion radius stay in the
    ''' input unit. The result is tagged NEUTRAL because it is a property listing rather than a
    ''' check.
    ''' </summary>
    Public Class clsLineModulus

        Public Desc As String
        Public Values As clsLineModulusValues

        ''' <summary>
        ''' A single straight weld of length Height that bends about its strong axis. It has no
        ''' weak-axis modulus, so the weak value is zero. Example: Height 6 gives length 6, strong
        ''' modulus 36/6 = 6, polar 216/12 = 18, and centroid and torsion radius 3.
        ''' </summary>
        Public Function SingleVertical(ByVal Height As Double, ByVal Units As String) As clsLineModulusValues 'Case (h)

            Dim LM As New clsLineModulusValues

            With LM
                .Length = Height
                .Section_Modulus_Strong = Height ^ 2 / 6
                .Section_Modulus_Weak = 0
                .Polar_Modulus = Height ^ 3 / 12
                If Units = "METRIC" Then
                    .Section_Modulus_Strong /= 100
                    .Section_Modulus_Weak /= 100
                    .Polar_Modulus /= 100
                End If
                .Horizontal_Centroid = 0
                .Vertical_Centroid = Height / 2
                ' Half the height is the distance from the midpoint to either end.
                .Torsion_Radius = Height / 2

                ' Dimensions are always tagged ENGLISH here, whatever Units says.
                .Output.Add("Dl", "Line Modulus: Depth", Height, "ENGLISH", Unit_Len, Nothing)
                .Len_Desc = "Dl"
                .SectModStrong_Desc = "Dl^2 / 6"
                .SectModWeak_Desc = 0
                .PolarMod_Desc = "Dl^3 / 12"
                .Output.Result = "NEUTRAL"

            End With

            Return LM

        End Function 'Case(h)

        ''' <summary>
        ''' Two parallel welds of length Depth, spaced Width apart. Example: Depth 4 and Width 2
        ''' give length 8, strong 16/3 = 5.333, weak 8, polar 4*(12+16)/6 = 18.667, and torsion
        ''' radius sqrt(1 + 4) = 2.236.
        ''' </summary>
        Public Function DoubleVertical(Depth As Double, Width As Double, ByVal Units As String) As clsLineModulusValues 'Case (h+b)

            Dim LM As New clsLineModulusValues

            With LM
                .Length = Depth * 2
                .Section_Modulus_Strong = Depth ^ 2 / 3
                .Section_Modulus_Weak = Depth * Width
                .Polar_Modulus = Depth * (3 * Width ^ 2 + Depth ^ 2) / 6
                If Units = "METRIC" Then
                    .Section_Modulus_Strong /= 100
                    .Section_Modulus_Weak /= 100
                    .Polar_Modulus /= 100
                End If
                .Horizontal_Centroid = Width / 2
                .Vertical_Centroid = Depth / 2
                ' The torsion radius is the half-diagonal of the Width by Depth outline, its
                ' farthest point from the centre; every following outline except Circle uses the
                ' same expression.
                .Torsion_Radius = (((Width / 2) ^ 2 + (Depth / 2) ^ 2)) ^ (1 / 2)
                .Output.Add("Dl", "Line Modulus: Depth", Depth, "ENGLISH", Unit_Len, Nothing)
                .Output.Add("Bl", "Line Modulus: Width or Spacing of Lines", Width, "ENGLISH", Unit_Len, Nothing)
                .Len_Desc = "2*Dl"
                .SectModStrong_Desc = "Dl^2 / 3"
                .SectModWeak_Desc = "Dl*Bl"
                .PolarMod_Desc = "(Dl^3 + 3*Dl*Bl^2)/6"
                .Output.Result = "NEUTRAL"

            End With

            Return LM

        End Function 'Case(h+b)

        ''' <summary>
        ''' An L-shaped weld, with one leg Width long and one Depth long. Unlike the other outlines,
        ''' it assigns no modulus description strings, so they stay Nothing.
        ''' </summary>
        Public Function L(Width As Double, Depth As Double, ByVal Units As String) As clsLineModulusValues 'Case (c)

            Dim LM As New clsLineModulusValues

            With LM
                .Length = Depth + Width
                Dim A As Double = (4 * Width * Depth + Depth ^ 2) / 6
                Dim B As Double = Depth ^ 2 * (4 * Width + Depth) / (6 * (2 * Width + Depth))
                ' Of the two expressions the smaller modulus is kept, which gives the higher
                ' stress. Example: Width 2 and Depth 4 give A = 8 and B = 4, so 4 is kept.
                .Section_Modulus_Strong = System.Math.Min(A, B)

                ' The weak-axis modulus uses the same pair of expressions with Width and Depth
                ' swapped. Example with Width 2 and Depth 4: A = 36/6 = 6 and B = 4*18/60 = 1.2,
                ' so 1.2 is kept.
                A = (4 * Depth * Width + Width ^ 2) / 6
                B = Width ^ 2 * (4 * Depth + Width) / (6 * (2 * Depth + Width))
                .Section_Modulus_Weak = System.Math.Min(A, B)

                ' Example with Width 2 and Depth 4: (1296 - 384)/72 = 12.667.
                .Polar_Modulus = ((Width + Depth) ^ 4 - 6 * Width ^ 2 * Depth ^ 2) / (12 * (Width + Depth))

                If Units = "METRIC" Then
                    .Section_Modulus_Strong /= 100
                    .Section_Modulus_Weak /= 100
                    .Polar_Modulus /= 100
                End If
                ' Example with Width 2 and Depth 4: horizontal 4/12 = 0.333, vertical 4 - 16/12 =
                ' 2.667.
                .Horizontal_Centroid = Width ^ 2 / (2 * (Width + Depth))
                .Vertical_Centroid = Depth - Depth ^ 2 / (2 * (Width + Depth))
                .Torsion_Radius = (((Width / 2) ^ 2 + (Depth / 2) ^ 2)) ^ (1 / 2)

                .Output.Add("Dl", "Line Modulus: Depth", Depth, "ENGLISH", Unit_Len, Nothing)
                .Output.Add("Bl", "Line Modulus: Width", Width, "ENGLISH", Unit_Len, Nothing)
                .Len_Desc = "Bl + Dl"
                .Output.Result = "NEUTRAL"

            End With

            Return LM

        End Function 'Case (c)

        ''' <summary>
        ''' A channel-shaped weld, with two flange lines of length Width joined by a web of length
        ''' Depth. Example with Width 2 and Depth 4: length 8, strong 8 + 16/6 = 10.667, A = 20/3 =
        ''' 6.667 and B = 40/18 = 2.222 so weak is 2.222, and polar 512/12 - 144/8 = 24.667.
        ''' </summary>
        Public Function C(Width As Double, Depth As Double, ByVal Units As String) As clsLineModulusValues 'Case (d)
            Dim LM As New clsLineModulusValues
            Dim SectModWeak_Desc As String

            With LM
                .Length = 2 * Width + Depth
                .Section_Modulus_Strong = Width * Depth + Depth ^ 2 / 6
                .Section_Modulus_Strong = Width * Depth + Depth ^ 2 / 6
                Dim A As Double = (2 * Width * Depth + Width ^ 2) / 3
                Dim B As Double = Width ^ 2 * (2 * Depth + Width) / (3 * (Width + Depth))
                .Section_Modulus_Weak = System.Math.Min(A, B)
                .Polar_Modulus = (((2 * Width + Depth) ^ 3) / 12) - ((Width ^ 2) * ((Width + Depth) ^ 2) / (2 * Width + Depth))
                If Units = "METRIC" Then
                    .Section_Modulus_Strong /= 100
                    .Section_Modulus_Weak /= 100
                    .Polar_Modulus /= 100
                End If
                'From Young p 725
                If A < B Then
                    SectModWeak_Desc = "(2*Bl*Dl + Wl^2) / 3"
                Else
                    SectModWeak_Desc = "((Bl^2)*(2*Dl+Wl)/(3*(Bl+Dl))"
                End If

                .Horizontal_Centroid = Width ^ 2 / (2 * (Width + Depth))
                .Vertical_Centroid = Depth / 2
                .Torsion_Radius = (((Width / 2) ^ 2 + (Depth / 2) ^ 2)) ^ (1 / 2)
                .Output.Add("Dl", "Line Modulus: Depth", Depth, "ENGLISH", Unit_Len, Nothing)
                .Output.Add("Bl", "Line Modulus: Width", Width, "ENGLISH", Unit_Len, Nothing)
                .Len_Desc = "2*Bl + Dl"
                .SectModStrong_Desc = "Bl*Dl + Dl^2 / 6"
                .SectModWeak_Desc = SectModWeak_Desc
                .PolarMod_Desc = "[(2Bl+Dl)^3]/12-(Bl+Dl)^2*(Bl^2)/(Bl+2*Dl)"
                .Output.Result = "NEUTRAL"

            End With

            Return LM

        End Function 'Case (d)

        ''' <summary>
        ''' A three-sided weld: two Depth-long sides joined by a Width-long side, with the
        ''' horizontal centroid fixed at zero. The strong modulus takes the smaller of A and B1 with
        ''' its matching description, and a tie takes B1. Example with Width 2 and Depth 4: A = 32/3
        ''' = 10.667 and B1 = 128/18 = 7.111, so strong is 7.111; weak is 8 + 4/6 = 8.667, polar is
        ''' 1000/12 - 576/10 = 25.733, and the vertical centroid is 16/10 = 1.6.
        ''' </summary>
        Public Function n(ByVal Width As Double, ByVal Depth As Double, ByVal Units As String) As clsLineModulusValues
            'Piping Design Handbook pg 204 case 9
            Dim b As Double = Width
            Dim D As Double = Depth
            Dim LM As New clsLineModulusValues
            With LM
                .Length = 2 * Depth + Width
                Dim A As Double = (2 * b * D + D ^ 2) / 3
                Dim B1 As Double = D ^ 2 * (2 * b + D) / (3 * (b + D))
                If A < B1 Then
                    .Section_Modulus_Strong = A
                    .SectModStrong_Desc = "(2*Bl*Dl+Dl^2)/3"
                Else
                    .Section_Modulus_Strong = B1
                    .SectModStrong_Desc = "(Dl^2)*(2*Bl+Dl)/(3*Bl+Dl)"
                End If

                A = (2 * Width * Depth + Depth ^ 2) / 3
                B1 = Depth ^ 2 * (2 * Width + Depth) / (3 * (Width + Depth))
                .Section_Modulus_Weak = D * b + b ^ 2 / 6
                .SectModWeak_Desc = "Dl*Bl + (Bl^2)/6"

                .Polar_Modulus = (b + 2 * D) ^ 3 / 12 - D ^ 2 * (b + D) ^ 2 / (b + 2 * D)
                If Units = "METRIC" Then
                    .Section_Modulus_Strong /= 100
                    .Section_Modulus_Weak /= 100
                    .Polar_Modulus /= 100
                End If
                .Horizontal_Centroid = 0
                .Vertical_Centroid = D ^ 2 / (b + 2 * D)
                .Torsion_Radius = (((Width / 2) ^ 2 + (Depth / 2) ^ 2)) ^ (1 / 2)
                .Output.Add("Dl", "Line Modulus: Depth", Depth, "ENGLISH", Unit_Len, Nothing)
                .Output.Add("Bl", "Line Modulus: Width", Width, "ENGLISH", Unit_Len, Nothing)
                .Len_Desc = "2*Dl + Bl"
                .PolarMod_Desc = "(Bl+2*Dl)^3/12-(Dl^2)*(Bl+Dl)^2/(Bl+2*Dl)"
                .Output.Result = "NEUTRAL"

            End With
            Return LM

        End Function

        ''' <summary>
        ''' The same outline turned over. Every value comes from n, and only the vertical centroid
        ''' is measured from the opposite end, so with Depth 4 the centroid of 1.6 becomes 2.4.
        ''' </summary>
        Public Function U(ByVal Width As Double, ByVal Depth As Double, ByVal Units As String) As clsLineModulusValues
            'Piping Design Handbook pg 204 case 9 Inverted
            Dim LM As New clsLineModulusValues
            LM = n(Width, Depth, Units)

            LM.Vertical_Centroid = Depth - LM.Vertical_Centroid

            Return LM

        End Function

        ''' <summary>
        ''' A closed rectangular weld, Width by Depth. Example with Width 2 and Depth 4: length 12,
        ''' strong 8 + 16/3 = 13.333, weak 8 + 4/3 = 9.333, polar 216/6 = 36, centroid (1, 2), and
        ''' torsion radius 2.236.
        ''' </summary>
        Public Function Rectangle(Width As Double, Depth As Double, ByVal Units As String) As clsLineModulusValues 'Case (e)

            Dim LM As New clsLineModulusValues
            With LM
                .Length = 2 * (Width + Depth)
                .Section_Modulus_Strong = Width * Depth + Depth ^ 2 / 3
                .Section_Modulus_Weak = Width * Depth + Width ^ 2 / 3
                .Polar_Modulus = (Width + Depth) ^ 3 / 6
                If Units = "METRIC" Then
                    .Section_Modulus_Strong /= 100
                    .Section_Modulus_Weak /= 100
                    .Polar_Modulus /= 100
                End If
                .Horizontal_Centroid = Width / 2
                .Vertical_Centroid = Depth / 2
                .Torsion_Radius = (((Width / 2) ^ 2 + (Depth / 2) ^ 2)) ^ (1 / 2)
                .Output.Add("Dl", "Line Modulus: Depth", Depth, "ENGLISH", Unit_Len, Nothing)
                .Output.Add("Bl", "Line Modulus: Width", Width, "ENGLISH", Unit_Len, Nothing)
                .Len_Desc = "2(Bl + Dl)"
                .SectModStrong_Desc = "Bl*Dl + Dl^2 / 3"
                .SectModWeak_Desc = "Bl*Dl + Bl^2 / 3"
                .PolarMod_Desc = "(Bl + Dl)^3 / 6"
                .Output.Result = "NEUTRAL"

            End With

            Return LM

        End Function 'Case (e)

        ''' <summary>
        ''' A T-type weld with one flange line of length Width and two web lines of length Depth.
        ''' The strong modulus takes the smaller of A and B, and its description follows the same
        ''' comparison. Example with Width 2 and Depth 4: A = 32/3 = 10.667 and B = 128/18 = 7.111,
        ''' so strong is 7.111; weak is 8/3 = 2.667, and the vertical centroid is 4 - 16/10 = 2.4.
        ''' </summary>
        Public Function T_FlgSingle_WebDouble(Width As Double, Depth As Double, ByVal Units As String) As clsLineModulusValues 'Case (g)

            Dim LM As New clsLineModulusValues
            Dim SectModStrong_Desc As String

            With LM
                .Length = Width + 2 * Depth
                Dim A As Double = (2 * Width * Depth + Depth ^ 2) / 3
                Dim B As Double = Depth ^ 2 * (2 * Width + Depth) / (3 * (Width + Depth))
                .Section_Modulus_Strong = System.Math.Min(A, B)
                If A < B Then
                    SectModStrong_Desc = "(2*Bl*Dl + Dl^2) / 3"
                Else
                    SectModStrong_Desc = "((Dl^2)*(2*Bl + Dl)) / (3*(Bl + Dl))"
                End If
                .Section_Modulus_Weak = 2 * Width ^ 2 / 3
                .Polar_Modulus = (Width + 2 * Depth) ^ 3 / 12 - Depth ^ 2 * (Width + Depth) ^ 2 / (Width + 2 * Depth)
                .Horizontal_Centroid = Width / 2
                .Vertical_Centroid = Depth - Depth ^ 2 / (Width + 2 * Depth)
                .Torsion_Radius = (((Width / 2) ^ 2 + (Depth / 2) ^ 2)) ^ (1 / 2)
                ' Scaling comes after the centroids and torsion radius here; the order has no
                ' effect because only the moduli are divided.
                If Units = "METRIC" Then
                    .Section_Modulus_Strong /= 100
                    .Section_Modulus_Weak /= 100
                    .Polar_Modulus /= 100
                End If

                .Output.Add("Dl", "Line Modulus: Depth", Depth, "ENGLISH", Unit_Len, Nothing)
                .Output.Add("Bl", "Line Modulus: Width", Width, "ENGLISH", Unit_Len, Nothing)
                .Len_Desc = "Bl + 2*Dl"
                .SectModStrong_Desc = SectModStrong_Desc
                .SectModWeak_Desc = "2 * Bl^3 / 3"
                .PolarMod_Desc = "(Bl+2*Dl)^3 / 12 - (Dl^2)*(Bl+Dl)^2 / (Bl+2*Dl)"
                .Output.Result = "NEUTRAL"

            End With

            Return LM

        End Function 'Case (g)

        ''' <summary>
        ''' A T-type weld with two flange lines of length Width and two web lines of length Depth.
        ''' Example with Width 2 and Depth 4: A = 48/3 = 16 and B = 192/24 = 8, so strong is 8 with
        ''' the B description; weak is 16/3 = 5.333, and polar is 768/36 + 8/6 = 22.667.
        ''' </summary>
        Public Function T_FlgDouble_WebDouble(Width As Double, Depth As Double, ByVal Units As String) As clsLineModulusValues 'Case ("h")
            Dim LM As New clsLineModulusValues
            Dim SectModStrong_Desc As String

            With LM
                .Length = 2 * Width + 2 * Depth
                Dim A As Double = (4 * Width * Depth + Depth ^ 2) / 3
                Dim B As Double = (4 * Width * Depth ^ 2 + Depth ^ 3) / (6 * Width + 3 * Depth)

                .Section_Modulus_Strong = System.Math.Min(A, B)
                If A < B Then
                    SectModStrong_Desc = "4*Bl*Dl + Dl^2 / 3"
                Else
                    SectModStrong_Desc = "(4*Bl*(Dl^2) + Dl^3) / (6*Bl + 3*Dl)"
                End If
                .Section_Modulus_Weak = 4 * Width ^ 2 / 3
                .Polar_Modulus = (Depth ^ 3 * (4 * Width + Depth)) / (6 * (Width + Depth)) + Width ^ 3 / 6
                .Horizontal_Centroid = Width / 2
                .Vertical_Centroid = Depth - Depth ^ 3 / (2 * (Width + Depth))
                .Torsion_Radius = (((Width / 2) ^ 2 + (Depth / 2) ^ 2)) ^ (1 / 2)
                If Units = "METRIC" Then
                    .Section_Modulus_Strong /= 100
                    .Section_Modulus_Weak /= 100
                    .Polar_Modulus /= 100
                End If

                .Output.Add("Dl", "Line Modulus: Depth", Depth, "ENGLISH", Unit_Len, Nothing)
                .Output.Add("Bl", "Line Modulus: Width", Width, "ENGLISH", Unit_Len, Nothing)
                .Len_Desc = "2*Bl + 2*Dl"
                .SectModStrong_Desc = SectModStrong_Desc
                .SectModWeak_Desc = "4*Bl^2 / 3"
                .PolarMod_Desc = "((Dl^3)*(4*Bl + Dl))/(6*(Bl+Dl)) + Bl^3 / 6"
                .Output.Result = "NEUTRAL"
            End With

            Return LM

        End Function 'Case ("h")

        ''' <summary>
        ''' An I-shaped outline with Width-long flange lines and two Depth-long web lines; its
        ''' length counts three Width lines. Example with Width 2 and Depth 4: length 14, strong 8 +
        ''' 16/3 = 13.333, weak 8/3 = 2.667, and polar (8 + 96 + 64)/6 = 28.
        ''' </summary>
        Public Function I_FlgSingleTop_FlgSingleBot_WebDouble(Width As Double, Depth As Double, ByVal Units As String) As clsLineModulusValues 'Case (i)

            Dim LM As New clsLineModulusValues

            With LM
                .Length = 3 * Width + Depth * 2
                .Section_Modulus_Strong = Width * Depth + Depth ^ 2 / 3
                .Section_Modulus_Weak = 2 * Width ^ 2 / 3
                .Polar_Modulus = (Width ^ 3 + 3 * Width * Depth ^ 2 + Depth ^ 3) / 6
                .Horizontal_Centroid = Width / 2
                .Vertical_Centroid = Depth / 2
                .Torsion_Radius = (((Width / 2) ^ 2 + (Depth / 2) ^ 2)) ^ (1 / 2)
                If Units = "METRIC" Then
                    .Section_Modulus_Strong /= 100
                    .Section_Modulus_Weak /= 100
                    .Polar_Modulus /= 100
                End If
                .Output.Add("Dl", "Line Modulus: Depth", Depth, "ENGLISH", Unit_Len, Nothing)
                .Output.Add("Bl", "Line Modulus: Width", Width, "ENGLISH", Unit_Len, Nothing)
                .Len_Desc = "3*Bl + 2*Dl"
                .SectModStrong_Desc = "Bl*Dl + Dl^2 / 3"
                .SectModWeak_Desc = "2*Bl^2 / 3"
                .PolarMod_Desc = "(Bl^3 + 3*Bl*Dl^2 + Dl^3)/6"
                .Output.Result = "NEUTRAL"

            End With

            Return LM

        End Function 'Case (i)

        ''' <summary>
        ''' An I-shaped outline with lines on both faces of each flange. Tf shortens each web line
        ''' to Depth - 2*Tf, and Tw adds a web term to the weak modulus, while the strong and polar
        ''' moduli use the full Depth. Example with Width 6, Depth 10, Tf 0.5 and Tw 0.25: length 24
        ''' + 18 = 42, strong 120 + 100/3 = 153.333, weak 2.25 + 24 = 26.25.
        ''' </summary>
        Public Function I_FlgDoubleTop_FlgDoubleBot_WebDouble(ByVal Width As Double, ByVal Depth As Double, ByVal Tf As Double, ByVal Tw As Double, ByVal Units As String) As clsLineModulusValues
            'Case (i)

            Dim LM As New clsLineModulusValues

            With LM
                .Length = 4 * Width + (Depth - 2 * Tf) * 2
                .Section_Modulus_Strong = 2 * Width * Depth + Depth ^ 2 / 3
                .Section_Modulus_Weak = Tw * (Depth - 2 * Tf) + 2 * Width ^ 2 / 3
                .Polar_Modulus = (2 * Width ^ 3 + 6 * Width * Depth ^ 2 + Depth ^ 3) / 6
                .Horizontal_Centroid = Width / 2
                .Vertical_Centroid = Depth / 2
                .Torsion_Radius = (((Width / 2) ^ 2 + (Depth / 2) ^ 2)) ^ (1 / 2)
                If Units = "METRIC" Then
                    .Section_Modulus_Strong /= 100
                    .Section_Modulus_Weak /= 100
                    .Polar_Modulus /= 100
                End If
                .Output.Add("Dl", "Line Modulus: Depth", Depth, "ENGLISH", Unit_Len, Nothing)
                .Output.Add("Bl", "Line Modulus: Width", Width, "ENGLISH", Unit_Len, Nothing)
                .Len_Desc = "4*Bl + 2*Dl"
                .SectModStrong_Desc = "2*Bl*Dl + Dl^2 / 3"
                .SectModWeak_Desc = "Bl*Dl + 2*Bl^2 / 3"
                .PolarMod_Desc = "(2*Bl^3 + 6*Bl*Dl^2 + Dl^3) / 6"
                .Output.Result = "NEUTRAL"

            End With

            Return LM

        End Function

        ''' <summary>
        ''' A ring weld of diameter Dia, whose strong and weak moduli are equal and whose torsion
        ''' radius is the radius. Example with Dia 4: length 12.566, both moduli 4*pi = 12.566,
        ''' polar 16*pi = 50.265, and both centroid offsets 2.
        ''' </summary>
        Public Function Circle(Dia As Double, ByVal Units As String) As clsLineModulusValues 'Case (j)

            Dim LM As New clsLineModulusValues

            With LM
                .Length = System.Math.PI * Dia
                .Section_Modulus_Strong = System.Math.PI * Dia ^ 2 / 4
                ' Weak is copied before the METRIC block, so each of the two moduli is then
                ' divided by 100 once.
                .Section_Modulus_Weak = .Section_Modulus_Strong
                .Polar_Modulus = System.Math.PI * Dia ^ 3 / 4
                .Horizontal_Centroid = Dia / 2
                .Vertical_Centroid = Dia / 2
                If Units = "METRIC" Then
                    .Section_Modulus_Strong /= 100
                    .Section_Modulus_Weak /= 100
                    .Polar_Modulus /= 100
                End If
                .Output.Add("Dia", "Line Modulus: Diameter", Dia, "ENGLISH", Unit_Len, Nothing)
                .Len_Desc = "3*Bl + 2*Dl"
                .SectModStrong_Desc = "PI*Dia^2 / 4"
                .SectModWeak_Desc = "PI*Dia^2 / 4"
                .PolarMod_Desc = "PI*Dia^3 / 4"
                .Torsion_Radius = Dia / 2
                .Output.Result = "NEUTRAL"

            End With

            Return LM

        End Function 'Case (j)

    End Class

    'Weld Stress
    Public Class clsWeldStress

        ''' <summary>
        ''' These fields hold the inputs and intermediate stresses of the most recent Weld_Stress
        ''' call.
        ''' </summary>
        Private WeldSize As Double
        Private Loads As New clsPtLoad
        Private Stressfx, Stressfy, Stressfz As Double
        ''' <summary>
        ''' Root-sum-square of the three weld stress components from the last call.
        ''' </summary>
        Public StressTot As Double
        Public StressAllow As Double
        Private WeldUltStress As Double
        Private LineModulus As clsLineModulusValues
        Private Output As clsOutput_Collection
        Private Tattach As Double

        ''' <summary>
        ''' The larger of the stress ratio and the weld-size ratio; a value of 1 or less passes.
        ''' </summary>
        Public Unity_Ratio As Double

        ''' <summary>
        ''' Checks a fillet weld laid along the given line outline. It first adds moments from
        ''' eccentricity if needed. It then turns line properties into weld properties with the
        ''' 0.707 throat factor and the leg size, and sums force and moment stresses in each
        ''' direction. The combined stress is compared with an allowable derived from the weld metal
        ''' strength and Nd. A second ratio compares the leg size with the thinner joined part, and
        ''' the larger of the two ratios decides PASS or FAIL.
        ''' </summary>
        Public Function Weld_Stress(ByVal TOC_Entry As String, ByVal Desc As String, ByVal Weld_Size As Double, ByVal Weld_Ult_Stress As Double, ByVal Weld_Loads As clsPtLoad, ByVal Line_Modulus As clsLineModulusValues, ByVal Thk_Attach As Double, ByVal Thk_Lug As Double, ByVal Nd As Double, ByVal eweld As Double, ByVal W2 As Double, ByVal Units As String,
                                    Optional Strong_Axis As String = "Z", Optional Weak_Axis As String = "X", Optional Polar_Axis As String = "Y", Optional Polar_r As Double = 0) As clsOutput_Collection
            Dim I As Integer
            Dim Fx, Fy, Fz, Mx, My, Mz As Double
            Dim Aweld As Double
            Dim Sxw, Syw, Szw As Double
            Dim URweldsize As Double
            Dim URstress As Double
            Dim Res As clsOutput_Collection

            Dim UR As Double

            WeldUltStress = Weld_Ult_Stress
            Loads = Weld_Loads
            LineModulus = Line_Modulus
            WeldSize = Weld_Size
            Tattach = Thk_Attach

            Dim Output As New clsOutput_Collection

            ' With an eccentricity, the X force adds a moment about Z, and the Z force sets the
            ' moment about X, replacing any given Mx. Example: eweld 3, Fx 100, Fz 50 and Mz 0
            ' give Mz = -300 and Mx = 150.
            If eweld > 0 Then
                Loads.Mz -= eweld * Loads.Fx
                Loads.Mx = Loads.Fz * (eweld)
                Output.Add("e", "Distance from Hole Center to centroid of weld group", eweld, Units, Unit_Len, Nothing)
            End If

            ' The outline's dimension lines are copied first, so the report lists them before the
            ' loads.
            For I = 0 To Line_Modulus.Output.Count - 1
                Output.Add(Line_Modulus.Output(I))
            Next

            Fx = Loads.Fx
            Fy = Loads.Fy
            Fz = Loads.Fz
            ' Moments enter as magnitudes, while forces keep their sign.
            Mx = System.Math.Abs(Loads.Mx)
            My = System.Math.Abs(Loads.My)
            Mz = System.Math.Abs(Loads.Mz)
            With Loads
                Output.Add("Fx", "Force in X acting on Weld", Fx, "ENGLISH", Unit_Force_Big, Nothing)
                Output.Add("Fy", "Force in Y acting on Weld", Fy, "ENGLISH", Unit_Force_Big, Nothing)
                Output.Add("Fz", "Force in Z acting on Weld", Fz, "ENGLISH", Unit_Force_Big, Nothing)
                If eweld = 0 Then
                    Output.Add("Mx", "Moment about X axis acting on Weld", Mx, "ENGLISH", Unit_Moment_Small, Nothing)
                    Output.Add("My", "Moment about Y axis acting on Weld", My, "ENGLISH", Unit_Moment_Small, Nothing)
                    Output.Add("Mz", "Moment about Z axis acting on Weld", Mz, "ENGLISH", Unit_Moment_Small, Nothing)
                Else
                    Output.Add("Mx", "Moment about X axis acting on Weld: Fz * e", Mx, "ENGLISH", Unit_Moment_Small, Nothing)
                    Output.Add("My", "Moment about Y axis acting on Weld: 0", My, "ENGLISH", Unit_Moment_Small, Nothing)
                    Output.Add("Mz", "Moment about Z axis acting on Weld: Fx * e + Fy * W2", Mz, "ENGLISH", Unit_Moment_Small, Nothing)
                End If
            End With

            ' Throat area is line length times 0.707 times leg size; for example, length 12 and
            ' leg 0.25 give 2.121.
            Aweld = LineModulus.Length * 0.707 * WeldSize
            Polar_Axis = Polar_Axis.ToUpper
            Strong_Axis = Strong_Axis.ToUpper
            Weak_Axis = Weak_Axis.ToUpper

            ' Only an explicit non-zero Polar_r overrides the outline's torsion radius.
            If Polar_r = 0 Then Polar_r = LineModulus.Torsion_Radius

            ' The polar axis gets polar modulus times throat divided by the radius. Within each
            ' branch, the strong value goes to the named strong axis when it is the one tested,
            ' and the weak value goes to whichever axis is left, so only Polar_Axis and
            ' Strong_Axis decide the mapping. With the defaults, strong Z and polar Y, Syw is
            ' polar, Szw is strong and Sxw is weak.
            If Polar_Axis = "X" Then
                Sxw = LineModulus.Polar_Modulus * 0.707 * WeldSize / Polar_r
                If Strong_Axis = "Y" Then
                    Syw = LineModulus.Section_Modulus_Strong * 0.707 * WeldSize
                    Szw = LineModulus.Section_Modulus_Weak * 0.707 * WeldSize
                Else
                    Szw = LineModulus.Section_Modulus_Strong * 0.707 * WeldSize
                    Syw = LineModulus.Section_Modulus_Weak * 0.707 * WeldSize
                End If
            ElseIf Polar_Axis = "Y" Then
                Syw = LineModulus.Polar_Modulus * 0.707 * WeldSize / Polar_r
                If Strong_Axis = "X" Then
                    Sxw = LineModulus.Section_Modulus_Strong * 0.707 * WeldSize
                    Szw = LineModulus.Section_Modulus_Weak * 0.707 * WeldSize
                Else
                    Szw = LineModulus.Section_Modulus_Strong * 0.707 * WeldSize
                    Sxw = LineModulus.Section_Modulus_Weak * 0.707 * WeldSize
                End If
            Else
                ' Example: polar 36, leg 0.25 and radius 2.236 give 36*0.707*0.25/2.236 = 2.846.
                Szw = LineModulus.Polar_Modulus * 0.707 * WeldSize / Polar_r
                If Strong_Axis = "X" Then
                    Sxw = LineModulus.Section_Modulus_Strong * 0.707 * WeldSize
                    Syw = LineModulus.Section_Modulus_Weak * 0.707 * WeldSize
                Else
                    Syw = LineModulus.Section_Modulus_Strong * 0.707 * WeldSize
                    Sxw = LineModulus.Section_Modulus_Weak * 0.707 * WeldSize
                End If
            End If

            ' Axis-keyed line moduli are listed only when DefinePropAxis has given them a non-zero
            ' value.
            With LineModulus
                Output.Add("Ll", "Length of Weld", .Length, "ENGLISH", Unit_Len, Nothing)
                If Not .Sx = 0 Then Output.Add("Zx", "Line Modulus X axis: " + .Sx_Desc, .Sx, "ENGLISH", Unit_Len_2, Nothing)
                If Not .Sy = 0 Then Output.Add("Zy", "Line Modulus Y axis: " + .Sy_Desc, .Sy, "ENGLISH", Unit_Len_2, Nothing)
                If Not .Sz = 0 Then Output.Add("Zz", "Line Modulus Z axis: " + .Sz_Desc, .Sz, "ENGLISH", Unit_Len_2, Nothing)
            End With

            Output.Add("Twa", "Fillet weld leg size", WeldSize, "ENGLISH", Unit_Len, Nothing)
            Output.Add("Aw", "Weld Area:  Ll*0.707*twa", Aweld, "ENGLISH", Unit_Len_2, Nothing)

            ' An empty or unset description marks the polar axis, because a Nothing string
            ' compares equal to "" here. The listing therefore shows the bending moduli first,
            ' then the torsion radius, then the polar entry with its /r label.
            With LineModulus
                If Not .Sx_Desc = "" Then Output.Add("Sxw", "Weld Sec Mod about X Axis: Zx*0.707*twa", Sxw, "ENGLISH", Unit_Len_3, Nothing)
                If Not .Sy_Desc = "" Then Output.Add("Syw", "Weld Sec Mod about Y Axis: Zy*0.707*twa", Syw, "ENGLISH", Unit_Len_3, Nothing)
                If Not .Sz_Desc = "" Then Output.Add("Szw", "Weld Sec Mod about Z Axis: Zz*0.707*twa", Szw, "ENGLISH", Unit_Len_3, Nothing)
                Output.Add("r", "Torsional Radius", LineModulus.Torsion_Radius, "ENGLISH", Unit_Len, Nothing)
                If .Sx_Desc = "" Then Output.Add("Sxw", "Weld Sec Mod about X Axis: Zx*0.707*twa/r", Sxw, "ENGLISH", Unit_Len_3, Nothing)
                If .Sy_Desc = "" Then Output.Add("Syw", "Weld Sec Mod about Y Axis: Zy*0.707*twa/r", Syw, "ENGLISH", Unit_Len_3, Nothing)
                If .Sz_Desc = "" Then Output.Add("Szw", "Weld Sec Mod about Z Axis: Zz*0.707*twa/r", Szw, "ENGLISH", Unit_Len_3, Nothing)
            End With

            'Plate loaded parallel to plane of plate (ie: ear is loaded in Plane X-Z and Weld about Y Axis)
            Stressfx = Fx / Aweld
            Output.Add("fx", "Weld Stress in X: Fx/Aw", Stressfx, "ENGLISH", Unit_Stress_Big, Nothing)
            ' Both moment terms add to the local Y stress, and My enters no stress term. A zero
            ' Szw or Sxw makes this Double division give Infinity or NaN instead of raising an
            ' error. Example: Fy 100, Aw 2.121, Mz 300, Szw 3 and Mx 0 give 47.15 + 100 + 0 =
            ' 147.15.
            Stressfy = Fy / Aweld + (Mz / Szw) + (Mx / Sxw)
            Output.Add("fy", "Weld Stress in Local Y: Fy/Aw + Mz/Szw + Mx/Sxw", Stressfy, "ENGLISH", Unit_Stress_Big, Nothing)
            Stressfz = Fz / Aweld
            Output.Add("fz", "Weld Stress in Local Z: Fz/Aw", Stressfz, "ENGLISH", Unit_Stress_Big, Nothing)
            ' The components combine as a vector magnitude; for example, 3, 4 and 0 give 5.
            StressTot = (Stressfx ^ 2 + Stressfy ^ 2 + Stressfz ^ 2) ^ 0.5
            Output.Add("ftot", "Total Weld Stress: (fx^2 + fy^2 fz^2)^0.5", StressTot, "ENGLISH", Unit_Stress_Big, Nothing)

            'AISC Manual of Steel Construction 13th Edition pg 9-19
            'Find allowable weld stress. Weld metal strength is taken in units of ksi for this AISC calc
            Dim Fexx As Double 'Nominal tensile strength of the weld metal EXX
            Fexx = Weld_Ult_Stress / 1000 'Nominal tensile strength of the weld metal EXX, which is given by designer
            Output.Add("Fexx", "Nominal tensile strength of the weld metal", Fexx, "ENGLISH", Unit_Stress_Big, Nothing)

            'Allowable Weld Stress 'AISC Support Structure Design 5th edition Viegas pg 228 {Eqn 3-55}
            'Load Factor: Nd
            StressAllow = 0.6 * Fexx / (1.2 * Nd)
            ' Example: Weld_Ult_Stress 70000 gives Fexx 70, and with Nd 1 the allowable is
            ' 0.6*70/1.2 = 35; a larger Nd lowers it in proportion, and Nd 0 makes it infinite.
            Output.Add("Fwa", "Allowable Weld Stress: 0.6 * Fexx / (1.2 * Nd)  {Eqn 3-55}", StressAllow, "ENGLISH", Unit_Stress_Big, Nothing)

            'Unity Ratio
            URstress = StressTot / StressAllow
            ' Example: a total of 28 against 35 gives 0.8.
            Output.Add("UR", "Unity Ratio:  ftot / Fwa", URstress, "ENGLISH", Unit_Unity, Nothing)

            'Thin Walled member welded to lug
            URweldsize = Weld_Size / System.Math.Min(Thk_Lug, Thk_Attach)

            Output.Add("Tattach", "Thickness of attachment where component is welded", Tattach, "ENGLISH", Unit_Len, Nothing)
            Output.Add("T", "Thickness of component", Thk_Lug, "ENGLISH", Unit_Len, Nothing)

            ' Example: leg 0.25 with thicknesses 0.5 and 0.375 gives 0.25/0.375 = 0.667; a zero
            ' thickness makes this ratio infinite, which fails.
            Output.Add("UR1", "Weld <= Thinner of parts Joined:  Twa/[Min(Tattach, T)]", URweldsize, "ENGLISH", Unit_Unity, Nothing)

            ' The governing ratio is the worse of the two, so a weld can fail on size alone even
            ' when its stress is low.
            Unity_Ratio = System.Math.Max(URstress, URweldsize)

            ' Math.Max returns NaN if either ratio is NaN, and NaN <= 1 is false, so such a result
            ' reports FAIL.
            If Unity_Ratio <= 1 Then
                Output.Result = "PASS"
            Else
                Output.Result = "FAIL"
            End If

            ' The returned collection is a header carrying TOC_Entry, Desc and the result,
            ' followed by every detail line.
            Res = New clsOutput_Collection
            Res.AddHdr(TOC_Entry, Desc, "", Output.Result)
            Res.Add(Output)

            Return Res

        End Function 'Weld Stress

    End Class

    'Bednar Local Stress Due to Attachment Loads
    Public Class clsBednarLocalStress

        ''' <summary>
        ''' Public fields keep the inputs and results of the last Local_Stress_Line call so callers
        ''' can read them afterwards.
        ''' </summary>
        Public Loads As clsPtLoad
        Public LineModulus As clsLineModulusValues

        Public Ml, Mt, P As Double 'Moments Mt (transverse) Ml (longitudinal), Polar, Radial
        Public Zl, Zt As Double 'Section Moduli Z longitudinal Z transverse,
        Public L, R, t As Double
        ''' <summary>
        ''' S1 to S3 are the shell stresses from Ml, Mt and P; Stot is their plain sum, not a
        ''' root-sum-square as in the weld check.
        ''' </summary>
        Public S1, S2, S3, Stot As Double
        Public AllowLocalStress As Double
        Public Unity_Ratio As Double

        ''' <summary>
        ''' Sets radius, thickness and the three loads directly; Local_Stress_Line assigns all five
        ''' from its own arguments, so it does not use these values.
        ''' </summary>
        Public Sub SetAll(ByVal zR As Double, ByVal at As Double, ByVal zMl As Double, ByVal zMt As Double, ByVal zP As Double)
            R = zR
            t = at
            Ml = zMl
            Mt = zMt
            P = zP
        End Sub

        ''' <summary>
        ''' Computes local shell stress from a welded attachment. The configuration picks which load
        ''' components become the longitudinal moment, the transverse moment and the radial force,
        ''' and which axis-keyed line moduli become Zl and Zt. Each moment over its modulus, and the
        ''' force over the weld length, gives a unit load; the shell factor sqrt(R*t)/t^2 turns each
        ''' unit load into a stress. Line_Modulus must have been through DefinePropAxis first. Stot
        ''' is returned through Local_Stress and also logged to Worst_Case.
        ''' </summary>
        Public Function Local_Stress_Line(ByVal TOC_Entry As String, ByVal Desc As String, ByRef Local_Stress As Double, ByVal Allow_Local_Stress As Double,
                                          ByVal Output_Allow_Local As clsOutput_Collection,
                                          ByVal Weld_Loads As clsPtLoad, ByVal Line_Modulus As clsLineModulusValues, ByVal Thk_Attach As Double, ByVal Radius As Double, ByVal Config_Selected As String, ByVal Units As String, ByVal LoadNum As Integer,
                                          ByRef Worst_Case As clsWorstCase_Collection) As clsOutput_Collection

            Dim UR As Double
            Dim I As Integer
            Dim f1, f2, f3 As Double 'Unit loads
            Dim Res As clsOutput_Collection

            AllowLocalStress = Allow_Local_Stress
            Loads = Weld_Loads

            LineModulus = Line_Modulus
            t = Thk_Attach
            R = Radius

            Dim Output As New clsOutput_Collection
            Output.AddLine("Ref. 'Pressure Vessel Design Handbook' by Bednar", System.Drawing.Color.Green, System.Windows.Forms.HorizontalAlignment.Left)
            For I = 0 To Line_Modulus.Output.Count - 1
                Output.Add(Line_Modulus.Output(I))
            Next
            ' Radius and thickness are tagged with the caller's Units, unlike the weld check,
            ' which tags its values ENGLISH.
            Output.Add("R", "Mean Radius of Shell", R, Units, Unit_Len)
            Output.Add("t", "Effective Thickness of Shell", t, Units, Unit_Len)

            'Loads
            If Config_Selected = Config_CylLong Then
                Mt = Math.Abs(Loads.Mx)
                Ml = Math.Abs(Loads.Mz)
                P = Loads.Fy
            ElseIf Config_Selected = Config_Trun Or Config_Selected = Config_Stub Then
                Mt = Math.Abs(Loads.My)
                Ml = Math.Abs(Loads.Mz)
                P = Loads.Fx
            Else
                Mt = Math.Abs(Loads.Mz)
                Ml = Math.Abs(Loads.Mx)
                P = Loads.Fy
            End If
            With Loads
                Output.Add("P", "Radial Force Acting on Lug", P, Units, Unit_Force_Big)
                Output.Add("Mt", "Transverse Moment acting about Cylinder Axis", Mt, Units, Unit_Moment_Small)
                Output.Add("Ml", "Longitudinal Moment", Ml, Units, Unit_Moment_Small)
            End With

            'Section Properties
            With LineModulus

                ' The choice of moduli must line up with the load choice above. An axis that
                ' DefinePropAxis left at zero makes the matching unit load below Infinity or NaN.
                If Config_Selected = Config_CylLong Then
                    'Neutral axis is strong axis
                    Output.Add("Ll", "Length of Weld", .Length, Units, Unit_Len)
                    Output.Add("Zl", "Longitudinal Line Modulus: " + .Sz_Desc, .Sz, Units, Unit_Len_2)
                    Output.Add("Zt", "Transverse Line Modulus: " + .Sx_Desc, .Sx, Units, Unit_Len_2)
                    Zl = LineModulus.Sz
                    Zt = LineModulus.Sx

                ElseIf Config_Selected = Config_CylTran Then
                    'Neutral axis is vertical, thus unconventional use of Strong_Axis and Weak_Axis I used the bottom leg of the L for Strong_Axis (Zx), right leg of L is Weak_Axis (Zz)
                    Output.Add("Ll", "Length of Weld", .Length, Units, Unit_Len)
                    Output.Add("Zl", "Longitudinal Line Modulus: " + .Sx_Desc, .Sx, Units, Unit_Len_2)
                    Output.Add("Zt", "Transverse Line Modulus: " + .Sz_Desc, .Sz, Units, Unit_Len_2)
                    Zl = LineModulus.Sx
                    Zt = LineModulus.Sz
                ElseIf Config_Selected = Config_Trun Or Config_Selected = Config_Stub Then
                    'Neutral axis is strong axis
                    Output.Add("Ll", "Length of Weld", .Length, Units, Unit_Len)
                    Output.Add("Zl", "Longitudinal Line Modulus: " + .Sz_Desc, .Sz, Units, Unit_Len_2)
                    Output.Add("Zt", "Transverse Line Modulus: " + .Sy_Desc, .Sy, Units, Unit_Len_2)
                    Zl = LineModulus.Sz
                    Zt = LineModulus.Sy
                Else
                    'Remaining configs use Strong Axis
                    Output.Add("Ll", "Length of Weld", .Length, Units, Unit_Len)
                    Output.Add("Zl", "Longitudinal Line Modulus: " + .Sx_Desc, .Sx, Units, Unit_Len_2)
                    Output.Add("Zt", "Transverse Line Modulus: " + .Sz_Desc, .Sz, Units, Unit_Len_2)
                    Zl = LineModulus.Sx
                    Zt = LineModulus.Sz
                End If

                ' L is the whole weld length, over which the radial force is spread.
                L = LineModulus.Length
            End With
            ' Example: Ml 100 over Zl 8 gives f1 = 12.5, and P 50 over L 12 gives f3 = 4.167.
            f1 = Math.Abs(Ml / Zl)
            f2 = Math.Abs(Mt / Zt)
            f3 = Math.Abs(P / L)
            If Units = "METRIC" Then f3 = f3 * 10 'if kg and mm, right off f3 * 10
            Output.Add("f1", "Unit Load: Ml / Zl", f1, Units, Unit_UniForce_kip_in)
            Output.Add("f2", "Unit Load: Mt / Zt", f2, Units, Unit_UniForce_kip_in)
            Output.Add("f3", "Unit Load: P / L", f3, Units, Unit_UniForce_kip_in)

            ' Example with R 48, t 0.5 and f1 12.5: sqrt(24) = 4.899, so S1 = 1.17*4.899*12.5/0.25
            ' = 286.6.
            S1 = 1.17 * (R * t) ^ 0.5 * f1 / t ^ 2
            S2 = 1.75 * (R * t) ^ 0.5 * f2 / t ^ 2
            S3 = 1.75 * (R * t) ^ 0.5 * f3 / t ^ 2
            ' METRIC scales all three stresses by 100 here, on top of the factor 10 already
            ' applied to f3.
            If Units = "METRIC" Then
                S1 *= 100
                S2 *= 100
                S3 *= 100
            End If
            Stot = S1 + S2 + S3
            Output.Add("S1", "Stress due to Ml: 1.17 * (R*t)^0.5 * f1 / t^2", S1, Units, Unit_Stress_Big)
            Output.Add("S2", "Stress due to Mt: 1.75 * (R*t)^0.5 * f2 / t^2", S2, Units, Unit_Stress_Big)
            Output.Add("S3", "Stress due to P:  1.75 * (R*t)^0.5 * f3 / t^2", S3, Units, Unit_Stress_Big)
            Output.Add("Stot", "Total Local Stress: S1 + S2 + S3", Stot, Units, Unit_Stress_Big)
            ' The caller's allowable-stress lines are inserted as given, ahead of the ratio.
            Output.Add(Output_Allow_Local)

            ' An allowable of zero gives an infinite or NaN ratio; either one fails, since NaN <=
            ' 1 is false.
            UR = Stot / AllowLocalStress
            Output.Add("UR", "Unity Ratio:  Stot / AllowLocalStress", UR, Units, Unit_Unity)

            Output.AddBlank()

            If UR <= 1 Then
                Output.Result = "PASS"
            Else
                Output.Result = "FAIL"
            End If

            Unity_Ratio = UR

            Res = New clsOutput_Collection
            ' LoadNum is zero-based and the heading shows it one-based, so LoadNum 0 reads " (Load
            ' # 1)".
            Dim TOC As String = " (Load # " + (LoadNum + 1).ToString + ")"
            Res.AddHdr(TOC_Entry + TOC, Desc + TOC, "", Output.Result)
            Res.Add(Output)

            ' Stot goes back through the ByRef argument and is logged to the worst-case collection
            ' with the same one-based load number.
            Local_Stress = Stot
            Worst_Case.AddMaxStress(Desc, Local_Stress, Allow_Local_Stress, Unit_Stress_Big, LoadNum + 1)

            Return Res

        End Function 'Bednar Eqn 4-25a and 4-25b
    End Class 'Bednar Local Stress Due to Attachment Loads

#End Region 'Classes

End Module
