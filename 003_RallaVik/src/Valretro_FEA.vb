Imports Bluebit.MatrixLibrary

''' <summary>
''' The 3-D frame model that Valretro_RisFEA assembles and solves: joints, members, supports and the
''' results stored per load and iteration. Coordinates are in inches with Y vertical, forces in lb,
''' and every joint has six degrees of freedom in the order Fx, Fy, Fz, Mx, My, Mz.
''' </summary>
Public Module Valretro_FEA

    Public Enum Member_Axis
        X = 1
        Y = 2
        Z = 3
    End Enum

    ''' <summary>
    ''' Columns of a member result row: member number, then load number. Where LoadNum is passed
    ''' as GetForce's load number, it reads load 1.
    ''' </summary>
    Public Enum MemberLocation_Cols
        MembNum = 0
        LoadNum = 1
    End Enum

    ''' <summary>
    ''' The six end force components, in member axes: x is along the member.
    ''' </summary>
    Public Enum EndsOfElement
        AxialForce = 1
        ShearY = 2
        ShearZ = 3
        Torsion = 4
        MomentY = 5
        MomentZ = 6
    End Enum

    ''' <summary>
    ''' The member end, numbered as in clsMembEndForce_Collection: 1 = start joint, 2 = end joint.
    ''' </summary>
    Public Enum ResultsStorage
        StartForce = 1
        EndForce = 2
    End Enum

    ''' <summary>
    ''' RiserAngle (degrees) tilts the riser axis in the X-Y plane for a lift analysis; Direction
    ''' (degrees) turns the wind and seismic loads about Y.
    ''' </summary>
    Public Class clsConfig
        Public Property Hot As Boolean
        Public Property Corroded As Boolean
        Public Property RiserAngle As Double
        Public Property Direction As Double
        Public Property Desc As String = ""

        Public Function Clone() As clsConfig
            Return DirectCast(Me.MemberwiseClone, clsConfig)
        End Function
    End Class

    ''' <summary>
    ''' A joint: X, Y, Z in inches, and Mass, the weight in lb lumped at the joint.
    ''' </summary>
    Public Class clsJoint
        Public Property Num As Integer
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
        Public Property Mass As Double
        Public Property Desc As String = ""

        Public Sub SetAll(ByVal _Num As Integer, ByVal _X As Double, ByVal _Y As Double, ByVal _Z As Double, ByVal _Mass As Double, ByVal _Desc As String)
            Num = _Num : X = _X : Y = _Y : Z = _Z : Mass = _Mass : Desc = _Desc
        End Sub

        Public Function Clone() As clsJoint
            Return DirectCast(Me.MemberwiseClone, clsJoint)
        End Function
    End Class

    Public Class clsJoint_Collection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsJoint
            Get
                Return DirectCast(List.Item(Index), clsJoint)
            End Get
        End Property

        Public Sub Add(ByVal Inst As clsJoint)
            List.Add(Inst)
        End Sub
        ''' <summary>
        ''' Appends the same instances, so a joint may sit in more than one collection.
        ''' </summary>
        Public Sub Add(ByVal Joints As clsJoint_Collection)
            For Each Jt As clsJoint In Joints
                List.Add(Jt)
            Next
        End Sub
        Public Sub Add(ByVal Num As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal Mass As Double, ByVal Desc As String)
            Dim Jt As New clsJoint
            Jt.SetAll(Num, X, Y, Z, Mass, Desc)
            List.Add(Jt)
        End Sub

        ''' <summary>
        ''' The joint with this number, or Nothing.
        ''' </summary>
        Public Function FindInst(ByVal JointNum As Integer) As clsJoint
            Dim i As Integer = FindIndex(JointNum)
            If i < 0 Then Return Nothing
            Return Item(i)
        End Function

        ''' <summary>
        ''' The list position of the joint with this number, or -1.
        ''' </summary>
        Public Function FindIndex(ByVal JointNum As Integer) As Integer
            For i As Integer = 0 To List.Count - 1
                If Item(i).Num = JointNum Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' The number of the first joint at X, Y, Z given in feet, or 0 if there is none. Each
        ''' coordinate is compared as an elevation, with ElevMatch. Example: FindJointNum(0, 10, 0)
        ''' finds a joint at Y = 120 in.
        ''' </summary>
        Public Function FindJointNum(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Integer
            Try
                For Each Jt As clsJoint In List
                    If ElevMatch(Jt.X / 12, X) And ElevMatch(Jt.Y / 12, Y) And ElevMatch(Jt.Z / 12, Z) Then Return Jt.Num
                Next
                Return 0
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The highest joint number, 0 for an empty collection.
        ''' </summary>
        Public Function MaxJointNum() As Integer
            Dim Max As Integer = 0
            For Each Jt As clsJoint In List
                If Jt.Num > Max Then Max = Jt.Num
            Next
            Return Max
        End Function

        Public Function Clone() As clsJoint_Collection
            Dim X As New clsJoint_Collection
            For Each Jt As clsJoint In List
                X.Add(Jt.Clone)
            Next
            Return X
        End Function
    End Class

    ''' <summary>
    ''' A member from JointStart to JointEnd. Member axes: x runs from start to end; for a member
    ''' off the vertical, z is horizontal, (-Cz, 0, Cx) / Cxz, and y = z cross x points up. For a
    ''' vertical member (Cxz = 0) y is (Cy, 0, 0) and z is (0, 0, -1), as Valretro_RisFEA assumes
    ''' when it turns end forces back to global axes. A1..A9 hold these three axes as rows, so
    ''' member displacements are A times global ones. Iz bends the member in its x-y plane and Iy in
    ''' its x-z plane. AEOL (A*E/L) and GIOL (G*J/L) are set by the caller with the section.
    ''' </summary>
    Public Class clsMemb
        Public Property Num As Integer
        Public Property JointStart As Integer
        Public Property JointEnd As Integer
        Public Property MembType As String = ""

        Public Property Length As Double
        Public Property Ax As Double
        Public Property Iy As Double
        Public Property Iz As Double
        Public Property J As Double
        Public Property E As Double
        Public Property r As Double
        ''' <summary>The member's weight in lb.</summary>
        Public Property Mass As Double
        Public Property AEOL As Double
        Public Property GIOL As Double

        Public Property Cx As Double
        Public Property Cy As Double
        Public Property Cz As Double
        Public Property Cxz As Double
        Public Property xl As Double
        Public Property zl As Double
        Public Property A1 As Double
        Public Property A2 As Double
        Public Property A3 As Double
        Public Property A4 As Double
        Public Property A5 As Double
        Public Property A6 As Double
        Public Property A7 As Double
        Public Property A8 As Double
        Public Property A9 As Double

        Public Property FyRelStart As Boolean
        Public Property FzRelStart As Boolean
        Public Property MyRelStart As Boolean
        Public Property MzRelStart As Boolean
        Public Property FyRelEnd As Boolean
        Public Property FzRelEnd As Boolean
        Public Property MyRelEnd As Boolean
        Public Property MzRelEnd As Boolean
        ''' <summary>
        ''' Set by Valretro_RisFEA for a member with end releases: its condensed stiffness in global
        ''' axes turned by A, so it takes the global displacements of the two ends to the member's
        ''' local end forces. Nothing for a member without releases.
        ''' </summary>
        Public Property Released_Stiff As Matrix

        ''' <summary>
        ''' Fills the 1-based end forces pe(1 To 12) from the 1-based end displacements D(1 To 12)
        ''' through Released_Stiff.
        ''' </summary>
        Public Sub Released_End_Forces(ByVal D() As Double, ByVal pe() As Double)
            For r As Integer = 1 To 12
                pe(r) = 0
                For c As Integer = 1 To 12 : pe(r) += Released_Stiff(r - 1, c - 1) * D(c) : Next c
            Next r
        End Sub

        ''' <summary>
        ''' Length, projections, direction cosines and the rotation terms from the two end joints.
        ''' Example: start (0, 120, 0) to end (0, 0, 0) gives Length 120, Cy = -1, A4 = -1, A9 = -1.
        ''' </summary>
        Friend Sub Set_Geometry(ByVal JtStart As clsJoint, ByVal JtEnd As clsJoint)
            xl = JtEnd.X - JtStart.X
            Dim yl As Double = JtEnd.Y - JtStart.Y
            zl = JtEnd.Z - JtStart.Z
            Length = Math.Sqrt(xl ^ 2 + yl ^ 2 + zl ^ 2)
            Cx = xl / Length
            Cy = yl / Length
            Cz = zl / Length
            Cxz = Math.Sqrt(Cx ^ 2 + Cz ^ 2)
            A1 = Cx : A2 = Cy : A3 = Cz
            If Cxz = 0 Then
                A4 = Cy : A5 = 0 : A6 = 0
                A7 = 0 : A8 = 0 : A9 = -1
            Else
                A4 = -Cx * Cy / Cxz : A5 = Cxz : A6 = -Cy * Cz / Cxz
                A7 = -Cz / Cxz : A8 = 0 : A9 = Cx / Cxz
            End If
        End Sub

        ''' <summary>
        ''' The 12 x 12 Euler-Bernoulli frame stiffness in member axes, without end releases
        ''' (Valretro_RisFEA condenses those and turns the matrix to global axes). Rows are u, v, w,
        ''' rx, ry, rz at the start, then at the end.
        ''' </summary>
        Public Function Local_Stiff_Matrix() As Matrix
            Try
                Dim K As New Matrix(12, 12)
                Dim L As Double = Length
                Dim EIz As Double = E * Iz
                Dim EIy As Double = E * Iy
                Sym(K, 0, 0, AEOL) : Sym(K, 6, 6, AEOL) : Sym(K, 0, 6, -AEOL)
                Sym(K, 3, 3, GIOL) : Sym(K, 9, 9, GIOL) : Sym(K, 3, 9, -GIOL)
                'bending in the member x-y plane: v and rz
                Sym(K, 1, 1, 12 * EIz / L ^ 3) : Sym(K, 7, 7, 12 * EIz / L ^ 3) : Sym(K, 1, 7, -12 * EIz / L ^ 3)
                Sym(K, 1, 5, 6 * EIz / L ^ 2) : Sym(K, 1, 11, 6 * EIz / L ^ 2)
                Sym(K, 5, 7, -6 * EIz / L ^ 2) : Sym(K, 7, 11, -6 * EIz / L ^ 2)
                Sym(K, 5, 5, 4 * EIz / L) : Sym(K, 11, 11, 4 * EIz / L) : Sym(K, 5, 11, 2 * EIz / L)
                'bending in the member x-z plane: w and ry
                Sym(K, 2, 2, 12 * EIy / L ^ 3) : Sym(K, 8, 8, 12 * EIy / L ^ 3) : Sym(K, 2, 8, -12 * EIy / L ^ 3)
                Sym(K, 2, 4, -6 * EIy / L ^ 2) : Sym(K, 2, 10, -6 * EIy / L ^ 2)
                Sym(K, 4, 8, 6 * EIy / L ^ 2) : Sym(K, 8, 10, 6 * EIy / L ^ 2)
                Sym(K, 4, 4, 4 * EIy / L) : Sym(K, 10, 10, 4 * EIy / L) : Sym(K, 4, 10, 2 * EIy / L)
                Return K
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The 12 x 12 consistent mass matrix in member axes for a total member mass m_e, spread
        ''' evenly along the length; the torsion terms use the polar radius of gyration J / Ax.
        ''' Every rotational term is nonzero, which the condensation of released DOFs needs.
        ''' </summary>
        Public Function Local_Mass_Matrix(ByVal m_e As Double) As Matrix
            Try
                Dim M As New Matrix(12, 12)
                Dim L As Double = Length
                Dim c As Double = m_e / 420
                Dim rx2 As Double = If(Ax > 0, J / Ax, 0)
                Sym(M, 0, 0, m_e / 3) : Sym(M, 6, 6, m_e / 3) : Sym(M, 0, 6, m_e / 6)
                Sym(M, 3, 3, m_e * rx2 / 3) : Sym(M, 9, 9, m_e * rx2 / 3) : Sym(M, 3, 9, m_e * rx2 / 6)
                'v and rz
                Sym(M, 1, 1, 156 * c) : Sym(M, 7, 7, 156 * c) : Sym(M, 1, 7, 54 * c)
                Sym(M, 1, 5, 22 * L * c) : Sym(M, 1, 11, -13 * L * c)
                Sym(M, 5, 7, 13 * L * c) : Sym(M, 7, 11, -22 * L * c)
                Sym(M, 5, 5, 4 * L ^ 2 * c) : Sym(M, 11, 11, 4 * L ^ 2 * c) : Sym(M, 5, 11, -3 * L ^ 2 * c)
                'w and ry
                Sym(M, 2, 2, 156 * c) : Sym(M, 8, 8, 156 * c) : Sym(M, 2, 8, 54 * c)
                Sym(M, 2, 4, -22 * L * c) : Sym(M, 2, 10, 13 * L * c)
                Sym(M, 4, 8, -13 * L * c) : Sym(M, 8, 10, 22 * L * c)
                Sym(M, 4, 4, 4 * L ^ 2 * c) : Sym(M, 10, 10, 4 * L ^ 2 * c) : Sym(M, 4, 10, -3 * L ^ 2 * c)
                Return M
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Private Shared Sub Sym(ByVal A As Matrix, ByVal i As Integer, ByVal k As Integer, ByVal Value As Double)
            A(i, k) = Value
            A(k, i) = Value
        End Sub

        Public Function Clone() As clsMemb
            Return DirectCast(Me.MemberwiseClone, clsMemb)
        End Function
    End Class

    Public Class clsMemb_Collection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsMemb
            Get
                Return DirectCast(List.Item(Index), clsMemb)
            End Get
        End Property

        ''' <summary>
        ''' Adds a member of type MembType ("GUY", "RIGID", ...) and works out its geometry from
        ''' the two joints in Joints.
        ''' </summary>
        Public Sub Add(ByVal Num As Integer, ByVal JointStart As Integer, ByVal JointEnd As Integer, ByVal MembType As String, ByVal Joints As clsJoint_Collection)
            Try
                Dim Mb As New clsMemb
                With Mb
                    .Num = Num
                    .JointStart = JointStart
                    .JointEnd = JointEnd
                    .MembType = MembType
                    .Set_Geometry(Joints.FindInst(JointStart), Joints.FindInst(JointEnd))
                End With
                List.Add(Mb)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        Public Sub Add(ByVal Members As clsMemb_Collection)
            For Each Mb As clsMemb In Members
                List.Add(Mb)
            Next
        End Sub

        Public Function FindInst(ByVal MembNum As Integer) As clsMemb
            Dim i As Integer = FindIndex(MembNum)
            If i < 0 Then Return Nothing
            Return Item(i)
        End Function

        ''' <summary>
        ''' The list position of the member with this number, or -1.
        ''' </summary>
        Public Function FindIndex(ByVal MembNum As Integer) As Integer
            For i As Integer = 0 To List.Count - 1
                If Item(i).Num = MembNum Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' The number of the member lying along Axis (direction cosine above 0.99 in size) whose end
        ''' joint is at X, Y, Z in feet; 0 if there is none. Riser members run from top to bottom,
        ''' so this is the member just above an elevation, and its end 2 forces act there.
        ''' </summary>
        Public Function FindMembNum(ByVal FEA As clsRisFEA, ByVal Axis As Member_Axis, ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Integer
            Try
                Dim JtNum As Integer = FEA.Joints.FindJointNum(X, Y, Z)
                If JtNum = 0 Then Return 0
                For Each Mb As clsMemb In List
                    Dim C As Double
                    Select Case Axis
                        Case Member_Axis.X : C = Mb.Cx
                        Case Member_Axis.Y : C = Mb.Cy
                        Case Else : C = Mb.Cz
                    End Select
                    If Mb.JointEnd = JtNum And Math.Abs(C) > 0.99 Then Return Mb.Num
                Next
                Return 0
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The numbers of the members on the chain of members from Joint1 to Joint2, each member
        ''' followed from its start to its end joint (either way round). Side branches such as guy
        ''' links are left out because they do not lead to the other joint. Empty if there is no
        ''' such chain, or Joint1 = Joint2.
        ''' </summary>
        Public Function GetMembRange(ByVal Joint1 As Integer, ByVal Joint2 As Integer) As ArrayList
            Try
                Dim Range As ArrayList = Chain(Joint1, Joint2, New List(Of Integer))
                If Range Is Nothing Then Range = Chain(Joint2, Joint1, New List(Of Integer))
                If Range Is Nothing Then Range = New ArrayList
                Return Range
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Private Function Chain(ByVal FromJt As Integer, ByVal ToJt As Integer, ByVal Visited As List(Of Integer)) As ArrayList
            If FromJt = ToJt Then Return New ArrayList
            Visited.Add(FromJt)
            For Each Mb As clsMemb In List
                If Mb.JointStart = FromJt And Not Visited.Contains(Mb.JointEnd) Then
                    Dim Rest As ArrayList = Chain(Mb.JointEnd, ToJt, Visited)
                    If Rest IsNot Nothing Then
                        Rest.Insert(0, Mb.Num)
                        Return Rest
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The numbers of all members starting or ending at the joint.
        ''' </summary>
        Public Function MembsConnectedToJoint(ByVal JointNum As Integer) As ArrayList
            Dim Membs As New ArrayList
            For Each Mb As clsMemb In List
                If Mb.JointStart = JointNum Or Mb.JointEnd = JointNum Then Membs.Add(Mb.Num)
            Next
            Return Membs
        End Function

        ''' <summary>
        ''' How many members start or end at the joint; "RIGID" members count only with Incl_Rigid
        ''' and "GUY" members only with Incl_Guy.
        ''' </summary>
        Public Function NumMembsConnectedToJoint(ByVal JointNum As Integer, ByVal Incl_Rigid As Boolean, ByVal Incl_Guy As Boolean) As Integer
            Dim Num As Integer = 0
            For Each Mb As clsMemb In List
                If Mb.JointStart = JointNum Or Mb.JointEnd = JointNum Then
                    If Mb.MembType = "RIGID" Then
                        If Incl_Rigid Then Num += 1
                    ElseIf Mb.MembType = "GUY" Then
                        If Incl_Guy Then Num += 1
                    Else
                        Num += 1
                    End If
                End If
            Next
            Return Num
        End Function

        ''' <summary>
        ''' True if two members that share no joint meet somewhere other than at an end of both:
        ''' they cross, or one ends on the other, without a joint there.
        ''' </summary>
        Public Function IsError(ByVal Joints As clsJoint_Collection) As Boolean
            Try
                For i As Integer = 0 To List.Count - 2
                    Dim M1 As clsMemb = Item(i)
                    Dim P1 As clsJoint = Joints.FindInst(M1.JointStart)
                    For k As Integer = i + 1 To List.Count - 1
                        Dim M2 As clsMemb = Item(k)
                        If M2.JointStart <> M1.JointStart And M2.JointStart <> M1.JointEnd And
                           M2.JointEnd <> M1.JointStart And M2.JointEnd <> M1.JointEnd Then
                            If Meet(P1, M1, Joints.FindInst(M2.JointStart), M2) Then Return True
                        End If
                    Next k
                Next i
                Return False
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Closest points of the segments P + s*d1 and Q + t*d2, s and t in 0..1; they meet when
        ''' these are within 0.001 in and s or t is inside its member.
        ''' </summary>
        Private Shared Function Meet(ByVal P As clsJoint, ByVal M1 As clsMemb, ByVal Q As clsJoint, ByVal M2 As clsMemb) As Boolean
            Dim d1() As Double = {M1.xl, M1.Length * M1.Cy, M1.zl}
            Dim d2() As Double = {M2.xl, M2.Length * M2.Cy, M2.zl}
            Dim w() As Double = {P.X - Q.X, P.Y - Q.Y, P.Z - Q.Z}
            Dim a As Double = Dot(d1, d1), b As Double = Dot(d1, d2), e As Double = Dot(d2, d2)
            Dim c As Double = Dot(d1, w), f As Double = Dot(d2, w)
            Dim Denom As Double = a * e - b * b
            Dim s As Double = 0
            If Denom > 0.000000001 * a * e Then s = Math.Min(1, Math.Max(0, (b * f - c * e) / Denom))
            Dim t As Double = (b * s + f) / e
            If t < 0 Then
                t = 0 : s = Math.Min(1, Math.Max(0, -c / a))
            ElseIf t > 1 Then
                t = 1 : s = Math.Min(1, Math.Max(0, (b - c) / a))
            End If
            Dim Gap As Double = 0
            For n As Integer = 0 To 2
                Gap += (w(n) + s * d1(n) - t * d2(n)) ^ 2
            Next
            Dim Eps As Double = 0.000001
            Dim Inside As Boolean = (s > Eps And s < 1 - Eps) Or (t > Eps And t < 1 - Eps)
            Return Math.Sqrt(Gap) < 0.001 And Inside
        End Function
        Private Shared Function Dot(ByVal u() As Double, ByVal v() As Double) As Double
            Return u(0) * v(0) + u(1) * v(1) + u(2) * v(2)
        End Function

        ''' <summary>
        ''' The highest member number, 0 for an empty collection.
        ''' </summary>
        Public Function MaxMembNum() As Integer
            Dim Max As Integer = 0
            For Each Mb As clsMemb In List
                If Mb.Num > Max Then Max = Mb.Num
            Next
            Return Max
        End Function

        Public Function Clone() As clsMemb_Collection
            Dim X As New clsMemb_Collection
            For Each Mb As clsMemb In List
                X.List.Add(Mb.Clone)
            Next
            Return X
        End Function
    End Class

    ''' <summary>
    ''' The supported DOFs of one joint, in global axes.
    ''' </summary>
    Public Class clsJointRestraint
        Public Property JointNum As Integer
        Public Property Fx As Boolean
        Public Property Fy As Boolean
        Public Property Fz As Boolean
        Public Property Mx As Boolean
        Public Property My As Boolean
        Public Property Mz As Boolean
        Public Property Desc As String = ""

        Public Function Clone() As clsJointRestraint
            Return DirectCast(Me.MemberwiseClone, clsJointRestraint)
        End Function
    End Class

    Public Class clsJointRestraint_Collection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsJointRestraint
            Get
                Return DirectCast(List.Item(Index), clsJointRestraint)
            End Get
        End Property

        Public Sub Add(ByVal JointNum As Integer, ByVal Fx As Boolean, ByVal Fy As Boolean, ByVal Fz As Boolean,
                       ByVal Mx As Boolean, ByVal My As Boolean, ByVal Mz As Boolean, ByVal Desc As String)
            Dim R As New clsJointRestraint
            With R
                .JointNum = JointNum : .Fx = Fx : .Fy = Fy : .Fz = Fz : .Mx = Mx : .My = My : .Mz = Mz : .Desc = Desc
            End With
            List.Add(R)
        End Sub

        ''' <summary>
        ''' The joint numbers of the restraints that hold all three translations (pinned or fixed),
        ''' in list order.
        ''' </summary>
        Public Function FindPinned() As ArrayList
            Dim Pinned As New ArrayList
            For Each R As clsJointRestraint In List
                If R.Fx And R.Fy And R.Fz Then Pinned.Add(R.JointNum)
            Next
            Return Pinned
        End Function

        Public Function Clone() As clsJointRestraint_Collection
            Dim X As New clsJointRestraint_Collection
            For Each R As clsJointRestraint In List
                X.List.Add(R.Clone)
            Next
            Return X
        End Function
    End Class

    ''' <summary>
    ''' The support reaction at one joint for one load and iteration, in global axes.
    ''' </summary>
    Public Class clsReactions
        Public Property JointNum As Integer
        Public Property LoadNum As Integer
        Public Property Iteration As Integer
        Public Property Fx As Double
        Public Property Fy As Double
        Public Property Fz As Double
        Public Property Mx As Double
        Public Property My As Double
        Public Property Mz As Double
        Public Property Description As String = ""

        Public Function Clone() As clsReactions
            Return DirectCast(Me.MemberwiseClone, clsReactions)
        End Function
    End Class

    Public Class clsReactions_Collection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsReactions
            Get
                Return DirectCast(List.Item(Index), clsReactions)
            End Get
        End Property

        ''' <summary>
        ''' Sets the reaction of a joint, load and iteration, adding the entry if it is new. An
        ''' Iteration of -1 means the latest one stored for this joint and load, or 0 for the
        ''' first, so a repeated solve overwrites its earlier reactions.
        ''' </summary>
        Public Sub Add(ByVal JointNum As Integer, ByVal LoadNum As Integer, ByVal Fx As Double, ByVal Fy As Double, ByVal Fz As Double,
                       ByVal Mx As Double, ByVal My As Double, ByVal Mz As Double, ByVal Iteration As Integer)
            Try
                If Iteration < 0 Then Iteration = Math.Max(Max_Iterations(JointNum, LoadNum), 0)
                Dim R As clsReactions = Find_Reactions(JointNum, LoadNum, Iteration)
                If R Is Nothing Then
                    R = New clsReactions With {.JointNum = JointNum, .LoadNum = LoadNum, .Iteration = Iteration}
                    List.Add(R)
                End If
                R.Fx = Fx : R.Fy = Fy : R.Fz = Fz : R.Mx = Mx : R.My = My : R.Mz = Mz
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Adds the forces to the latest iteration of this joint and load, or stores them as
        ''' iteration 0 when there is none yet.
        ''' </summary>
        Public Sub AddTo(ByVal JointNum As Integer, ByVal LoadNum As Integer, ByVal Fx As Double, ByVal Fy As Double, ByVal Fz As Double,
                         ByVal Mx As Double, ByVal My As Double, ByVal Mz As Double)
            Try
                Dim R As clsReactions = Find_Reactions(JointNum, LoadNum, Max_Iterations(JointNum, LoadNum))
                If R Is Nothing Then
                    Add(JointNum, LoadNum, Fx, Fy, Fz, Mx, My, Mz, 0)
                Else
                    R.Fx += Fx : R.Fy += Fy : R.Fz += Fz : R.Mx += Mx : R.My += My : R.Mz += Mz
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' The stored entry itself (changes to it are kept), or Nothing.
        ''' </summary>
        Public Function Find_Reactions(ByVal JointNum As Integer, ByVal LoadNum As Integer, ByVal Iteration As Integer) As clsReactions
            For Each R As clsReactions In List
                If R.JointNum = JointNum And R.LoadNum = LoadNum And R.Iteration = Iteration Then Return R
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The highest iteration stored for the joint and load, -1 if there is none.
        ''' </summary>
        Public Function Max_Iterations(ByVal JointNum As Integer, ByVal LoadNum As Integer) As Integer
            Dim Max As Integer = -1
            For Each R As clsReactions In List
                If R.JointNum = JointNum And R.LoadNum = LoadNum And R.Iteration > Max Then Max = R.Iteration
            Next
            Return Max
        End Function

        Public Function Clone() As clsReactions_Collection
            Dim X As New clsReactions_Collection
            For Each R As clsReactions In List
                X.List.Add(R.Clone)
            Next
            Return X
        End Function
    End Class

    ''' <summary>
    ''' The forces at one end of a member, in member axes: Fx axial, Fy and Fz shears, Mx torsion,
    ''' My and Mz bending.
    ''' </summary>
    Public Class clsMembEndForce
        Public Property MembNum As Integer
        Public Property EndNum As Integer
        Public Property LoadNum As Integer
        Public Property Iteration As Integer
        Public Property Fx As Double
        Public Property Fy As Double
        Public Property Fz As Double
        Public Property Mx As Double
        Public Property My As Double
        Public Property Mz As Double

        Public Function Clone() As clsMembEndForce
            Return DirectCast(Me.MemberwiseClone, clsMembEndForce)
        End Function
    End Class

    ''' <summary>
    ''' Member end forces keyed by member number, end (1 = start, 2 = end), load number and
    ''' iteration.
    ''' </summary>
    Public Class clsMembEndForce_Collection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsMembEndForce
            Get
                Return DirectCast(List.Item(Index), clsMembEndForce)
            End Get
        End Property

        ''' <summary>
        ''' Sets all six forces of the entry, adding it if it is new.
        ''' </summary>
        Public Sub AddAllForces(ByVal MembNum As Integer, ByVal EndNum As Integer, ByVal LoadNum As Integer, ByVal Fx As Double, ByVal Fy As Double, ByVal Fz As Double,
                                ByVal Mx As Double, ByVal My As Double, ByVal Mz As Double, ByVal Iteration As Integer)
            Dim F As clsMembEndForce = Entry(MembNum, EndNum, LoadNum, Iteration)
            F.Fx = Fx : F.Fy = Fy : F.Fz = Fz : F.Mx = Mx : F.My = My : F.Mz = Mz
        End Sub

        ''' <summary>
        ''' Adds the six forces to the entry, which starts at zero if it is new.
        ''' </summary>
        Public Sub AddToForces(ByVal MembNum As Integer, ByVal EndNum As Integer, ByVal LoadNum As Integer, ByVal Fx As Double, ByVal Fy As Double, ByVal Fz As Double,
                               ByVal Mx As Double, ByVal My As Double, ByVal Mz As Double, ByVal Iteration As Integer)
            Dim F As clsMembEndForce = Entry(MembNum, EndNum, LoadNum, Iteration)
            F.Fx += Fx : F.Fy += Fy : F.Fz += Fz : F.Mx += Mx : F.My += My : F.Mz += Mz
        End Sub

        Private Function Entry(ByVal MembNum As Integer, ByVal EndNum As Integer, ByVal LoadNum As Integer, ByVal Iteration As Integer) As clsMembEndForce
            Dim F As clsMembEndForce = GetForces(MembNum, EndNum, LoadNum, Iteration)
            If F Is Nothing Then
                F = New clsMembEndForce With {.MembNum = MembNum, .EndNum = EndNum, .LoadNum = LoadNum, .Iteration = Iteration}
                List.Add(F)
            End If
            Return F
        End Function

        ''' <summary>
        ''' The stored entry itself (changes to it are kept), or Nothing.
        ''' </summary>
        Public Function GetForces(ByVal MembNum As Integer, ByVal EndNum As Integer, ByVal LoadNum As Integer, ByVal Iteration As Integer) As clsMembEndForce
            For Each F As clsMembEndForce In List
                If F.MembNum = MembNum And F.EndNum = EndNum And F.LoadNum = LoadNum And F.Iteration = Iteration Then Return F
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' One component of one end's forces. Example: GetForce(7, 1, EndsOfElement.AxialForce,
        ''' ResultsStorage.StartForce, 0) is the Fx at the start of member 7 for load 1.
        ''' </summary>
        Public Function GetForce(ByVal MembNum As Integer, ByVal LoadNum As Integer, ByVal Component As EndsOfElement,
                                 ByVal Location As ResultsStorage, ByVal Iteration As Integer) As Double
            Try
                Dim F As clsMembEndForce = GetForces(MembNum, Location, LoadNum, Iteration)
                Select Case Component
                    Case EndsOfElement.AxialForce : Return F.Fx
                    Case EndsOfElement.ShearY : Return F.Fy
                    Case EndsOfElement.ShearZ : Return F.Fz
                    Case EndsOfElement.Torsion : Return F.Mx
                    Case EndsOfElement.MomentY : Return F.My
                    Case Else : Return F.Mz
                End Select
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The highest iteration stored, 0 for an empty collection.
        ''' </summary>
        Public Function Max_Iterations() As Integer
            Dim Max As Integer = 0
            For Each F As clsMembEndForce In List
                If F.Iteration > Max Then Max = F.Iteration
            Next
            Return Max
        End Function

        Public Function Clone() As clsMembEndForce_Collection
            Dim X As New clsMembEndForce_Collection
            For Each F As clsMembEndForce In List
                X.List.Add(F.Clone)
            Next
            Return X
        End Function
    End Class

    ''' <summary>
    ''' The forces of one load step; clsLoadCase only creates and copies it.
    ''' </summary>
    Public Class clsForces
        Public Function Clone() As clsForces
            Return DirectCast(Me.MemberwiseClone, clsForces)
        End Function
    End Class

    Public Class clsForces_Collection
        Inherits CollectionBase

        Public Function Clone() As clsForces_Collection
            Dim X As New clsForces_Collection
            For Each F As clsForces In List
                X.List.Add(F.Clone)
            Next
            Return X
        End Function
    End Class

    ''' <summary>
    ''' One joint deflection: DOF 1 to 6 (X, Y, Z, rotations about X, Y, Z), in inches or radians.
    ''' </summary>
    Public Class clsJointDefl
        Public Property JointNum As Integer
        Public Property DOF As Integer
        Public Property LoadNum As Integer
        Public Property Iteration As Integer
        Public Property Value As Double

        Public Function Clone() As clsJointDefl
            Return DirectCast(Me.MemberwiseClone, clsJointDefl)
        End Function
    End Class

    Public Class clsJointDefl_Collection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsJointDefl
            Get
                Return DirectCast(List.Item(Index), clsJointDefl)
            End Get
        End Property

        Public Sub Add(ByVal JointNum As Integer, ByVal DOF As Integer, ByVal LoadNum As Integer, ByVal Iteration As Integer, ByVal Value As Double)
            List.Add(New clsJointDefl With {.JointNum = JointNum, .DOF = DOF, .LoadNum = LoadNum, .Iteration = Iteration, .Value = Value})
        End Sub

        Public Function Clone() As clsJointDefl_Collection
            Dim X As New clsJointDefl_Collection
            For Each D As clsJointDefl In List
                X.List.Add(D.Clone)
            Next
            Return X
        End Function
    End Class

    ''' <summary>
    ''' One natural mode: Frequency in Hz, Period in s, and the mode shape at each riser element
    ''' elevation.
    ''' </summary>
    Public Class clsDynMode
        Public Property ModeNum As Integer
        Public Property Frequency As Double
        Public Property Period As Double
        Public Property NormalizedModeShapeList As New ArrayList

        Public Function Clone() As clsDynMode
            Dim X As clsDynMode = DirectCast(Me.MemberwiseClone, clsDynMode)
            X.NormalizedModeShapeList = DirectCast(NormalizedModeShapeList.Clone, ArrayList)
            Return X
        End Function
    End Class

    Public Class clsDynMode_Collection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsDynMode
            Get
                Return DirectCast(List.Item(Index), clsDynMode)
            End Get
        End Property

        ''' <summary>
        ''' Stores a mode. Freq is the solved frequency; NF_Override, when above 0, is a natural
        ''' frequency given in its place. X, Y and Z hold each joint's translations, in the order
        ''' of Joints. The shape has one value per riser element, at the joint on the riser axis at
        ''' its Elev: the horizontal (X, Z) translation taken along the direction of the largest
        ''' one, divided by that largest one, so it runs from -1 to 1. An element with no joint at
        ''' its Elev gets 0.
        ''' </summary>
        Public Sub AddMode(ByVal ModeNum As Integer, ByVal Config As clsConfig, ByVal Freq As Single, ByVal NF_Override As Double,
                           ByVal X As ArrayList, ByVal Y As ArrayList, ByVal Z As ArrayList,
                           ByVal Joints As clsJoint_Collection, ByVal Members As clsMemb_Collection,
                           ByVal Masses As clsMembJointLoad_Collection, ByVal RisElems As clsRisElem_Collection,
                           ByVal RisMasses As clsRisMembJointLoad_Collection)
            Try
                Dim Mode As New clsDynMode
                Mode.ModeNum = ModeNum
                Mode.Frequency = If(NF_Override > 0, NF_Override, Freq)
                Mode.Period = 1 / Mode.Frequency

                Dim Max As Double = 0
                Dim DirX As Double = 0
                Dim DirZ As Double = 0
                For i As Integer = 0 To Joints.Count - 1
                    Dim H As Double = Math.Sqrt(CDbl(X(i)) ^ 2 + CDbl(Z(i)) ^ 2)
                    If H > Max Then
                        Max = H
                        DirX = X(i) / H
                        DirZ = Z(i) / H
                    End If
                Next i

                For Each R As clsRisElem In RisElems
                    Dim Shape As Double = 0
                    Dim JtNum As Integer = Joints.FindJointNum(0, R.Elev, 0)
                    If JtNum <> 0 And Max > 0 Then
                        Dim i As Integer = Joints.FindIndex(JtNum)
                        Shape = (X(i) * DirX + Z(i) * DirZ) / Max
                    End If
                    Mode.NormalizedModeShapeList.Add(Shape)
                Next
                List.Add(Mode)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' True if a stored mode has this frequency, within 0.01 %.
        ''' </summary>
        Public Function MatchFreq(ByVal Freq As Single) As Boolean
            For Each Mode As clsDynMode In List
                If Math.Abs(Mode.Frequency - Freq) <= 0.0001 * Math.Abs(Freq) Then Return True
            Next
            Return False
        End Function

        Public Function Clone() As clsDynMode_Collection
            Dim X As New clsDynMode_Collection
            For Each Mode As clsDynMode In List
                X.List.Add(Mode.Clone)
            Next
            Return X
        End Function
    End Class

End Module
