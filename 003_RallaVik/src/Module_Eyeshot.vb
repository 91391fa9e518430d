' Builds and edits the content of an Eyeshot viewport: layer and color settings shared across the
' program, transformation helpers, mirroring of surfaces and solids, closed outlines for tubes,
' plates and beams, and dimension classes that hold their inputs until AddToViewport creates the
' Eyeshot entity. The transformation helpers rotate about the X, Y and Z axes in degrees and then
' translate. clsEntityChange_Collection records edits to dimensions and text by their position in
' the viewport's Entities list. MouseDown projects the press point onto the picked entity's plane,
' MouseMove drags the entity and adds up the offset, and Change_Text and Delete record new text or
' hiding. FileIO saves and loads the records, and Update_All_Changes replays them onto a rebuilt
' viewport. Records key on entity position, so a replay reaches the intended entities only when
' the viewport holds the same entities in the same order as when the edits were made.
Imports System.Drawing
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Control
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry
Imports devDept.Graphics

Imports System.Windows.Forms
Imports Bluebit.MatrixLibrary
Imports System.IO
Imports Eyeshot

Imports devDept.Eyeshot.Translators
Imports System.Numerics
Imports System.Drawing.Drawing2D
Imports devDept.Serialization

''' <summary>
''' Members of a Module are reachable program-wide without qualification, so the constants and the
''' layer and color fields below act as global settings.
''' </summary>
Public Module Module_Eyeshot
    '====================
#Region "Entity Con_Constants"
    '====================
    Public Const EntityType_Diameter = "DIAMETER"
    Public Const EntityType_Radius = "RADIUS"
    Public Const EntityType_Dimension = "DIMENSION"
    Public Const EntityType_LeaderAndText = "LEADER_AND_TEXT"
    Public Const EntityType_Solid = "SOLID"
    Public Const EntityType_Line = "LINE"   'Indicates a Side View
    ''' <summary>
    ''' EntityType_None marks an entity that matches none of the casts in Entity_Type. Delete
    ''' ignores such an entity, and the replay neither moves it nor changes its text.
    ''' </summary>
    Public Const EntityType_None = "NONE"

#End Region

    '====================
#Region "Entity Layers and Color"
    '====================
    Public LayerStack As Integer
    ''' <summary>
    ''' These layer numbers and colors are module-level state that nothing in this module assigns.
    ''' Each starts as 0 or Color.Empty until other code sets it.
    ''' </summary>
    Public ColorStack As Color
    Public LayerLadder As Integer
    Public ColorLadder As Color
    Public LayerPlatform As Integer
    Public ColorPlatform As Color

    Public LayerStiffRing As Integer
    Public ColorStiffRing As Color
    Public LayerJacket As Integer
    Public ColorJacket As Color
    ''' <summary>
    ''' The background colors and the Single ColorBackgroundIntPos are likewise only declared here,
    ''' and no code in this module reads them.
    ''' </summary>
    Public ColorBackgroundTop As Color
    Public ColorBackgroundBot As Color
    Public ColorBackgroundInt As Color
    Public ColorBackgroundIntPos As Single


    Public LayerFlare As Integer
    Public ColorFlare As Color
    Public LayerGuyWires As Integer
    Public ColorGuyWires As Color
    Public LayerGuyLug As Integer
    Public ColorGuyLug As Color

    Public LayerDimension As Integer
    Public ColorDimension As Color
    Public LayerElevations As Integer
    Public ColorElevations As Color

    Public LayerMaterial As Integer
    Public ColorMaterial As Color
    Public LayerThickness As Integer
    Public ColorThickness As Color

    Public LayerBaseplate As Integer
    Public ColorBaseplate As Color

    Public LayerDamper As Integer
    Public ColorDamper As Color
    Public LayerGuide As Integer
    Public ColorGuide As Color

    Public LayerStrucFlg As Integer
    Public ColorStrucFlg As Color

    Public LayerBreech As Integer
    Public ColorBreech As Color
#End Region

    '====================
