Option Strict Off
Imports Bluebit.MatrixLibrary
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry

Partial Public Module Module_Guys

    '*****************************************************
    Partial Public Class clsShackle

        ''' <summary>
        ''' Builds the shackle in a local frame with the pin axis on X and the depth on Y, then
        ''' moves every solid onto RefPt. A zero bar diameter draws nothing.
        ''' </summary>
        Public Sub DrawShackle(ByVal viewport As ViewportLayout, ByVal RefPt As Point3D, ByVal PinVector As Vector3D, ByVal VerticalVector As Vector3D, ByVal ShackleSelected As clsShackle)
            '*** Routine to draw a long U-shaped shackle with its pin bosses and clevis pin
            Dim Dia As Double = ShackleSelected.Shackle_dia
            ' The side arcs of the bent body have a centreline radius of twice the bar diameter.
            Dim Rad As Double = 2.0 * Dia
            Dim W1 As Double = ShackleSelected.Jaw_Width
            Dim H1 As Double = ShackleSelected.Inside_Depth
            Dim D1 As Double = ShackleSelected.Inside_Dia
            Dim B1 As Double = ShackleSelected.Boss_size
            Dim P1 As Double = ShackleSelected.Pin_size
            Dim P(0 To 20) As Point3D
            Dim Region1 As Object
            Dim Region2 As Object
            Dim M1 As Solid

            If Dia = 0 Then Exit Sub

            Dim TempShackle As New Module_Guys.clsShackle

            'These dimensions are based on 2010 Eaton catalog for long shackles
            'Dimensions and properties defining Long U shape shackle(center line) [OD=2d ID=d]
            Dim c12 As Double = ((2.0 * Dia + D1 / 2.0) ^ 2 - (W1 / 2.0 + Rad) ^ 2) ^ 0.5
            ' c12 is the vertical offset between a side-arc centre and the bottom-arc centre. The
            ' two arcs touch when their centres are Rad + D1/2 apart. D1 must be at least W1, or
            ' the square root is taken of a negative number. Example: Dia=1, W1=2, D1=4, H1=8
            ' gives Rad=2, c12=sqrt(16-9)=2.646 and H2=3.354.
            Dim H2 As Double = H1 - D1 / 2.0 - c12
            ' B2 is the slope of the line joining the two centres, and the arcs meet on that line.
            ' With the numbers above cos(B2)=0.75, so H3=1.323 and W2=0.5.
            Dim B2 As Double = Math.Atan(c12 / (W1 / 2.0 + Rad))
            Dim H3 As Double = Rad * Math.Sin(B2)
            Dim W2 As Double = Rad - Math.Cos(B2) * Rad

            Dim ShackleOrigin As New Point3D(0.0, 0, 0)
            Dim ShackleAxisZ As New Vector3D

            'cross y into x to define tertiary Vector (z)
            ShackleAxisZ = Vector3D.Cross(PinVector, VerticalVector)

            ' Define our transformation translation
            ' Translation and Transformation syntaxes
            Dim Translation As New Transformation
            Translation.Translation(New Vector3D(RefPt.X, RefPt.Y, RefPt.Z))
            ' Local X, Y and Z map onto PinVector, VerticalVector and their cross product, so the
            ' two input vectors must not be parallel.
            Dim Rotation = New Transformation(New Point3D(0, 0, 0), PinVector, VerticalVector, ShackleAxisZ)
            ' The rotation is applied first and the move to RefPt second.
            Dim TotalTransformation = Translation * Rotation

            Dim channel As New List(Of ICurve)

            '********************************************************************************
            'Create outline of the side profile of the shackle
            'from point here on refer to all coord relative to point ptCenterLine

            'outline will be drawn from the inside of the open section thus the various dimentions will be minus 1/2 of the dia. except of course
            'the first line of the open otherwise the extents of the channel will be off..

            P(0) = New Point3D(ShackleOrigin.X + (-W1 / 2.0), ShackleOrigin.Y + (0), ShackleOrigin.Z + (0)) 'Outside Top
            ' P(1) to P(5) run from the left leg over the bottom arc to the right leg. The curve
            ' must stay continuous for the sweep.
            P(1) = New Point3D(ShackleOrigin.X + (-W1 / 2.0), ShackleOrigin.Y + (H2), ShackleOrigin.Z + (0)) ' Vertex position top 
            P(2) = New Point3D(ShackleOrigin.X + ((-W1 / 2.0 - W2)), ShackleOrigin.Y + ((H2 + H3)), ShackleOrigin.Z + (0))
            P(3) = New Point3D(ShackleOrigin.X + (0), ShackleOrigin.Y + ((H1)), ShackleOrigin.Z + (0)) ' Vertex position bottom
            P(4) = New Point3D(ShackleOrigin.X + (W1 / 2.0 + W2), ShackleOrigin.Y + ((H2 + H3)), ShackleOrigin.Z + (0))
            P(5) = New Point3D(ShackleOrigin.X + (W1 / 2.0), ShackleOrigin.Y + (H2), ShackleOrigin.Z + (0))
            P(6) = New Point3D(ShackleOrigin.X + (W1 / 2.0), ShackleOrigin.Y + (0), ShackleOrigin.Z + (0)) 'Outside Top
            P(7) = New Point3D(ShackleOrigin.X + (-W1 / 2.0 - Rad), ShackleOrigin.Y + (H2), ShackleOrigin.Z + (0)) 'center of arc for filet on left side of shackle
            P(8) = New Point3D(ShackleOrigin.X + ((W1 / 2.0 + Rad)), ShackleOrigin.Y + (H2), ShackleOrigin.Z + (0)) 'center of arc for filet on right side of shackle
            P(9) = New Point3D(ShackleOrigin.X + (0), ShackleOrigin.Y + ((H1 - D1 / 2.0)), ShackleOrigin.Z + (0))

            'Set center of AD pin
            P(10) = New Point3D(ShackleOrigin.X + ((-W1 / 2.0 - Dia / 2.0)), ShackleOrigin.Y + (0.0), ShackleOrigin.Z + (0))
            P(11) = New Point3D(P(10).X + (1), P(10).Y + (0), P(10).Z + (0))

            '*****************************************************************************
            ' Draw Long U-shaped Shackle
            With channel
                .Clear()
                .Add(New Line(P(0), P(1)))
                .Add(New Arc(P(7), P(1), P(2)))
                .Add(New Arc(P(9), P(2), P(3)))
                .Add(New Arc(P(9), P(3), P(4)))
                .Add(New Arc(P(8), P(4), P(5)))
                .Add(New Line(P(5), P(6)))
            End With

            Dim MainCurve1 As New CompositeCurve(channel)
            Dim CirAdPin As New Entities.Circle(P(10), Dia / 2.0) ' Main arc
            Dim CirAdPinComp As New CompositeCurve(CirAdPin)
            Dim VectorAdPin As New Vector3D(P(10), P(11)) 'Definition of the axis of extrusion vector

            ' The circle starts in the XY plane. A quarter turn about X makes it square to the
            ' first leg, which runs along Y.
            CirAdPin.Rotate(Math.PI / 2.0, Vector3D.AxisX, P(10)) 'Rotate Circle to be parallel to the Vector (world Y)
            Region1 = New Region(CirAdPinComp)

            M1 = Solid.Sweep(MainCurve1, Region1, 0.01, CType(-1, sweepMethodType))

            M1.TransformBy(TotalTransformation)
            viewport.Entities.Add(M1, LayerShackle.Index)

            '********************************************************************************
            'Create bolt and bolt head 

            'Create first ring
            'boss measure relative to P(18), center of bolt
            P(12) = New Point3D(P(10).X + (-Dia / 2.0), P(10).Y + (-P1 / 2.0), P(10).Z + (0))
            P(13) = New Point3D(P(12).X + (+Dia), P(12).Y + (0), P(12).Z + (0)) 'Base on x-axis 
            P(14) = New Point3D(P(13).X + (0), P(13).Y + (-B1 / 2.0 + Dia / 2.0 + P1 / 2.0), P(13).Z + (0))
            P(15) = New Point3D(P(14).X + (-Dia), P(14).Y + (0), P(14).Z + (0)) ' Create appropriately dimended ring with inside radius of dia / 2
            P(16) = New Point3D(P(15).X + (+Dia / 2.0), P(15).Y + (0), P(15).Z + (0)) 'center of ring
            P(17) = New Point3D(P(12).X + (Dia / 2.0), P(12).Y + (P1 / 2.0), P(12).Z + (0))
            P(18) = New Point3D(P(12).X + (0), P(12).Y + (P1 / 2.0), P(12).Z + (0))

            'bolt head - ring
            Dim ChannelHead As New List(Of ICurve)
            Dim VectorBolt As New Vector3D(P(12), P(13)) 'Definition of the axis of extrusion vector
            Dim BoltRing As New List(Of Entity)

            'outline is still drawn from the inside of the open edge therefore the dimentions have been reduced by the 1/2 dia.

            With ChannelHead
                .Clear()
                .Add(New Line(P(12), P(13))) 'base line
                .Add(New Line(P(13), P(14))) 'going up 
                .Add(New Arc(P(16), Dia / 2.0, 0, -Math.PI)) ' Main arc 1
                .Add(New Line(P(15), P(12))) 'going down
            End With
            Dim MainCurve2 As New CompositeCurve(ChannelHead)
            Region1 = New Region(MainCurve2)
            ' The base line lies P1/2 from the revolve axis through P(17), which is the same point
            ' as P(10). Each boss is therefore a ring with a bore of diameter P1.
            Dim S1 As Solid = Region1.RevolveAsSolid(MainCurve2, 0.05, 0, 2.0 * Math.PI, Vector3D.AxisX, P(17), 50)
            Dim S2 As Solid = S1.Clone
            ' Moves the copy from x = -(W1/2 + Dia/2) to +(W1/2 + Dia/2), e.g. from -1.5 to +1.5
            ' for W1=2, Dia=1. This must happen before TransformBy, while both bosses are still in
            ' the local frame. S2 is cloned before S1 is transformed for the same reason.
            S2.Translate(W1 + Dia, 0, 0)
            S1.TransformBy(TotalTransformation)
            S2.TransformBy(TotalTransformation)
            viewport.Entities.Add(S1, LayerShackle.Index)
            viewport.Entities.Add(S2, LayerShackle.Index)


            ' Create clevis pin
            Dim CLpinCir As New Entities.Circle(P(18), P1 / 2.0)
            Dim CirMead As New CompositeCurve(CirAdPinComp)
            Region1 = New Region(CirMead)

            ' The pin length W1 + 2*Dia spans from the outer face of one boss to the outer face of
            ' the other.
            Dim PinSolid As Solid = Region1.ExtrudeAsSolid(New Vector3D(0, 0, -2.0 * Dia - W1), 0.01)

            Region2 = New Region(CLpinCir)
            PinSolid.ExtrudeRemove(Region2, New Vector3D(0, 0, -2.0 * Dia - W1), 0.01, False)

            ' A negative quarter turn about Y turns the -Z extrusion so it runs along +X from
            ' P(18). P(18) sits on the outer face of the first boss.
            PinSolid.Rotate(Math.PI / -2.0, Vector3D.AxisY, P(18)) 'need to use point 18 here for some reason, use Zoom set properly

            PinSolid.TransformBy(TotalTransformation)

            viewport.Entities.Add(PinSolid, LayerShackle.Index)

        End Sub
    End Class 'clsShackle

    Partial Public Class clsSettings_Guy
        ' Default values to set up properties for load cases, strand sizes, etc

        'Side hole tolerances
        Public Property Hole_Min As Double
        Public Property Hole_Max As Double

        Public Property Jaw_Min As Double
        Public Property Jaw_Max As Double
        Public Property Inside_Clearance As Double

        '3 is for grade A hardware
        Public Property Guy_SF_ASD As Double ' This is default We will want to limit the amount the user can change this.

        Public Property Guy_SF_Strength As Double
        Public Property UserInput As New ValretroInput.clsUserInputCollection

        ''' <summary>
        ''' Fills in the default tolerances and safety factors. SetAll can replace all of them
        ''' except Clips_Extra.
        ''' </summary>
        Public Sub New()
            'Typical values and defaults set here
            ' Use to initialize values of properties 

            ' HOLE TOLERANCES
            Hole_Min = 0.11
            Hole_Max = 0.26
            ' JAW TOLERANCES
            Jaw_Min = 0.125
            Jaw_Max = 1.0
            Inside_Clearance = 0.25

            ' SAFETY FACTORS
            Guy_SF_ASD = 3.0 ' This is default We will want to limit the amount the user can change this.
            Guy_SF_Strength = 2.0
            Clips_Extra = 10.0

        End Sub

        Public Property Clips_Extra As Double


        ''' <summary>
        ''' Clips_Extra is not among the arguments, so it keeps its current value.
        ''' </summary>
        Public Sub SetAll(ByVal _Hole_Min As Double, ByVal _Hole_Max As Double, ByVal _Jaw_Min As Double, ByVal _Jaw_Max As Double, ByVal _Inside_Clearance As Double, ByVal _Guy_SF_ASD As Double, ByVal _Guy_SF_Strength As Double)
            'Assign all variables then read from file and save to file
            Hole_Min = _Hole_Min
            Hole_Max = _Hole_Max

            Jaw_Min = _Jaw_Min
            Jaw_Max = _Jaw_Max
            Inside_Clearance = _Inside_Clearance

            Guy_SF_ASD = _Guy_SF_ASD
            Guy_SF_Strength = _Guy_SF_Strength


        End Sub

    End Class 'clsSettings_Guy

    '*****************************************************
    Public Class clsShackle_Collection
        Inherits CollectionBase
        'Add and remove items from collection
        'Also include element in collection such as shackle size chart.

        Public Elev_Adj As Double 'Added for backward compatibility with mount code

        Public Sub Add(ByVal _Capacity As Integer, ByVal _Model As String, ByVal _Size As Double, ByVal _Description As String, ByVal _Jaw_Width As Double, _
                        ByVal _Inside_Dia As Double, ByVal _Inside_Depth As Double, ByVal _shackle_dia As Double, ByVal _boss_size As Double, _
                        ByVal _fillet_rad As Double, ByVal _pin_shoulder_dia As Double, ByVal _pin_shoulder As Double, ByVal _pin_length As Double, _
                        ByVal _pin_holesize As Double, ByVal _pin_size As Double, ByVal _pinhead_fillet As Double, _
                        ByVal _clevis_pin_length As Double)
            Dim item As New clsShackle
            item.SetAll(_Capacity, _Model, _Size, _Description, _Jaw_Width, _Inside_Dia, _Inside_Depth, _shackle_dia, _boss_size, _fillet_rad, _pin_shoulder_dia, _pin_shoulder, _pin_length, _pin_holesize, _pin_size, _pinhead_fillet, _clevis_pin_length)
            List.Add(item)
        End Sub

        ''' <summary>
        ''' Stores the given instance itself, so later changes to that instance show in the
        ''' collection.
        ''' </summary>
        Public Sub Add(ByVal Inst As clsShackle)
            List.Add(Inst)
        End Sub

        ''' <summary>
        ''' An out-of-range index shows a message and leaves the collection unchanged rather than
        ''' throwing.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As clsShackle
            Get
                Return DirectCast(List(index), clsShackle)
            End Get
        End Property

        ''' <summary>
        ''' The copy is a new list that holds the same clsShackle instances, so editing an item
        ''' through either collection changes both.
        ''' </summary>
        Public Function Clone() As clsShackle_Collection
            Dim InstCln As New clsShackle_Collection
            For Each child As clsShackle In List
                InstCln.Add(child)
            Next
            Return InstCln
        End Function

        ''' <summary>
        ''' One call list serves both reading and writing, so adding or reordering a field changes
        ''' both directions together. Keys look like Variable &amp; ".Shackle.0.CAPACITY".
        ''' </summary>
        Public Sub FileIO(ByVal Variable As String, ByVal objSR As IO.StreamReader, ByVal objSW As IO.StreamWriter, ByVal ReadOrWrite As String, ByVal Extract As Boolean, _
                          ByVal TopEl As Double, ByVal BotEl As Double)
            '*** This routine writes or reads new format data
            Dim SectorNum As Integer
            Dim SlotStr As String

            SlotStr = Variable & ".Shackle."

            If ReadOrWrite = "WRITE" Then SectorNum = List.Count
            LineIO(objSR, objSW, ReadOrWrite, SlotStr & "Num", SectorNum, 0)
            ' A count of zero or less means no shackle entries are processed.
            If SectorNum > 0 Then
                For J As Integer = 0 To SectorNum - 1
                    Dim NewSection As New clsShackle
                    If ReadOrWrite = "WRITE" Then NewSection = List(J)
                    With NewSection
                        ' Str puts a leading space before a non-negative number. Trimming keeps
                        ' the key as "Shackle.0." rather than "Shackle. 0.".
                        SlotStr = Variable & ".Shackle." & LTrim(RTrim(Str(J))) & "."

                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "CAPACITY", .Capacity, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "MODEL", .Model, "")
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "SIZE", .Size, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "DESCRIPTION", .Description, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "JAW_WIDTH", .Jaw_Width, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "INSIDE_DIA", .Inside_Dia, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "INSIDE_DEPTH", .Inside_Depth, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "SHACKLE_DIA", .Shackle_dia, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "BOSS_SIZE", .Boss_size, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "FILLET_RAD", .Fillet_rad, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "PIN_SHOULDER_DIA", .Pin_shoulder_dia, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "PIN_SHOULDER", .Pin_shoulder, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "PIN_LENGTH", .Pin_length, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "PIN_HOLESIZE", .Pin_holesize, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "PIN_SIZE", .Pin_size, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "PINHEAD_FILLET", .Pinhead_fillet, 0)
                        LineIO(objSR, objSW, ReadOrWrite, SlotStr & "CLEVIS_PIN_LENGTH", .Clevis_pin_length, 0)
                    End With
                    If ReadOrWrite = "READ" Then List.Add(NewSection)
                Next
            End If
        End Sub
    End Class 'clsShackle_Collection

End Module
