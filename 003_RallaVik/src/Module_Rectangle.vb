' Computes section properties and allowable stresses for rectangular bars, and builds composite
' cross sections out of many rotated rectangles such as cylinder shell segments, repads, breech
' stiffeners, vertical stiffeners and gusset pairs. The builder methods of clsRectangle_Collection
' place the rectangles. Analyze then sums their areas and inertias about the combined centroid and
' derives principal axes, outer fiber distances, section moduli and radii of gyration, which
' Sect_Prop_Table and Draw read. Lengths and stresses are held in English units, and a "METRIC"
' argument converts only a returned value. Most clsRectangle calculations also append their inputs
' and results to that rectangle's Output_Block, so records build up across calls.
Imports devDept.Geometry
Imports devDept.Graphics
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports Bluebit.MatrixLibrary
Imports System.Math
Imports RallaVik.ValretroFunctions
Imports System.Type
Imports System.Windows.Forms

Public Module Module_Rectangle
    ''' <summary>
    ''' A single rectangle described by outer dimensions Dx and Dy, a global center (Xc, Yc) and a
    ''' rotation Angle_Deg of its local X axis from global X. It also holds the material and span
    ''' values that the allowable stress methods use. Geometry fields are public so the collection
    ''' can read and move them. Lb, Fy, Fu, E and Nd are set only by the long SetAll overload.
    ''' </summary>
    Public Class clsRectangle
        Public Desc As String  'Identifier for element
        Public Dx As Double               'Local Outer Dimensions of Rectangular Tube
        Public Dy As Double
        Public Xc As Double 'Global center coordinates of rectangle
        Public Yc As Double
        Public Angle_Deg As Double 'Angle made by the Local Axis Dx w.r.t. Global X in Degrees
        Private Units As String 'US or SI
        Private Lb As Double    'Unsupported beam length
        Private Fy As Double    'Yield stress
        Private Fu As Double    'Ultimate stress
        Private E As Double     'Modulus
        Private Nd As Double    'Overall design factor
        Private Mom_End1 As Double   'Moments at ends of unbraced beam span
        Private Mom_End2 As Double
        ''' <summary>
        ''' When HoleWid is nonzero, the area and inertia methods treat the bar as two strips of
        ''' height (Dy-HoleWid)/2, one on each side of a central gap of that width.
        ''' </summary>
        Private HoleWid As Double
        ''' <summary>
        ''' Receives a record from most calculation methods each time they run. This class never
        ''' clears it, so repeated calls, including those made by the collection's Analyze, add
        ''' duplicate entries.
        ''' </summary>
        Public Output_Block As New clsOutput_Collection

        ''' <summary>
        ''' Sets only the dimensions. Center, angle and material values keep whatever they held,
        ''' which is zero for a new instance.
        ''' </summary>
        Public Sub SetAll(ByVal Base As Double, ByVal Ht As Double)
            Dx = Base
            Dy = Ht
        End Sub

        ''' <summary>
        ''' Stores every value in English units. When Units is anything other than "ENGLISH", the
        ''' lengths and stresses are multiplied by the English_Per_Metric factors, while
        ''' Design_Factor and the angle pass through unchanged. The comparison is exact and case
        ''' sensitive, so "english" is converted as metric.
        ''' </summary>
        Public Sub SetAll(ByVal _Desc As String, ByVal Length_X As Double, ByVal Length_Y As Double, ByVal Dx_Ctr As Double, ByVal Dy_Ctr As Double, ByVal Braced_Length As Double,
                          ByVal Yield_Stress As Double, ByVal Ult_Stress As Double, ByVal Modulus As Double, ByVal Design_Factor As Double, ByVal Units As String,
                          Optional ByVal _Angle_Deg As Double = 0)

            If Units = "ENGLISH" Then
                Me.Dx = Length_X
                Me.Dy = Length_Y
                Me.Lb = Braced_Length
                Me.Fy = Yield_Stress
                Me.Fu = Ult_Stress
                Me.E = Modulus
                Me.Nd = Design_Factor
                Me.Xc = Dx_Ctr
                Me.Yc = Dy_Ctr
            Else
                Me.Dx = Length_X * Unit_Len.English_Per_Metric
                Me.Dy = Length_Y * Unit_Len.English_Per_Metric
                Me.Lb = Braced_Length * Unit_Len.English_Per_Metric
                Me.Fy = Yield_Stress * Unit_Stress_Big.English_Per_Metric
                Me.Fu = Ult_Stress * Unit_Stress_Big.English_Per_Metric
                Me.E = Modulus * Unit_Stress_Big.English_Per_Metric
                Me.Nd = Design_Factor
                Me.Xc = Dx_Ctr * Unit_Len.English_Per_Metric
                Me.Yc = Dy_Ctr * Unit_Len.English_Per_Metric
            End If
            Me.Desc = _Desc
            Me.Angle_Deg = _Angle_Deg
        End Sub

        ''' <summary>
        ''' Copies only the description and geometry. Material values and end moments stay zero in
        ''' the copy, and it starts with an empty Output_Block.
        ''' </summary>
        Public Function Clone() As clsRectangle
            Clone = New clsRectangle
            With Clone
                .Desc = Desc
                .Dx = Dx
                .Dy = Dy
                .Xc = Xc
                .Yc = Yc
                .Angle_Deg = Angle_Deg
            End With
        End Function

        ''' <summary>
        ''' Returns Dx*Dy, or with a central gap two strips of (Dy-HoleWid)/2 by Dx; for Dx=2, Dy=4
        ''' and HoleWid=2 each strip is 1 high and the area is 4. The d and t records are written in
        ''' English units, but the area record and the return value follow US, where "METRIC"
        ''' converts the squared length.
        ''' </summary>
        Public Function Sect_Area(ByVal US As String) As Double
            Try
                Dim Wid, Area, Area90 As Double
                Dim bb As clsOutput
                If HoleWid = 0 Then
                    Area = Dx * Dy
                Else
                    Wid = (Dy - HoleWid) / 2
                    Area90 = Wid * Dx
                    Area = 2 * Area90
                    Output_Block.AddOut("Hw", "Width of Hole in Middle of Rectangular Bar", Wid, US, Unit_Len)
                End If
                Output_Block.AddOut("d", "Height of Rectangular Bar", Dy, "ENGLISH", Unit_Len)
                Output_Block.AddOut("t", "Width of Rectangular Bar", Dx, "ENGLISH", Unit_Len)
                If US = "METRIC" Then Area = Area * Unit_Len_2.Metric_Per_English

                bb = New clsOutput
                bb.SetAll("A", "Area of Rectangular Bar", Area, US, Unit_Len_2)
                Output_Block.AddOut(bb)
                Return Area
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Converts Angle_Deg on every call, so later changes to Angle_Deg are picked up by every
        ''' method that uses the angle; 90 degrees gives PI/2.
        ''' </summary>
        Public Function Angle_Rad() As Double
            Angle_Rad = Angle_Deg * PI / 180
        End Function

        ''' <summary>
        ''' For a solid bar, the inertia about the axis through the center parallel to global X is
        ''' Dx*Dy/12 times Dy^2*cos^2+Dx^2*sin^2. With Dx=2 and Dy=4 that gives 10.667 at 0 degrees
        ''' and 2.667 at 90. With a gap the angle is not used: each strip adds Dx*Wid^3/12 plus
        ''' Area90*Y90^2. So Dx=2, Dy=4, HoleWid=2 gives 2*0.1667+2*2*1.5^2 = 9.333, the solid
        ''' 10.667 less the 1.333 of the gap.
        ''' </summary>
        Public Function Sect_Ix(ByVal US As String) As Double
            Try
                Dim Ix As Double
                Dim Ix90, Area90, Wid, Y90 As Double
                Dim bb As clsOutput
                If HoleWid = 0 Then
                    Ix = (Dx * Dy / 12) * (Dy ^ 2 * (Cos(Angle_Rad) ^ 2) + Dx ^ 2 * (Sin(Angle_Rad)) ^ 2)
                Else
                    Wid = (Dy - HoleWid) / 2
                    Area90 = Wid * Dx
                    Ix90 = Dx * Wid ^ 3 / 12
                    Y90 = HoleWid / 2 + Wid / 2
                    Ix = 2 * Ix90 + 2 * Area90 * Y90 ^ 2
                End If
                If US = "METRIC" Then Ix = Ix * Unit_Len_4.Metric_Per_English
                bb = New clsOutput
                bb.SetAll("Is", "Strong Moment of Inertia", Ix, US, Unit_Len_4)
                Output_Block.AddOut(bb)
                Return Ix
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Same as Sect_Ix with the angle advanced by 90 degrees, which swaps the roles of Dx and
        ''' Dy; Dx=2, Dy=4 at 0 degrees gives 2*4/12*4 = 2.667. The gap case sums the strips about
        ''' the bar's vertical center line, 2*Wid*Dx^3/12, which is 1.333 for Dx=2 and Wid=1.
        ''' </summary>
        Public Function Sect_Iy(ByVal US As String) As Double
            Try
                Dim Iy As Double
                Dim bb As clsOutput
                Dim Iy90, Wid As Double
                If HoleWid = 0 Then
                    Iy = (Dx * Dy / 12) * (Dy ^ 2 * (Cos(Angle_Rad + PI / 2) ^ 2) + Dx ^ 2 * (Sin(Angle_Rad + PI / 2)) ^ 2)
                Else
                    Wid = (Dy - HoleWid) / 2
                    Iy90 = Wid * Dx ^ 3 / 12
                    Iy = 2 * Iy90
                End If

                If US = "METRIC" Then Iy = Iy * Unit_Len_4.Metric_Per_English
                bb = New clsOutput
                bb.SetAll("Iy", "Moment of Inertia about local Y axis", Iy, US, Unit_Len_4)
                Output_Block.AddOut(bb)

                Return Iy
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Calls Sect_Ix in English units so that the metric conversion is applied once, here, to
        ''' the cubed length. That inner call also adds an Is record to Output_Block ahead of the Sx
        ''' record.
        ''' </summary>
        Public Function Sect_Sx(ByVal US As String) As Double
            Try
                Dim ymax, Sx As Double
                Dim bb As clsOutput
                ' Half the projected height of the rotated bar, the distance to the extreme fiber
                ' at any angle. At 0 degrees with Dy=4, ymax=2 and Sx=10.667/2=5.333, which
                ' equals Dx*Dy^2/6.
                ymax = 0.5 * (Dy * Abs(Cos(Angle_Rad)) + Dx * Abs(Sin(Angle_Rad)))
                Sx = Sect_Ix("ENGLISH") / ymax
                If US = "METRIC" Then Sx = Sx * Unit_Len_3.Metric_Per_English
                bb = New clsOutput
                bb.SetAll("Sx", "Section Modulus about local X Axis", Sx, US, Unit_Len_3)
                Output_Block.AddOut(bb)

                Return Sx
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Mirrors Sect_Sx for the local Y axis. At 0 degrees ymax is Dx/2, so Dx=2, Dy=4 gives
        ''' 2.667/1 = 2.667, which equals Dy*Dx^2/6. The inner Sect_Iy call adds its Iy record
        ''' first.
        ''' </summary>
        Public Function Sect_Sy(ByVal US As String) As Double
            Try
                Dim ymax, Sy As Double
                Dim bb As clsOutput
                ymax = 0.5 * (Dy * Abs(Cos(Angle_Rad + PI / 2)) + Dx * Abs(Sin(Angle_Rad + PI / 2)))
                Sy = Sect_Iy("ENGLISH") / ymax
                If US = "METRIC" Then Sy = Sy * Unit_Len_3.Metric_Per_English
                bb = New clsOutput
                bb.SetAll("Sy", "Section Modulus about local Y axis", Sy, US, Unit_Len_3)
                Output_Block.AddOut(bb)

                Return Sy
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Returns Dx*Dy^2/4 from the unrotated dimensions, ignoring Angle_Deg and HoleWid; Dx=2,
        ''' Dy=4 gives 8. Unlike the other section methods, it writes nothing to Output_Block.
        ''' </summary>
        Public Function Sect_Zx(ByVal US As String) As Double
            Try
                Dim Zx As Double
                Zx = Dx * Dy ^ 2 / 4
                If US = "METRIC" Then Zx = Zx * Unit_Len_3.Metric_Per_English
                Return Zx
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Sect_Zx with Dx and Dy exchanged; Dx=2, Dy=4 gives 4.
        ''' </summary>
        Public Function Sect_Zy(ByVal US As String) As Double
            Try
                Dim Zy As Double
                Zy = Dy * Dx ^ 2 / 4
                If US = "METRIC" Then Zy = Zy * Unit_Len_3.Metric_Per_English
                Return Zy
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Takes the smaller of the radii about the rotated X and Y axes. For Dx=2 and Dy=4 at 0
        ''' degrees, rx = sqrt(10.667/8) = 1.155 and ry = sqrt(2.667/8) = 0.577, so r is 0.577. Each
        ''' of the four inner calls appends its own records, so one call adds an Is, an Iy, two sets
        ''' of area records and the r record.
        ''' </summary>
        Public Function Sect_R(ByVal US As String) As Double
            Try
                Dim Rx, Ry, r As Double
                Dim bb As clsOutput
                Rx = (Sect_Ix("ENGLISH") / Sect_Area("ENGLISH")) ^ 0.5
                Ry = (Sect_Iy("ENGLISH") / Sect_Area("ENGLISH")) ^ 0.5
                r = Min(Rx, Ry)
                If US = "METRIC" Then r = r * Unit_Len.Metric_Per_English
                bb = New clsOutput
                bb.SetAll("r", "Minimum Radius of Gyration", r, US, Unit_Len)
                Output_Block.AddOut(bb)
                Return r
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Cb is 1 when both end moments are zero. Otherwise the ratio is the smaller signed moment
        ''' over the larger, so opposite signs give a negative ratio. Moments 5 and 10 give 0.5 and
        ''' 2.35, which is capped to 2.3, while -5 and 10 give -0.5 and 1.3. Every call appends the
        ''' Cb record to Output_Block.
        ''' </summary>
        Public Function Calc_Cb() As clsOutput
            Dim rat1, rat2 As Double
            Calc_Cb = New clsOutput
            Try
                If Mom_End1 = 0 And Mom_End2 = 0 Then
                    With Calc_Cb
                        .Value = 1
                        .Parameter = "Cb"
                        .Description = "A value of 1 was considered to be conservative"
                        .UnitType = Unit_None4
                    End With
                Else
                    rat1 = Min(Mom_End1, Mom_End2)
                    rat2 = Max(Mom_End1, Mom_End2)
                    With Calc_Cb
                        .Value = 1.75 + 1.05 * (rat1 / rat2) + 0.3 * (rat1 / rat2) ^ 2
                        If .Value > 2.3 Then .Value = 2.3
                        .Parameter = "Cb"
                        .Description = "1.75+1.05*(M1/M2)+0.3*(M1/M2)^2 <= 2.3"
                        .UnitType = Unit_None4
                    End With
                End If

                Output_Block.AddOut(Calc_Cb)
                Return Calc_Cb
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Runs the full strong axis calculation and returns the Fbs value in English units. Every
        ''' branch of Allow_Strong_Bend_Stress adds an Fbs record, so the loop finds it. Each call
        ''' repeats all of those records in Output_Block.
        ''' </summary>
        Public Function Allow_Strong_Bend_Stress_Value() As Double
            Dim Col As clsOutput_Collection = New clsOutput_Collection
            Dim bb As clsOutput = New clsOutput
            Try
                Col = Allow_Strong_Bend_Stress()
                For qq As Integer = 0 To Col.Count - 1
                    bb = Col(qq)
                    If bb.Parameter = "Fbs" Then
                        Exit For
                    End If
                Next
                Return bb.GetValue("ENGLISH")
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' The larger side is taken as depth d and the smaller as thickness t whatever the angle,
        ''' and Ratio = Lb*d/t^2 picks one of three formulas by comparing it with 0.08*E/Fy and
        ''' 1.9*E/Fy. With E=29000, Fy=36, Nd=2, d=4 and t=2 those limits are 64.4 and 1530.6. Lb=48
        ''' gives Ratio 48 and Fbs 22.5. Lb=120 gives, with Cb=1, 26.6, which is capped to 22.5.
        ''' Lb=2000 gives 1.9*29000/(2*2000) = 13.8.
        ''' </summary>
        Public Function Allow_Strong_Bend_Stress() As clsOutput_Collection
            'Eqn 3-20 & 3-22
            Dim d, t, Ratio, Fbs As Double
            Allow_Strong_Bend_Stress = New clsOutput_Collection
            Try
                If Dx > Dy Then
                    t = Dy
                    d = Dx
                Else
                    t = Dx
                    d = Dy
                End If
                Ratio = Lb * d / t ^ 2
                With Allow_Strong_Bend_Stress
                    .Add("d", "Depth of Rectangular Bar", d, "ENGLISH", Unit_Len)
                    .Add("t", "Thickness of Rectangular Bar", t, "ENGLISH", Unit_Len)
                    .Add("Lb", "Unbraced Length", Lb, "ENGLISH", Unit_Len)
                    .Add("Ratio", "Lb*d/t^2", Ratio, "ENGLISH", Unit_None4)
                    If Ratio <= 0.08 * E / Fy Then
                        Fbs = 1.25 * Fy / Nd
                        .Add("Fbs", "Allow Strong Axis Bend: 1.25*Fy/Nd  {Eqn 3.20}", Fbs, "ENGLISH", Unit_Stress_Big)
                    ElseIf Ratio > 0.08 * E / Fy And Ratio <= 1.9 * E / Fy Then
                        'Bend = Cb*[1.52-0.274*(Lb*d/t^2)*(Fy/E)]*(Fy/Nd)
                        Fbs = Calc_Cb.Value * (1.52 - 0.274 * Ratio * Fy / E) * Fy / Nd
                        ' The intermediate formula can exceed the short span value when Cb is
                        ' above 1 or Ratio is near its lower limit. It is therefore limited to
                        ' 1.25*Fy/Nd, and the record text shows which value was kept.
                        If Fbs > 1.25 * Fy / Nd Then
                            Fbs = 1.25 * Fy / Nd
                            .Add("Fbs", "Allow Strong Axis Bend: 1.25*Fy/Nd  {Eqn 3-22}", Fbs, "ENGLISH", Unit_Stress_Big)
                        Else
                            .Add("Fbs", "Allow Bend: Cb*[1.52-0.274*(Lb*d/t^2)*(Fy/E)]*(Fy/Nd) {Eqn 3-22}", Fbs, "ENGLISH", Unit_Stress_Big)
                        End If
                    Else
                        'Bend= 1.9*E*Cb/[Nd*(Lb*d/t^2]
                        Fbs = 1.9 * E * Calc_Cb.Value / (Nd * Ratio)
                        .Add("Fbs", "Allow Strong Axis Bend: 1.9*E*Cb/[Nd*(Lb*D/t^2)  {Eqn 3-24}", Fbs, "ENGLISH", Unit_Stress_Big)
                    End If

                End With
                ' Records are copied to Output_Block only after all are built, so there the Cb
                ' record from Calc_Cb comes before d, t, Lb, Ratio and Fbs. The returned
                ' collection holds only those five.
                For qq As Integer = 0 To Allow_Strong_Bend_Stress.Count - 1
                    Dim bb As clsOutput = Allow_Strong_Bend_Stress.Item(qq)
                    Output_Block.AddOut(bb)
                Next
                Return Allow_Strong_Bend_Stress
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Uses the same 1.25*Fy/Nd as the short span strong axis case, independent of Lb and Cb;
        ''' Fy=36 and Nd=2 give 22.5.
        ''' </summary>
        Public Function Allow_Weak_Bend_Stress() As clsOutput
            Dim Bend_w As Double
            Allow_Weak_Bend_Stress = New clsOutput
            Try
                Bend_w = 1.25 * Fy / Nd
                With Allow_Weak_Bend_Stress
                    .SetAll("Fbw", "Allow Weak Axis Bend: 1.25*Fy/Nd  {Eqn 3.25}", Bend_w, "ENGLISH", Unit_Stress_Big)
                End With
                Output_Block.AddOut(Allow_Weak_Bend_Stress)
                Return Allow_Weak_Bend_Stress
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Gross area tension limit Fy/Nd, 18 for Fy=36 and Nd=2, recorded in English units.
        ''' </summary>
        Public Function Ftg_Allow() As clsOutput
            Ftg_Allow = New clsOutput
            Try
                With Ftg_Allow
                    .SetAll("Ftg", "Allow Tens on Gross Area:  Fyld/Nd  {Eqn 3-1}", Fy / Nd, "ENGLISH", Unit_Stress_Big)
                End With
                Output_Block.AddOut(Ftg_Allow)
                Return Ftg_Allow
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Net area tension limit Fu/(1.2*Nd); Fu=58 and Nd=2 give 24.17.
        ''' </summary>
        Public Function Ftn_Allow() As clsOutput
            Ftn_Allow = New clsOutput
            Try
                With Ftn_Allow
                    .SetAll("Ftn", "Allow Tens on Net Area:  Fu/(1.2*Nd)  {Eqn 3-2}", Fu / (1.2 * Nd), "ENGLISH", ValretroUnits.Unit_Stress_Big)
                End With
                Output_Block.AddOut(Ftn_Allow)
                Return Ftn_Allow
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Only this property writes the Units field. SetAll's parameter of the same name hides the
        ''' field, so SetAll leaves it unchanged.
        ''' </summary>
        Public Property Unit_System() As String
            Get
                Unit_System = Units
            End Get
            Set(ByVal value As String)
                Units = value
            End Set
        End Property

        ''' <summary>
        ''' Moves the center only; size and angle stay as they were.
        ''' </summary>
        Public Sub Shift(ByVal Shift_X As Double, ByVal Shift_Y As Double)
            Xc = Xc + Shift_X
            Yc = Yc + Shift_Y
        End Sub

        ''' <summary>
        ''' The four corners are not listed in order around the outline. They are rotated by
        ''' Angle_Deg about the center before being returned. A new list is built on every call, so
        ''' Outer_Fiber can move the points without altering the rectangle.
        ''' </summary>
        Public Function Corner_Pts() As List(Of Point2D)
            Try
                Corner_Pts = New List(Of Point2D)
                Corner_Pts.Add(New Point2D(Xc - Dx / 2, Yc + Dy / 2))  ' Upper left corner point
                Corner_Pts.Add(New Point2D(Xc + Dx / 2, Yc + Dy / 2))  ' Upper right corner point
                Corner_Pts.Add(New Point2D(Xc - Dx / 2, Yc - Dy / 2))  ' Lower left corner point
                Corner_Pts.Add(New Point2D(Xc + Dx / 2, Yc - Dy / 2))  ' Lower right corner point
                Rotate_Pt2D_List(Corner_Pts, New Point2D(Xc, Yc), Angle_Deg) 'Rotate before adding to pt list
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Holds clsRectangle members in the inherited List and combines them into one section. The
    ''' private ArrayLists are parallel table columns that Analyze rebuilds in member order with a
    ''' final Total row. The public Comb_ fields hold the results of the most recent Analyze. Fyld,
    ''' Fult, E, Lunbraced and Nd are handed to each rectangle that AddRect creates.
    ''' </summary>
    Public Class clsRectangle_Collection        'Collection Class should only be used for combining shapes
        Inherits System.Collections.CollectionBase
        'Inputs
        Private Desc As ArrayList
        Private Num As ArrayList 'Table number
        Private Dx As ArrayList ' local X dimension
        Private Dy As ArrayList ' local Y dimension
        Private Area As ArrayList  'Location area
        Private Xc As ArrayList
        Private Yc As ArrayList
        Private Ix_loc As ArrayList 'Location Ix
        Private Iy_loc As ArrayList 'Location Iy
        Private Axc2 As ArrayList 'Location area*xc^2
        Private Ayc2 As ArrayList 'Location area *yc^2
        'Calculated
        Private Ix_Tot As ArrayList
        Private Iy_Tot As ArrayList
        Public Comb_Area As Double 'Total Area of rect_collection
        Public Comb_Xc As Double 'total xc
        Public Comb_Yc As Double 'total yc
        Public Comb_Axc2 As Double 'Total area*xc^2
        Public Comb_Ayc2 As Double 'Total area*yc^2
        Public Comb_Axc As Double ' sum of areas*xc
        Public Comb_Ayc As Double 'sum of areas*yc
        Public Comb_Ix As Double
        Public Comb_Iy As Double
        Public Comb_Sx As Double
        Public Comb_Sy As Double
        Public OuterFiber_X As Double 'Distance to outer radius from Centroid measured in local
        Public OuterFiber_Y As Double 'Distance to outer radius from Centroid measured in local
        Public Comb_rx As Double
        Public Comb_ry As Double
        Public Comb_rmin As Double
        Public Comb_Imin As Double
        Public Comb_Imax As Double
        Public Comb_Smin As Double
        Public Comb_Smax As Double
        Public Comb_Princ_Angle As Double
        Public Comb_Ixy As Double
        Public Fyld As Double
        Public Fult As Double
        Public E As Double
        Public Lunbraced As Double
        Public Nd As Double 'Overall Design Factor
        Public Shared summaryCount As Integer = 0
        ''' <summary>
        ''' Builds the rectangle with the collection's current Lunbraced, Fyld, Fult, E and Nd and
        ''' with "ENGLISH", so no unit conversion happens, and SetGlobal must run first for members
        ''' to carry material values. The builder methods pass Analysis=False and call Analyze once,
        ''' or leave it to the caller, rather than recomputing after each rectangle.
        ''' </summary>
        Public Sub AddRect(ByVal Desc As String, ByVal Length_X As Double, ByVal Length_Y As Double, ByVal Dx_Ctr As Double, ByVal Dy_Ctr As Double, Optional ByVal Angle_Deg As Double = 0, Optional ByVal Analysis As Boolean = True)
            Dim _Rect As New clsRectangle
            _Rect.SetAll(Desc, Length_X, Length_Y, Dx_Ctr, Dy_Ctr, Lunbraced, Fyld, Fult, E, Nd, "ENGLISH", Angle_Deg)
            List.Add(_Rect)
            If Analysis = True Then Analyze()
        End Sub

        ''' <summary>
        ''' Adds an existing rectangle as it is, without Analyze, so the Comb_ results stay stale
        ''' until Analyze runs.
        ''' </summary>
        Public Sub Add(ByVal Inst As RallaVik.Module_Rectangle.clsRectangle)
            List.Add(Inst)
        End Sub

        ''' <summary>
        ''' Each member is copied through clsRectangle.Clone, which keeps only geometry. The
        ''' collection's own Fyld, Fult, E, Lunbraced and Nd stay zero in the copy.
        ''' </summary>
        Public Function Clone() As clsRectangle_Collection
            'Clones Inputs, Does not clone calculated or outputs
            Clone = New clsRectangle_Collection
            For Each bb As clsRectangle In List
                Clone.Add(bb.Clone)
            Next
        End Function

        ''' <summary>
        ''' Moves every member by the same offset and leaves the Comb_ fields untouched, so Comb_Xc
        ''' and Comb_Yc no longer match the members until Analyze runs again.
        ''' </summary>
        Public Sub Shift(ByVal Shift_x As Double, ByVal Shift_y As Double)
            Try
                For qq = 0 To List.Count - 1
                    Dim Rect As clsRectangle = List(qq)
                    Rect.Shift(Shift_x, Shift_y)
                Next
            Catch ex As Exception
                Throw (ex)

            End Try
        End Sub

        ''' <summary>
        ''' Affects only rectangles created afterwards by AddRect; members already in the list keep
        ''' the values they were built with.
        ''' </summary>
        Public Sub SetGlobal(ByVal Braced_Length As Double, ByVal Yield_Stress As Double, ByVal Ult_Stress As Double, ByVal Modulus As Double, ByVal Nd_Factor As Double)
            Lunbraced = Braced_Length
            Fyld = Yield_Stress
            Fult = Ult_Stress
            E = Modulus
            Nd = Nd_Factor
        End Sub

        ''' <summary>
        ''' An out of range index shows a message box instead of throwing, and Analyze runs either
        ''' way. Removing the last member leaves Comb_Area at 0, so Comb_Xc and Comb_Yc become NaN.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index not valid!")
            Else
                List.RemoveAt(index)
            End If
            Analyze()
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As clsRectangle
            Get
                Return List(index)
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds every column and total from scratch. The first pass takes each member's area
        ''' and its Ix and Iy about its own center, rotation already included, and sums the area and
        ''' first moments for the combined centroid. The second pass moves each inertia to that
        ''' centroid with the parallel axis term and builds Comb_Ixy. Principal moments and angle,
        ''' outer fiber distances, section moduli and radii of gyration follow. Each member's
        ''' Sect_Area, Sect_Ix and Sect_Iy calls also append records to that member's Output_Block.
        ''' </summary>
        Public Sub Analyze() 'Add all rectangles together, determine combined centroid based upon rotated data
            Num.Clear()

            Area.Clear()
            Dx.Clear()
            Dy.Clear()
            Xc.Clear()
            Yc.Clear()
            Ix_loc.Clear()
            Iy_loc.Clear()
            Ix_Tot.Clear()
            Iy_Tot.Clear()
            Axc2.Clear()
            Ayc2.Clear()
            Desc.Clear()
            Comb_Area = 0 'Initialize
            Comb_Xc = 0
            Comb_Yc = 0
            Comb_Axc = 0
            Comb_Ayc = 0
            Comb_Axc2 = 0
            Comb_Ayc2 = 0
            Comb_Ix = 0
            Comb_Iy = 0
            'Tabulate Each Rectangle Sequentially
            For qq As Integer = 0 To List.Count - 1
                Dim bb As clsRectangle
                bb = List(qq)
                Desc.Add(bb.Desc)
                Dx.Add(bb.Dx)
                Dy.Add(bb.Dy)
                Area.Add(bb.Sect_Area("ENGLISH"))
                Xc.Add(bb.Xc)
                Yc.Add(bb.Yc)
                Ix_loc.Add(bb.Sect_Ix("ENGLISH"))
                Iy_loc.Add(bb.Sect_Iy("ENGLISH"))
                'Add to combined totals
                Comb_Area += Area(qq)
                Comb_Axc += Area(qq) * (Xc(qq))
                Comb_Ayc += Area(qq) * (Yc(qq))
            Next
            ' Area weighted centroid: members of area 8 at x=0 and area 4 at x=6 give Comb_Xc =
            ' 24/12 = 2. With no members this is 0/0, which gives NaN.
            Comb_Xc = Comb_Axc / Comb_Area
            Comb_Yc = Comb_Ayc / Comb_Area
            'Calculate total Ix, Iy, & Ixy
            Comb_Ixy = 0
            For qq As Integer = 0 To List.Count - 1
                Dim cc, dd As Double
                cc = Xc(qq) - Comb_Xc
                dd = Yc(qq) - Comb_Yc
                ' Parallel axis shift: a member with Ix_loc 10.667 and area 8 whose center is 1.5
                ' below the combined centroid contributes 10.667+8*2.25 = 28.667.
                Ix_Tot.Add(Ix_loc(qq) + Area(qq) * dd ^ 2)
                Iy_Tot.Add(Iy_loc(qq) + Area(qq) * cc ^ 2)
                ' Each rectangle's own product of inertia from its rotation is added to the
                ' transfer term area*dx*dy. The transfer term is measured about the combined
                ' centroid, so this loop must run after Comb_Xc and Comb_Yc are known.
                Dim rr As clsRectangle = List(qq)
                ' For Dx=2 and Dy=4 at 45 degrees, the rotation term is 8/12*(4-16)*0.5 = -4. At 0
                ' or 90 degrees it is zero because the sine or cosine vanishes.
                Comb_Ixy += Area(qq) * cc * dd + (rr.Dx * rr.Dy / 12) * (rr.Dx ^ 2 - rr.Dy ^ 2) * Sin(rr.Angle_Rad) * Cos(rr.Angle_Rad) 'This is an element of tensor matrix
                Comb_Ix += Ix_Tot(qq)
                Comb_Iy += Iy_Tot(qq)
            Next
            'Determine Principal Axis of local common G-Line
            Dim i1, i2 As Double 'Principal Moments of inertia defined in Local G Line
            ' Declared Single, so the difference is rounded to single precision before the near
            ' zero test and the division.
            Dim Half_Diff As Single 'Intermediate for determining principal angle
            ' Principal moments from the mean and radius of Mohr's circle. Comb_Ix=10, Comb_Iy=4
            ' and Comb_Ixy=4 give mean 7 and radius sqrt(9+16)=5, so i1=12 and i2=2.
            i1 = 0.5 * (Comb_Ix + Comb_Iy) + ((0.5 * (Comb_Ix - Comb_Iy)) ^ 2 + Comb_Ixy ^ 2) ^ 0.5 'below Centroid applies Pi/4 shift between 2 directions
            i2 = 0.5 * (Comb_Ix + Comb_Iy) - ((0.5 * (Comb_Ix - Comb_Iy)) ^ 2 + Comb_Ixy ^ 2) ^ 0.5
            Half_Diff = 0.5 * (Comb_Ix - Comb_Iy)
            ' Guards the division below. When Half_Diff is near zero, Atan would get an infinite
            ' or NaN argument, so a fixed 45 degrees is used instead, or 90 degrees when
            ' Comb_Ixy is also near zero.
            If Math.Abs(Half_Diff) < 0.0000001 Then 'Account for case where Comb_Ix=Comb_Iy & Comb_Ixy = 0
                ' With equal Ix and Iy, Ixy=4 gives -45 degrees and Ixy=-4 gives 45.
                Comb_Princ_Angle = 90
                If Math.Abs(Comb_Ixy) >= 0.0000001 Then Comb_Princ_Angle = -45 * Math.Sign(Comb_Ixy)
            Else
                ' Atan gives twice the angle, so halving keeps this between -45 and 45 degrees.
                ' With the numbers above, Atan(-4/3) gives about -53.13, so the angle is -26.57.
                Comb_Princ_Angle = 0.5 * (Math.Atan(-Comb_Ixy / Half_Diff)) * 180 / PI
            End If
            Comb_Imin = MinVal(i1, i2)
            Comb_Imax = MaxVal(i1, i2)
            'Add Totals to Tabulated Values
            Num.Add("Total")
            Desc.Add("Total")
            Dx.Add(" ")
            Dy.Add(" ")
            Xc.Add(Comb_Xc)
            Yc.Add(Comb_Yc)
            Area.Add(Comb_Area)
            Ix_loc.Add(" ")
            Iy_loc.Add(" ")
            Ix_Tot.Add(Comb_Ix)
            Iy_Tot.Add(Comb_Iy)
            ' Outer_Fiber measures from the combined centroid, so these calls must follow the
            ' centroid step. The 90 degree turn gives the extreme distance that Comb_Iy is divided
            ' by for Comb_Sy, and the 0 degree call gives the one used with Comb_Ix.
            OuterFiber_X = Outer_Fiber(90, Comb_Xc, Comb_Yc)
            OuterFiber_Y = Outer_Fiber(0, Comb_Xc, Comb_Yc)
            'Strong & weak axis section moduli for combined shape
            Comb_Sy = Comb_Iy / OuterFiber_X
            Comb_Sx = Comb_Ix / OuterFiber_Y
            'Strong & weak axis radii of gyration for combined shape
            Comb_rx = (Comb_Ix / Comb_Area) ^ 0.5
            Comb_ry = (Comb_Iy / Comb_Area) ^ 0.5
            'Determine minimum radius of gyration, used for determining allowable local buckling stress (Eqn 3-3, p. 27)
            Dim OF_Princ As Double 'Constant of principal axes
            ' Comb_Smin divides the smaller principal inertia by the outer fiber distance measured
            ' with the points turned by the principal angle.
            OF_Princ = Outer_Fiber(Comb_Princ_Angle, Comb_Xc, Comb_Yc)
            Comb_Smin = Comb_Imin / OF_Princ
            Comb_rmin = (Comb_Imin / Comb_Area) ^ 0.5
        End Sub

        'Creates Table for external ones
        Public Function Sect_Prop_Table(ByVal Units As String, Optional ByVal TOC_Col As clsTOC_Collection = Nothing, Optional ByVal Show_X_Props As Boolean = True, Optional ByVal Show_Y_Props As Boolean = True) As clsOutput_Collection
            Try
                Dim Tbl As New clsTableData
                Dim out_col As New clsOutput_Collection
                Analyze()
                With Tbl
                    .Cols.AddCol("Description", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, Desc, "ENGLISH", Units)
                    .Cols.AddCol("Dx", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Dx, "ENGLISH", Units)
                    .Cols.AddCol("Dy", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Dy, "ENGLISH", Units)
                    .Cols.AddCol("Xc", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Xc, "ENGLISH", Units)
                    .Cols.AddCol("Yc", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Yc, "ENGLISH", Units)
                    .Cols.AddCol("Area", Unit_Len_2, HorizontalAlignment.Right, HorizontalAlignment.Center, Area, "ENGLISH", Units)
                    If Show_X_Props = True Then
                        .Cols.AddCol("Ix_Loc", Unit_Len_4, HorizontalAlignment.Right, HorizontalAlignment.Center, Ix_loc, "ENGLISH", Units)
                        .Cols.AddCol("Ix_Tot", Unit_Len_4, HorizontalAlignment.Right, HorizontalAlignment.Center, Ix_Tot, "ENGLISH", Units)
                    End If
                    If Show_Y_Props = True Then
                        .Cols.AddCol("Iy_Loc", Unit_Len_4, HorizontalAlignment.Right, HorizontalAlignment.Center, Iy_loc, "ENGLISH", Units)
                        .Cols.AddCol("Iy_Tot", Unit_Len_4, HorizontalAlignment.Right, HorizontalAlignment.Center, Iy_Tot, "ENGLISH", Units)
                    End If
                    summaryCount += 1
                    .SetAll("", "", "", 9, 70, Font_Normal, Font_Normal, True, True, False, True, False, HorizontalAlignment.Left, False)
                    .AddNote("X & Y axis are local used for this calculation & may not correspond to global X & Y.")
                    .AddNote("Dx = Dimension of the rectangle in X Dir, Dy = Dimension of Rectangle in Y Dir.")
                    .AddNote("Xc = Centroid of Rect in X Dir, Yc = Centroid of Rect in Y Dir")
                    .AddNote("Ix_Tot = Ix_Loc + Area*(Yc-Yc_Tot)^2, Iy_Tot = Iy_Loc + Area*(Xc-Xc_Tot)^2")
                    If Show_X_Props = True Then .AddNote("Sx_Tot = " + Unit_Len_3.SendStrToForm(Comb_Sx, Units, True, False))
                    If Show_Y_Props = True Then .AddNote("Sy_Tot = " + Unit_Len_3.SendStrToForm(Comb_Sy, Units, True, False))
                End With
                out_col.AddTable(Tbl, Nothing)
                out_col.AddBlank()
                Return out_col
            Catch ex As Exception
                Throw (ex)
            End Try

        End Function

        ''' <summary>
        ''' Unlike clsRectangle.Ftg_Allow, this uses the collection's Fyld, labels the value with
        ''' the Units argument and records nothing. Both tension methods here use the parameter name
        ''' Ft.
        ''' </summary>
        Public Function Ftg_Allow(ByVal Units As String) As clsOutput
            Ftg_Allow = New clsOutput
            Try
                With Ftg_Allow
                    .SetAll("Ft", "Allow Tens on Gross Area:  Fyld/Nd  {Eqn 3-1}", Fyld / Nd, Units, Unit_Stress_Big)
                End With
                Return Ftg_Allow
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Net section limit Fult/(1.2*Nd) from the collection's own values; the result is not
        ''' added to any output block.
        ''' </summary>
        Public Function Ftn_Allow(ByVal Units As String) As clsOutput
            Ftn_Allow = New clsOutput
            Try
                With Ftn_Allow
                    .SetAll("Ft", "Allow Tens on Net Area:  Fu/(1.2*Nd)  {Eqn 3-2}", Fult / (1.2 * Nd), Units, Unit_Stress_Big)
                End With
                Return Ftn_Allow
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Y2-Y1 reduces to the member's own Dy, so this returns the largest single Dy, ignoring
        ''' positions and rotation. It returns 0 when the list is empty.
        ''' </summary>
        Public Function Max_Y_Dim() As Double
            Max_Y_Dim = 0
            Dim Y1, Y2, Dist As Double
            Try
                For qq As Integer = 0 To List.Count - 1
                    Dim bb As clsRectangle = List(qq)
                    Y1 = bb.Yc - bb.Dy / 2
                    Y2 = bb.Yc + bb.Dy / 2
                    Dist = Math.Abs(Y1 - Y2)
                    If Dist > Max_Y_Dim Then Max_Y_Dim = Dist
                Next
                Return Max_Y_Dim
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Same as Max_Y_Dim along X, so it returns the largest single Dx.
        ''' </summary>
        Public Function Max_X_Dim() As Double
            Max_X_Dim = 0
            Dim X1, X2, Dist As Double
            Try
                For qq As Integer = 0 To List.Count - 1
                    Dim bb As clsRectangle = List(qq)
                    X1 = bb.Xc - bb.Dx / 2
                    X2 = bb.Xc + bb.Dx / 2
                    Dist = Math.Abs(X1 - X2)
                    If Dist > Max_X_Dim Then Max_X_Dim = Dist
                Next
                Return Max_X_Dim
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        Public Function Max_Dim() As Double
            Max_Dim = Max(Max_X_Dim, Max_Y_Dim)
        End Function

        ''' <summary>
        ''' The ArrayLists must exist before Analyze clears and fills them. A new collection starts
        ''' with empty columns and zero results.
        ''' </summary>
        Public Sub New()

            'Create instances of collections
            Desc = New System.Collections.ArrayList
            Num = New System.Collections.ArrayList
            Dx = New System.Collections.ArrayList
            Dy = New System.Collections.ArrayList
            Area = New System.Collections.ArrayList
            Xc = New System.Collections.ArrayList
            Yc = New System.Collections.ArrayList
            Ix_loc = New System.Collections.ArrayList
            Iy_loc = New System.Collections.ArrayList
            Axc2 = New System.Collections.ArrayList
            Ayc2 = New System.Collections.ArrayList
            Ix_Tot = New System.Collections.ArrayList
            Iy_Tot = New System.Collections.ArrayList
        End Sub

        ''' <summary>
        ''' The corner points of every member are moved so that the given centroid becomes the
        ''' origin, then rotated together by Axis_Angle about that origin. The returned distance is
        ''' chosen by Arraylist_Max from the extreme Y values of the rotated points. Each Corner_Pts
        ''' call returns a fresh list, so shifting Elem_Pts in place leaves the members unchanged.
        ''' </summary>
        Public Function Outer_Fiber(ByVal Axis_Angle As Double, ByVal Comb_Xc As Double, ByVal Comb_Yc As Double) As Double
            Try
                Dim Out_Pts As List(Of Point2D) = New List(Of Point2D)
                Dim ExtremePts As ArrayList
                For qq As Integer = 0 To List.Count - 1
                    Dim bb As clsRectangle = List(qq)
                    Dim Elem_Pts As List(Of Point2D) = bb.Corner_Pts
                    For qqq As Integer = 0 To Elem_Pts.Count - 1
                        Elem_Pts(qqq).X = Elem_Pts(qqq).X - Comb_Xc ' Local from centroid of section
                        Elem_Pts(qqq).Y = Elem_Pts(qqq).Y - Comb_Yc
                        Out_Pts.Add(Elem_Pts(qqq).Clone)
                    Next
                Next
                'rotate these points into the axis of interest 
                Rotate_Pt2D_List(Out_Pts, New Point2D(0, 0), Axis_Angle)
                'Then get the maximum Y value
                ExtremePts = Extremes_Y_Pt2d_List(Out_Pts)
                Outer_Fiber = Arraylist_Max(ExtremePts, False)
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Splits a shell of outside diameter OD and thickness t into as many equal arc segments as
        ''' Incl_Shell has entries, and adds only those whose entry is True. Each segment is a t by
        ''' m rectangle on the center line radius, turned to its mid angle so its local X points
        ''' along the radius. OD=20, t=1 and 36 entries give R=9.5, 10 degree steps, m=1.658 and
        ''' segments centered at 5, 15, 25 degrees and so on. An empty Incl_Shell adds nothing.
        ''' </summary>
        Public Sub Create_Cylinder(ByVal OD As Double, ByVal t As Double, ByVal Incl_Shell As ArrayList)
            Try
                Dim NumEl As Integer = Incl_Shell.Count
                Dim dTheta As Double = 360 / NumEl
                Dim R As Double = OD / 2 - t / 2 'Center line radius
                Dim m As Double = 2 * PI * R / NumEl 'Length of shell segment
                For qq As Integer = 0 To NumEl - 1
                    If Incl_Shell(qq) = True Then
                        Dim Ang_Deg As Double = qq * dTheta + dTheta / 2
                        Dim Ang_Rad As Double = Ang_Deg * PI / 180
                        AddRect("Cyl @ " + Ang_Deg.ToString + " Deg", t, m, R * Cos(Ang_Rad), R * Sin(Ang_Rad), Ang_Deg, False)
                    End If
                Next
                ' Analyze runs once after all segments are placed, since AddRect was told to skip
                ' it.
                Analyze()
            Catch ex As Exception
                Throw (ex)
            End Try
        End Sub

        ''' <summary>
        ''' Adds a repad on each side of a hole centered at Orien degrees on a stack of diameter
        ''' StackOD_in. The half angle of the hole and the full angle of each repad come from
        ''' Asin(half width/R), the angle of a chord of that width. Each side is split into N_arc
        ''' segments, each Repad_Thk by m, on radius R+Repad_Thk/2. The right side steps down from
        ''' the hole edge and the left side steps up. Analyze is not called here. A width larger
        ''' than the diameter makes Asin return NaN.
        ''' </summary>
        Public Sub Add_Repad(ByVal Hole_Wid As Double, ByVal Repad_Wid As Double, ByVal Repad_Thk As Double, ByVal Orien As Double, ByVal StackOD_in As Double)
            'Defines repad arc lengths equal to .25 inches.
            Try
                Dim R As Double = StackOD_in * 0.5
                Dim R_repad As Double = R + Repad_Thk / 2
                Dim Orien_Rad As Double = Orien * PI / 180
                Dim Ang_Hole_deg, Ang_Repad_Deg, Right_Ang, Right_Ang2 As Double
                ' With StackOD_in=60 and Hole_Wid=10, Asin(5/30) gives 9.594 degrees. Repad_Wid=6
                ' gives Asin(3/30) = 5.739, so each side spans 11.478 degrees.
                Ang_Hole_deg = Math.Asin((Hole_Wid * 0.5) / R) * 180 / PI
                Ang_Repad_Deg = Math.Asin((Repad_Wid * 0.5) / R) * 180 / PI
                Right_Ang = Orien - Ang_Hole_deg - 2 * Ang_Repad_Deg
                Right_Ang2 = Orien - Ang_Hole_deg
                Dim Left_Ang2 As Double = Orien + Ang_Hole_deg
                Dim Left_Ang As Double = Orien + Ang_Hole_deg + 2 * Ang_Repad_Deg
                ' N_arc must be at least 1, or the division below is by zero, so Repad_Wid must
                ' be more than 0.125. For Repad_Wid=6, N_arc=24 and dTheta is about 0.48
                ' degrees.
                Dim N_arc As Integer = Math.Round(Repad_Wid / 0.25, 0)
                Dim dTheta As Double = (Right_Ang2 - Right_Ang) / N_arc
                ' Repad_Thk=0.5 puts the segments on radius 30.25, so with dTheta of 0.478 each is
                ' about 0.252 long.
                Dim m As Double = 2 * PI * R_repad * dTheta / 360 'Length of shell segment
                For qq As Integer = 0 To N_arc - 1
                    ' Each segment is centered half a step into its interval, so the first right
                    ' segment sits 9.594+0.239 degrees below Orien and the last one ends exactly
                    ' at Right_Ang.
                    Dim Ang1 As Double = Right_Ang2 - qq * dTheta - dTheta / 2
                    Dim Ang1rad As Double = Ang1 * PI / 180
                    AddRect("Repad", Repad_Thk, m, R_repad * Cos(Ang1rad), R_repad * Sin(Ang1rad), Ang1rad * 180 / PI, False)
                Next
                For qq As Integer = 0 To N_arc - 1
                    Dim Ang1 As Double = Left_Ang2 + qq * dTheta + dTheta / 2
                    Dim Ang1rad As Double = Ang1 * PI / 180
                    AddRect("Repad", Repad_Thk, m, R_repad * Cos(Ang1rad), R_repad * Sin(Ang1rad), Ang1rad * 180 / PI, False)
                Next
            Catch ex As Exception
                Throw (ex)
            End Try
        End Sub

        ''' <summary>
        ''' Places a square of side sqrt(Stiff_Area) beside each side of the hole, built like
        ''' Add_Repad from N_arc segments that are Stiff_length long radially, on radius
        ''' R+Stiff_length/2. Stiff_Area=1 gives a side of 1 and 4 segments per side. On a stack of
        ''' diameter 60, each side spans 2*Asin(0.5/30) = 1.91 degrees, so dTheta is about 0.477.
        ''' Analyze is not called here.
        ''' </summary>
        Public Sub Add_Breech_Stiff(ByVal Hole_Wid As Double, ByVal Stiff_Area As Double, ByVal Orien As Double, ByVal StackOD_in As Double)
            'Breech Stiffener added so as to burry beneath repad.  Assumes perfect square
            Try
                Dim Stiff_length As Double 'Arc length of breech stiffener in Inches
                Dim Stiff_Wid As Double 'Thickness of breech stiffener in Inches
                Stiff_Wid = Stiff_Area ^ 0.5
                Stiff_length = Stiff_Wid
                Dim R As Double = StackOD_in * 0.5
                Dim R_stiff As Double = R + Stiff_length / 2
                Dim Orien_Rad As Double = Orien * PI / 180
                Dim Ang_Hole_deg, Ang_Stiff_Deg, Right_Ang, Right_Ang2, Left_Ang2, Left_Ang As Double
                Ang_Hole_deg = Math.Asin((Hole_Wid * 0.5) / R) * 180 / PI
                Ang_Stiff_Deg = Math.Asin((Stiff_Wid * 0.5) / R) * 180 / PI
                Right_Ang = Orien - Ang_Hole_deg - 2 * Ang_Stiff_Deg
                Right_Ang2 = Orien - Ang_Hole_deg
                Left_Ang2 = Orien + Ang_Hole_deg
                Left_Ang = Orien + Ang_Hole_deg + 2 * Ang_Stiff_Deg
                ' As in Add_Repad, N_arc of 0 makes dTheta divide by zero. Stiff_Area must
                ' therefore be more than about 0.016.
                Dim N_arc As Integer = Math.Round(Stiff_Wid / 0.25, 0)
                Dim dTheta As Double = (Right_Ang2 - Right_Ang) / N_arc
                ' The segments together cover the span's arc at R_stiff, which is slightly longer
                ' than the side because that radius lies beyond R. In the example, 4 times about
                ' 0.254 gives about 1.017.
                Dim m As Double = 2 * PI * R_stiff * dTheta / 360 'Length of shell segment
                For qq As Integer = 0 To N_arc - 1
                    Dim Ang1 As Double = Right_Ang2 - qq * dTheta - dTheta / 2
                    Dim Ang1rad As Double = Ang1 * PI / 180
                    AddRect("Breech Stiff", Stiff_length, m, R_stiff * Cos(Ang1rad), R_stiff * Sin(Ang1rad), Ang1rad * 180 / PI, False)
                Next
                For qq As Integer = 0 To N_arc - 1
                    Dim Ang1 As Double = Left_Ang2 + qq * dTheta + dTheta / 2
                    Dim Ang1rad As Double = Ang1 * PI / 180
                    AddRect("Breech Stiff", Stiff_length, m, R_stiff * Cos(Ang1rad), R_stiff * Sin(Ang1rad), Ang1rad * 180 / PI, False)
                Next
            Catch ex As Exception
                Throw (ex)
            End Try
        End Sub

        ''' <summary>
        ''' Adds Qty stiffeners, each Depth along the radius (local X) by Width, evenly spaced from
        ''' Orien_Deg and centered Depth/2 outside the stack surface. Qty=4 with Orien_Deg=0 places
        ''' them at 0, 90, 180 and 270 degrees. Qty=0 makes the spacing infinite and the loop adds
        ''' nothing. Analyze is not called here.
        ''' </summary>
        Public Sub Add_VerStiff(ByVal Depth As Double, ByVal Width As Double, ByVal Orien_Deg As Double, ByVal Qty As Integer, ByVal StackOD_in As Double)
            'Uses Inches
            Try
                Dim R As Double = StackOD_in * 0.5
                Dim R_stiff As Double = R + Depth / 2
                Dim Orien_Rad As Double = Orien_Deg * PI / 180
                Dim vDeg As Double = 360 / Qty
                For qq As Integer = 0 To Qty - 1
                    Dim O_deg As Double = Orien_Deg + qq * vDeg
                    Dim O_rad As Double = O_deg * PI / 180
                    AddRect("Stiffener", Depth, Width, R_stiff * Cos(O_rad), R_stiff * Sin(O_rad), O_deg, False)
                Next
            Catch ex As Exception
                Throw (ex)
            End Try
        End Sub

        ''' <summary>
        ''' Adds Qty pairs of gusset plates, each pair straddling the angle
        ''' Orien_First_Deg+qq*360/Qty. Pt1 and Pt2 lie where y=+Wgus/2 and y=-Wgus/2 meet the stack
        ''' circle, at x=OP. Each Depth by Thk plate starts there, extends outward and sits just
        ''' outside its line, so the inner faces are Wgus apart. With StackOD_in=40, Wgus=6, Depth=8
        ''' and Thk=0.5, OP=19.774 and the upper plate is centered at (23.774, 3.25) before
        ''' rotation. Analyze is not called here.
        ''' </summary>
        Public Sub Add_BP_2Gus(ByVal Depth As Double, ByVal Thk As Double, ByVal Wgus As Double, ByVal Orien_First_Deg As Double, ByVal Qty As Integer, ByVal StackOD_in As Double)
            Try
                ' Ok first get the radius to the end of the channel.
                Dim OP As Double = (((StackOD_in * 0.5) ^ 2) - ((Wgus * 0.5) ^ 2)) ^ 0.5
                Dim Ang1 As Double = Atan((Wgus * 0.5) / OP) * 180 / PI
                Dim Ang1rad As Double = Ang1 * PI / 180
                Dim R As Double = StackOD_in * 0.5
                Dim Orien_rad As Double = Orien_First_Deg * PI / 180
                'Calculate angular spacing relative to positive gussets
                Dim V_deg As Double = 360 / Qty
                Dim Pt1 As Point2D = New Point2D(R * Cos(Ang1rad), R * Sin(Ang1rad))
                Dim Pt2 As Point2D = New Point2D(R * Cos(-Ang1rad), R * Sin(-Ang1rad))
                For qq As Integer = 0 To Qty - 1
                    Dim Ang2_deg As Double = Orien_First_Deg + qq * V_deg
                    Dim Ang2_Rad As Double = Ang2_deg * PI / 180
                    ' Pt3 and Pt4 are built fresh from the unrotated Pt1 and Pt2 on each pass, so
                    ' every rotation by Ang2_deg starts from the same position and rotations do
                    ' not add up.
                    Dim Pt3 As Point2D = New Point2D(Pt1.X + 0.5 * Depth, Pt1.Y + 0.5 * Thk)
                    Rotate_Pt2D(Pt3, New Point2D(0, 0), Ang2_deg)
                    AddRect("Gusset", Depth, Thk, Pt3.X, Pt3.Y, Ang2_deg, False)
                    Dim Pt4 As Point2D = New Point2D(Pt2.X + 0.5 * Depth, Pt2.Y - 0.5 * Thk)
                    Rotate_Pt2D(Pt4, New Point2D(0, 0), Ang2_deg)
                    AddRect("Gusset", Depth, Thk, Pt4.X, Pt4.Y, Ang2_deg, False)
                Next
            Catch ex As Exception
                Throw (ex)
            End Try
        End Sub

        ''' <summary>
        ''' Clears the viewport, draws each member with positive Dx and Dy as a region on the XZ
        ''' plane, optionally adds a principal axis line, then fits the view. It reads Comb_Xc,
        ''' Comb_Yc and Comb_Princ_Angle without calling Analyze, so Analyze must have run after the
        ''' last change to the members.
        ''' </summary>
        Public Sub Draw(ByRef VP As ViewportLayout, Optional ByVal Show_Princ_Axis As Boolean = True)
            Try
                VP.Entities.Clear()
                If List Is Nothing Then Exit Sub
                'Draw individual rectangles
                For qq As Integer = 0 To List.Count - 1
                    Dim bb As clsRectangle = List(qq)
                    Dim X_lower, Y_lower As Double
                    X_lower = bb.Xc - bb.Dx / 2
                    Y_lower = bb.Yc - bb.Dy / 2
                    If bb.Dx > 0 And bb.Dy > 0 Then
                        Dim Rect As Region = New RectangularRegion(Plane.XZ, bb.Xc, bb.Yc, bb.Dx, bb.Dy, bb.Angle_Rad, True)
                        VP.Entities.Add(Rect, 0)
                    End If
                Next
                'draw principal axis if attribute is true
                If Show_Princ_Axis = True Then
                    ' Outer_Fiber is given 0,0 as the centroid here, so its distance is measured
                    ' from the global origin rather than from Comb_Xc and Comb_Yc. The line then
                    ' runs 1.2 times that distance each way from the combined centroid along the
                    ' principal angle.
                    Dim d2 As Double = Outer_Fiber(Comb_Princ_Angle, 0, 0)
                    Dim Ang_Rad As Double = Comb_Princ_Angle * PI / 180
                    Dim SF As Double = 1.2
                    Dim Pcheck1 As Point2D = New Point2D(Comb_Xc + SF * d2 * Cos(Ang_Rad), Comb_Yc + SF * d2 * Sin(Ang_Rad))
                    Dim Pcheck2 As Point2D = New Point2D(Comb_Xc - SF * d2 * Cos(Ang_Rad), Comb_Yc - SF * d2 * Sin(Ang_Rad))
                    Dim Line1 As Line = New Line(Plane.XZ, Pcheck1, Pcheck2)
                    VP.Entities.Add(Line1)
                End If
                VP.ZoomFit()
                VP.Invalidate()
            Catch ex As Exception
                Throw (ex)
            End Try
        End Sub
    End Class
End Module