#Region "Entity Transformations"
    '====================


    Public Sub Entity_Adjust(ByRef Ent As Entity _
                            , ByVal X As Double, ByVal Y As Double, ByVal Z As Double _
                            , ByVal rX As Double, ByVal rY As Double, ByVal rZ As Double _
                            , ByVal Local_Rotate_Point As Point3D _
                            , ByVal Rotate_Angle As Double _
                            , ByVal Rotate_Vector As Vector3D _
                            , ByVal Rotation_Pt As Point3D)
        ' Moves Ent in place in three stages. It first rotates rX, rY and rZ degrees about axes
        ' parallel to X, Y and Z through Local_Rotate_Point, then shifts by X, Y and Z, then turns
        ' Rotate_Angle about Rotate_Vector through Rotation_Pt. The order matters because
        ' rotations do not commute and the last turn acts on the shifted entity, so reordering the
        ' calls changes where the entity ends up.
        Try
            ' The work is skipped only when all seven amounts are zero. A single nonzero value
            ' runs every stage, and the zero ones then turn or move by nothing.
            Dim DoTransform As Boolean = False
            If X <> 0 Then DoTransform = True
            If Y <> 0 Then DoTransform = True
            If Z <> 0 Then DoTransform = True
            If rX <> 0 Then DoTransform = True
            If rY <> 0 Then DoTransform = True
            If rZ <> 0 Then DoTransform = True
            If Rotate_Angle <> 0 Then DoTransform = True
            If DoTransform Then
                ' Degrees are turned into radians inline with π/180, so rX = 90 is a quarter turn
                ' of π/2. The X rotation runs first, then Y, then Z.
                Ent.Rotate(rX * Math.PI / 180.0, Vector3D.AxisX, Local_Rotate_Point)
                Ent.Rotate(rY * Math.PI / 180.0, Vector3D.AxisY, Local_Rotate_Point)
                Ent.Rotate(rZ * Math.PI / 180.0, Vector3D.AxisZ, Local_Rotate_Point)
                Ent.Translate(X, Y, Z)
                ' Rotate_Angle is narrowed to Single and passed through ValretroFunctions.DegToRad
                ' instead of the inline π/180 used above. It turns the already shifted entity
                ' about Rotate_Vector through Rotation_Pt.
                Ent.Rotate(ValretroFunctions.DegToRad(CSng(Rotate_Angle)), Rotate_Vector, Rotation_Pt)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same rotate, shift, final-turn sequence to every entity in EntList. Unlike the
    ''' Local_Rotate_Point overload, the three axis rotations are called without a center point
    ''' argument.
    ''' </summary>
    Public Sub EntityList_Adjust(ByRef EntList As EntityList _
                            , ByVal X As Double, ByVal Y As Double, ByVal Z As Double _
                            , ByVal rX As Double, ByVal rY As Double, ByVal rZ As Double _
                            , ByVal Rotate_Angle As Double _
                            , ByVal Rotate_Vector As Vector3D _
                            , ByVal Rotation_Pt As Point3D)
        Try
            For Each Ent As Entity In EntList
                ' The flag is rebuilt for each entity from the same arguments, so it is true for
                ' every entity or for none. Rotate_Angle is not part of the test: when all shifts
                ' and rotations are zero, a nonzero Rotate_Angle leaves the list untouched.
                Dim DoTransform As Boolean = False
                If X <> 0 Then DoTransform = True
                If Y <> 0 Then DoTransform = True
                If Z <> 0 Then DoTransform = True
                If rX <> 0 Then DoTransform = True
                If rY <> 0 Then DoTransform = True
                If rZ <> 0 Then DoTransform = True
                If DoTransform Then
                    Ent.Rotate(rX * Math.PI / 180.0, Vector3D.AxisX)
                    Ent.Rotate(rY * Math.PI / 180.0, Vector3D.AxisY)
                    Ent.Rotate(rZ * Math.PI / 180.0, Vector3D.AxisZ)
                    Ent.Translate(X, Y, Z)
                    ' This turn also runs when Rotate_Angle is zero, where it rotates by nothing.
                    Ent.Rotate(ValretroFunctions.DegToRad(CSng(Rotate_Angle)), Rotate_Vector, Rotation_Pt)
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same rotate-then-shift order as the point-based overload, reading the six amounts
    ''' from a clsEntityTransformation whose rotations are in degrees. None of the rotations here
    ''' are given a center point.
    ''' </summary>
    Public Sub Entity_Adjust(ByRef Ent As Entity _
                            , ByVal Transformation As clsEntityTransformation _
                            , ByVal Rotate_Angle As Double _
                            , ByVal Rotate_Vector As Vector3D)
        Try

            ' Only the six transformation fields decide whether anything happens. Rotate_Angle
            ' alone never starts the work, and the extra turn can only run when a shift or axis
            ' rotation is nonzero.
            Dim DoTransform As Boolean = False
            With Transformation
                If .X <> 0 Then DoTransform = True
                If .Y <> 0 Then DoTransform = True
                If .Z <> 0 Then DoTransform = True
                If .rX <> 0 Then DoTransform = True
                If .rY <> 0 Then DoTransform = True
                If .rZ <> 0 Then DoTransform = True
                If DoTransform Then
                    Ent.Rotate(.rX * Math.PI / 180.0, Vector3D.AxisX)
                    Ent.Rotate(.rY * Math.PI / 180.0, Vector3D.AxisY)
                    Ent.Rotate(.rZ * Math.PI / 180.0, Vector3D.AxisZ)
                    Ent.Translate(.X, .Y, .Z)
                    ' The extra turn needs both a nonzero angle and a vector. A Rotate_Vector of
                    ' Nothing skips it, and since neither side of the And touches the vector's
                    ' members, evaluating both sides causes no error.
                    If Rotate_Angle <> 0 And Rotate_Vector IsNot Nothing Then
                        Ent.Rotate(ValretroFunctions.DegToRad(CSng(Rotate_Angle)), Rotate_Vector)
                    End If
                End If
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Passes every entity in the viewport through the point-based Entity_Adjust with identical
    ''' arguments. The whole scene therefore turns about the same shared points and keeps its
    ''' layout, instead of each entity turning about a point of its own.
    ''' </summary>
    Public Sub Entity_List_Adjust(ByRef vp As ViewportLayout _
                             , ByVal X As Double, ByVal Y As Double, ByVal Z As Double _
                             , ByVal rX As Double, ByVal rY As Double, ByVal rZ As Double _
                             , ByVal Local_Rotate_Pt As Point3D _
                             , ByVal Rotate_Angle As Double _
                             , ByVal Rotate_Vector As Vector3D _
                             , ByVal Rotation_Pt As Point3D)
        Try

            For Each Ent As Entity In vp.Entities   'Entire Structure

                Call Entity_Adjust(Ent, X, Y, Z, rX, rY, rZ, Local_Rotate_Pt _
                                   , Rotate_Angle, Rotate_Vector, Rotation_Pt)
            Next    'Entity
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


#End Region

    '====================
#Region "Mirror Object Entities"
    '====================

    Public Sub MirrorEntities1(ByVal m As Mirror _
                             , ByRef vp As ViewportLayout)

        '** NOTE: Geometry Objects like Line cannot be mirrored with 'TransformBy'
        '         This is why they are being excluded from mirror list.
        '### Add mirror entities to ViewportLayout
        Dim Stack_Entity_Count As Integer = vp.Entities.Count
        ' Appends a mirrored clone of each Surface and Solid in vp.Entities and leaves the
        ' originals in place. The count is read before the loop, so clones added during the loop
        ' are not visited and mirrored a second time. Example: three solids and two lines give
        ' eight entities afterwards: the two lines, the three originals and three mirrored copies.
        Try
            For ii = 0 To Stack_Entity_Count - 1
                Dim ent As Entities.Entity = vp.Entities(ii)        'Mirror Stack
                If TypeOf (ent) Is Surface Then
                    ' The clone is transformed, never the original, so the source entity keeps its
                    ' position.
                    Dim dupEnt As Entities.Surface = CType(ent.Clone, Entities.Surface)
                    dupEnt.TransformBy(m)
                    vp.Entities.Add(dupEnt)
                ElseIf TypeOf ent Is Solid Then
                    Dim dupEnt As Entities.Solid = CType(ent.Clone, Entities.Solid)
                    dupEnt.TransformBy(m)
                    vp.Entities.Add(dupEnt)

                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns a mirrored clone for a Surface or Solid and Nothing for any other entity, so a
    ''' caller must test the result before adding it. Ent itself is not changed.
    ''' </summary>
    Public Function MirrorEntity(ByVal m As Mirror _
                                 , ByVal Ent As Entity) As Entity
        '** NOTE: Geometry Objects like Line cannot be mirrored with 'TransformBy'
        '         This is why they are being excluded from mirror list.

        Try
            If TypeOf (Ent) Is Surface Then
                Dim dupEnt As Entities.Surface = CType(Ent.Clone, Entities.Surface)
                dupEnt.TransformBy(m)
                MirrorEntity = dupEnt
            ElseIf TypeOf Ent Is Solid Then
                Dim dupEnt As Entities.Solid = CType(Ent.Clone, Entities.Solid)
                dupEnt.TransformBy(m)
                MirrorEntity = dupEnt
            Else
                MirrorEntity = Nothing

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Uses the same clone-and-append scheme as MirrorEntities1 on any IList, so the list grows in
    ''' place. A fixed-size list such as an array throws on the first Add.
    ''' </summary>
    Public Sub MirrorEntities(ByVal m As Mirror _
                             , ByRef entList As IList(Of Entity))


        '** NOTE: Geometry Objects like Line cannot be mirrored with 'TransformBy'
        '         This is why they are being excluded from mirror list.
        '### Add mirror entities to the entity list
        Dim Stack_Entity_Count As Integer = entList.Count
        Try
            For ii = 0 To Stack_Entity_Count - 1
                Dim ent As Entities.Entity = entList(ii)        'Mirror Stack
                If TypeOf (ent) Is Surface Then
                    Dim dupEnt As Entities.Surface = CType(ent.Clone, Entities.Surface)
                    dupEnt.TransformBy(m)
                    entList.Add(dupEnt)
                ElseIf TypeOf ent Is Solid Then
                    Dim dupEnt As Entities.Solid = CType(ent.Clone, Entities.Solid)
                    dupEnt.TransformBy(m)
                    entList.Add(dupEnt)

                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

    '====================
#Region "Create Cone"
    '====================

    Public Sub DrawCone(ByVal viewport As ViewportLayout _
                        , ByVal ODtop As Single, ByVal ODbot As Single, ByVal Thk As Single, ByVal Ht As Single _
                        , ByVal dx As Single, ByVal dy As Single, ByVal dz As Single _
                        , ByVal layer As Integer)

        ' A zero top or bottom diameter draws nothing. A zero thickness falls back to 0.25/12,
        ' about 0.0208.
        If ODtop = 0.0 Or ODbot = 0.0 Then Exit Sub
        If Thk = 0 Then Thk = 0.25 / 12
        '(6.0, 0.0), (12.0, 36.0), (13.0, 36.0), (7.0 ,0.0)
        Dim l1 As New Line(CDbl(-ODbot / 2), CDbl(0), _
                           CDbl(-ODtop / 2), CDbl(Ht))

        Dim l2 As New Line(CDbl(-ODtop / 2), CDbl(Ht), _
                           CDbl(-ODtop / 2 + Thk), CDbl(Ht))
        Dim l3 As New Line(CDbl(-ODtop / 2 + Thk), CDbl(Ht), _
                           CDbl(-ODbot / 2 + Thk), CDbl(0))
        Dim l4 As New Line(CDbl(-ODbot / 2 + Thk), CDbl(0), _
                           CDbl(-ODbot / 2), CDbl(0))


        '2D  base for the cone
        Dim pts(3) As Point3D
        ' The profile is a quadrilateral in the XY plane on the negative-X side of the Y axis. The
        ' outer edge runs from (-ODbot/2, 0) to (-ODtop/2, Ht), and the inner edge sits Thk closer
        ' to the axis, so wall thickness is measured horizontally. Example: ODbot = 10, ODtop = 6,
        ' Thk = 1 and Ht = 12 give (-5,0), (-3,12), (-2,12), (-4,0).
        pts(0) = New Point3D(CDbl(-ODbot / 2), 0, 0)
        pts(1) = New Point3D(CDbl(-ODtop / 2), Ht, 0)
        pts(2) = New Point3D(CDbl(-ODtop / 2 + Thk), Ht, 0)
        pts(3) = New Point3D(CDbl(-ODbot / 2 + Thk), 0, 0)

        'Region created with a line with arc acept set to True
        '(true is the default)
        Dim lp As LinearPath = New LinearPath(pts)
        Dim EndList As New List(Of Entity)
        Dim reg2D As Entities.Region = New Entities.Region(lp)

        'Using Region.revolve
        Dim arrSrf = reg2D.RevolveAsSurface(0, 2 * Math.PI, _
              Vector3D.AxisY, Point3D.Origin)
        ' The region is swept a full 2π about the Y axis through the origin, so before the shift
        ' the cone's axis is Y and its base lies at y = 0. All resulting surfaces are gathered in
        ' one list so they can share one shift.
        EndList.AddRange(arrSrf)

        Try
            'Translation
            If dx = 0.0 And dy = 0.0 And dz = 0.0 Then
            Else
                ' The shift is skipped when all three offsets are zero. Otherwise each surface
                ' moves by dx, dy and dz, so the base center ends at (dx, dy, dz).
                For Each ent As Entity In EndList
                    ent.Translate(dx, dy, dz)
                Next
            End If

            ' Every surface of the cone is placed on the given layer in a single call.
            viewport.Entities.AddRange(EndList, layer)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

    '======================
#Region "Create Circle Entity"
    '======================

    '=========================
    Public Function Create_Geometry_Cylinder _
        (ByVal OD As Double, ByVal Thk As Double, ByVal Len As Double _
         ) As List(Of ICurve)
        '=========================
        Dim pts(4) As Point3D
        ' Returns a closed four-line loop in the XY plane outlining one wall of a tube. The loop
        ' runs in x from OD/2 - Thk to OD/2 and in y from -Len/2 to Len/2. Example: OD = 10, Thk =
        ' 1 and Len = 20 give corners (5,10), (5,-10), (4,-10), (4,10). A Thk larger than OD/2
        ' makes the inner radius negative, so the loop crosses the Y axis.
        Dim outer_radius As Double = OD / 2.0
        Dim Inner_Radius As Double = OD / 2.0 - Thk
        Dim crvlist As New List(Of ICurve)
        Try
            With crvlist
                .Clear()
                pts(0) = New Point3D(outer_radius, Len / 2.0, 0)
                pts(1) = New Point3D(outer_radius, -Len / 2.0, 0)
                pts(2) = New Point3D(Inner_Radius, -Len / 2.0, 0)
                pts(3) = New Point3D(Inner_Radius, Len / 2.0, 0)
                ' Each line starts where the previous one ends and the last returns to pts(0), so
                ' the curves form one closed chain in order.
                .Add(New Line(pts(0), pts(1)))
                .Add(New Line(pts(1), pts(2)))
                .Add(New Line(pts(2), pts(3)))
                .Add(New Line(pts(3), pts(0)))

            End With
        Catch ex As Exception
            Throw ex
        End Try


        Return crvlist
    End Function
    '=========================
    Public Function Create_Geometry_FlatPlt _
        (ByVal Height As Double, ByVal Width As Double, ByVal Thk As Double _
         ) As List(Of ICurve)
        '=========================
        Dim pts(4) As Point3D

        Try
            Dim freturn As New List(Of ICurve)
            With freturn
                .Clear()
                ' Outlines a rectangle Width wide, centered on x = 0, with its top edge on y = 0
                ' and extending Height downward. Thk does not enter the shape. Example: Height = 2
                ' and Width = 6 give corners (-3,0), (3,0), (3,-2), (-3,-2).
                pts(0) = New Point3D(-Width / 2.0, 0, 0)
                pts(1) = New Point3D(Width / 2.0, 0, 0)
                pts(2) = New Point3D(Width / 2.0, -Height, 0)
                pts(3) = New Point3D(-Width / 2.0, -Height, 0)
                ' Three lines join corners 0-1, 1-2 and 2-3, and the line after the loop closes 3
                ' back to 0.
                For ii As Integer = 0 To 2
                    .Add(New Line(pts(ii), pts(ii + 1)))
                Next
                .Add(New Line(pts(3), pts(0)))

            End With
            Return freturn
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    '=========================
    Public Function Create_Geometry_FltPer _
        (ByVal Length As Double, ByVal Width As Double _
         , ByVal Thk As Double _
         ) As List(Of ICurve)
        '=========================
        Dim pts(3) As Point3D

        Try
            Dim freturn As New List(Of ICurve)
            With freturn
                .Clear()
                ' Unlike the other outlines, this one lies in the XZ plane at y = 0. Length spans
                ' X and Width spans Z, both centered on the origin. Example: Length = 4 and Width
                ' = 2 give corners (-2,0,-1), (2,0,-1), (2,0,1), (-2,0,1). Thk does not enter the
                ' shape.
                pts(0) = New Point3D(-Length / 2.0, 0, -Width / 2.0)
                pts(1) = New Point3D(Length / 2.0, 0, -Width / 2.0)
                pts(2) = New Point3D(Length / 2.0, 0, Width / 2.0)
                pts(3) = New Point3D(-Length / 2.0, 0, Width / 2.0)
                .Add(New Line(pts(0), pts(1)))
                .Add(New Line(pts(1), pts(2)))
                .Add(New Line(pts(2), pts(3)))
                .Add(New Line(pts(3), pts(0)))

            End With
            Return freturn
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    '=========================
    Public Function Create_Geometry_IBeam _
        (ByVal Depth As Double, ByVal Width As Double _
         , ByVal Tflg As Double, ByVal Tweb As Double _
         ) As List(Of ICurve)
        '=========================
        Dim pts(12) As Point3D

        Try
            Dim freturn As New List(Of ICurve)
            With freturn
                .Clear()
                ' Traces the I-section clockwise from the top left corner. The top face is on y =
                ' 0, the section hangs down to y = -Depth, and it is symmetric about x = 0.
                ' Example: Depth = 10, Width = 6, Tflg = 1 and Tweb = 0.5 give (-3,0), (3,0),
                ' (3,-1), (0.25,-1), (0.25,-9), (3,-9), (3,-10), (-3,-10), (-3,-9), (-0.25,-9),
                ' (-0.25,-1), (-3,-1).
                pts(0) = New Point3D(-Width / 2.0, 0, 0)
                pts(1) = New Point3D(Width / 2.0, 0, 0)
                pts(2) = New Point3D(Width / 2.0, -Tflg, 0)
                pts(3) = New Point3D(Tweb / 2.0, -Tflg, 0)
                pts(4) = New Point3D(Tweb / 2.0, -Depth + Tflg, 0)
                pts(5) = New Point3D(Width / 2.0, -Depth + Tflg, 0)
                pts(6) = New Point3D(Width / 2.0, -Depth, 0)
                pts(7) = New Point3D(-Width / 2.0, -Depth, 0)
                pts(8) = New Point3D(-Width / 2.0, -Depth + Tflg, 0)
                pts(9) = New Point3D(-Tweb / 2.0, -Depth + Tflg, 0)
                pts(10) = New Point3D(-Tweb / 2.0, -Tflg, 0)
                pts(11) = New Point3D(-Width / 2.0, -Tflg, 0)
                ' Eleven lines join consecutive points, and a twelfth closes the outline from
                ' pts(11) to pts(0).
                For ii As Integer = 0 To 10
                    .Add(New Line(pts(ii), pts(ii + 1)))
                Next
                .Add(New Line(pts(11), pts(0)))

            End With
            Return freturn
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    '=========================
    Public Function Create_Geometry_Channel _
        (ByVal Depth As Double, ByVal Width As Double _
         , ByVal Tflg As Double, ByVal Tweb As Double _
         ) As List(Of ICurve)
        '=========================
        Dim pts(8) As Point3D

        Try
            Dim freturn As New List(Of ICurve)
            With freturn
                .Clear()
                ' The back face of the web lies on x = 0 and both flanges reach left to x =
                ' -Width/2, so each flange leg is Width/2 long and the web spans x = -Tweb to 0.
                ' Example: Depth = 8, Width = 4, Tflg = 0.5 and Tweb = 0.3 give (-2,0), (0,0),
                ' (0,-8), (-2,-8), (-2,-7.5), (-0.3,-7.5), (-0.3,-0.5), (-2,-0.5).
                pts(0) = New Point3D(-Width / 2.0, 0, 0)
                pts(1) = New Point3D(0, 0, 0)
                pts(2) = New Point3D(0, -Depth, 0)
                pts(3) = New Point3D(-Width / 2.0, -Depth, 0)
                pts(4) = New Point3D(-Width / 2.0, -Depth + Tflg, 0)
                pts(5) = New Point3D(-Tweb, -Depth + Tflg, 0)
                pts(6) = New Point3D(-Tweb, -Tflg, 0)
                pts(7) = New Point3D(-Width / 2.0, -Tflg, 0)
                ' Seven lines join consecutive points, and an eighth closes the outline from
                ' pts(7) to pts(0).
                For ii As Integer = 0 To 6
                    .Add(New Line(pts(ii), pts(ii + 1)))
                Next
                .Add(New Line(pts(7), pts(0)))

            End With
            Return freturn
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

    '=========================
#Region "Formating"
    '=========================
    Public Sub ScaleImageSizeToPrintRect(ByVal printRect As RectangleF _
                                         , ByVal imageSize As Size _
                                         , ByRef scaledSize As Size _
                                         , Optional ByVal Scale_Height As Boolean = True)

        ' Fits imageSize inside printRect while keeping its aspect ratio. It first scales so the
        ' chosen side fills the rectangle: the height by default, or the width when Scale_Height
        ' is False. If the other side then overflows, it shrinks the result again. The answer is
        ' returned through scaledSize.
        Try
            'find columns to fit of by height
            'or by wichever gives more columns

            Dim newheight, newwidth As Double
            Dim scalefactor As Double
            If Scale_Height Then
                ' Example with Scale_Height: a rectangle of 800 x 600 and an image of 400 x 200
                ' give a factor of 3 and 1200 x 600. The width then overflows, so a second factor
                ' of 800/1200 brings it to 800 x 400.
                scalefactor = printRect.Height / imageSize.Height
            Else
                scalefactor = printRect.Width / imageSize.Width
            End If
            newwidth = imageSize.Width * scalefactor
            newheight = imageSize.Height * scalefactor

            If Scale_Height Then
                If newwidth > printRect.Width Then
                    scalefactor = printRect.Width / newwidth
                    newwidth = newwidth * scalefactor
                    newheight = newheight * scalefactor
                End If
            Else
                If newheight > printRect.Height Then
                    scalefactor = printRect.Height / newheight
                    newwidth = newwidth * scalefactor
                    newheight = newheight * scalefactor
                End If
            End If
            ' Both sides are truncated toward zero, so rounding never pushes the result past the
            ' rectangle. A zero image height, or a zero width when scaling by width, makes the
            ' factor infinite, and the conversion to Integer then throws an OverflowException.
            scaledSize = New Size(CInt(System.Math.Truncate(newwidth)), CInt(System.Math.Truncate(newheight)))
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


#End Region

    '=========================
#Region "clsEntityMirror"
    '=========================
    Public Class clsEntityMirror
        '==============================================
        Private Sub MirrorEntities(ByVal m As Mirror _
                                 , ByVal entList As IList(Of Entity))
        '==============================================

            '** NOTE: Geometry Objects like Line cannot be mirrored with 'TransformBy'
            '         This is why they are being excluded from mirror list.
            '### Add mirror entities to the entity list
            Try
                ' Uses the same clone-and-append mirroring as the module's MirrorEntities, kept as
                ' a private member of this class. The count is read first so appended clones are
                ' not visited.
                Dim Stack_Entity_Count As Integer = entList.Count
                For ii = 0 To Stack_Entity_Count - 1
                    Dim ent As Entities.Entity = entList(ii)        'Mirror Stack
                    If TypeOf (ent) Is Surface Then
                        Dim dupEnt As Entities.Surface = CType(ent.Clone, Entities.Surface)
                        dupEnt.TransformBy(m)
                        entList.Add(dupEnt)
                    ElseIf TypeOf ent Is Solid Then
                        Dim dupEnt As Entities.Solid = CType(ent.Clone, Entities.Solid)
                        dupEnt.TransformBy(m)
                        entList.Add(dupEnt)

                    End If
                Next

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

#End Region

    '=========================
#Region "clsEntityTransformation"
    '=========================
    Public Class clsEntityTransformation
        '==============================================
        Public X As Double       'Shift
        ''' <summary>
        ''' X, Y and Z are shift distances and rX, rY and rZ are rotations in degrees. Entity_Adjust
        ''' applies them unscaled, rotations first, while clsEntityShiftRotate multiplies the shift
        ''' by 12, so the same values move an entity by different amounts depending on which helper
        ''' uses them.
        ''' </summary>
        Public Y As Double
        Public Z As Double
        Public rX As Double      'Rotation
        Public rY As Double
        Public rZ As Double
        Public Sub SetAll(ByVal Shift_X As Double, ByVal Shift_Y As Double, ByVal Shift_Z As Double _
                       , ByVal rot_X As Double, ByVal rot_Y As Double, ByVal rot_Z As Double)
            '==============================================
            X = Shift_X : Y = Shift_Y : Z = Shift_Z
            rX = rot_X : rY = rot_Y : rZ = rot_Z
        End Sub
    End Class

#End Region

    '=========================
#Region "clsEntityShift"
    '=========================
    Public Class clsEntityShiftRotate

        '====================
        Public Function Entity_ShiftRotate(ByVal Ent As Entity _
                 , ByVal X As Double, ByVal Y As Double, ByVal Z As Double _
                 , ByVal rX As Double, ByVal rY As Double, ByVal rZ As Double _
                  ) As Entity
            '====================

            Try
                ' Rotates Ent in place by rX, rY and rZ degrees about the X, Y and Z axes in that
                ' order, then shifts it, and returns the same object it was given. Unlike
                ' Entity_Adjust there is no zero test, since zero angles and offsets change
                ' nothing.
                Ent.Rotate(rX * Math.PI / 180.0, Vector3D.AxisX)
                Ent.Rotate(rY * Math.PI / 180.0, Vector3D.AxisY)
                Ent.Rotate(rZ * Math.PI / 180.0, Vector3D.AxisZ)
                ' The shift is multiplied by 12 first, so X = 2 moves the entity 24 units along X.
                Ent.Translate(X * 12, Y * 12, Z * 12)
                Return Ent
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        '====================
        Public Sub Entity_ShiftRotate(ByVal Ent As Entity _
                 , ByVal Entity_Transformation As clsEntityTransformation)
            '====================

            Try
                With Entity_Transformation
                    ' Runs the same sequence as the function form, reading the six amounts from a
                    ' clsEntityTransformation. The shift is likewise multiplied by 12.
                    Ent.Rotate(.rX * Math.PI / 180.0, Vector3D.AxisX)
                    Ent.Rotate(.rY * Math.PI / 180.0, Vector3D.AxisY)
                    Ent.Rotate(.rZ * Math.PI / 180.0, Vector3D.AxisZ)
                    Ent.Translate(.X * 12, .Y * 12, .Z * 12)
                End With
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class

#End Region

    '=========================
#Region "clsEntityChanges"
    '=========================
    Public Class clsEntityChange
        ''' <summary>
        ''' One recorded edit to the entity at position Entity_Number in a viewport's Entities list,
        ''' tagged with one of the EntityType_ strings. Entity_Delta holds the summed drag offset,
        ''' Text_Override the replacement text, and Delete whether the entity is to be hidden.
        ''' Update_All_Changes reads these three to replay the edit.
        ''' </summary>
        Public Entity_Number As Integer
        Public Entity_Type As String
        Public Entity_Delta As New Vector3D
        Public Angle As Double
        Public Text_Override As String
        Public Delete As Boolean
        '==============================================
        Public Sub SetAll(ByVal Number As Integer, ByVal EType As String, ByVal Delta As Vector3D _
                          , ByVal _Angle As Double _
                          , Optional ByVal _Text_Override As String = Nothing, Optional ByVal _Delete As Boolean = False)
            '============================================== 

            Entity_Number = Number
            Entity_Type = EType
            Entity_Delta = Delta
            Angle = _Angle
            Text_Override = _Text_Override
            Delete = _Delete
        End Sub
        '=======================================================
        Public Sub FileIO(ByVal Prefix As String _
                          , ByVal objSR As StreamReader, ByVal objSW As StreamWriter, ByVal ReadOrWrite As String)
            '=======================================================
            Try

                ' Each of the eight fields goes through ValretroFileIO.LineIO under a key made
                ' from Prefix plus a fixed name, in the same call order for reading and writing.
                ' Example: with Prefix "EC_0_" the first key is "EC_0_ENTITY_NUMBER".
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Prefix & "ENTITY_NUMBER", Entity_Number, 0)
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Prefix & "ENTITY_TYPE", Entity_Type, 0)
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Prefix & "ENTITY_DELTA_X", Entity_Delta.X, 0)
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Prefix & "ENTITY_DELTA_Y", Entity_Delta.Y, 0)
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Prefix & "ENTITY_DELTA_Z", Entity_Delta.Z, 0)
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Prefix & "ANGLE", Angle, 0)
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Prefix & "TEXT_OVERRIDE", Text_Override, "")
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Prefix & "DELETE", Delete, False)
            Catch ex As Exception
                Throw ex
            End Try

        End Sub
        '=======================================================
        Friend Function Clone() As clsEntityChange
            '=======================================================
            Clone = New clsEntityChange
            ' Fills a new record with the values of all six fields.
            With Clone
                .Entity_Number = Entity_Number
                .Entity_Type = Entity_Type
                .Entity_Delta = Entity_Delta
                .Angle = Angle
                .Text_Override = Text_Override
                .Delete = Delete
            End With
        End Function

    End Class
    '=========================
    Public Class clsEntityChange_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' The viewport whose Entities list the stored indices refer to. MouseDown and
        ''' Update_All_Changes replace it with the viewport they receive, and Entity_Type,
        ''' Entity_Obj and the edit methods read from it.
        ''' </summary>
        Public VP As ViewportLayout
        '=============================================
        Public Sub Add(ByVal Number As Integer, ByVal EType As String, ByVal Delta As Vector3D _
                       , ByVal Angle As Double _
                       , Optional ByVal Text_Override As String = Nothing, Optional ByVal Delete As Boolean = False)
            ' Appends a new record without looking for an existing one, so the same index and type
            ' can appear twice and the replay then applies both. Add_to_Existing merges instead.
            Dim Inst As New clsEntityChange
            '=============================================
            Inst.SetAll(Number, EType, Delta, Angle, Text_Override, Delete)
            List.Add(Inst)
        End Sub
        '=============================================
        Public Sub Add(ByVal Inst As clsEntityChange)
            List.Add(Inst)
        End Sub
        '=======================================================================
        Public Sub Add_to_Existing(ByVal Number As Integer, ByVal EType As String, ByVal Delta As Vector3D _
                                   , ByVal Angle As Double _
                                   , Optional ByVal Text_Override As String = "", Optional ByVal Delete As Boolean = False)
            '=======================================================================
            Try
                Dim Found As Boolean = False
                For idx As Integer = 0 To List.Count - 1
                    Dim Inst As clsEntityChange = CType(List.Item(idx), clsEntityChange)
                    With Inst
                        ' Entries are merged per index and type string. Deltas add up, a given
                        ' Text_Override and Delete are replaced, and Angle keeps its first value.
                        ' Example: drags of (1,0,0) and (0,2,0) on entity 7 leave one entry with
                        ' delta (1,2,0). A later drag, which passes the empty default, keeps the
                        ' entry's text.
                        If .Entity_Number = Number And .Entity_Type = EType Then        'Entity matched
                            .Entity_Delta += Delta      'increment delta
                            If Text_Override <> "" Then .Text_Override = Text_Override
                            ' MoveTo and Change_Text pass the False default for Delete, so a move
                            ' or text change recorded after a delete resets Delete on that record.
                            .Delete = Delete
                            Found = True
                            Exit Sub                    'structure updated
                        End If
                    End With
                Next
                ' A new record keeps the arguments as given, so it may hold the empty default
                ' text, which the replay ignores because it is blank.
                If Not Found Then                       'Entity not found in collection
                    Dim Inst As New clsEntityChange
                    Inst.SetAll(Number, EType, Delta, Angle, Text_Override, Delete)
                    List.Add(Inst)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '================================================
        Public Sub Remove(ByVal index As Integer)
            '================================================
            Try
                ' Check to see if there is anything at index to remove.
                If index > Me.Count - 1 Or index < 0 Then
                    ' If no item is at this index then show a message.
                    MessageBox.Show("Index Not valid!")
                Else
                    ' If the item is found at index then remove that item.
                    List.RemoveAt(index)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '=========================================================
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsEntityChange
            '=========================================================
            Get
                ' There is no range check here, unlike Remove, which shows a message box for a bad
                ' index. An index outside 0 to Count - 1 throws from the underlying list.
                Return CType(List.Item(index), clsEntityChange)
            End Get
        End Property
        '============================================================
        Public Sub New(ByRef _VP As ViewportLayout)
            '============================================================
            VP = _VP
        End Sub
        '======================================================================
        Public Sub Set_Viewport(ByVal _VP As ViewportLayout)
            '============================================================
            VP = _VP
        End Sub
        '=============================================================
        Public Function Entity_Type(ByVal EntityIndex As Integer) As String
            '=============================================================
            Dim ET As String = ""
            ' Returns Nothing when there is no viewport or the index is outside the Entities list,
            ' and otherwise one of the EntityType_ tags. The casts are checked in a fixed order:
            ' diameter, radius, linear, text, line, solid. The first that succeeds decides, so an
            ' entity that casts to more than one of these types gets the earlier tag.
            Try
                If VP Is Nothing Or EntityIndex < 0 Then
                    Return Nothing
                ElseIf EntityIndex > VP.Entities.Count - 1 Then
                    Return Nothing
                Else
                    Dim dim0 As LinearDim = TryCast(VP.Entities(EntityIndex), LinearDim)
                    Dim txt As Text = TryCast(VP.Entities(EntityIndex), Text)
                    Dim DiaDim As DiametricDim = TryCast(VP.Entities(EntityIndex), DiametricDim)
                    Dim RadDim As RadialDim = TryCast(VP.Entities(EntityIndex), RadialDim)
                    Dim Line As Line = TryCast(VP.Entities(EntityIndex), Line)
                    Dim Solid As Solid = TryCast(VP.Entities(EntityIndex), Solid)
                    If DiaDim IsNot Nothing Then
                        ET = EntityType_Diameter
                    ElseIf RadDim IsNot Nothing Then
                        ET = EntityType_Radius
                    ElseIf dim0 IsNot Nothing Then
                        ET = EntityType_Dimension
                    ElseIf txt IsNot Nothing Then
                        ' Any Text falls here, including subclasses such as MyTextOnTop.
                        ET = EntityType_LeaderAndText
                    ElseIf Line IsNot Nothing Then
                        ET = EntityType_Line
                    ElseIf Solid IsNot Nothing Then
                        ET = EntityType_Solid
                    Else
                        ET = EntityType_None
                    End If
                End If
                Return ET
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        '==========================================================
        Public Function Entity_Obj(ByVal EntityIndex As Integer) As Object
            '==========================================================
            Dim Result As Object = New Object
            ' Looks up the tag and returns the entity cast to the matching Eyeshot type. When the
            ' tag is EntityType_None or Nothing, no branch matches and the plain Object created
            ' above is returned.
            Dim Entity_Type0 As String = Entity_Type(EntityIndex)
            Try
                If Entity_Type0 = EntityType_Dimension Then
                    Result = TryCast(VP.Entities(EntityIndex), LinearDim)
                ElseIf Entity_Type0 = EntityType_Diameter Then
                    Result = TryCast(VP.Entities(EntityIndex), DiametricDim)
                ElseIf Entity_Type0 = EntityType_Radius Then
                    Result = TryCast(VP.Entities(EntityIndex), RadialDim)
                ElseIf Entity_Type0 = EntityType_LeaderAndText Then
                    Result = TryCast(VP.Entities(EntityIndex), Text)
                ElseIf Entity_Type0 = EntityType_Line Then
                    Result = TryCast(VP.Entities(EntityIndex), Line)
                ElseIf Entity_Type0 = EntityType_Solid Then
                    Result = TryCast(VP.Entities(EntityIndex), Solid)
                End If

                Return Result
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        '==========================================================
        Public Function MoveFrom(ByVal EntityIndex As Integer _
                                 , ByVal e As System.Windows.Forms.MouseEventArgs) As Point3D
            '==========================================================
            Dim Entity_Type0 As String = Entity_Type(EntityIndex)
            ' Projects the mouse position onto the picked entity's own plane and returns that
            ' point as the start of a drag. For lines, solids and untagged entities no projection
            ' happens, and the new default Point3D is returned.
            Dim MF As New Point3D
            Try
                If Entity_Type0 = EntityType_Diameter Then
                    Dim DiaDim As DiametricDim = CType(VP.Entities(EntityIndex), DiametricDim)
                    VP.ScreenToPlane(e.Location, DiaDim.Plane, MF)
                ElseIf Entity_Type0 = EntityType_Radius Then
                    Dim RadDim As RadialDim = CType(VP.Entities(EntityIndex), RadialDim)
                    VP.ScreenToPlane(e.Location, RadDim.Plane, MF)
                ElseIf Entity_Type0 = EntityType_Dimension Then
                    Dim Dim0 As Dimension = CType(VP.Entities(EntityIndex), LinearDim)
                    VP.ScreenToPlane(e.Location, Dim0.Plane, MF)
                ElseIf Entity_Type0 = EntityType_LeaderAndText Then
                    Dim Txt As Text = CType(VP.Entities(EntityIndex), Text)
                    VP.ScreenToPlane(e.Location, Txt.Plane, MF)
                End If
                Return MF
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        '==========================================================
        Public Sub MoveTo(ByVal EntityIndex As Integer _
                          , ByVal e As System.Windows.Forms.MouseEventArgs _
                          , ByRef MoveFrom As Point3D, ByRef MoveTo As Point3D)
            '==========================================================

            Dim Entity_Type0 As String = Entity_Type(EntityIndex)
            ' Handles one mouse-move step of a drag. The mouse position is projected onto the
            ' entity's plane, the difference from MoveFrom moves the entity, the step is added to
            ' the stored total through Add_to_Existing, and MoveFrom is advanced. Example:
            ' dragging from (0,0,0) to (1,0,0) and then to (1.5,0,0) moves the entity by 1 and
            ' then 0.5, leaving a stored delta of (1.5,0,0).
            Dim delta As New Vector3D
            Dim temp_text As String = ""
            Try
                If Entity_Type0 = EntityType_Diameter Then
                    Dim DiaDim As DiametricDim = CType(VP.Entities(EntityIndex), DiametricDim)
                    VP.ScreenToPlane(e.Location, DiaDim.Plane, MoveTo)
                    ' If either point is Nothing, the step is abandoned before anything moves or
                    ' is recorded, and MoveFrom is not advanced.
                    If MoveFrom = Nothing Or MoveTo = Nothing Then Exit Sub
                    delta = Vector3D.Subtract(MoveTo, MoveFrom) 'Amount of change
                    ' The shown text is captured before the dimension line moves and written back
                    ' as TextOverride, so afterwards the label carries the text it showed before
                    ' the move.
                    Dim temp As String = DiaDim.TextString
                    DiaDim.DimLinePosition += delta
                    DiaDim.TextOverride = temp
                    'Note: delete field will not transfer to [EntitiesChanged] with this procedure.
                    '      Delete field only transfers to [EntitiesChanged] with Text that is supplied
                    '      through Dialog_EditEntities.  Radius will change with 
                    '      Default delta before update after accepting dialog.
                    Add_to_Existing(EntityIndex, EntityType_Diameter, delta, 0.0)

                ElseIf Entity_Type0 = EntityType_Radius Then
                    Dim RadDim As RadialDim = CType(VP.Entities(EntityIndex), RadialDim)
                    VP.ScreenToPlane(e.Location, RadDim.Plane, MoveTo)
                    If MoveFrom = Nothing Or MoveTo = Nothing Then Exit Sub
                    delta = Vector3D.Subtract(MoveTo, MoveFrom) 'Amount of change
                    ' For a radial dimension the existing TextOverride is kept, where the diameter
                    ' and linear branches take TextString instead.
                    temp_text = RadDim.TextOverride
                    RadDim.DimLinePosition += delta
                    RadDim.TextOverride = temp_text
                    Add_to_Existing(EntityIndex, EntityType_Radius, delta, 0.0)

                ElseIf Entity_Type0 = EntityType_Dimension Then
                    Dim Dim0 As Dimension = CType(VP.Entities(EntityIndex), LinearDim)
                    VP.ScreenToPlane(e.Location, Dim0.Plane, MoveTo)
                    If MoveFrom = Nothing Or MoveTo = Nothing Then Exit Sub
                    delta = Vector3D.Subtract(MoveTo, MoveFrom) 'Amount of change
                    temp_text = Dim0.TextString
                    Dim0.DimLinePosition += delta
                    Dim0.TextOverride = temp_text
                    Add_to_Existing(EntityIndex, EntityType_Dimension, delta, 0.0)
                ElseIf Entity_Type0 = EntityType_LeaderAndText Then
                    Dim Txt As Text = CType(VP.Entities(EntityIndex), Text)
                    VP.ScreenToPlane(e.Location, Txt.Plane, MoveTo)
                    If MoveFrom = Nothing Or MoveTo = Nothing Then Exit Sub
                    delta = Vector3D.Subtract(MoveTo, MoveFrom) 'Amount of change
                    ' Text has no dimension line, so its insertion point moves instead.
                    Txt.InsertionPoint += delta
                    Add_to_Existing(EntityIndex, EntityType_LeaderAndText, delta, 0.0)
                End If
                ' Advancing MoveFrom makes each recorded delta an increment. Without it, every
                ' call would add the full distance from the start of the drag again.
                If MoveFrom <> MoveTo Then
                    MoveFrom = MoveTo
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '==========================================================
        Public Sub Change_Text(ByVal EntityIndex As Integer)
            '==========================================================

            Dim Entity_Type0 As String = Entity_Type(EntityIndex)
            Dim temp_text As String = ""
            Dim obj As Object = New Object
            Try
                ' obj is typed as Object, so textString and textOverride are late-bound, which
                ' needs Option Strict Off. Late binding in VB matches member names regardless of
                ' case, so the mixed spellings below reach the same members.
                If Entity_Type0 = EntityType_Diameter Then
                    obj = CType(VP.Entities(EntityIndex), DiametricDim)
                    temp_text = obj.TextString
                ElseIf Entity_Type0 = EntityType_Radius Then
                    obj = CType(VP.Entities(EntityIndex), RadialDim)
                    temp_text = obj.TextString
                ElseIf Entity_Type0 = EntityType_Dimension Then
                    obj = CType(VP.Entities(EntityIndex), LinearDim)
                    temp_text = obj.TextString
                ElseIf Entity_Type0 = EntityType_LeaderAndText Then
                    obj = CType(VP.Entities(EntityIndex), Text)
                    temp_text = obj.TextString
                Else
                    obj = TryCast(VP.Entities(EntityIndex), Text)
                    ' A line or solid carries no text, so there is nothing to edit.
                    If obj Is Nothing Then Exit Sub
                    temp_text = obj.textstring
                End If

                ' Offers the current text as the default answer. Nothing changes when the answer
                ' is empty, as when the box is cancelled, or equal to the current text.
                Dim Inp As String = InputBox("Enter new text", , temp_text)
                If Inp <> temp_text And Inp <> "" Then
                    ' A Text entity gets its own text replaced, while the three dimension types
                    ' receive the input as TextOverride.
                    If Entity_Type0 = EntityType_LeaderAndText Then
                        obj.textString = Inp
                        '2019.04.18 - Update 'EntitiesChanged' Collection with new text
                    Else
                        obj.textOverride = Inp
                    End If
                    Dim delta As New Vector3D
                    'Note: delete field will not transfer to [EntitiesChanged] with this procedure.
                    '      Delete field only transfers to [EntitiesChanged] with Text that is supplied
                    '      through Dialog_EditEntities.  Radius will change with 
                    '      Default delta before update after accepting dialog.  Delete should be inactive here.
                    Add_to_Existing(EntityIndex, Entity_Type0, delta, 0.0, Inp)
                    ' Regen rebuilds the changed entity's graphics, and Invalidate asks the
                    ' control to repaint.
                    VP.Entities.Regen()
                    VP.Invalidate()
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '==========================================================
        Public Sub Delete(ByVal EntityIndex As Integer)
            '==========================================================

            Dim Entity_Type0 As String = Entity_Type(EntityIndex)
            Try
                ' The entity is hidden rather than removed from Entities, so this index and the
                ' indices held by every other record keep pointing at the same entities. The
                ' record gets Delete = True, so a replay hides the entity again.
                If Entity_Type0 <> EntityType_None Then
                    'Object types common to this function.
                    Dim EO As Object = New Object
                    EO = Entity_Obj(EntityIndex)
                    ' visible is set through late binding on the typed object returned by
                    ' Entity_Obj.
                    EO.visible = False
                    ' The zero delta leaves any stored drag offset as it was, the empty text
                    ' leaves any stored override, and Delete becomes True for this index and
                    ' type.
                    Add_to_Existing(EntityIndex, Entity_Type0, New Vector3D(0, 0, 0), 0.0, "", True)   'Delete = True
                    VP.Entities.Regen()
                    VP.Invalidate()
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '===========================================================================================
        Public Function DoesEntityExist(ByVal EntityNum As Integer, ByVal VP As ViewportLayout) As Boolean
            '===========================================================================================
            Try
                ' A pure range test on the viewport passed in, whose parameter here shadows the
                ' class's VP field. Only 0 through Count - 1 passes; with 5 entities, 4 passes and
                ' 5 fails.
                Dim R As Boolean = False

                If EntityNum < 0 Or EntityNum > VP.Entities.Count - 1 Then
                    R = False
                Else
                    R = True
                End If
                Return R
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        '==================================================================
        Public Sub Update_All_Changes(ByRef _VP As ViewportLayout)
            '==================================================================
            Dim obj As Object = New Object
            Try
                ' Replays every record onto _VP, which also becomes the class's VP. Records whose
                ' index is past the end are skipped. Deltas are added, not set, so replaying twice
                ' onto the same viewport moves the entities twice. With no records the viewport is
                ' left as it is and is not regenerated.
                If List.Count = 0 Then Exit Sub
                VP = _VP
                For idx As Integer = 0 To List.Count - 1
                    Dim Inst As clsEntityChange = CType(List.Item(idx), clsEntityChange)
                    With Inst
                        If DoesEntityExist(.Entity_Number, VP) Then

                            Dim Ent As Entity = VP.Entities(.Entity_Number)     'Get entity from Viewport
                            Dim Ent_Type As String = Entity_Type(.Entity_Number)
                            ' The late-bound members used below need obj to be a Text or one of
                            ' the three dimension types, which is what Entity_Obj returns for
                            ' those tags.
                            obj = Entity_Obj(.Entity_Number)    'obj contains specific object to dimension styles
                            ' A zero-length delta, as left by text-only or delete records, skips
                            ' the move. Lines and solids are never moved, even when their record
                            ' carries a delta.
                            If .Entity_Delta.Length > 0 Then
                                If Ent_Type = EntityType_LeaderAndText Then
                                    obj.InsertionPoint += .Entity_Delta
                                ElseIf Ent_Type = EntityType_Dimension OrElse Ent_Type = EntityType_Diameter _
                                    OrElse Ent_Type = EntityType_Radius Then
                                    obj.DimLinePosition += .Entity_Delta
                                End If
                            End If
                            ' Leader text gets its text replayed, and the dimension types their
                            ' override.
                            If .Text_Override IsNot Nothing Then
                                ' Text that is blank after trimming leaves the entity's current
                                ' text, the same as Nothing.
                                If .Text_Override.Trim <> "" Then
                                    If Ent_Type = EntityType_LeaderAndText Then
                                        obj.textString = .Text_Override
                                    ElseIf Ent_Type = EntityType_Dimension OrElse Ent_Type = EntityType_Diameter _
                                        OrElse Ent_Type = EntityType_Radius Then
                                        obj.textOverride = .Text_Override
                                    End If
                                End If
                            End If
                            ' Delete reaches this same entry through Add_to_Existing, so the list
                            ' does not grow while it is being walked.
                            If .Delete Then Delete(.Entity_Number)
                        End If

                    End With
                Next
                ' A single regeneration covers all moved and retexted entities, while Delete also
                ' regenerates once for each deleted record.
                VP.Entities.Regen()

            Catch ex As Exception
                ' Any failure discards every stored record before rethrowing, so a partly applied
                ' replay leaves no records to reapply or save.
                List.Clear()

                Throw ex
            End Try
        End Sub
        '===========================================================================
        Public Sub FileIO(ByVal Prefix As String _
                          , ByVal objSR As StreamReader, ByVal objSW As StreamWriter, ByVal ReadOrWrite As String)
            '===========================================================================
            Try
                ' Any ReadOrWrite value other than "WRITE" reads. Writing stores a count and then
                ' each record under Prefix plus its position and an underscore; reading clears the
                ' list first and rebuilds it from that count. Example: Prefix "EC_" with two
                ' records writes EC_ENTITY_COUNT and then keys from EC_0_ENTITY_NUMBER through
                ' EC_1_DELETE.
                If ReadOrWrite = "WRITE" Then
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Prefix & "ENTITY_COUNT", List.Count, 0)
                    For ii As Integer = 0 To List.Count - 1
                        CType(List.Item(ii), clsEntityChange).FileIO(Prefix & Trim(CStr(ii)) & "_", objSR, objSW, ReadOrWrite)
                    Next
                Else
                    List.Clear()
                    Dim Entity_Count As Integer = 0
                    ' If the count read stays 0, the loop runs no times and the collection ends up
                    ' empty.
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Prefix & "ENTITY_COUNT", Entity_Count, 0)
                    For ii As Integer = 0 To Entity_Count - 1
                        Dim Inst As New clsEntityChange
                        Inst.FileIO(Prefix & Trim(CStr(ii)) & "_", objSR, objSW, ReadOrWrite)
                        List.Add(Inst)  'Add instance to collection.
                    Next

                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '=======================================================
        Public Function Clone() As clsEntityChange_Collection
            '=======================================================
            Clone = New clsEntityChange_Collection
            ' The copy is built with the parameterless constructor, so its VP is Nothing until
            ' Set_Viewport or a method that takes a viewport assigns one. Each record is copied
            ' through clsEntityChange.Clone.
            For Each Ec As clsEntityChange In List
                Dim EcInstance As clsEntityChange = Ec.Clone
                Clone.Add(EcInstance)
            Next
        End Function
        '===========================================================================================================================================
        Public Function MouseDown(ByVal _VP As ViewportLayout _
                            , ByRef EntityIndex As Integer _
                            , ByVal e As System.Windows.Forms.MouseEventArgs _
                            , ByVal LayerList As ArrayList _
                            ) As Point3D
            '===========================================================================================================================================

            '2019.04.17 - new concept in MouseDown is [entity type] determines the action to take place.
            '             In the old concept any text string could be edited.  This would cause weird results.
            Dim MouseFrom As New Point3D
            Try
                ' Starts a drag by storing _VP as the viewport, writing the picked entity's index
                ' into EntityIndex, and returning the press point projected onto that entity's
                ' plane. The caller keeps both and passes them to MouseMove on each move.
                VP = _VP
                ' Middle or other buttons, or any active viewport action mode, return the origin
                ' without setting EntityIndex, so it keeps whatever value the caller passed in.
                If e.Button <> MouseButtons.Left And e.Button <> MouseButtons.Right Then Return New Point3D(0, 0, 0)
                If VP.ActionMode <> actionType.None Then Return New Point3D(0, 0, 0)
                EntityIndex = VP.GetEntityUnderMouseCursor(e.Location)

                Dim allLabels() As Integer = VP.GetAllLabelsUnderMouseCursor(e.Location)
                ' A negative index means nothing lies under the cursor, and MouseMove treats -1 as
                ' no entity.
                If EntityIndex >= 0 Then
                    Dim E0 As Entity = VP.Entities(EntityIndex)
                    With E0
                        ' Only entities whose layer index is in LayerList get a drag start. For
                        ' other layers a new default Point3D is returned while EntityIndex still
                        ' names the entity, and MouseMove repeats the layer test before moving
                        ' anything.
                        If ValretroFunctions.Arraylist_Found_Elem(LayerList, .LayerIndex) Then
                            MouseFrom = MoveFrom(EntityIndex, e)  'From point
                        End If
                    End With
                Else        'No Entity found.
                End If
                Return MouseFrom
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        '=========================================================================================================================================
        Public Sub MouseMove(ByVal VP As ViewportLayout _
                                    , ByRef EntityIndex As Integer _
                                    , ByVal e As System.Windows.Forms.MouseEventArgs _
                                    , ByRef MoveFrom As Point3D _
                                    , ByVal LayerList As ArrayList _
                                    )
            ' Continues a drag for the left button only, so a right-button press accepted by
            ' MouseDown never moves anything. MoveFrom is passed by reference and advanced inside
            ' MoveTo, so the caller's copy holds the last projected point. MoveTo_Pt is new on
            ' each call and receives the fresh projection.
            Dim MoveTo_Pt As New Point3D
            '=========================================================================================================================================
            Try
                ' An empty viewport ends the call before EntityIndex is used to index Entities.
                If VP.Entities.Count = 0 Then Exit Sub
                If EntityIndex <> -1 Then
                    If e.Button = MouseButtons.Left Then
                        Dim E0 As Entity = VP.Entities(EntityIndex)
                        With E0
                            If ValretroFunctions.Arraylist_Found_Elem(LayerList, .LayerIndex) Then
                                If MoveFrom IsNot Nothing And MoveTo_Pt IsNot Nothing Then _
                                   MoveTo(EntityIndex, e, MoveFrom, MoveTo_Pt)
                                ' Regen and Invalidate run on every move over an allowed layer,
                                ' even when MoveTo abandoned the step.
                                VP.Entities.Regen()
                                VP.Invalidate()
                            End If
                        End With
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' The parameterless constructor leaves VP as Nothing; Clone relies on it.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class

