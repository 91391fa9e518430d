' Provides ordering helpers for plain values and Point3D points. IComparer classes order numbers,
' strings or one point coordinate. LINQ functions return a reordered copy of a Point3D list by a
' chosen priority of X, Y and Z. An angular sort orders points around their centre.
' Sort_Point3dList_Clockwise calls Mid_Point to find that centre, wraps each point with its angle
' in a Pt_Col, orders those by angle and unwraps them.
Imports System.Collections.Generic
Imports devDept.Geometry
Imports System.Math
Imports System.Linq


Public Module Valretro_Sort
    ''' <summary>
    ''' Orders strings by VB string comparison when x is a String, and otherwise converts both
    ''' arguments with CDbl. Only x's type picks the branch, so y must convert the same way.
    ''' </summary>
    Public Class clsCompareArrayList_Ascending
        Implements IComparer
        Public Function Compare(ByVal x As Object,
                                ByVal y As Object) As Integer Implements IComparer.Compare
            Try
                ' A Nothing x makes GetType throw, and that exception propagates out of Compare.
                If (x.GetType Is GetType(System.String)) Then
                    Dim S1 As String = CStr(x)
                    Dim S2 As String = CStr(y)
                    If (S1 = S2) Then
                        Return (0)
                    ElseIf (S1 > S2) Then
                        Return (1)
                    ElseIf (S1 < S2) Then
                        Return (-1)
                    End If
                Else
                    Dim d1 As Double = CDbl(x)
                    Dim d2 As Double = CDbl(y)
                    If (d1 = d2) Then
                        Return (0)
                    ElseIf (d1 > d2) Then
                        Return (1)
                    ElseIf (d1 < d2) Then
                        Return (-1)
                    End If
                End If
                ' Reached when none of the comparisons holds, for example when a value is
                ' Double.NaN, since NaN fails =, > and <. NaN is then treated as equal to
                ' everything.
                Return (0)
            Catch e As Exception
                Throw e
            End Try
        End Function
    End Class
    
    ''' <summary>
    ''' Reverses the numeric branch of the ascending comparer, so larger values sort first (5 before
    ''' 3). Every argument goes through CDbl, so numeric strings are parsed and non-numeric ones
    ''' raise InvalidCastException.
    ''' </summary>
    Public Class clsCompareArrayList_Descending
        Implements IComparer
        Public Function Compare(ByVal x As Object,
                                ByVal y As Object) As Integer Implements IComparer.Compare
            Try
                Dim d1 As Double = CDbl(x)
                Dim d2 As Double = CDbl(y)
                If (d1 = d2) Then
                    Return (0)
                ElseIf (d1 > d2) Then
                    Return (-1)
                ElseIf (d1 < d2) Then
                    Return (1)
                End If
                Return (0)
            Catch e As Exception
                Throw e
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Compares only the X member, which is read by late binding on Object at runtime. Equal X
    ''' values return 0, with no tie-break on Y or Z.
    ''' </summary>
    Public Class clsComparePtsXval_Ascending
        Implements IComparer
        Public Function Compare(ByVal Pt1 As Object,
                                ByVal Pt2 As Object) As Integer Implements IComparer.Compare
            Try
                If (Pt1.X > Pt2.X) Then
                    Return (1)
                ElseIf (Pt1.X < Pt2.X) Then
                    Return (-1)
                End If
                Return (0)
            Catch e As Exception
                Throw e
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Same as the X comparer, but on the y member.
    ''' </summary>
    Public Class clsComparePtsYval_Ascending
        Implements IComparer
        Public Function Compare(ByVal Pt1 As Object,
                                ByVal Pt2 As Object) As Integer Implements IComparer.Compare
            Try
                If (Pt1.y > Pt2.y) Then
                    Return (1)
                ElseIf (Pt1.y < Pt2.y) Then
                    Return (-1)
                End If
                Return (0)
            Catch e As Exception
                Throw e
            End Try
        End Function
    End Class
    
    ''' <summary>
    ''' Same as the X comparer, but on the z member.
    ''' </summary>
    Public Class clsComparePtsZval_Ascending
        Implements IComparer
        Public Function Compare(ByVal Pt1 As Object,
                                ByVal Pt2 As Object) As Integer Implements IComparer.Compare
            Try
                If (Pt1.z > Pt2.z) Then
                    Return (1)
                ElseIf (Pt1.z < Pt2.z) Then
                    Return (-1)
                End If
                Return (0)
            Catch e As Exception
                Throw e
            End Try
        End Function
    End Class
    

    ''' <summary>
    ''' Returns a new list ordered by X, then by Y for equal X, then by Z. For example, (0,2,1) and
    ''' (0,1,5) sort as (0,1,5), (0,2,1). The input list is not reordered, and LINQ ordering keeps
    ''' fully equal points in their input order.
    ''' </summary>
    Public Function Sort_Point3DList_by_XYZ(ByVal List_Points3D As List(Of Point3D)) As List(Of Point3D)
        Dim New_List As List(Of Point3D) = (From k In List_Points3D
        Order By k.X,
                k.Y,
                k.Z).ToList
        Return New_List
    End Function
    
    Public Function Sort_Point3DList_by_XZY(ByVal List_Points3D As List(Of Point3D)) As List(Of Point3D)
        Dim New_List As List(Of Point3D) = (From k In List_Points3D
        Order By k.X,
                k.Z,
                k.Y).ToList
        Return New_List
    End Function
    
    Public Function Sort_Point3DList_by_ZXY(ByVal List_Points3D As List(Of Point3D)) As List(Of Point3D)
        Dim New_List As List(Of Point3D) = (From k In List_Points3D
        Order By k.Z,
                k.X,
                k.Y).ToList
        Return New_List
    End Function

    Public Function Sort_Point3DList_by_YXZ(ByVal List_Points3D As List(Of Point3D)) As List(Of Point3D)
        Dim New_List As List(Of Point3D) = (From k In List_Points3D
        Order By k.Y,
                k.X,
                k.Z).ToList
        Return New_List
    End Function

    ''' <summary>
    ''' Y runs from largest to smallest, while ties are broken by ascending X and then Z, so points
    ''' with Y=3 come before points with Y=1.
    ''' </summary>
    Public Function Sort_Point3DList_by_YXZ_Descending(ByVal List_Points3D As List(Of Point3D)) As List(Of Point3D)
        Dim New_List As List(Of Point3D) = (From k In List_Points3D
        Order By k.Y Descending,
                k.X,
                k.Z).ToList
        Return New_List
    End Function

    ''' <summary>
    ''' X and Y both descend, and ties fall back to ascending Z.
    ''' </summary>
    Public Function Sort_Point3DList_by_XYZ_DescDescAsc(ByVal List_Points3D As List(Of Point3D)) As List(Of Point3D)
        Dim New_List As List(Of Point3D) = (From k In List_Points3D
        Order By k.X Descending,
                k.Y Descending,
                k.Z).ToList
        Return New_List
    End Function

    Public Function Sort_Point3DList_by_YZX(ByVal List_Points3D As List(Of Point3D)) As List(Of Point3D)
        Dim New_List As List(Of Point3D) = (From k In List_Points3D
        Order By k.Y,
                k.Z,
                k.X).ToList
        Return New_List
    End Function


    ''' <summary>
    ''' Sort a set of points into a clockwise list of points from the midpoint
    ''' </summary>
    ''' <param name="List_Points3d">Points to be sorted clockwise</param>
    ''' <param name="Direction_Vector">Starting Vector to sort from the midpoint</param>
    ''' <param name="Clockwise">Clockwise or Counterclockwise</param>
    Public Function Sort_Point3dList_Clockwise(
            ByVal List_Points3d As List(Of Point3D),
            ByVal Direction_Vector As Vector3D,
            ByVal Clockwise As Boolean) As List(Of Point3D)

        'https://stackoverflow.com/questions/18655046/sorting-points-in-clockwise-order

        If (List_Points3d.Count < 2) Then Return New List(Of Point3D)(List_Points3d)
        ' Angles are measured about the centroid, not about an input point. Z is ignored below, so
        ' the ordering happens in the XY plane.
        Dim Mid_Pt As Point3D = Mid_Point(List_Points3d)
        Dim Start_Vect As Vector3D = New Vector3D(Mid_Pt, List_Points3d(0), List_Points3d(1))
        Dim List_PtsAng As New List(Of Pt_Col)
        Dim Start_Vect2 As New Vector3D(Direction_Vector.X + Mid_Pt.X, Direction_Vector.Y + Mid_Pt.Y, Direction_Vector.Z + Mid_Pt.Z)
        Dim Start_Pt As Point3D = Mid_Pt
        Dim List_Ang_Pts As New List(Of Pt_Col)
        Dim start_ang As Double
        ' Reference angle of Direction_Vector, wrapped into [0, 2π). Only its X and Y are used.
        start_ang = Math.Atan2(Direction_Vector.Y, Direction_Vector.X)
        If (start_ang < 0) Then start_ang += 2 * PI
        For Each Pt In List_Points3d
            Dim dx = Pt.X - Start_Pt.X
            Dim dy = Pt.Y - Start_Pt.Y
            Dim ang = Math.Atan2(dy, dx)
            If (ang < 0) Then ang += 2 * PI
            ' Shifts each angle so the reference direction becomes 0, then wraps it back into [0,
            ' 2π). For example, with Direction_Vector (0,1) start_ang is π/2, and a point along +X
            ' from the centre gets 0 − π/2 + 2π = 3π/2.
            ang -= start_ang
            If (ang < 0) Then ang += 2 * PI
            Dim PtStr0 As New Pt_Col : With PtStr0
                .Ang = ang : .Pt = Pt
            End With
            List_Ang_Pts.Add(PtStr0)
        Next Pt
        Dim NewList As New List(Of Pt_Col)
        ' Ascending angle lists points counterclockwise (X right, Y up), starting nearest the
        ' reference direction. For example, direction (1,0) with points (1,0),(0,1),(-1,0),(0,-1)
        ' around the origin keeps that order.
        NewList = (From k In List_Ang_Pts
         Order By k.Ang).ToList
        Dim ReturnList As New List(Of Point3D)
        For Each Pt In NewList
            ReturnList.Add(Pt.Pt)
        Next

        ' Keeps the first point and reverses the rest, which turns the counterclockwise order into
        ' a clockwise one from the same start. The example above becomes
        ' (1,0),(0,-1),(-1,0),(0,1).
        If (Clockwise) Then
            Dim VertTemp As New ArrayList
            For i = 1 To ReturnList.Count - 1
                VertTemp.Add(ReturnList(i))
            Next
            VertTemp.Reverse()
            For i = 1 To ReturnList.Count - 1
                ReturnList(i) = VertTemp(i - 1)
            Next
        End If

        Return ReturnList

    End Function
    
    ''' <summary>
    ''' Gives each coordinate's Arraylist_Summation result divided by the point count. The list
    ''' needs at least one point, and Sort_Point3dList_Clockwise only calls this with two or more.
    ''' </summary>
    Public Function Mid_Point(List_Points3d As List(Of Point3D)) As Point3D
        Dim AL_X As New ArrayList
        Dim AL_Y As New ArrayList
        Dim AL_Z As New ArrayList

        For Each Pt In List_Points3d
            AL_X.Add(Pt.X)
            AL_Y.Add(Pt.Y)
            AL_Z.Add(Pt.Z)
        Next

        Dim X As Double = Arraylist_Summation(AL_X) / AL_X.Count
        Dim y As Double = Arraylist_Summation(AL_Y) / AL_Y.Count
        Dim z As Double = Arraylist_Summation(AL_Z) / AL_Z.Count
        Dim Mid_Pt As New Point3D

        Mid_Pt.X = X
        Mid_Pt.Y = y
        Mid_Pt.Z = z
        Return Mid_Pt
    End Function

    ''' <summary>
    ''' Pairs a point with its angle, so ordering by Ang carries the point along.
    ''' </summary>
    Public Structure Pt_Col
        Dim Ang As Double
        Dim Pt As Point3D
    End Structure
    
End Module


  
