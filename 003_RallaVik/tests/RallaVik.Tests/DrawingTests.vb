Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry
Imports RallaVik.Module_Eyeshot

''' <summary>
''' Each test builds its own ViewportLayout and reads back entity positions, counts and layers, so
''' an index such as Entities(0) depends on the order in which the calls under test add or insert
''' entities.
''' </summary>
Public Class DrawingTests
    ''' <summary>
    ''' Compares all three coordinates to six decimal places, which leaves room for rounding after
    ''' rotations and mirrors.
    ''' </summary>
    Private Shared Sub AssertAt(P As Point3D, X As Double, Y As Double, Z As Double)
        Assert.Equal(X, P.X, 6) : Assert.Equal(Y, P.Y, 6) : Assert.Equal(Z, P.Z, 6)
    End Sub

    <Fact>
    Public Sub DrawCone_Revolves_The_Wall_Profile_And_Skips_A_Zero_Diameter()
        Dim VP As New ViewportLayout
        ' The expected profile puts the 10 in end's outer radius at x -5, y 0 and the 6 in end's
        ' at x -3, y 20, takes the 0.5 wall inward to -4.5 and -2.5, and revolves it about the Y
        ' axis on layer 1.
        DrawCone(VP, 6, 10, 0.5, 20, 0, 0, 0, 1)
        ' A zero first diameter adds no entity, so the count stays at one.
        DrawCone(VP, 0, 10, 0.5, 20, 0, 0, 0, 1)
        Assert.Equal(1, VP.Entities.Count)
        Dim Srf = Assert.IsType(Of Surface)(VP.Entities(0))
        Assert.Equal(1, Srf.LayerIndex)
        Assert.Equal(1, Srf.Axis.Y)
        Dim Pts = CType(Srf.Section.Contour, LinearPath).Vertices
        AssertAt(Pts(0), -5, 0, 0) : AssertAt(Pts(1), -3, 20, 0) : AssertAt(Pts(2), -2.5, 20, 0) : AssertAt(Pts(3), -4.5, 0, 0)
    End Sub

    <Fact>
    Public Sub Create_Geometry_Gives_Closed_Outlines()
        Dim Outlines = {Create_Geometry_IBeam(10, 5, 0.5, 0.25), Create_Geometry_Channel(10, 8, 0.5, 0.5),
                        Create_Geometry_Cylinder(10, 1, 4), Create_Geometry_FlatPlt(2, 4, 0.5), Create_Geometry_FltPer(6, 4, 0.5)}
        ' Line counts per outline: 12 for the I-beam, 8 for the channel and 4 each for the
        ' cylinder, flat plate and flat-per shapes.
        Assert.Equal({12, 8, 4, 4, 4}, Outlines.Select(Function(c) c.Count).ToArray())
        For Each Crv In Outlines
            For ii = 0 To Crv.Count - 1
                ' The Mod wraps the last line back to the first, so each outline must also close
                ' on itself.
                Dim L0 = CType(Crv(ii), Line), L1 = CType(Crv((ii + 1) Mod Crv.Count), Line)
                AssertAt(L0.EndPoint, L1.StartPoint.X, L1.StartPoint.Y, L1.StartPoint.Z)
            Next
        Next
        Dim IBeam = Outlines(0)
        AssertAt(CType(IBeam(0), Line).StartPoint, -2.5, 0, 0)
        ' The web face sits at half of the 0.25 web thickness and runs from the 0.5 flange down to
        ' 10 - 0.5 = 9.5.
        AssertAt(CType(IBeam(3), Line).StartPoint, 0.125, -0.5, 0)
        AssertAt(CType(IBeam(3), Line).EndPoint, 0.125, -9.5, 0)
    End Sub

    <Fact>
    Public Sub Rectangle_Draw_And_DrawShackle_Fill_The_Viewport()
        Dim VP As New ViewportLayout
        VP.Entities.Add(New Line(0, 0, 1, 1))
        Dim Rects As New Module_Rectangle.clsRectangle_Collection
        Rects.AddRect("Plate", 2, 4, 0, 0)
        ' The rectangle lands ahead of the line already in the viewport, as index 0 and 1 show,
        ' and lies in the XZ plane centred on the origin, 2 wide and 4 long.
        Rects.Draw(VP)
        Assert.Equal(2, VP.Entities.Count)
        Dim Outline = CType(Assert.IsType(Of RectangularRegion)(VP.Entities(0)).Contour, LinearPath).Vertices
        AssertAt(Outline(0), -1, 0, -2) : AssertAt(Outline(2), 1, 0, 2)
        Assert.IsType(Of Line)(VP.Entities(1))

        Dim Shackle As New Module_Guys.clsShackle With {.Shackle_dia = 1, .Jaw_Width = 2, .Inside_Dia = 4, .Inside_Depth = 8, .Boss_size = 2, .Pin_size = 1}
        VP.Entities.Clear()
        Shackle.DrawShackle(VP, New Point3D(10, 0, 0), Vector3D.AxisX, Vector3D.AxisY, Shackle)
        Assert.Equal(4, VP.Entities.Count)
        Assert.All(VP.Entities, Sub(E) Assert.IsType(Of Solid)(E))
        Dim Body = CType(VP.Entities(0), Solid)
        ' The body's rail starts one unit back along X from the (10, 0, 0) insertion point.
        AssertAt(CType(CType(Body.Rail, CompositeCurve).CurveList(0), Line).StartPoint, 9, 0, 0)
    End Sub

    <Fact>
    Public Sub Adjust_ShiftRotate_And_Mirror_Move_The_Entities()
        Dim VP As New ViewportLayout
        VP.Entities.Add(New Line(1, 0, 2, 0))
        ' The start point (1, 0, 0) turned 90 degrees about Z becomes (0, 1, 0); adding the (1, 2,
        ' 3) shift gives (1, 3, 3).
        Entity_List_Adjust(VP, 1, 2, 3, 0, 0, 90, Point3D.Origin, 0, Vector3D.AxisZ, Point3D.Origin)
        Dim L = CType(VP.Entities(0), Line)
        AssertAt(L.StartPoint, 1, 3, 3)
        ' These arguments leave the start point where it was.
        EntityList_Adjust(VP.Entities, 0, 0, 0, 0, 0, 0, 90, Vector3D.AxisZ, Point3D.Origin)
        AssertAt(L.StartPoint, 1, 3, 3)
        Dim Tr As New clsEntityTransformation
        Tr.SetAll(-1, -3, -3, 0, 0, 0)
        Entity_Adjust(VP.Entities(0), Tr, 0, Nothing)
        AssertAt(L.StartPoint, 0, 0, 0)
        Tr.SetAll(1, 0, 0, 0, 0, 0)
        ' The line now runs from (0, 0, 0) to (0, 1, 0), and a shift of 1 moves its end 12 along
        ' X, to (12, 1, 0).
        Call New clsEntityShiftRotate().Entity_ShiftRotate(L, Tr)
        AssertAt(L.EndPoint, 12, 1, 0)

        DrawCone(VP, 6, 10, 0.5, 20, 8, 0, 0, 1)
        Dim M As New Mirror(Plane.YZ)
        ' Only the cone gains a mirrored copy. Its outer vertex at x 8 - 5 = 3 reflects across the
        ' YZ plane to -3, and a line gives Nothing from MirrorEntity.
        MirrorEntities1(M, VP)
        Assert.Equal(3, VP.Entities.Count)
        AssertAt(CType(CType(VP.Entities(2), Surface).Section.Contour, LinearPath).Vertices(0), -3, 0, 0)
        Assert.Null(MirrorEntity(M, L))
        Dim Ents As IList(Of Entity) = New List(Of Entity) From {L, VP.Entities(1)}
        MirrorEntities(M, Ents)
        Assert.Equal(3, Ents.Count)

        Dim Scaled As Size
        ' Width limits the scale: 800 / 400 = 2 is smaller than 600 / 200 = 3, so 400 x 200
        ' doubles to 800 x 400 with its aspect kept.
        ScaleImageSizeToPrintRect(New RectangleF(0, 0, 800, 600), New Size(400, 200), Scaled)
        Assert.Equal(New Size(800, 400), Scaled)
    End Sub

    <Fact>
    Public Sub Dimensions_Layers_And_Text_Reach_The_Viewport()
        Dim VP As New ViewportLayout
        Dim Lin As New clsLinearDim
        Lin.SetAll(Plane.XY, New Point3D(0, 0, 0), New Point3D(3, 3, 0), New Point3D(1, 2, 0), "4.24", 2)
        ' The shift moves the first extension point from the origin to (1, 0, 0). The dimension
        ' plane stays along the (3, 3) diagonal, so AxisX.X is sqrt(0.5).
        Lin.Shift(1, 0, 0)
        Lin.AddToViewport(VP, "ENGLISH")
        Dim Dia As New clsDiametricDim
        Dia.SetAll(Plane.XY, New Point3D(0, 0, 0), 10, 5, 90, "10 in", 3)
        Dia.AddToViewport(VP)
        Dim Rad As New clsRadialDim
        Rad.SetAll(Plane.XY, New Point3D(0, 0, 0), 5, New Point3D(4, 0, 0), "R5", 3)
        Rad.AddToViewport(VP)
        Dim L0 = Assert.IsType(Of LinearDim)(VP.Entities(0))
        AssertAt(L0.ExtPt1, 1, 0, 0)
        Assert.Equal(2, L0.LayerIndex)
        Assert.Equal("4.24", L0.TextString)
        Assert.Equal(Math.Sqrt(0.5), L0.Plane.AxisX.X, 6)
        Dim D0 = Assert.IsType(Of DiametricDim)(VP.Entities(1))
        Assert.Equal(5, D0.Circle.Radius)
        ' A 10 in diameter gives radius 5, and the 90 degree angle places the dimension line at
        ' (0, 5, 0).
        AssertAt(D0.DimLinePosition, 0, 5, 0)
        Assert.Equal("10 in", D0.TextString)
        Assert.Equal("R5", Assert.IsType(Of RadialDim)(VP.Entities(2)).TextString)

        Dim Angle As New Valretro_StrucShapes.clsStrucShape
        Angle.SetAll("AMERICAN", Valretro_StrucShapes.Shape_Angle, "L4X3X1/2", 4, 3, 0.5, 0.5)
        Dim Dims As New clsLinearDimCollection
        ' The angle's stiffener layout adds four dimensions, so the one added by hand afterwards
        ' is the fifth, at index 4.
        Angle.Setup_Stiffener_Rectangles(Valretro_StrucShapes.Config_Angle_Long_In, New Module_Rectangle.clsRectangle_Collection, Dims, "ENGLISH")
        ' TextSize applies to the dimensions already in the collection, so the later one keeps its
        ' own 0.4 height.
        Dims.TextSize(0.5)
        Dims.Add(Plane.XY, New Point3D(1, 0, 0), New Point3D(2, 0, 0), New Point3D(1.5, 1, 0), "1", 0, Vector3D.AxisZ, CSng(Math.PI / 2), 0.4)
        VP.Entities.Clear()
        ' The layer passed here, 7, is the one the first dimension shows, and its text is the 4 in
        ' leg written to four decimals.
        Dims.AddToViewport(VP, "ENGLISH", 7)
        Assert.Equal(5, VP.Entities.Count)
        Dim First = CType(VP.Entities(0), LinearDim), Turned = CType(VP.Entities(4), LinearDim)
        Assert.Equal(7, First.LayerIndex)
        Assert.Equal("4.0000 in", First.TextString)
        Assert.Equal(0.5, First.Height)
        Assert.Equal(0.4, Turned.Height, 6)
        ' The pi / 2 turn about Z carries the second extension point (2, 0, 0) round to (0, 2, 0).
        AssertAt(Turned.ExtPt2, 0, 2, 0)

        Dim Layers As New clsLayer_Collection
        Layers.Add("Stack", Color.Gray) : Layers.Add("Dimension", Color.Black)
        ' Lookups match part of a layer name regardless of case, as "dim" and "TAC" show. The
        ' second layer added gives index 2.
        Assert.Equal(2, Layers.Find_Layer_Index("dim"))
        Assert.Equal("Stack", Layers.Find_Layer("TAC").Description)
        Dim OnTop As New MyTextOnTop(New Text(Plane.XY, New Point3D(1, 2, 0), "EL 100", 2) With {.LayerIndex = 4})
        Assert.Equal("EL 100", OnTop.TextString)
        Assert.Equal(4, OnTop.LayerIndex)
    End Sub

    <Fact>
    Public Sub EntityChanges_Record_A_Drag_And_A_Delete_And_Replay_Them_From_File()
        Dim VP As New ViewportLayout
        VP.Entities.Add(New Text(Plane.XY, New Point3D(10, -20, 0), "EL 100", 2), 5)
        Dim Changes As New clsEntityChange_Collection(VP)
        Dim Layers As New ArrayList From {5}
        Dim Index As Integer = -1
        ' In this fresh viewport, screen point (10, 20) lands on world (10, -20, 0), where the
        ' text sits, and only entities on the listed layer 5 can be picked.
        Dim From = Changes.MouseDown(VP, Index, New MouseEventArgs(MouseButtons.Left, 1, 10, 20, 0), Layers)
        Assert.Equal(0, Index)
        AssertAt(From, 10, -20, 0)
        Changes.MouseMove(VP, Index, New MouseEventArgs(MouseButtons.Left, 1, 13, 24, 0), From, Layers)
        Dim Txt = CType(Changes.Entity_Obj(0), Text)
        AssertAt(Txt.InsertionPoint, 13, -24, 0)
        ' MouseMove updates From in place, so a following move is measured from the new point (13,
        ' -24) and not from where the drag began.
        AssertAt(From, 13, -24, 0)
        Changes.Delete(0)
        ' Delete hides the entity without removing it, so index 0 stays valid for later replays.
        Assert.False(Txt.Visible)
        Assert.Equal(EntityType_LeaderAndText, Changes.Entity_Type(0))
        Assert.False(Changes.DoesEntityExist(1, VP))

        Dim FName = Path.GetTempFileName()
        Using SW As New StreamWriter(FName)
            Changes.FileIO("DIM_", Nothing, SW, "WRITE")
        End Using
        Dim Loaded As New clsEntityChange_Collection
        Using SR As New StreamReader(FName)
            Loaded.FileIO("DIM_", SR, Nothing, "READ")
        End Using
        File.Delete(FName)
        ' The drag and the delete of entity 0 come back from the file as one record.
        Assert.Equal(1, Loaded.Count)
        Dim VP2 As New ViewportLayout
        VP2.Entities.Add(New Text(Plane.XY, New Point3D(10, -20, 0), "EL 100", 2), 5)
        ' Replay finds the entity by index, so the second viewport must hold the same text at
        ' index 0 for the move and the hiding to land.
        Loaded.Update_All_Changes(VP2)
        AssertAt(CType(VP2.Entities(0), Text).InsertionPoint, 13, -24, 0)
        Assert.False(VP2.Entities(0).Visible)
    End Sub

    ' A diameter's typed text (Change_Text's record), then a drag (MoveTo's): both replay.
    <Fact>
    Public Sub Typed_Dimension_Text_Survives_A_Later_Drag_And_Replays()
        Dim Views = {New ViewportLayout, New ViewportLayout}
        For Each View In Views
            Dim Dia As New clsDiametricDim
            Dia.SetAll(Plane.XY, New Point3D(0, 0, 0), 10, 5, 90, "10 in", 3)
            Dia.AddToViewport(View)
        Next
        Dim Changes As New clsEntityChange_Collection(Views(0))
        ' Both records name entity 0, so the zero-offset text change and the later (1, 0, 0) move
        ' apply to the same dimension.
        Changes.Add_to_Existing(0, EntityType_Diameter, New Vector3D(0, 0, 0), 0.0, "10 in TYP")
        Changes.Add_to_Existing(0, EntityType_Diameter, New Vector3D(1, 0, 0), 0.0)
        ' The changes are recorded against the first viewport and replayed on the second, which
        ' was built the same way.
        Changes.Update_All_Changes(Views(1))
        Dim Replayed = CType(Views(1).Entities(0), DiametricDim)
        Assert.Equal("10 in TYP", Replayed.TextString)
        AssertAt(Replayed.DimLinePosition, 1, 5, 0)
    End Sub

    <Fact>
    Public Sub Change_Text_Takes_The_Typed_Text_From_Its_Input_Box()
        Dim VP As New ViewportLayout
        VP.Entities.Add(New Text(Plane.XY, New Point3D(10, -20, 0), "EL 100", 2), 5)
        Dim Changes As New clsEntityChange_Collection(VP)
        ' The input box is modal: a timer on its message loop types the answer and presses OK.
        Dim Answer As New Timer With {.Interval = 100}
        AddHandler Answer.Tick,
            Sub()
                For Each Box As Form In Application.OpenForms
                    Dim Input = Box.Controls.OfType(Of TextBox)().FirstOrDefault()
                    If Input Is Nothing Then Continue For
                    Answer.Stop()
                    Input.Text = "EL 120"
                    Box.AcceptButton.PerformClick()
                    Exit For
                Next
            End Sub
        Answer.Start()
        Changes.Change_Text(0)
        Answer.Dispose()
        Assert.Equal("EL 120", CType(VP.Entities(0), Text).TextString)
        ' A single accepted edit is kept as one change record.
        Assert.Equal(1, Changes.Count)
        VP.Entities.Add(New Line(0, 0, 10, 0), 5)
        ' The timer is disposed by now, so this call can only return if no input box opens for a
        ' line.
        Changes.Change_Text(1)                                  ' a line has no text: nothing to edit
        Assert.Equal(1, Changes.Count)
    End Sub
End Class