#End Region

    '=========================
#Region "clsLinearDim"
    '=========================
    Public Class clsLinearDim
        ''' <summary>
        ''' Holds the inputs for one Eyeshot LinearDim. Nothing reaches a viewport until
        ''' AddToViewport builds the entity, so Shift and TextSize affect only dimensions added
        ''' after they are called.
        ''' </summary>
        Private Dim_Plane As Plane
        Private Ext_Pt1, Ext_Pt2 As Point3D
        Private Dim_Pt As Point3D
        Private Text_String As String
        Private Text_Size As Single
        Private Layer As Integer
        Private Rotation_Vector As Vector3D
        Private Rotation_Angle As Single
        '==============================================
        Public Sub SetAll(ByVal _Dim_Plane As Plane _
                        , ByVal _Ext_Pt1 As Point3D, ByVal _Ext_Pt2 As Point3D _
                        , ByVal _Dim_Pt As Point3D _
                        , ByVal _Text_String As String _
                        , ByVal _Layer As Integer _
                        , Optional ByVal _Text_Size As Single = 0.25)
            '============================================== 
            Try
                Dim_Plane = _Dim_Plane
                Ext_Pt1 = _Ext_Pt1
                Ext_Pt2 = _Ext_Pt2
                Dim_Pt = _Dim_Pt
                Text_String = _Text_String
                Text_Size = _Text_Size
                Layer = _Layer
                ' This overload sets no extra rotation, using axis Y with angle 0. Instead it
                ' turns the dimension plane so its first axis follows the line between the two
                ' extension points.
                Rotation_Vector = Vector3D.AxisY
                Rotation_Angle = 0
                If Dim_Plane = Plane.XY Then
                    Dim Rot_ang As Double
                    ' Math.Atan of the slope lies between -π/2 and π/2, so swapping the two points
                    ' gives the same angle. Example: (0,0) to (4,4) gives atan(1) = π/4, a 45°
                    ' turn about Z. Equal X values give ±π/2 through an infinite slope, and only
                    ' coinciding points give 0/0 = NaN, which skips the turn.
                    Rot_ang = Math.Atan((_Ext_Pt2.Y - _Ext_Pt1.Y) / (_Ext_Pt2.X - _Ext_Pt1.X))
                    If Not Double.IsNaN(Rot_ang) Then
                        Dim_Plane.Rotate(Rot_ang, Vector3D.AxisZ)
                    End If

                ElseIf Dim_Plane = Plane.YZ Then
                    Dim Rot_ang As Double
                    ' The YZ case takes the slope as dZ/dY and turns about X; the ZX case below
                    ' uses dZ/dX and turns about Y.
                    Rot_ang = Math.Atan((_Ext_Pt2.Z - _Ext_Pt1.Z) / (_Ext_Pt2.Y - _Ext_Pt1.Y))
                    Dim_Plane.Rotate(Rot_ang, Vector3D.AxisX)
                ElseIf Dim_Plane = Plane.ZX Then
                    Dim Rot_ang As Double
                    Rot_ang = Math.Atan((_Ext_Pt2.Z - _Ext_Pt1.Z) / (_Ext_Pt2.X - _Ext_Pt1.X))
                    If Not IsError(Rot_ang) Then
                        Dim_Plane.Rotate(Rot_ang, Vector3D.AxisY)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '==============================================
        Public Sub SetAll(ByVal _Dim_Plane As Plane _
                       , ByVal _Ext_Pt1 As Point3D, ByVal _Ext_Pt2 As Point3D _
                       , ByVal _Dim_Pt As Point3D _
                       , ByVal _Text_String As String _
                       , ByVal _Layer As Integer _
                       , ByVal _Rotation_Vector As Vector3D _
                       , ByVal _Rotation_Angle As Single _
                       , Optional ByVal _Text_Size As Single = 0.25)
            '============================================== 
            Try
                ' Stores the plane unchanged and takes the rotation axis and angle from the
                ' caller. AddToViewport applies that rotation after building the dimension.
                Dim_Plane = _Dim_Plane
                Ext_Pt1 = _Ext_Pt1
                Ext_Pt2 = _Ext_Pt2
                Dim_Pt = _Dim_Pt
                Text_Size = _Text_Size
                Text_String = _Text_String
                Layer = _Layer
                Rotation_Vector = _Rotation_Vector
                Rotation_Angle = _Rotation_Angle

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '==============================================
        Public Sub Shift(ByVal Shift_X As Double, ByVal Shift_Y As Double, ByVal Shift_Z As Double)
            '==============================================
            Try
                ' Both extension points and the dimension point move by the same offset, while the
                ' plane stays where it is.
                Ext_Pt1.X += Shift_X : Ext_Pt1.Y += Shift_Y : Ext_Pt1.Z += Shift_Z
                Ext_Pt2.X += Shift_X : Ext_Pt2.Y += Shift_Y : Ext_Pt2.Z += Shift_Z
                Dim_Pt.X += Shift_X : Dim_Pt.Y += Shift_Y : Dim_Pt.Z += Shift_Z

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        '==================================
        Public Sub TextSize(ByVal Size As Single)
            '==================================

            Text_Size = Size
        End Sub
        '==================================
        Public Sub AddToViewport(ByVal VP As ViewportLayout, ByVal Units As String _
                                 , Optional Layer_Override As Integer = -1)
            '==================================

            Try

                ' A zero text size falls back to 0.25 and is stored, so later calls also see 0.25.
                If Text_Size = 0 Then Text_Size = 0.25

                Dim Dim0 As LinearDim = _
                    New LinearDim(Dim_Plane, Ext_Pt1, Ext_Pt2, Dim_Pt, CDbl(Text_Size))
                ' The displayed text is Text_String passed through
                ' ValretroUnits.Unit_Len.SendStrToForm with the given Units and set as the
                ' override.
                Dim0.TextOverride = ValretroUnits.Unit_Len.SendStrToForm(Text_String, Units, True, False)
                ' Rotation_Angle goes to Rotate without conversion, and zero or negative angles
                ' are skipped.
                If Rotation_Angle > 0 Then
                    Dim0.Rotate(CDbl(Rotation_Angle), Rotation_Vector)
                End If
                ' -1 means no override, so the stored Layer is used. Any other value, including 0,
                ' places the dimension on that layer.
                If Layer_Override <> -1 Then
                    VP.Entities.Add(Dim0, Layer_Override)
                Else
                    VP.Entities.Add(Dim0, Layer)
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub


    End Class

    '=========================
    Public Class clsLinearDimCollection
        Inherits CollectionBase
        '=============================================
        Public Sub Add(ByVal LinearDim As clsLinearDim)
            List.Add(LinearDim)
        End Sub
        '==============================================
        Public Sub Add(ByVal _Dim_Plane As Plane _
                      , ByVal _Ext_Pt1 As Point3D, ByVal _Ext_Pt2 As Point3D _
                      , ByVal _Dim_Pt As Point3D _
                      , ByVal _Text_String As String _
                      , ByVal _Layer As Integer _
                      , ByVal _Rotation_Vector As Vector3D _
                      , ByVal _Rotation_Angle As Single _
                      , Optional ByVal _Text_Size As Single = 0.25)
            '============================================== 
            Try
                ' Builds a clsLinearDim with the caller's rotation, so, unlike the other Add, the
                ' plane is not turned toward the extension points.
                Dim LinearDim As New clsLinearDim
                LinearDim.SetAll(_Dim_Plane, _Ext_Pt1, _Ext_Pt2, _Dim_Pt, _Text_String, _Layer _
                                 , _Rotation_Vector, _Rotation_Angle, _Text_Size)
                Add(LinearDim)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        '==============================================
        Public Sub Add(ByVal _Dim_Plane As Plane _
                      , ByVal _Ext_Pt1 As Point3D, ByVal _Ext_Pt2 As Point3D _
                      , ByVal _Dim_Pt As Point3D _
                      , ByVal _Text_String As String _
                      , ByVal _Layer As Integer _
                      , Optional ByVal _Text_Size As Single = 0.25)
            '============================================== 
            Try
                ' Uses the SetAll that turns the plane to follow the extension points.
                Dim LinearDim As New clsLinearDim
                LinearDim.SetAll(_Dim_Plane, _Ext_Pt1, _Ext_Pt2, _Dim_Pt, _Text_String, _Layer, _Text_Size)
                Add(LinearDim)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '================================================
        Public Sub Remove(ByVal index As Integer)
            '================================================
            Try
                ' Check to see if there is anything at index to remove.
                If index > Me.Count - 1 Or index < 0 Then
                    ' If no item is at this index then show a message.
                    MessageBox.Show("Index Not valid!")
                Else
                    ' If the item is found at index then remove that item.
                    List.RemoveAt(index)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '=========================================================
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsLinearDim
            '=========================================================
            Get
                Return CType(List.Item(index), clsLinearDim)
            End Get
        End Property
        '==============================================
        Public Sub Shift(ByVal Shift_X As Double, ByVal Shift_Y As Double, ByVal Shift_Z As Double)
            '==============================================

            Try
                ' Only stored parameters shift; dimensions already added to a viewport stay where
                ' they are.
                For ii = 0 To List.Count - 1
                    Dim Inst As clsLinearDim = CType(List.Item(ii), clsLinearDim)

                    Inst.Shift(Shift_X, Shift_Y, Shift_Z)

                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        '==================================
        Public Sub TextSize(ByVal Size As Single)
            '==================================
            Try

                For ii = 0 To List.Count - 1
                    Dim Inst As clsLinearDim = CType(List.Item(ii), clsLinearDim)
                    Inst.TextSize(Size)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '==================================
        Public Sub AddToViewport(ByVal VP As ViewportLayout, ByVal Units As String _
                                 , Optional Layer_Override As Integer = -1)
            '==================================

            Try
                ' Adds the dimensions in insertion order, all with the same units and layer
                ' override.
                For Each Inst As clsLinearDim In List
                    Inst.AddToViewport(VP, Units, Layer_Override)
                Next
            Catch ex As Exception
                Throw ex
            End Try

        End Sub


    End Class

#End Region

    '=========================
#Region "clsDiametricDim"
    '=========================
    Public Class clsDiametricDim
        ''' <summary>
        ''' Holds a circle's center and diameter plus text settings for one DiametricDim, which is
        ''' built only when AddToViewport runs.
        ''' </summary>
        Private Dim_Plane As Plane
        Private Center_Pt As Point3D
        Private Diameter As Double
        Private Dim_Pt As Point3D
        Private Text_String As String
        Private Text_Size As Single
        Private Layer As Integer
        Private Rotation_Vector As Vector3D
        Private Rotation_Angle As Single
        '==============================================
        Public Sub SetAll(ByVal _Dim_Plane As Plane _
                        , ByVal _Center_Pt As Point3D _
                        , ByVal _Diameter As Double _
                        , ByVal _Dim_Pt As Point3D _
                        , ByVal _Text_String As String _
                        , ByVal _Layer As Integer _
                        , Optional ByVal _Text_Size As Single = 0.25)
            '============================================== 
            Dim_Plane = _Dim_Plane
            ' No extra rotation is set: axis Y and angle zero, which AddToViewport skips.
            Center_Pt = _Center_Pt
            Diameter = _Diameter
            Dim_Pt = _Dim_Pt
            Text_String = _Text_String
            Text_Size = _Text_Size
            Layer = _Layer
            Rotation_Vector = Vector3D.AxisY
            Rotation_Angle = 0
        End Sub
        '====================================================================================================================
        Public Sub SetAll(ByVal _Dim_Plane As Plane, ByVal _Center_Pt As Point3D _
                        , ByVal _Diameter As Double, ByVal Dim_Radius As Double, ByVal Dim_Ang As Double _
                        , ByVal _Text_String As String, ByVal _Layer As Integer _
                        , Optional ByVal _Text_Size As Single = 0.25 _
                        , Optional ByVal Flip_DimPlane As Boolean = False)
            '============================================== 
            Try
                Dim_Plane = _Dim_Plane
                Center_Pt = _Center_Pt
                Diameter = _Diameter

                ' Places the dimension point on a circle of Dim_Radius around the center at
                ' Dim_Ang degrees, measured in the chosen plane's two coordinates: X and Y for XY,
                ' Y and Z for YZ, X and Z for ZX. Example: center (0,0,0), Dim_Radius 5 and
                ' Dim_Ang 90 in XY give about (0,5,0). For any other plane, Dim_Pt keeps its
                ' earlier value.
                If Dim_Plane = Plane.XY Then
                    Dim Rad As Double = ValretroFunctions.DegToRad(CSng(Dim_Ang))
                    Dim D_X As Double = Center_Pt.X + Dim_Radius * Math.Cos(Rad)
                    Dim D_Y As Double = Center_Pt.Y + Dim_Radius * Math.Sin(Rad)
                    Dim D_Z As Double = Center_Pt.Z
                    Dim_Pt = New Point3D(D_X, D_Y, D_Z)
                    If Flip_DimPlane Then
                        ' The flip turns the passed plane a half turn about X, or about Y in the
                        ' YZ case, which reverses its normal.
                        _Dim_Plane.Rotate(Math.PI, Vector3D.AxisX)
                    End If

                ElseIf Dim_Plane = Plane.YZ Then
                    Dim Rad As Double = ValretroFunctions.DegToRad(CSng(Dim_Ang))
                    Dim D_X As Double = Center_Pt.X
                    Dim D_Y As Double = Center_Pt.Y + Dim_Radius * Math.Cos(Rad)
                    Dim D_Z As Double = Center_Pt.Z + Dim_Radius * Math.Sin(Rad)
                    Dim_Pt = New Point3D(D_X, D_Y, D_Z)
                    If Flip_DimPlane Then
                        _Dim_Plane.Rotate(Math.PI, Vector3D.AxisY)
                    End If
                ElseIf Dim_Plane = Plane.ZX Then
                    Dim Rad As Double = ValretroFunctions.DegToRad(CSng(Dim_Ang))
                    Dim D_X As Double = Center_Pt.X + Dim_Radius * Math.Cos(Rad)
                    Dim D_Y As Double = Center_Pt.Y
                    Dim D_Z As Double = Center_Pt.Z + Dim_Radius * Math.Sin(Rad)
                    Dim_Pt = New Point3D(D_X, D_Y, D_Z)
                    If Flip_DimPlane Then
                        _Dim_Plane.Rotate(Math.PI, Vector3D.AxisX)
                    End If
                End If
                Text_String = _Text_String
                Text_Size = _Text_Size
                Layer = _Layer
                Rotation_Vector = Vector3D.AxisY
                Rotation_Angle = 0
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '==============================================
        Public Sub SetAll(ByVal _Dim_Plane As Plane _
                       , ByVal _Center_Pt As Point3D _
                       , ByVal _Diameter As Double _
                       , ByVal _Dim_Pt As Point3D _
                       , ByVal _Text_String As String _
                       , ByVal _Layer As Integer _
                       , ByVal _Rotation_Vector As Vector3D _
                       , ByVal _Rotation_Angle As Single _
                       , Optional ByVal _Text_Size As Single = 0.25)
            '============================================== 
            Dim_Plane = _Dim_Plane
            Center_Pt = _Center_Pt
            Diameter = _Diameter
            Dim_Pt = _Dim_Pt
            Text_Size = _Text_Size
            Text_String = _Text_String
            Layer = _Layer
            Rotation_Vector = _Rotation_Vector
            Rotation_Angle = _Rotation_Angle
        End Sub
        '==============================================
        Public Sub Shift(ByVal Shift_X As Double, ByVal Shift_Y As Double, ByVal Shift_Z As Double)
            '==============================================
            Try
                ' The center and the dimension point move together, so the dimension keeps its
                ' shape.
                Center_Pt.X += Shift_X : Center_Pt.Y += Shift_Y : Center_Pt.Z += Shift_Z
                Dim_Pt.X += Shift_X : Dim_Pt.Y += Shift_Y : Dim_Pt.Z += Shift_Z

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        '==================================
        Public Sub TextSize(ByVal Size As Single)
            '==================================

            Text_Size = Size
        End Sub
        '==================================
        Public Sub AddToViewport(ByVal VP As ViewportLayout _
                                 , Optional Layer_Override As Integer = -1)
            '==================================
            '2018.11.20 - Debug Found input of 'diameter' was error
            '             Expected value was '0.5'. Input was '2'

            Try
                ' A zero or negative diameter adds nothing. The circle takes half the diameter as
                ' its radius, and the arrowheads take the text size. Unlike clsLinearDim, a zero
                ' text size is not replaced here.
                If Diameter > 0 Then
                    Dim C0 As Circle = New Circle(Dim_Plane, Center_Pt, Diameter / 2)
                    Dim Dim0 As Entities.DiametricDim = _
                    New Entities.DiametricDim(C0, Dim_Pt, CDbl(Text_Size))
                    Dim0.ArrowheadSize = CDbl(Text_Size)
                    ' Text_String is shown exactly as stored, with no unit conversion.
                    Dim0.TextOverride = Text_String
                    If Rotation_Angle > 0 Then
                        Dim0.Rotate(CDbl(Rotation_Angle), Rotation_Vector)
                    End If
                    If Layer_Override <> -1 Then
                        VP.Entities.Add(Dim0, Layer_Override)
                    Else
                        VP.Entities.Add(Dim0, Layer)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

    End Class

    '=========================
    Public Class clsDiametricDim_Collection
        Inherits CollectionBase
        '============================================================
        Public Sub New()
        End Sub
        '=============================================
        Public Sub Add(ByVal DiametricDim As clsDiametricDim)
            List.Add(DiametricDim)
        End Sub
        '================================================
        Public Sub Remove(ByVal index As Integer)
            '================================================
            Try
                ' Check to see if there is anything at index to remove.
                If index > Me.Count - 1 Or index < 0 Then
                    ' If no item is at this index then show a message.
                    MessageBox.Show("Index Not valid!")
                Else
                    ' If the item is found at index then remove that item.
                    List.RemoveAt(index)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '=========================================================
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsDiametricDim
            '=========================================================
            Get
                Return CType(List.Item(index), clsDiametricDim)
            End Get
        End Property
        '==============================================
        Public Sub Shift(ByVal Shift_X As Double, ByVal Shift_Y As Double, ByVal Shift_Z As Double)
            '==============================================

            Try
                ' Only stored parameters shift, as in the linear collection; dimensions already in
                ' a viewport stay put.
                For ii = 0 To List.Count - 1
                    Dim Inst As clsDiametricDim = CType(List.Item(ii), clsDiametricDim)
                    Inst.Shift(Shift_X, Shift_Y, Shift_Z)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        '==================================
        Public Sub TextSize(ByVal Size As Single)
            '==================================
            Try

                For ii = 0 To List.Count - 1
                    Dim Inst As clsDiametricDim = CType(List.Item(ii), clsDiametricDim)
                    Inst.TextSize(Size)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class
#End Region

    '=========================
#Region "clsRadialDim"
    '=========================
    Public Class clsRadialDim
        ''' <summary>
        ''' Holds a circle's center and radius plus text settings for one RadialDim, built by
        ''' AddToViewport or returned by RadialDim.
        ''' </summary>
        Private Dim_Plane As Plane
        Private Center_Pt As Point3D
        Private Radius As Double
        Private Dim_Pt As Point3D
        Private Text_String As String
        Private Text_Size As Single
        Private Layer As Integer
        Private Rotation_Vector As Vector3D
        Private Rotation_Angle As Single
        '==============================================
        Public Sub SetAll(ByVal _Dim_Plane As Plane _
                        , ByVal _Center_Pt As Point3D _
                        , ByVal _Radius As Double _
                        , ByVal _Dim_Pt As Point3D _
                        , ByVal _Text_String As String _
                        , ByVal _Layer As Integer _
                        , Optional ByVal _Text_Size As Single = 0.25)
            '============================================== 
            Try
                Dim_Plane = _Dim_Plane
                Center_Pt = _Center_Pt
                Radius = _Radius
                Dim_Pt = _Dim_Pt
                Text_String = _Text_String
                Text_Size = _Text_Size
                Layer = _Layer
                Rotation_Vector = Vector3D.AxisY
                Rotation_Angle = 0
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '==============================================
        Public Sub SetAll(ByVal _Dim_Plane As Plane _
                        , ByVal _Center_Pt As Point3D _
                        , ByVal _Radius As Double _
                        , ByVal Dim_Radius As Double _
                        , ByVal Dim_Ang As Double _
                        , ByVal _Text_String As String _
                        , ByVal _Layer As Integer _
                        , Optional ByVal _Text_Size As Single = 0.25 _
                        , Optional ByVal Flip_DimPlane As Boolean = False)
            '============================================== 
            Try
                ' Unlike the diametric overload, the plane is stored after the optional flip, so
                ' the flipped plane is the one used. Rotation_Angle is not reset here and keeps
                ' its earlier value, which is zero for a new instance.
                Center_Pt = _Center_Pt
                Radius = _Radius
                ' Uses the same polar placement of the dimension point as clsDiametricDim, with
                ' the same flip axes per plane.
                If _Dim_Plane = Plane.XY Then
                    Dim Rad As Double = ValretroFunctions.DegToRad(CSng(Dim_Ang))
                    Dim D_X As Double = Center_Pt.X + Dim_Radius * Math.Cos(Rad)
                    Dim D_Y As Double = Center_Pt.Y + Dim_Radius * Math.Sin(Rad)
                    Dim D_Z As Double = Center_Pt.Z
                    Dim_Pt = New Point3D(D_X, D_Y, D_Z)
                    If Flip_DimPlane Then
                        _Dim_Plane.Rotate(Math.PI, Vector3D.AxisX)
                    End If

                ElseIf _Dim_Plane = Plane.YZ Then
                    Dim Rad As Double = ValretroFunctions.DegToRad(CSng(Dim_Ang))
                    Dim D_X As Double = Center_Pt.X
                    Dim D_Y As Double = Center_Pt.Y + Dim_Radius * Math.Cos(Rad)
                    Dim D_Z As Double = Center_Pt.Z + Dim_Radius * Math.Sin(Rad)
                    Dim_Pt = New Point3D(D_X, D_Y, D_Z)
                    If Flip_DimPlane Then
                        _Dim_Plane.Rotate(Math.PI, Vector3D.AxisY)
                    End If
                ElseIf _Dim_Plane = Plane.ZX Then
                    Dim Rad As Double = ValretroFunctions.DegToRad(CSng(Dim_Ang))
                    Dim D_X As Double = Center_Pt.X + Dim_Radius * Math.Cos(Rad)
                    Dim D_Y As Double = Center_Pt.Y
                    Dim D_Z As Double = Center_Pt.Z + Dim_Radius * Math.Sin(Rad)
                    Dim_Pt = New Point3D(D_X, D_Y, D_Z)
                    If Flip_DimPlane Then
                        _Dim_Plane.Rotate(Math.PI, Vector3D.AxisX)
                    End If
                End If


                Dim_Plane = _Dim_Plane
                Text_String = _Text_String
                Text_Size = _Text_Size
                Layer = _Layer
                Rotation_Vector = Vector3D.AxisY
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '==============================================
        Public Sub SetAll(ByVal _Dim_Plane As Plane _
                       , ByVal _Center_Pt As Point3D _
                       , ByVal _Radius As Double _
                       , ByVal _Dim_Pt As Point3D _
                       , ByVal _Text_String As String _
                       , ByVal _Layer As Integer _
                       , ByVal _Rotation_Vector As Vector3D _
                       , ByVal _Rotation_Angle As Single _
                       , Optional ByVal _Text_Size As Single = 0.25)
            '============================================== 
            Dim_Plane = _Dim_Plane
            Center_Pt = _Center_Pt
            Radius = _Radius
            Dim_Pt = _Dim_Pt
            Text_Size = _Text_Size
            Text_String = _Text_String
            Layer = _Layer
            Rotation_Vector = _Rotation_Vector
            Rotation_Angle = _Rotation_Angle
        End Sub
        '==============================================
        Public Sub Shift(ByVal Shift_X As Double, ByVal Shift_Y As Double, ByVal Shift_Z As Double)
            '==============================================
            Try
                Center_Pt.X += Shift_X : Center_Pt.Y += Shift_Y : Center_Pt.Z += Shift_Z
                Dim_Pt.X += Shift_X : Dim_Pt.Y += Shift_Y : Dim_Pt.Z += Shift_Z

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        '==================================
        Public Sub TextSize(ByVal Size As Single)
            '==================================

            Text_Size = Size
        End Sub
        '==================================
        Public Sub AddToViewport(ByRef VP As ViewportLayout _
                                 , Optional Layer_Override As Integer = -1)
            '==================================

            Try
                ' Requires a positive radius, which the circle takes directly, and the arrowheads
                ' take the text size.
                If Radius > 0 Then
                    Dim C0 As Circle = New Circle(Dim_Plane, Center_Pt, Radius)

                    Dim Dim0 As Entities.RadialDim = _
                        New Entities.RadialDim(C0, Dim_Pt, CDbl(Text_Size))
                    Dim0.ArrowheadSize = CDbl(Text_Size)
                    Dim0.TextOverride = Text_String
                    If Rotation_Angle > 0 Then
                        Dim0.Rotate(CDbl(Rotation_Angle), Rotation_Vector)
                    End If
                    If Layer_Override <> -1 Then
                        VP.Entities.Add(Dim0, Layer_Override)
                    Else
                        VP.Entities.Add(Dim0, Layer)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub
        '==================================
        Public Function RadialDim() As Entities.RadialDim
            '==================================

            Try
                ' Builds the same entity as AddToViewport but returns it instead of adding it,
                ' leaving layer placement to the caller. A radius of zero or less returns Nothing.
                If Radius > 0 Then
                    Dim C0 As Circle = New Circle(Dim_Plane, Center_Pt, Radius)

                    Dim Dim0 As Entities.RadialDim = _
                        New Entities.RadialDim(C0, Dim_Pt, CDbl(Text_Size))
                    Dim0.ArrowheadSize = CDbl(Text_Size)
                    Dim0.TextOverride = Text_String
                    If Rotation_Angle > 0 Then
                        Dim0.Rotate(CDbl(Rotation_Angle), Rotation_Vector)
                    End If
                    Return Dim0
                End If
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try

        End Function

    End Class

    '=========================
    Public Class clsRadialDim_Collection
        Inherits CollectionBase
        '============================================================
        Public Sub New()
        End Sub
        '=============================================
        Public Sub Add(ByVal RadialDim As clsRadialDim)
            List.Add(RadialDim)
        End Sub
        '================================================
        Public Sub Remove(ByVal index As Integer)
            '================================================
            Try
                ' Check to see if there is anything at index to remove.
                If index > Me.Count - 1 Or index < 0 Then
                    ' If no item is at this index then show a message.
                    MessageBox.Show("Index Not valid!")
                Else
                    ' If the item is found at index then remove that item.
                    List.RemoveAt(index)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        '=========================================================
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsRadialDim
            '=========================================================
            Get
                Return CType(List.Item(index), clsRadialDim)
            End Get
        End Property
        '==============================================
        Public Sub Shift(ByVal Shift_X As Double, ByVal Shift_Y As Double, ByVal Shift_Z As Double)
            '==============================================

            Try
                ' Only stored parameters shift; entities already built stay where they are.
                For ii = 0 To List.Count - 1
                    Dim Inst As clsRadialDim = CType(List.Item(ii), clsRadialDim)
                    Inst.Shift(Shift_X, Shift_Y, Shift_Z)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        '==================================
        Public Sub TextSize(ByVal Size As Single)
            '==================================
            Try

                For ii = 0 To List.Count - 1
                    Dim Inst As clsRadialDim = CType(List.Item(ii), clsRadialDim)
                    Inst.TextSize(Size)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class
#End Region

    '=========================
#Region "MyTextOnTop"
    '=========================
    Public Class MyTextOnTop
        Inherits Text

        ''' <summary>
        ''' Copies an existing Text into a new entity drawn under a different rasterizer state.
        ''' Because it is a Text, Entity_Type still tags it as leader and text.
        ''' </summary>
        Public Sub New(ByVal another As Text)
            MyBase.New(another)
        End Sub

        ''' <summary>
        ''' The state is pushed before the base draw and popped after, so the change applies to this
        ''' entity only and later entities draw with the state they had before.
        ''' </summary>
        Protected Overrides Sub Draw(ByVal data As DrawParams)
            data.RenderContext.PushRasterizerState()
            data.RenderContext.SetState(CType(35, rasterizerStateType))
            MyBase.Draw(data)
            data.RenderContext.PopRasterizerState()

        End Sub

        ''' <summary>
        ''' Render follows the same push, set, draw and pop pattern as Draw.
        ''' </summary>
        Protected Overrides Sub Render(ByVal data As RenderParams)
            data.RenderContext.PushRasterizerState()
            data.RenderContext.SetState(CType(35, rasterizerStateType))
            MyBase.Render(data)
            data.RenderContext.PopRasterizerState()
        End Sub
    End Class

#End Region

    '=========================
#Region "clsLayer"
    '=========================
    Public Class clsLayer
        ''' <summary>
        ''' The description text is what the collection searches when finding layers.
        ''' </summary>
        Private _Description As String
        '========================
        Public Property Description() As String
            '========================
            Get
                Return Me._Description
            End Get
            Set(ByVal value As String)
                Me._Description = value
            End Set
        End Property

        Private _Color As System.Drawing.Color
        '========================
        Public Property Color() As System.Drawing.Color
            '========================
            Get
                Return Me._Color
            End Get
            Set(ByVal value As System.Drawing.Color)
                Me._Color = value
            End Set
        End Property
        '====================================================
        Public Sub SetAll(ByVal _Description As String, ByVal _Color As Color)
            '====================================================
            Description = _Description
            Color = _Color

        End Sub
    End Class
    '=========================
    Public Class clsLayer_Collection
        Inherits CollectionBase
        '============================================================
        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsLayer
            '============================================================
            Get
                ' An index past the end returns Nothing instead of throwing. A negative index
                ' passes this test, and the underlying list then throws.
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return CType(List.Item(Index), clsLayer)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        '============================================================
        Public Sub Add(ByVal Description As String, ByVal Color As Color)
            '============================================================

            Dim Inst As New clsLayer
            With Inst
                .SetAll(Description, Color)

            End With
            ' Layers keep insertion order, which decides the first-match results of Find_Layer and
            ' Find_Layer_Index.
            List.Add(Inst)

        End Sub
        '============================================================
        Public Function Find_Layer(ByVal Description_Contains As String) As clsLayer
            '============================================================
            Try
                ' Matches a case-insensitive substring, and the first layer in insertion order
                ' wins. Example: with "Main Stack" followed by "Stack Ladder", a search for
                ' "stack" returns "Main Stack". With no match the result is Nothing.
                For Each Inst As clsLayer In List           'For every Layer instance in collection
                    Dim Description As String = UCase(Inst.Description) 'Upper case
                    If Description.Contains(UCase(Description_Contains)) Then   'If it contains the name
                        Find_Layer = Inst       'Return layer instance
                        Exit Function
                    End If
                Next
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try

        End Function
        '============================================================
        Public Function Find_Layer_Index(ByVal Description_Contains As String) As Integer
            '============================================================
            Try

                For ii = 0 To List.Count - 1           'For every Layer instance in collection
                    Dim Inst As clsLayer = CType(List.Item(ii), clsLayer)
                    Dim Description As String = UCase(Inst.Description) 'Upper case
                    If Description.Contains(UCase(Description_Contains)) Then   'If it contains the name
                        ' Returns a 1-based position, so the first layer is 1 and 0 means no
                        ' match. Example: a match on the third layer returns 3.
                        Find_Layer_Index = ii + 1       'Return layer instance
                        Exit Function
                    End If
                Next
                Return 0
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class
#End Region

End Module
