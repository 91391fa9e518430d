' Builds and solves a 3-D frame finite-element model with six degrees of freedom per joint, then
' turns the results into member end forces, support reactions, natural-frequency modes and report
' tables. A clsRisFEA instance holds the joints, members, restraints, masses and load matrix.
' Masses are first gathered onto joints and members. GlobStiffMatrix then assembles global
' stiffness and mass member by member, and Setup_Matricies copies both and imposes the restraints
' on the copies. Solve_Linear solves the restrained system for every load column and hands the
' deflections to Calc_MembForces_Reactions, while Solve_Modes runs an eigen-analysis on the same
' restrained matrices. clsRisFEA_Collection keeps several analyses, selects the one with the
' lowest frequency or period and builds summary tables across all of them.
Option Explicit On
Imports RallaVik.ValretroFunctions
Imports RallaVik.ValretroGeneral
Imports Bluebit.MatrixLibrary
Imports System.Windows.Forms

Public Module Valretro_RisFEA
    ''' <summary>
    ''' Holds one analysis model and its results. The global DOF for joint position n and component
    ''' c (1 = Fx through 6 = Mz) is row 6n + c - 1 in every matrix and vector here, so KGlob,
    ''' MGlob, Loads and Defl all share 6 * Joints.Count rows.
    ''' </summary>
    Public Class clsRisFEA
        Private _Config As New clsConfig
        ''' <summary>
        ''' _RisElems and _RisMasses carry the riser description; Summary_Mode reads the RisElems
        ''' elevations and Solve_Modes passes both collections on to DynModes.AddMode.
        ''' </summary>
        Private _RisElems As New clsRisElem_Collection
        Private _RisMasses As New clsRisMembJointLoad_Collection
        ''' <summary>
        ''' Filled by Solve_Modes, which clears it first; read by Summary_Mode and by the
        ''' collection's frequency summary and min-frequency and min-period selectors.
        ''' </summary>
        Private _DynModes As New clsDynMode_Collection
        Private _RisStiffRings As New clsRiserStiffeningRing_Collection
        Private _Baseplate As New clsBaseplate
        Private _Cones As New clsCone_Collection
        Private _StrucFlanges As New clsStrucFlange_Collection
        ''' <summary>
        ''' _GuySys and _GuyTensions feed Apply_Cable_Preload_Forces, which walks every guy set and
        ''' reads the last stored tension for each guy.
        ''' </summary>
        Private _GuySys As New clsGuySys
        Private _GuyTensions As New clsGuyTension_Collection


        ''' <summary>
        ''' Total weight handed in through SetAll or Set_Riser_Classes; GlobStiffMatrix keeps its
        ''' own local weight sum and does not change this value.
        ''' </summary>
        Private _Wt As Double
        Private _COG As Double   '--Center of Gravity-- from Ground

        Private _RefElevs As New clsRefElevs

        ''' <summary>
        ''' Assembled global stiffness and mass of the free structure, before any support is
        ''' applied; GlobStiffMatrix resizes both to 6 * Joints.Count square.
        ''' </summary>
        Private _Kglob As New Matrix
        Private _Mglob As New Matrix
        ''' <summary>
        ''' Copies of the two matrices above in which every restrained DOF has its row and column
        ''' zeroed and a 1 on the diagonal; both the static solve and the eigen-analysis work on
        ''' these.
        ''' </summary>
        Private _KglobBC As New Matrix
        Private _MglobBC As New Matrix
        ''' <summary>
        ''' One row per DOF and one column per load case; _LoadsBC is a copy with the restrained
        ''' rows zeroed, used as the right-hand side of the solve.
        ''' </summary>
        Private _Loads As New Matrix
        Private _LoadsBC As New Matrix
        ''' <summary>
        ''' Receives KGlobBC^-1 * LoadsBC, so column i holds the joint displacements for load number
        ''' i + 1, in the same row layout as the loads.
        ''' </summary>
        Private _Defl As New Matrix
        ''' <summary>
        ''' Results written by Calc_MembForces_Reactions: end forces keyed by member, end, load and
        ''' iteration, and reactions keyed by restrained joint, load and iteration.
        ''' </summary>
        Private _MemberEndForces As New clsMembEndForce_Collection
        Private _Reactions As New clsReactions_Collection
        Private _LoadInfo As New clsLoadInfo_Collection

        '------------------Used by Load Case Types: Case 1
        Public JointDefl As New clsJointDefl_Collection()            'stores the calculated joint deflections for Case 1 iterations
        Public JointDefl_Step As New clsJointDefl_Collection()       'used to accumulate all of the joint deflections for Case 1 iterations
        Public MembEndForce_Step As New clsForces_Collection()       'used to accumulate all of the internal joint forces from P-del effects
        Public MembStartForce_Step As New clsForces_Collection()     'used to accumulate all of the internal joint forces from P-del effects
        Public Reactions_Step As New clsReactions_Collection()       'used to accumulate the reactions for Load Case Type = 1

#Region "Get/Set"
        ''' <summary>
        ''' The order of Joints fixes the DOF numbering: FindIndex turns a joint number into the
        ''' position that MatrixRow and the assembly loops use.
        ''' </summary>
        Public Property Joints As New clsJoint_Collection
        Public Property Members As New clsMemb_Collection
        ''' <summary>
        ''' Entries whose LoadingType string selects joint or member mass; read only by
        ''' Apply_Masses_to_MembJoints and passed to AddMode, and not set by either SetAll overload.
        ''' </summary>
        Public Property Masses As New clsMembJointLoad_Collection
        ''' <summary>
        ''' Each restraint flags which of the six DOFs at a joint are fixed; Setup_Matricies and
        ''' both reaction routines walk this list in the same order.
        ''' </summary>
        Public Property Restraints As New clsJointRestraint_Collection
        Public Property KGlob() As Matrix
            Get
                Return _Kglob
            End Get
            Set(value As Matrix)
                _Kglob = value
            End Set
        End Property

        Public Property KGlobBC() As Matrix
            Get
                Return _KglobBC
            End Get
            Set(value As Matrix)
                _KglobBC = value
            End Set
        End Property

        Public Property MGlob() As Matrix
            Get
                Return _Mglob
            End Get
            Set(value As Matrix)
                _Mglob = value
            End Set
        End Property

        Public Property MGlobBC() As Matrix
            Get
                Return _MglobBC
            End Get
            Set(value As Matrix)
                _MglobBC = value
            End Set
        End Property

        Public Property Loads() As Matrix
            Get
                Return _Loads
            End Get
            Set(value As Matrix)
                _Loads = value
            End Set
        End Property
        Public Property LoadsBC() As Matrix
            Get
                Return _LoadsBC
            End Get
            Set(value As Matrix)
                _LoadsBC = value
            End Set
        End Property

        Public Property Defl() As Matrix
            Get
                Return _Defl
            End Get
            Set(value As Matrix)
                _Defl = value
            End Set
        End Property

        Public Property Config() As clsConfig
            Get
                Return _Config
            End Get
            Set(value As clsConfig)
                _Config = value
            End Set
        End Property
        Public Property RisElems() As clsRisElem_Collection
            Get
                Return _RisElems
            End Get
            Set(value As clsRisElem_Collection)
                _RisElems = value
            End Set
        End Property
        Public Property RisMasses() As clsRisMembJointLoad_Collection
            Get
                Return _RisMasses
            End Get
            Set(value As clsRisMembJointLoad_Collection)
                _RisMasses = value
            End Set
        End Property
        Public Property DynModes() As clsDynMode_Collection
            Get
                Return _DynModes
            End Get
            Set(value As clsDynMode_Collection)
                _DynModes = value
            End Set
        End Property

        Public Property MemberEndForces() As clsMembEndForce_Collection
            Get
                Return _MemberEndForces
            End Get
            Set(value As clsMembEndForce_Collection)
                _MemberEndForces = value
            End Set
        End Property
        Public Property Reactions() As clsReactions_Collection
            Get
                Return _Reactions
            End Get
            Set(value As clsReactions_Collection)
                _Reactions = value
            End Set
        End Property

        Public Property LoadInfo() As clsLoadInfo_Collection
            Get
                Return _LoadInfo
            End Get
            Set(value As clsLoadInfo_Collection)
                _LoadInfo = value
            End Set
        End Property

        Public Property RisStiffRings() As clsRiserStiffeningRing_Collection
            Get
                Return _RisStiffRings
            End Get
            Set(value As clsRiserStiffeningRing_Collection)
                _RisStiffRings = value
            End Set
        End Property

        Public Property Baseplate() As clsBaseplate
            Get
                Return _Baseplate
            End Get
            Set(value As clsBaseplate)
                _Baseplate = value
            End Set
        End Property
        Public Property Cones() As clsCone_Collection
            Get
                Return _Cones
            End Get
            Set(value As clsCone_Collection)
                _Cones = value
            End Set
        End Property
        Public Property StrucFlanges() As clsStrucFlange_Collection
            Get
                Return _StrucFlanges
            End Get
            Set(value As clsStrucFlange_Collection)
                _StrucFlanges = value
            End Set
        End Property


        Public Property GuySys() As clsGuySys
            Get
                Return _GuySys
            End Get
            Set(value As clsGuySys)
                _GuySys = value
            End Set
        End Property
        Public Property GuyTensions() As clsGuyTension_Collection
            Get
                Return _GuyTensions
            End Get
            Set(value As clsGuyTension_Collection)
                _GuyTensions = value
            End Set
        End Property
        Public Property Wt() As Double
            Get
                Return _Wt
            End Get
            Set(value As Double)
                _Wt = value
            End Set
        End Property

        Public Property COG() As Double
            Get
                Return _COG
            End Get
            Set(value As Double)
                _COG = value
            End Set
        End Property

        Public Property RefElevs() As clsRefElevs
            Get
                Return _RefElevs
            End Get
            Set(value As clsRefElevs)
                _RefElevs = value
            End Set
        End Property

#End Region
        ''' <summary>
        ''' Stores the parts that a linear or modal solve needs. Masses, Config and the riser parts
        ''' other than RisElems and RisMasses are left as they were, so they must be set separately
        ''' before Apply_Masses_to_MembJoints or Solve_Modes relies on them.
        ''' </summary>
        Public Sub SetAll(_Joints As clsJoint_Collection, _Members As clsMemb_Collection,
                          _Restraints As clsJointRestraint_Collection, _Loads As Matrix, _RisElems As clsRisElem_Collection, _RisMasses As clsRisMembJointLoad_Collection, _Wt As Double, _COG As Double)
            Me.Joints = _Joints
            Me.Members = _Members
            Me.Restraints = _Restraints
            Me.Loads = _Loads
            Me.RisElems = _RisElems
            Me.RisMasses = _RisMasses
            Me.Wt = _Wt
            Me.COG = _COG
        End Sub
        ''' <summary>
        ''' Same as the overload above, except that RisElems and RisMasses are replaced with new
        ''' empty collections, so any riser data held before is dropped.
        ''' </summary>
        Public Sub SetAll(_Joints As clsJoint_Collection, _Members As clsMemb_Collection,
                          _Restraints As clsJointRestraint_Collection, _Loads As Matrix, _Wt As Double, _COG As Double)
            Me.Joints = _Joints
            Me.Members = _Members
            Me.Restraints = _Restraints
            Me.Loads = _Loads
            Me.Wt = _Wt
            Me.COG = _COG
            Me.RisElems = New clsRisElem_Collection
            Me.RisMasses = New clsRisMembJointLoad_Collection
        End Sub
        ''' <summary>
        ''' Builds a separate clsRisFEA by calling Clone on every collection, matrix and riser part,
        ''' including the solved results and the Case 1 step collections. FEA_MinFreq and
        ''' FEA_MinPeriod return such clones, so the caller receives a different object from the
        ''' entry held in the list.
        ''' </summary>
        Public Function Clone() As clsRisFEA
            Dim X As New clsRisFEA
            With X
                .Joints = Me.Joints.Clone
                .Members = Me.Members.Clone
                .Masses = Me.Masses.Clone
                .Restraints = Me.Restraints.Clone
                .Config = Me.Config.Clone
                .RisElems = Me.RisElems.Clone
                .RisMasses = Me.RisMasses.Clone
                .DynModes = Me.DynModes.Clone
                .RisStiffRings = Me.RisStiffRings.Clone
                .Baseplate = Me.Baseplate.Clone
                .Cones = Me.Cones.Clone
                .StrucFlanges = Me.StrucFlanges.Clone
                .GuySys = Me.GuySys.Clone
                .GuyTensions = Me.GuyTensions.Clone
                ' Wt and COG are Double values and are assigned directly rather than cloned.
                .Wt = Me.Wt
                .COG = Me.COG
                .RefElevs = Me.RefElevs.Clone

                .KGlob = Me.KGlob.Clone
                .MGlob = Me.MGlob.Clone
                .KGlobBC = Me.KGlobBC.Clone
                .MGlobBC = Me.MGlobBC.Clone
                .Loads = Me.Loads.Clone      'this gets the Loads here
                .LoadsBC = Me.LoadsBC.Clone
                .Defl = Me.Defl.Clone
                .MemberEndForces = Me.MemberEndForces.Clone
                .Reactions = Me.Reactions.Clone
                .LoadInfo = Me.LoadInfo.Clone

                'Used by Load Case Types: Case 1
                .JointDefl = Me.JointDefl.Clone()       'stores the calculated joint deflections for Case 1 iterations
                .JointDefl_Step = Me.JointDefl_Step.Clone()       'used to accumulate all of the joint deflections for Case 1 iterations
                .MembEndForce_Step = Me.MembEndForce_Step.Clone()       'used to accumulate all of the internal joint forces from P-del effects
                .MembStartForce_Step = Me.MembStartForce_Step.Clone()       'used to accumulate all of the internal joint forces from P-del effects
                .Reactions_Step = Me.Reactions_Step.Clone()

            End With
            Clone = X
        End Function

        ''' <summary>
        ''' Replaces only RisMasses and RisElems; the joints, members, loads and results already
        ''' held are not touched.
        ''' </summary>
        Public Sub PassParams(ByVal RisMasses1 As clsRisMembJointLoad_Collection, ByVal RisElems1 As clsRisElem_Collection)
            '---------------------------------------------------------
            'Purpose:  This routine passes parameters between modules
            '          it was used mainly because I didn't have a good
            '          way to pass parameters between modules
            '---------------------------------------------------------
            RisMasses = RisMasses1
            RisElems = RisElems1

        End Sub
        ''' <summary>
        ''' Sets the riser description parts, Config, Wt, COG and RefElevs in one call. It leaves
        ''' Joints, Members, Restraints and Loads alone, so it is used alongside SetAll rather than
        ''' in its place.
        ''' </summary>
        Public Sub Set_Riser_Classes(ByVal _Baseplate As clsBaseplate, _RisElems As clsRisElem_Collection, _RisMasses As clsRisMembJointLoad_Collection, _Config As clsConfig, _RisStiffRings As clsRiserStiffeningRing_Collection,
                                     _Cones As clsCone_Collection, _StrucFlanges As clsStrucFlange_Collection, _Wt As Double, _COG As Double, _RefElevs As clsRefElevs)

            Me.Baseplate = _Baseplate
            Me.RisElems = _RisElems
            Me.RisMasses = _RisMasses
            Me.Config = _Config
            Me.RisStiffRings = _RisStiffRings
            Me.Cones = _Cones
            Me.StrucFlanges = _StrucFlanges
            Me.Wt = _Wt
            Me.COG = _COG
            Me.RefElevs = _RefElevs
        End Sub
        ''' <summary>
        ''' Apply_Masses_to_MembJoints calls this first, so running that routine again rebuilds the
        ''' masses from the Masses list instead of adding to old totals.
        ''' </summary>
        Sub Clear_Masses_On_MembJoints()
            '-------------------------------------------------------------------
            'Purpose:   This module clears the masses on the member joints
            '           This sets the transmitted masses at all member joints to zero
            '--------------------------------------------------------------------
            Try
                Dim i As Integer
                Dim Joint As clsJoint
                For i = 0 To Joints.Count - 1
                    Joint = Joints.Item(i)
                    Joint.Mass = 0
                Next i

                For Each Memb As clsMemb In Members
                    Memb.Mass = 0
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Makes two passes over Masses. The first adds each "Joint Load" entry's Load to the joint
        ''' with that number, and the second adds Length * Load to the member for each "Member
        ''' Uniform Load" entry. Entries with any other LoadingType string are ignored, the strings
        ''' must match exactly, and several entries for the same joint or member add up.
        ''' </summary>
        Sub Apply_Masses_to_MembJoints()
            'Purpose:  Use this code to apply the Joint Masses to the membsers
            'This assigns Member Load Masses for the Gravity Analysis
            Try
                Dim JtI, i As Integer
                Dim JointMass As clsMembJointLoad
                Dim Jt As clsJoint

                ' Zeroing first makes the resulting masses depend only on the current Masses list.
                Call Clear_Masses_On_MembJoints()


                For i = 0 To Masses.Count - 1
                    JointMass = Masses.Item(i)
                    If JointMass.LoadingType = "Joint Load" Then
                        JtI = JointMass.Number
                        ' Number holds a joint number, not a position; FindIndex converts it
                        ' before Item is read.
                        Jt = Joints.Item(Joints.FindIndex(JtI))
                        Jt.Mass = Jt.Mass + JointMass.Load
                    End If
                    JointMass = Nothing
                Next i
                For i = 0 To Masses.Count - 1
                    With Masses.Item(i)
                        If .LoadingType = "Member Uniform Load" Then

                            Dim MembIndex As Integer = Members.FindIndex(.Number)
                            Dim Memb As clsMemb = Members.Item(MembIndex)
                            Dim InstJointStart As clsJoint = Joints.FindInst(Memb.JointStart)
                            Dim InstJointEnd As clsJoint = Joints.FindInst(Memb.JointEnd)
                            ' A mass per unit length becomes a total member mass; for example,
                            ' Length 120 and Load 0.5 add 60 to Memb.Mass.
                            Memb.Mass = Memb.Mass + Memb.Length * .Load
                        End If
                    End With
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Fills K_Glob and M_Glob for the whole structure, after resizing and clearing them, so
        ''' earlier contents are lost. For each member it takes the 12 x 12 local stiffness and a 12
        ''' x 12 local mass built from the member's share of mass. It condenses out any force
        ''' releases, rotates both matrices into global axes with the direction-cosine block matrix,
        ''' and then condenses out any moment releases. Finally it adds the four 6 x 6 blocks into
        ''' the rows and columns of the member's two joints.
        ''' </summary>
        Private Sub GlobStiffMatrix(ByRef K_Glob As Matrix, ByRef M_Glob As Matrix)

            '============================================================================
            'Takes the local stiffness matricies and creates the global structure matricies
            '============================================================================
            Try
                Dim RowNo, Cnt As Integer
                Dim GlobRow, GlobCol As Long

                ' Release(r, 1) is the 1-based local DOF being released and Release(r, 2) is the
                ' 1-based slot near the end of the matrix that it is swapped into. Rows 1 to 4 are
                ' used, one for each possible release in a pass.
                Dim Release(4, 2) As Long
                Dim relCount, NumMomRel As Integer
                Dim JtIdx1, JtIdx2, Cnt2, RelCol As Short
                Dim K_row_release As New Matrix(12, 12)    'local stiffness matrix
                Dim mu As New Matrix(12, 12)
                Dim Mass_matrix As New Matrix(12, 12)
                Dim ColSwap As New Matrix(12, 12)
                Dim RowSwap As New Matrix(12, 12)
                Dim interface_m As New Matrix(12, 12)
                Dim A_col As New Matrix(12, 12)
                Dim M_cols_localmass As New Matrix(12, 12)
                Dim interface_k1 As New Matrix(12, 12)
                Dim m_rel As New Matrix(12, 12)
                Dim K1 As New Matrix
                Dim K2 As New Matrix
                Dim k3 As New Matrix
                Dim k4 As New Matrix
                Dim K5 As New Matrix
                Dim K6 As New Matrix
                Dim K7 As New Matrix
                Dim K8 As New Matrix
                ' Six DOFs per joint: three translations followed by three rotations.
                Dim NumJts As Integer = Joints.Count * 6

                K_Glob.Resize(NumJts, NumJts)
                M_Glob.Resize(NumJts, NumJts)
                K_Glob.Clear()
                M_Glob.Clear()
                Mass_matrix.Clear()
                K_row_release.Clear()
                mu.Clear()
                ColSwap.Clear()
                interface_m.Clear()
                A_col.Clear()
                M_cols_localmass.Clear()
                interface_k1.Clear()
                m_rel.Clear()
                NumMomRel = 0

                ' This local Wt hides the Wt property. It totals the weight counted into the mass
                ' matrices, but the property itself keeps its value.
                Dim Wt As Double = 0.0
                For MembIdx As Integer = 0 To Members.Count - 1
                    Dim Mb As clsMemb = Members.Item(MembIdx)
                    Dim JtStart As clsJoint = Joints.FindInst(Mb.JointStart)
                    Dim JtEnd As clsJoint = Joints.FindInst(Mb.JointEnd)
                    ' J1Num and J2Num are positions in Joints, and they decide where this member's
                    ' blocks land in the global matrices.
                    Dim J1Num As Integer = Joints.FindIndex(JtStart.Num)
                    Dim J2Num As Integer = Joints.FindIndex(JtEnd.Num)

                    With Mb
                        'gets the local stiffness matrix in global coordinates
                        K_row_release = Mb.Local_Stiff_Matrix

                        M_cols_localmass.Clear()                  'set all to "0"

                        '=======================================================================
                        'the joint masses are shared between the members connected to the joint
                        Dim j_mass As Double = JtStart.Mass / Members.NumMembsConnectedToJoint(JtStart.Num, True, True)
                        ' j_mass above and m_s here divide each joint's mass by the member count
                        ' that NumMembsConnectedToJoint returns for that joint. For example, a
                        ' joint mass of 300 shared by three members gives 100 to each member.
                        Dim m_s As Double = JtEnd.Mass / Members.NumMembsConnectedToJoint(JtEnd.Num, True, True)
                        Dim Num_efix As Double = j_mass + m_s + Mb.Mass
                        Wt = Wt + Num_efix
                        ' The member's weight share is divided by 386.4 before Local_Mass_Matrix
                        ' receives it; a total of 772.8 becomes 2.0.
                        Dim m_e As Double = Num_efix / (386.4)
                        '===================================================================
                        M_cols_localmass = .Local_Mass_Matrix(m_e)

                        ' interface_m is block diagonal. It repeats the 3 x 3 matrix A1..A9 (row
                        ' by row) for start translations, start rotations, end translations and
                        ' end rotations. A_col is its transpose, so A_col * k * interface_m
                        ' rotates a local matrix into global axes.
                        interface_m.Clear()
                        interface_m(0, 0) = Mb.A1
                        interface_m(0, 1) = Mb.A2
                        interface_m(0, 2) = Mb.A3
                        interface_m(1, 0) = Mb.A4
                        interface_m(1, 1) = Mb.A5
                        interface_m(1, 2) = Mb.A6
                        interface_m(2, 0) = Mb.A7
                        interface_m(2, 1) = Mb.A8
                        interface_m(2, 2) = Mb.A9

                        interface_m(3, 3) = Mb.A1
                        interface_m(3, 4) = Mb.A2
                        interface_m(3, 5) = Mb.A3
                        interface_m(4, 3) = Mb.A4
                        interface_m(4, 4) = Mb.A5
                        interface_m(4, 5) = Mb.A6
                        interface_m(5, 3) = Mb.A7
                        interface_m(5, 4) = Mb.A8
                        interface_m(5, 5) = Mb.A9

                        interface_m(6, 6) = Mb.A1
                        interface_m(6, 7) = Mb.A2
                        interface_m(6, 8) = Mb.A3
                        interface_m(7, 6) = Mb.A4
                        interface_m(7, 7) = Mb.A5
                        interface_m(7, 8) = Mb.A6
                        interface_m(8, 6) = Mb.A7
                        interface_m(8, 7) = Mb.A8
                        interface_m(8, 8) = Mb.A9

                        interface_m(9, 9) = Mb.A1
                        interface_m(9, 10) = Mb.A2
                        interface_m(9, 11) = Mb.A3
                        interface_m(10, 9) = Mb.A4
                        interface_m(10, 10) = Mb.A5
                        interface_m(10, 11) = Mb.A6
                        interface_m(11, 9) = Mb.A7
                        interface_m(11, 10) = Mb.A8
                        interface_m(11, 11) = Mb.A9

                        A_col.Clear()
                        m_rel.Clear()
                        mu.Clear()
                        Mass_matrix.Clear()
                        A_col = interface_m.Transpose()

                        ' Force releases (shear in local y or z at either end) are condensed out
                        ' of the local stiffness and mass before the rotation. Each released DOF
                        ' is recorded with a slot counted down from 12, checked in the order
                        ' FzRelEnd (DOF 9), FyRelEnd (8), FzRelStart (3), FyRelStart (2). Example:
                        ' FzRelEnd together with FyRelStart gives the pairs (9, 12) and (2, 11).
                        If Mb.FyRelStart = True Or Mb.FzRelStart = True Or Mb.FyRelEnd = True Or Mb.FzRelEnd = True Then
                            relCount = 0
                            RelCol = 12

                            If Mb.FzRelEnd = True Then
                                relCount = relCount + 1
                                Release(relCount, 1) = 9
                                Release(relCount, 2) = RelCol
                                RelCol = RelCol - 1
                            End If

                            If Mb.FyRelEnd = True Then
                                relCount = relCount + 1
                                Release(relCount, 1) = 8
                                Release(relCount, 2) = RelCol
                                RelCol = RelCol - 1
                            End If

                            If Mb.FzRelStart = True Then
                                relCount = relCount + 1
                                Release(relCount, 1) = 3
                                Release(relCount, 2) = RelCol
                                RelCol = RelCol - 1
                            End If

                            If Mb.FyRelStart = True Then
                                relCount = relCount + 1
                                Release(relCount, 1) = 2
                                Release(relCount, 2) = RelCol
                                RelCol = RelCol - 1
                            End If

                            'k_swap gets K_row_release
                            ColSwap = K_row_release.Clone
                            'm_swap gets M_cols_localmass
                            RowSwap = M_cols_localmass.Clone
                            'moves the released degrees of freedom to the end of the matrices
                            For Cnt = 1 To relCount
                                ' Release holds 1-based indexes, which are made 0-based here.
                                ' Swapping both the row and the column of each pair moves every
                                ' released DOF into the last relCount positions of both matrices.
                                ColSwap.SwapCols(Release(Cnt, 1) - 1, Release(Cnt, 2) - 1)
                                ColSwap.SwapRows(Release(Cnt, 1) - 1, Release(Cnt, 2) - 1)
                                RowSwap.SwapCols(Release(Cnt, 1) - 1, Release(Cnt, 2) - 1)
                                RowSwap.SwapRows(Release(Cnt, 1) - 1, Release(Cnt, 2) - 1)
                            Next Cnt

                            ' The swapped matrices are split into kept (first 12 - relCount) and
                            ' released (last relCount) parts: K1/K5 kept-kept, K2/K6
                            ' kept-released, k3/K7 released-kept and k4/K8 released-released, with
                            ' K1..k4 from stiffness and K5..K8 from mass. With one release, K1 is
                            ' 11 x 11, K2 is 11 x 1, k3 is 1 x 11 and k4 is 1 x 1.
                            K1.Rows = 12 - relCount
                            K1.Cols = 12 - relCount

                            K5.Rows = 12 - relCount
                            K5.Cols = 12 - relCount

                            For Cnt = 1 To 12 - relCount
                                For Cnt2 = 1 To 12 - relCount
                                    K1(Cnt - 1, Cnt2 - 1) = ColSwap(Cnt - 1, Cnt2 - 1)
                                    K5(Cnt - 1, Cnt2 - 1) = RowSwap(Cnt - 1, Cnt2 - 1)
                                Next Cnt2
                            Next Cnt

                            K2.Rows = 12 - relCount
                            K2.Cols = relCount

                            K6.Rows = 12 - relCount
                            K6.Cols = relCount

                            For Cnt = 1 To 12 - relCount
                                For Cnt2 = (12 - relCount + 1) To 12
                                    K2(Cnt - 1, Cnt2 - (12 - relCount) - 1) = ColSwap(Cnt - 1, Cnt2 - 1)
                                    K6(Cnt - 1, Cnt2 - (12 - relCount) - 1) = RowSwap(Cnt - 1, Cnt2 - 1)
                                Next Cnt2
                            Next Cnt

                            k3.Rows = relCount
                            k3.Cols = 12 - relCount

                            K7.Rows = relCount
                            K7.Cols = 12 - relCount

                            For Cnt = (12 - relCount + 1) To 12
                                For Cnt2 = 1 To 12 - relCount
                                    k3(Cnt - (12 - relCount) - 1, Cnt2 - 1) = ColSwap(Cnt - 1, Cnt2 - 1)
                                    K7(Cnt - (12 - relCount) - 1, Cnt2 - 1) = RowSwap(Cnt - 1, Cnt2 - 1)
                                Next Cnt2
                            Next Cnt

                            k4.Rows = relCount
                            k4.Cols = relCount
                            K8.Rows = relCount
                            K8.Cols = relCount

                            For Cnt = (12 - relCount + 1) To 12
                                For Cnt2 = (12 - relCount + 1) To 12
                                    k4(Cnt - (12 - relCount) - 1, Cnt2 - (12 - relCount) - 1) = ColSwap(Cnt - 1, Cnt2 - 1)
                                    K8(Cnt - (12 - relCount) - 1, Cnt2 - (12 - relCount) - 1) = RowSwap(Cnt - 1, Cnt2 - 1)
                                Next Cnt2
                            Next Cnt

                            'solve for K1
                            ColSwap = Matrix.Subtract(K1, K2.Times(k4.Inverse).Times(k3))

                            ' ColSwap above and RowSwap here are the statically condensed matrices
                            ' K1 - K2 k4^-1 k3 and K5 - K6 K8^-1 K7. They drop the released DOFs
                            ' but keep their effect on the remaining ones. k4 and K8 must be
                            ' invertible for this step.
                            RowSwap = Matrix.Subtract(K5, K6.Times(K8.Inverse).Times(K7))

                            ' The condensed matrices are set back to 12 x 12 so that the released
                            ' slots exist again for the swaps below, and so the assembly loops can
                            ' read a full 12 x 12 matrix.
                            ColSwap.Rows = 12
                            ColSwap.Cols = 12
                            RowSwap.Rows = 12
                            RowSwap.Cols = 12
                            'this inverts the swapped column locations.
                            'it corrects the matrix back to local coordinate system
                            For Cnt = 1 To relCount
                                ColSwap.SwapCols(Release(Cnt, 2) - 1, Release(Cnt, 1) - 1)
                                ColSwap.SwapRows(Release(Cnt, 2) - 1, Release(Cnt, 1) - 1)
                                RowSwap.SwapCols(Release(Cnt, 2) - 1, Release(Cnt, 1) - 1)
                                RowSwap.SwapRows(Release(Cnt, 2) - 1, Release(Cnt, 1) - 1)
                            Next Cnt
                            ' From here on, the member uses the condensed stiffness and mass
                            ' instead of the originals.
                            K_row_release = ColSwap
                            M_cols_localmass = RowSwap
                        End If

                        ' Rotation to global axes, A_col * (k * interface_m). mu becomes the
                        ' member stiffness and Mass_matrix its mass, both 12 x 12 in global axes.
                        mu = A_col.Times(K_row_release.Times(interface_m))
                        Mass_matrix = A_col.Times(M_cols_localmass.Times(interface_m))

                        ' Moment releases are condensed after the rotation, working directly on mu
                        ' and Mass_matrix. They are checked in the order MzRelEnd (DOF 12),
                        ' MyRelEnd (11), MzRelStart (6), MyRelStart (5), each taking the next slot
                        ' down. Example: MzRelStart with MyRelStart gives (6, 12) and (5, 11).
                        ' NumMomRel counts the members that have any moment release.
                        If Mb.MyRelStart = True Or Mb.MzRelStart = True Or Mb.MyRelEnd = True Or Mb.MzRelEnd = True Then
                            NumMomRel = NumMomRel + 1
                            relCount = 0
                            RelCol = 12

                            If Mb.MzRelEnd = True Then
                                relCount = relCount + 1
                                Release(relCount, 1) = 12
                                ' MzRelEnd is always checked first, so RelCol is still 12 here and
                                ' the recorded pair (12, 12) swaps that DOF with itself.
                                Release(relCount, 2) = 12
                                RelCol = RelCol - 1
                            End If
                            If Mb.MyRelEnd = True Then
                                relCount = relCount + 1
                                Release(relCount, 1) = 11
                                Release(relCount, 2) = RelCol
                                RelCol = RelCol - 1
                            End If
                            If Mb.MzRelStart = True Then
                                relCount = relCount + 1
                                Release(relCount, 1) = 6
                                Release(relCount, 2) = RelCol
                                RelCol = RelCol - 1
                            End If
                            If Mb.MyRelStart = True Then
                                relCount = relCount + 1
                                Release(relCount, 1) = 5
                                Release(relCount, 2) = RelCol
                                RelCol = RelCol - 1
                            End If

                            ColSwap = mu.Clone
                            RowSwap = Mass_matrix.Clone

                            For Cnt = 1 To relCount
                                ColSwap.SwapCols(Release(Cnt, 1) - 1, Release(Cnt, 2) - 1)
                                ColSwap.SwapRows(Release(Cnt, 1) - 1, Release(Cnt, 2) - 1)
                                RowSwap.SwapCols(Release(Cnt, 1) - 1, Release(Cnt, 2) - 1)
                                RowSwap.SwapRows(Release(Cnt, 1) - 1, Release(Cnt, 2) - 1)
                            Next Cnt

                            ' Same partition into kept and released blocks as for the force
                            ' releases, now applied to the global-axis stiffness and mass.
                            K1.Rows = 12 - relCount
                            K1.Cols = 12 - relCount

                            K5.Rows = 12 - relCount
                            K5.Cols = 12 - relCount

                            For Cnt = 1 To 12 - relCount
                                For Cnt2 = 1 To 12 - relCount
                                    K1(Cnt - 1, Cnt2 - 1) = ColSwap(Cnt - 1, Cnt2 - 1)
                                    K5(Cnt - 1, Cnt2 - 1) = RowSwap(Cnt - 1, Cnt2 - 1)
                                Next Cnt2
                            Next Cnt

                            K2.Rows = 12 - relCount
                            K2.Cols = relCount

                            K6.Rows = 12 - relCount
                            K6.Cols = relCount

                            For Cnt = 1 To 12 - relCount
                                For Cnt2 = (12 - relCount + 1) To 12
                                    K2(Cnt - 1, Cnt2 - (12 - relCount) - 1) = ColSwap(Cnt - 1, Cnt2 - 1)
                                    K6(Cnt - 1, Cnt2 - (12 - relCount) - 1) = RowSwap(Cnt - 1, Cnt2 - 1)
                                Next Cnt2
                            Next Cnt

                            k3.Rows = relCount
                            k3.Cols = 12 - relCount

                            K7.Rows = relCount
                            K7.Cols = 12 - relCount

                            For Cnt = (12 - relCount + 1) To 12
                                For Cnt2 = 1 To 12 - relCount
                                    k3(Cnt - (12 - relCount) - 1, Cnt2 - 1) = ColSwap(Cnt - 1, Cnt2 - 1)
                                    K7(Cnt - (12 - relCount) - 1, Cnt2 - 1) = RowSwap(Cnt - 1, Cnt2 - 1)
                                Next Cnt2
                            Next Cnt

                            k4.Rows = relCount
                            k4.Cols = relCount
                            K8.Rows = relCount
                            K8.Cols = relCount

                            For Cnt = (12 - relCount + 1) To 12
                                For Cnt2 = (12 - relCount + 1) To 12
                                    k4(Cnt - (12 - relCount) - 1, Cnt2 - (12 - relCount) - 1) = ColSwap(Cnt - 1, Cnt2 - 1)
                                    K8(Cnt - (12 - relCount) - 1, Cnt2 - (12 - relCount) - 1) = RowSwap(Cnt - 1, Cnt2 - 1)
                                Next Cnt2
                            Next Cnt

                            'solve for K
                            ColSwap = Matrix.Subtract(K1, K2.Times(k4.Inverse).Times(k3))
                            ' ColSwap above and RowSwap below are the condensed stiffness and
                            ' mass, each set back to 12 x 12 before the recorded swaps are applied
                            ' again.
                            ColSwap.Rows = 12
                            ColSwap.Cols = 12

                            RowSwap = Matrix.Subtract(K5, K6.Times(K8.Inverse).Times(K7))
                            RowSwap.Rows = 12
                            RowSwap.Cols = 12

                            For Cnt = 1 To relCount
                                ColSwap.SwapCols(Release(Cnt, 2) - 1, Release(Cnt, 1) - 1)
                                ColSwap.SwapRows(Release(Cnt, 2) - 1, Release(Cnt, 1) - 1)
                                RowSwap.SwapCols(Release(Cnt, 2) - 1, Release(Cnt, 1) - 1)
                                RowSwap.SwapRows(Release(Cnt, 2) - 1, Release(Cnt, 1) - 1)
                            Next Cnt
                            mu = ColSwap
                            Mass_matrix = RowSwap

                        End If

                        ' A member with end releases keeps interface_m * mu for its end forces.
                        Mb.Released_Stiff = If(Mb.FyRelStart Or Mb.FzRelStart Or Mb.FyRelEnd Or Mb.FzRelEnd Or Mb.MyRelStart Or Mb.MzRelStart Or Mb.MyRelEnd Or Mb.MzRelEnd, interface_m.Times(mu), Nothing)
                        'start joint - start joint
                        For RowNo = 1 To 6
                            ' GlobRow = 6 * (JtIdx1 + 1) - (6 - RowNo) - 1 reduces to 6 * JtIdx1 +
                            ' RowNo - 1, the same row MatrixRow gives; J1Num = 3 and RowNo = 1
                            ' give 18. Values are added rather than assigned, so the blocks of all
                            ' members meeting at a joint sum up. Released_Stiff, set just above,
                            ' is Nothing for members without releases, and
                            ' Calc_MembForces_Reactions tests it.
                            JtIdx1 = J1Num
                            GlobRow = 6 * (JtIdx1 + 1) - (6 - RowNo) - 1
                            For Cnt = 1 To 6
                                GlobCol = 6 * (JtIdx1 + 1) - (6 - Cnt) - 1
                                K_Glob(GlobRow, GlobCol) = K_Glob(GlobRow, GlobCol) + mu(RowNo - 1, Cnt - 1)
                                M_Glob(GlobRow, GlobCol) = M_Glob(GlobRow, GlobCol) + Mass_matrix(RowNo - 1, Cnt - 1)
                            Next Cnt
                        Next RowNo

                        'start joint - end joint
                        For RowNo = 1 To 6
                            JtIdx1 = J1Num
                            JtIdx2 = J2Num
                            GlobRow = 6 * (JtIdx1 + 1) - (6 - RowNo) - 1
                            For Cnt = 7 To 12
                                ' For end-joint columns the local index runs from 7 to 12, so 6 *
                                ' (JtIdx2 + 1) - (12 - Cnt) - 1 equals 6 * JtIdx2 + Cnt - 7. J2Num
                                ' = 4 and Cnt = 9 give 26, the end joint's Fz column.
                                GlobCol = 6 * (JtIdx2 + 1) - (12 - Cnt) - 1
                                K_Glob(GlobRow, GlobCol) = K_Glob(GlobRow, GlobCol) + mu(RowNo - 1, Cnt - 1)
                                M_Glob(GlobRow, GlobCol) = M_Glob(GlobRow, GlobCol) + Mass_matrix(RowNo - 1, Cnt - 1)
                            Next Cnt
                        Next RowNo

                        'end joint - start joint
                        For RowNo = 7 To 12
                            JtIdx1 = J1Num
                            JtIdx2 = J2Num
                            ' End-joint rows use the same offset, so local row 7 lands on row 6 *
                            ' JtIdx2.
                            GlobRow = 6 * (JtIdx2 + 1) - (12 - RowNo) - 1
                            For Cnt = 1 To 6
                                GlobCol = 6 * (JtIdx1 + 1) - (6 - Cnt) - 1
                                K_Glob(GlobRow, GlobCol) = K_Glob(GlobRow, GlobCol) + mu(RowNo - 1, Cnt - 1)
                                M_Glob(GlobRow, GlobCol) = M_Glob(GlobRow, GlobCol) + Mass_matrix(RowNo - 1, Cnt - 1)
                            Next Cnt
                        Next RowNo

                        'end joint - end joint
                        For RowNo = 7 To 12
                            JtIdx1 = J1Num
                            JtIdx2 = J2Num
                            GlobRow = 6 * (JtIdx2 + 1) - (12 - RowNo) - 1
                            For Cnt = 7 To 12
                                GlobCol = 6 * (JtIdx2 + 1) - (12 - Cnt) - 1
                                K_Glob(GlobRow, GlobCol) = K_Glob(GlobRow, GlobCol) + mu(RowNo - 1, Cnt - 1)
                                M_Glob(GlobRow, GlobCol) = M_Glob(GlobRow, GlobCol) + Mass_matrix(RowNo - 1, Cnt - 1)
                            Next Cnt
                        Next RowNo

                    End With
                Next MembIdx
            Catch ex As Exception
                Throw ex
            End Try

        End Sub
        ''' <summary>
        ''' Assembles KGlob and MGlob, copies them into KGlobBC and MGlobBC, and then applies every
        ''' restraint to the copies and to Loads_bc. Loads_bc is changed in place, so a caller that
        ''' needs the original loads passes a copy, as Solve_Linear does with LoadsBC. Joints,
        ''' Members and Restraints must be set first, and masses should already be applied because
        ''' the mass matrix is built here as well.
        ''' </summary>
        Public Sub Setup_Matricies(ByRef Loads_bc As Matrix)
            Try
                '==================================================================
                'formats the vectors and assembles the element stiffness matricies
                '==================================================================
                Dim i As Integer
                Dim KglobTmp As Matrix
                Dim MglobTmp As Matrix
                Dim Jt As Integer

                KGlob.Clear()
                MGlob.Clear()
                ' GlobStiffMatrix takes its matrices ByRef, so the assembled results come back
                ' through KglobTmp and MglobTmp and are stored into the properties on the next
                ' lines.
                KglobTmp = KGlob
                MglobTmp = MGlob
                Call GlobStiffMatrix(KglobTmp, MglobTmp)
                MGlob = MglobTmp
                KGlob = KglobTmp

                ' The restrained matrices are separate clones, so KGlob and MGlob keep the free
                ' structure's matrices.
                KGlobBC = KGlob.Clone()
                MGlobBC = MGlob.Clone()

                'apply the joint restraints
                For i = 0 To Restraints.Count - 1
                    Dim Rest As clsJointRestraint = Restraints.Item(i)
                    With Rest
                        ' FindIndex turns the restraint's joint number into a position. The
                        ' numbers 1 to 6 passed below stand for Fx, Fy, Fz, Mx, My and Mz, in the
                        ' same order MatrixRow uses.
                        Jt = Joints.FindIndex(.JointNum)
                        If .Fx = True Then Call Me.DelMatrixRestraint(Jt, 1, Loads_bc)
                        If .Fy = True Then Call Me.DelMatrixRestraint(Jt, 2, Loads_bc)
                        If .Fz = True Then Call Me.DelMatrixRestraint(Jt, 3, Loads_bc)
                        If .Mx = True Then Call Me.DelMatrixRestraint(Jt, 4, Loads_bc)
                        If .My = True Then Call Me.DelMatrixRestraint(Jt, 5, Loads_bc)
                        If .Mz = True Then Call Me.DelMatrixRestraint(Jt, 6, Loads_bc)
                    End With
                Next i

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Forces a zero displacement at DOF 6 * JtIndex + ForceType - 1. It zeroes that row and
        ''' column in KGlobBC and MGlobBC, zeroes the load row, and puts 1 on the diagonal of both,
        ''' so the solve reduces to 1 * u = 0 for that DOF. In KGlobBC^-1 * MGlobBC the DOF then
        ''' gives an eigenvalue of exactly 1, which Solve_Modes turns into about 0.159 Hz.
        ''' </summary>
        Private Sub DelMatrixRestraint(ByVal JtIndex As Long, ByVal ForceType As Integer, ByRef Loads_bc As Matrix)
            'just sets the restrained DOF equal to zero
            'just like the loads and reactions are set equal to zero
            'this will be the displacement
            '==================================================
            Try
                ' A negative joint position cannot name a DOF, so the user is shown a message and
                ' this restraint is skipped.
                If JtIndex < 0 Then
                    MsgBox("There was an error, a boundary condition is being applied to a joint " + _
                           "that doesn't exist.  Please email file to support@vendor.example .")
                    Exit Sub
                End If

                Dim Cols As Integer
                Dim FT As Integer
                Dim Rows As Integer
                Dim i As Integer

                FT = ForceType
                ' Example: JtIndex 2 with ForceType 2 (Fy) gives row and column 13.
                Rows = CInt((6 * JtIndex) + (FT - 1))
                Cols = CInt((6 * JtIndex) + (FT - 1))

                ' KGlobBC and MGlobBC are square and the same size, so one loop clears the whole
                ' row and column in both.
                For i = 0 To KGlobBC.Rows - 1
                    KGlobBC(i, Cols) = 0
                    KGlobBC(Rows, i) = 0
                    MGlobBC(i, Cols) = 0
                    MGlobBC(Rows, i) = 0
                Next i

                ' Only a load matrix with one row per DOF is zeroed here, and the zeroing covers
                ' every load column at this row.
                If Loads_bc.Rows = KGlobBC.Rows Then
                    'this sets the load row to zero so that deflection = 0 at support,
                    'because the kglobal["diagnol"] is set to 1
                    For i = 0 To Loads_bc.Cols - 1
                        Loads_bc(Rows, i) = 0
                    Next i
                End If


                ' The diagonal is written after the loop because the loop has just zeroed it.
                KGlobBC(Rows, Cols) = 1
                MGlobBC(Rows, Cols) = 1

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Number of equations, taken from the restrained stiffness size; before Setup_Matricies
        ''' runs, it reflects whatever KGlobBC held at that time.
        ''' </summary>
        Public Function NEQ() As Integer
            NEQ = KGlobBC.Rows
        End Function
        ''' <summary>
        ''' Negates all six components of every reaction in Reacs, in place.
        ''' </summary>
        Public Sub Flip_All_Signs(ByRef Reacs As clsReactions_Collection)
            Try
                Dim i As Integer
                For i = 0 To Reacs.Count - 1
                    Dim Reac As clsReactions = Reacs.Item(i)
                    With Reac
                        Dim fIndex As Integer = Joints.FindIndex(.JointNum)
                        .Fx = -.Fx
                        .Fy = -.Fy
                        .Fz = -.Fz
                        .Mx = -.Mx
                        .My = -.My
                        .Mz = -.Mz
                    End With
                Next i
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' For each load column, it first creates a reaction per restrained joint equal to minus
        ''' the applied load at each restrained DOF. It then turns the joint deflections in Defl
        ''' into local end forces for every member, stores them, and adds their global components to
        ''' the reactions of restrained joints at the member's ends. A final pass overwrites the end
        ''' forces of near-vertical members at supports with negated reactions. LoadMatrix_NoBC must
        ''' be the load matrix before restraints were applied, and Defl must hold the solved
        ''' displacements for the same columns.
        ''' </summary>
        Public Sub Calc_MembForces_Reactions(ByRef MembEndForces As clsMembEndForce_Collection, ByRef Reacs As clsReactions_Collection, _
                                             ByVal LoadMatrix_NoBC As Matrix, Optional ByVal Iteration As Integer = 0, Optional ByVal Load_Num As Integer = 0)
            '===============================================================================
            'this calculates the member forces for one load at a time (calc force each load case)
            'this calculates each load case columns in the Reaction Matrix
            '-------------------------------------------------------------------------------
            Try
                Dim MembStart As Integer
                Dim MembEnd As Integer
                Dim i_col As Vector
                Dim Rows, k, j, i, L As Integer
                Dim jt As Integer
                Dim Reac_X, Reac_Y, Reac_Z, Reac_xx, Reac_YY, Reac_zz As Double

                'extract and pass back the Member Results
                For i = 0 To LoadMatrix_NoBC.Cols - 1
                    i_col = LoadMatrix_NoBC.ColVector(i)
                    ' j is the 1-based load number used as the key in Reacs and MembEndForces.
                    j = i + 1

                    'This constructs the reactions matrix..something like the "Loads" matrix

                    For k = 0 To Restraints.Count - 1 'for joints
                        Dim JtRestraint As clsJointRestraint = Restraints.Item(k)
                        jt = Joints.FindIndex(JtRestraint.JointNum)
                        ' Rows is the joint's Fx row; the five rows after it hold Fy, Fz, Mx, My
                        ' and Mz.
                        Rows = MatrixRow(jt, 1)

                        Reac_X = 0
                        Reac_Y = 0
                        Reac_Z = 0
                        Reac_xx = 0
                        Reac_YY = 0
                        Reac_zz = 0
                        If JtRestraint.Fx Then
                            ' Restrained rows of the unrestrained load matrix still carry any
                            ' loads applied directly at supports. The reaction starts at their
                            ' negative, member end forces are added further down, and unrestrained
                            ' components stay 0.
                            Reac_X = -LoadMatrix_NoBC.Item(Rows, i)
                        End If
                        If JtRestraint.Fy Then
                            Reac_Y = -LoadMatrix_NoBC(Rows + 1, i)
                        End If
                        If JtRestraint.Fz Then
                            Reac_Z = -LoadMatrix_NoBC(Rows + 2, i)
                        End If
                        If JtRestraint.Mx Then
                            Reac_xx = -LoadMatrix_NoBC(Rows + 3, i)
                        End If
                        If JtRestraint.My Then
                            Reac_YY = -LoadMatrix_NoBC(Rows + 4, i)
                        End If
                        If JtRestraint.Mz Then
                            Reac_zz = -LoadMatrix_NoBC(Rows + 5, i)
                        End If

                        ' Adds a fresh reaction record for this joint and load; the member loop
                        ' below finds it again by joint, load and Iteration and accumulates into
                        ' it.
                        Reacs.Add(JtRestraint.JointNum, j, Reac_X, Reac_Y, Reac_Z, Reac_xx, Reac_YY, Reac_zz, -1)

                    Next k


                    For L = 0 To Members.Count - 1
                        '==========translate joint deflections into member forces
                        '---------------------------------------------------------------------------------
                        Dim Memb As clsMemb = Members.Item(L)

                        ' Positions rather than numbers are used, because Defl rows follow the
                        ' order of Joints.
                        MembStart = Joints.FindIndex(Memb.JointStart)
                        MembEnd = Joints.FindIndex(Memb.JointEnd)

                        'm_col: gets the joint deflections of the member from the load column of the deflections
                        Dim m_col(12) As Double
                        ' m_col is 1-based: entries 1 to 6 are the start joint's three
                        ' translations and three rotations, and 7 to 12 the end joint's, all in
                        ' global axes; entry 0 is not filled.
                        m_col(1) = Defl.Item(MembStart * 6 + 0, i)
                        m_col(2) = Defl.Item(MembStart * 6 + 1, i)
                        m_col(3) = Defl.Item(MembStart * 6 + 2, i)
                        m_col(4) = Defl.Item(MembStart * 6 + 3, i)
                        m_col(5) = Defl.Item(MembStart * 6 + 4, i)
                        m_col(6) = Defl.Item(MembStart * 6 + 5, i)

                        m_col(7) = Defl.Item(MembEnd * 6 + 0, i)
                        m_col(8) = Defl.Item(MembEnd * 6 + 1, i)
                        m_col(9) = Defl.Item(MembEnd * 6 + 2, i)
                        m_col(10) = Defl.Item(MembEnd * 6 + 3, i)
                        m_col(11) = Defl.Item(MembEnd * 6 + 4, i)
                        m_col(12) = Defl.Item(MembEnd * 6 + 5, i)

                        'convert the member channels into resultants
                        '------------------------------------------------------------------------------
                        Dim ma As Double = 0
                        Dim mg As Double = 0
                        Dim EIz_L As Double = 0
                        Dim EIy_L As Double = 0
                        Dim Kz2 As Double = 0
                        Dim Kz4, Kz6, Kz12, Ky2 As Double
                        Dim Ky4 As Double = 0
                        Dim Ky6, Ky12 As Double
                        Dim a1, a2, a3, a4, a5, a6, a7, a8, a9 As Double

                        ' ma and mg are the axial and torsional stiffness terms read from the
                        ' member. The Kz and Ky values are the bending coefficients 2EI/L, 4EI/L,
                        ' 6EI/L^2 and 12EI/L^3 about local z and y.
                        ma = Memb.AEOL '(Memb.Area * (Memb.E / Memb.Length))
                        mg = Memb.GIOL 'Memb.Shear_Mod * Memb.J / Memb.Length
                        EIz_L = Memb.E * Memb.Iz / Memb.Length
                        EIy_L = Memb.E * Memb.Iy / Memb.Length
                        ' Example: E = 29000, Iz = 100 and Length = 100 give EIz_L = 29000, Kz2 =
                        ' 58000, Kz4 = 116000, Kz6 = 1740 and Kz12 = 34.8.
                        Kz2 = 2 * EIz_L
                        Kz4 = 2 * Kz2
                        Kz6 = 6 * EIz_L / Memb.Length
                        Kz12 = 2 * Kz6 / Memb.Length
                        Ky2 = 2 * EIy_L
                        Ky4 = 2 * Ky2
                        Ky6 = 6 * EIy_L / Memb.Length
                        Ky12 = 2 * Ky6 / Memb.Length
                        a1 = Memb.A1
                        a2 = Memb.A2
                        a3 = Memb.A3
                        a4 = Memb.A4
                        a5 = Memb.A5
                        a6 = Memb.A6
                        a7 = Memb.A7
                        a8 = Memb.A8
                        a9 = Memb.A9
                        'This transforms the global displacement into member (local) forces
                        'a  = the usual direction cosines
                        Dim pe(12) As Double
                        ' Each pe term projects the global displacement differences onto the
                        ' member axes through the direction cosines: a1..a3 for local x, a4..a6
                        ' for local y and a7..a9 for local z. Example: a member along global X (a1
                        ' = 1) with AEOL = 1000, whose start moved 0.01 further in X than its end,
                        ' gives pe(1) = 10 and pe(7) = -10.
                        pe(1) = ma * ((m_col(1) - m_col(7)) * a1 + (m_col(2) - m_col(8)) * a2 + (m_col(3) - m_col(9)) * a3)
                        pe(2) = Kz6 * ((m_col(4) + m_col(10)) * a7 + (m_col(6) + m_col(12)) * a9) + Kz12 * ((m_col(1) - m_col(7)) * a4 + (m_col(2) - m_col(8)) * a5 + (m_col(3) - m_col(9)) * a6)
                        pe(3) = -Ky6 * ((m_col(4) + m_col(10)) * a4 + (m_col(5) + m_col(11)) * a5 + (m_col(6) + m_col(12)) * a6) + Ky12 * ((m_col(1) - m_col(7)) * a7 + (m_col(3) - m_col(9)) * a9)
                        pe(4) = mg * ((m_col(4) - m_col(10)) * a1 + (m_col(5) - m_col(11)) * a2 + (m_col(6) - m_col(12)) * a3)
                        pe(5) = -Ky6 * ((m_col(1) - m_col(7)) * a7 + (m_col(3) - m_col(9)) * a9) + Ky2 * ((2 * m_col(4) + m_col(10)) * a4 + (2 * m_col(5) + m_col(11)) * a5 + (2 * m_col(6) + m_col(12)) * a6)
                        pe(6) = Kz6 * ((m_col(1) - m_col(7)) * a4 + (m_col(2) - m_col(8)) * a5 + (m_col(3) - m_col(9)) * a6) + Kz2 * ((2 * m_col(4) + m_col(10)) * a7 + (2 * m_col(6) + m_col(12)) * a9)
                        Dim P66 As Double = Kz6 * ((m_col(1) - m_col(7)) * a4 + (m_col(2) - m_col(8)) * a5 + (m_col(3) - m_col(9)) * a6)
                        Dim P77 As Double = Kz2 * ((2 * m_col(4) + m_col(10)) * a7 + (2 * m_col(6) + m_col(12)) * a9)
                        ' Axial force, shears and torsion at the end are the negatives of the
                        ' start values, while the end moments pe(11) and pe(12) have their own
                        ' formulas, which weight the end rotations twice instead of the start
                        ' rotations.
                        pe(7) = -pe(1)
                        pe(8) = -pe(2)
                        pe(9) = -pe(3)
                        pe(10) = -pe(4)
                        pe(11) = -Ky6 * ((m_col(1) - m_col(7)) * a7 + (m_col(3) - m_col(9)) * a9) + Ky2 * ((m_col(4) + 2 * m_col(10)) * a4 + (m_col(5) + 2 * m_col(11)) * a5 + (m_col(6) + 2 * m_col(12)) * a6)
                        pe(12) = Kz6 * ((m_col(1) - m_col(7)) * a4 + (m_col(2) - m_col(8)) * a5 + (m_col(3) - m_col(9)) * a6) + Kz2 * ((m_col(4) + 2 * m_col(10)) * a7 + (m_col(6) + 2 * m_col(12)) * a9)

                        ' A member with end releases takes its end forces from its released stiffness.
                        If Memb.Released_Stiff IsNot Nothing Then Memb.Released_End_Forces(m_col, pe)
                        Dim locaMem(2) As Double  'this is to set up local array for Memb end forces
                        locaMem(1) = Kz6 * ((m_col(1) - m_col(7)) * a4 + (m_col(2) - m_col(8)) * a5 + (m_col(3) - m_col(9)) * a6)
                        locaMem(2) = Kz2 * ((m_col(4) + 2 * m_col(10)) * a7 + (m_col(6) + 2 * m_col(12)) * a9)

                        ' End 1 gets pe(1..6) and end 2 gets pe(7..12), both keyed by member
                        ' number, load number and Iteration.
                        MembEndForces.AddAllForces(Memb.Num, 1, j, pe(1), pe(2), pe(3), pe(4), pe(5), pe(6), Iteration)
                        MembEndForces.AddAllForces(Memb.Num, 2, j, pe(7), pe(8), pe(9), pe(10), pe(11), pe(12), Iteration)

                        ' cosx and cosz are Cx / Cxz and Cz / Cxz, the horizontal direction of the
                        ' member's plan projection. For a member parallel to Y, Cxz is 0, and the
                        ' fixed values cosx = -1 and cosz = 0 are used instead of dividing.
                        Dim cosx As Single = 0
                        Dim cosz As Single = 0
                        'handle divid by zero
                        If Memb.Cxz = 0 Then
                            cosx = -1
                            cosz = 0
                        Else
                            cosx = CSng(Memb.Cx / Memb.Cxz)
                            cosz = CSng(Memb.Cz / Memb.Cxz)
                        End If

                        'this takes the member end forces (pe) and adds them to the reactions of the restrained joints
                        For RestIdx As Integer = 0 To Restraints.Count - 1
                            Dim JtRestraint As clsJointRestraint = Restraints.Item(RestIdx)
                            Dim JointIndex As Integer = Joints.FindIndex(JtRestraint.JointNum)
                            With JtRestraint
                                ' Find_Reactions returns the record created above for this joint
                                ' and load, and the restraint's Desc is copied onto it each time.
                                Dim Reaction As clsReactions = Reacs.Find_Reactions(.JointNum, j, Iteration)
                                Reaction.Description = JtRestraint.Desc
                                If MembStart = JointIndex Then          '---joint is the start of the member
                                    If .Fx Then Reaction.Fx = Reaction.Fx + Memb.Cx * pe(1) - Memb.Cy * cosx * pe(2) - cosz * pe(3)
                                    If .Fy Then Reaction.Fy = Reaction.Fy + Memb.Cy * pe(1) + Memb.Cxz * pe(2)
                                    If .Fz Then Reaction.Fz = Reaction.Fz + Memb.Cz * pe(1) - Memb.Cy * cosz * pe(2) + cosx * pe(3)
                                    If .Mx Then Reaction.Mx = Reaction.Mx + Memb.Cx * pe(4) - Memb.Cy * cosx * pe(5) - cosz * pe(6)
                                    If .My Then Reaction.My = Reaction.My + Memb.Cy * pe(4) + Memb.Cxz * pe(5)
                                    If .Mz Then Reaction.Mz = Reaction.Mz + Memb.Cz * pe(4) - Memb.Cy * cosz * pe(5) + cosx * pe(6)
                                End If
                                If MembEnd = JointIndex Then            '---joint is the end of the member
                                    If .Fx Then Reaction.Fx = Reaction.Fx + Memb.Cx * pe(7) - Memb.Cy * cosx * pe(8) - cosz * pe(9)
                                    If .Fy Then Reaction.Fy = Reaction.Fy + Memb.Cy * pe(7) + Memb.Cxz * pe(8)
                                    If .Fz Then Reaction.Fz = Reaction.Fz + Memb.Cz * pe(7) - Memb.Cy * cosz * pe(8) + cosx * pe(9)
                                    If .Mx Then Reaction.Mx = Reaction.Mx + Memb.Cx * pe(10) - Memb.Cy * cosx * pe(11) - cosz * pe(12)
                                    If .My Then Reaction.My = Reaction.My + Memb.Cy * pe(10) + Memb.Cxz * pe(11)
                                    If .Mz Then Reaction.Mz = Reaction.Mz + Memb.Cz * pe(10) - Memb.Cy * cosz * pe(11) + cosx * pe(12)
                                End If
                            End With
                        Next RestIdx

                    Next L

                Next i

                ' Second pass over all loads and members. For a member with |Cy| above 0.99
                ' (within about 8 degrees of vertical), the end at a restrained joint takes its
                ' forces from that joint's full reaction, which includes every member meeting
                ' there. The reaction's sign is flipped and the X and Y channels are exchanged,
                ' because such a member's local x axis runs along global Y. Mx and My are
                ' exchanged the same way, and Fz and Mz keep their channels.
                For LoadIdx As Integer = 0 To LoadMatrix_NoBC.Cols - 1
                    Dim LoadNum As Integer = LoadIdx + 1
                    For MembIdx As Integer = 0 To Members.Count - 1
                        Dim Mb As clsMemb = Members.Item(MembIdx)
                        Dim JtStartNum As Integer = Mb.JointStart
                        Dim JtEndNum As Integer = Mb.JointEnd
                        ' GetForces looks up the records stored for this member, this load and
                        ' Iteration, one for the end and one for the start.
                        Dim EndForce As clsMembEndForce = MembEndForces.GetForces(Mb.Num, ResultsStorage.EndForce, LoadNum, Iteration)
                        Dim StartForce As clsMembEndForce = MembEndForces.GetForces(Mb.Num, ResultsStorage.StartForce, LoadNum, Iteration)
                        For RestIdx As Integer = 0 To Restraints.Count - 1
                            Dim JtRestraint As clsJointRestraint = Restraints.Item(RestIdx)
                            Dim JointNum As Integer = JtRestraint.JointNum
                            Dim JointIndex As Integer = Joints.FindIndex(JointNum)
                            ' Max_Iterations gives the latest iteration stored for this joint and
                            ' load, so the override reads that reaction rather than the one keyed
                            ' by Iteration.
                            Dim MaxIterations As Integer = Reacs.Max_Iterations(JointNum, LoadNum)
                            Dim Reaction As clsReactions = Reacs.Find_Reactions(JointNum, LoadNum, MaxIterations)

                            'fix for vertical members
                            'the y channel becomes member axial resultant
                            If Math.Abs(Mb.Cy) > 0.99 Then
                                ' Example: a vertical member whose start joint carries a reaction
                                ' Fy of 50 gets StartForce.Fx = -50, its axial force; each end
                                ' takes the reaction of its own joint.
                                If JtStartNum = JointNum Or JtEndNum = JointNum Then
                                    If JtStartNum = JointNum Then          '---joint is the start of the member
                                        If JtRestraint.Fx Then StartForce.Fy = -Reaction.Fx
                                        If JtRestraint.Fy Then StartForce.Fx = -Reaction.Fy
                                        If JtRestraint.Fz Then StartForce.Fz = -Reaction.Fz
                                        If JtRestraint.Mx Then StartForce.My = -Reaction.Mx
                                        If JtRestraint.My Then StartForce.Mx = -Reaction.My
                                        If JtRestraint.Mz Then StartForce.Mz = -Reaction.Mz
                                    Else                                    '---joint is the end of the member
                                        If JtRestraint.Fx Then EndForce.Fy = -Reaction.Fx
                                        If JtRestraint.Fy Then EndForce.Fx = -Reaction.Fy
                                        If JtRestraint.Fz Then EndForce.Fz = -Reaction.Fz
                                        If JtRestraint.Mx Then EndForce.My = -Reaction.Mx
                                        If JtRestraint.My Then EndForce.Mx = -Reaction.My
                                        If JtRestraint.Mz Then EndForce.Mz = -Reaction.Mz
                                    End If
                                End If
                            End If
                        Next RestIdx
                    Next MembIdx
                Next LoadIdx

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Same computation as Calc_MembForces_Reactions, with two differences. Reaction seeds go
        ''' through Reacs.AddTo, and end forces go through MembEndForces.AddToForces with 0 passed
        ''' in place of Iteration. Lookups through Find_Reactions and GetForces still use Iteration.
        ''' </summary>
        Public Sub Calc_MembForces_Reactions1(ByRef MembEndForces As clsMembEndForce_Collection, ByRef Reacs As clsReactions_Collection, _
                                             ByVal LoadMatrix_NoBC As Matrix, Optional ByVal Iteration As Integer = 0, Optional ByVal Load_Num As Integer = 0)

            '===============================================================================
            'this calculates the member forces for one load at a time (calc force each load case)
            'this calculates each load case columns in the Reaction Matrix
            '-------------------------------------------------------------------------------
            Try
                Dim MembStart As Integer
                Dim MembEnd As Integer
                Dim i_col As Vector
                Dim Rows, k, j, i, L As Integer
                Dim jt As Integer
                Dim Reac_X, Reac_Y, Reac_Z, Reac_xx, Reac_YY, Reac_zz As Double

                'extract and pass back the Member Results
                For i = 0 To LoadMatrix_NoBC.Cols - 1
                    i_col = LoadMatrix_NoBC.ColVector(i)
                    j = i + 1

                    'This constructs the reactions matrix..something like the "Loads" matrix

                    For k = 0 To Restraints.Count - 1 'for joints
                        Dim JtRestraint As clsJointRestraint = Restraints.Item(k)
                        jt = Joints.FindIndex(JtRestraint.JointNum)
                        Rows = MatrixRow(jt, 1)

                        Reac_X = 0
                        Reac_Y = 0
                        Reac_Z = 0
                        Reac_xx = 0
                        Reac_YY = 0
                        Reac_zz = 0
                        If JtRestraint.Fx Then
                            Reac_X = -LoadMatrix_NoBC.Item(Rows, i)
                        End If
                        If JtRestraint.Fy Then
                            Reac_Y = -LoadMatrix_NoBC(Rows + 1, i)
                        End If
                        If JtRestraint.Fz Then
                            Reac_Z = -LoadMatrix_NoBC(Rows + 2, i)
                        End If
                        If JtRestraint.Mx Then
                            Reac_xx = -LoadMatrix_NoBC(Rows + 3, i)
                        End If
                        If JtRestraint.My Then
                            Reac_YY = -LoadMatrix_NoBC(Rows + 4, i)
                        End If
                        If JtRestraint.Mz Then
                            Reac_zz = -LoadMatrix_NoBC(Rows + 5, i)
                        End If

                        ' AddTo is used here, where the other routine calls Add with a trailing
                        ' -1; it takes no iteration argument.
                        Reacs.AddTo(JtRestraint.JointNum, j, Reac_X, Reac_Y, Reac_Z, Reac_xx, Reac_YY, Reac_zz)

                    Next k


                    For L = 0 To Members.Count - 1
                        '==========translate joint deflections into member forces
                        '---------------------------------------------------------------------------------
                        Dim Memb As clsMemb = Members.Item(L)

                        MembStart = Joints.FindIndex(Memb.JointStart)
                        MembEnd = Joints.FindIndex(Memb.JointEnd)

                        'm_col: gets the joint deflections of the member from the load column of the deflections
                        Dim m_col(12) As Double
                        ' Same 1-based deflection gathering as in the routine above; Defl must
                        ' hold displacements for every column of LoadMatrix_NoBC.
                        m_col(1) = Defl.Item(MembStart * 6 + 0, i)
                        m_col(2) = Defl.Item(MembStart * 6 + 1, i)
                        m_col(3) = Defl.Item(MembStart * 6 + 2, i)
                        m_col(4) = Defl.Item(MembStart * 6 + 3, i)
                        m_col(5) = Defl.Item(MembStart * 6 + 4, i)
                        m_col(6) = Defl.Item(MembStart * 6 + 5, i)

                        m_col(7) = Defl.Item(MembEnd * 6 + 0, i)
                        m_col(8) = Defl.Item(MembEnd * 6 + 1, i)
                        m_col(9) = Defl.Item(MembEnd * 6 + 2, i)
                        m_col(10) = Defl.Item(MembEnd * 6 + 3, i)
                        m_col(11) = Defl.Item(MembEnd * 6 + 4, i)
                        m_col(12) = Defl.Item(MembEnd * 6 + 5, i)

                        'convert the member channels into resultants
                        '------------------------------------------------------------------------------
                        Dim ma As Double = 0
                        Dim mg As Double = 0
                        Dim EIz_L As Double = 0
                        Dim EIy_L As Double = 0
                        Dim Kz2 As Double = 0
                        Dim Kz4, Kz6, Kz12, Ky2 As Double
                        Dim Ky4 As Double = 0
                        Dim Ky6, Ky12 As Double
                        Dim a1, a2, a3, a4, a5, a6, a7, a8, a9 As Double

                        ma = Memb.AEOL '(Memb.Area * (Memb.E / Memb.Length))
                        mg = Memb.GIOL 'Memb.Shear_Mod * Memb.J / Memb.Length
                        EIz_L = Memb.E * Memb.Iz / Memb.Length
                        EIy_L = Memb.E * Memb.Iy / Memb.Length
                        Kz2 = 2 * EIz_L
                        Kz4 = 2 * Kz2
                        Kz6 = 6 * EIz_L / Memb.Length
                        Kz12 = 2 * Kz6 / Memb.Length
                        Ky2 = 2 * EIy_L
                        Ky4 = 2 * Ky2
                        Ky6 = 6 * EIy_L / Memb.Length
                        Ky12 = 2 * Ky6 / Memb.Length
                        a1 = Memb.A1
                        a2 = Memb.A2
                        a3 = Memb.A3
                        a4 = Memb.A4
                        a5 = Memb.A5
                        a6 = Memb.A6
                        a7 = Memb.A7
                        a8 = Memb.A8
                        a9 = Memb.A9
                        'This transforms the global displacement into member (local) forces
                        'a  = the usual direction cosines
                        Dim pe(12) As Double
                        ' These local end-force formulas match Calc_MembForces_Reactions term for
                        ' term, so a change to one set should be made to both.
                        pe(1) = ma * ((m_col(1) - m_col(7)) * a1 + (m_col(2) - m_col(8)) * a2 + (m_col(3) - m_col(9)) * a3)
                        pe(2) = Kz6 * ((m_col(4) + m_col(10)) * a7 + (m_col(6) + m_col(12)) * a9) + Kz12 * ((m_col(1) - m_col(7)) * a4 + (m_col(2) - m_col(8)) * a5 + (m_col(3) - m_col(9)) * a6)
                        pe(3) = -Ky6 * ((m_col(4) + m_col(10)) * a4 + (m_col(5) + m_col(11)) * a5 + (m_col(6) + m_col(12)) * a6) + Ky12 * ((m_col(1) - m_col(7)) * a7 + (m_col(3) - m_col(9)) * a9)
                        pe(4) = mg * ((m_col(4) - m_col(10)) * a1 + (m_col(5) - m_col(11)) * a2 + (m_col(6) - m_col(12)) * a3)
                        pe(5) = -Ky6 * ((m_col(1) - m_col(7)) * a7 + (m_col(3) - m_col(9)) * a9) + Ky2 * ((2 * m_col(4) + m_col(10)) * a4 + (2 * m_col(5) + m_col(11)) * a5 + (2 * m_col(6) + m_col(12)) * a6)
                        pe(6) = Kz6 * ((m_col(1) - m_col(7)) * a4 + (m_col(2) - m_col(8)) * a5 + (m_col(3) - m_col(9)) * a6) + Kz2 * ((2 * m_col(4) + m_col(10)) * a7 + (2 * m_col(6) + m_col(12)) * a9)
                        Dim P66 As Double = Kz6 * ((m_col(1) - m_col(7)) * a4 + (m_col(2) - m_col(8)) * a5 + (m_col(3) - m_col(9)) * a6)
                        Dim P77 As Double = Kz2 * ((2 * m_col(4) + m_col(10)) * a7 + (2 * m_col(6) + m_col(12)) * a9)
                        pe(7) = -pe(1)
                        pe(8) = -pe(2)
                        pe(9) = -pe(3)
                        pe(10) = -pe(4)
                        pe(11) = -Ky6 * ((m_col(1) - m_col(7)) * a7 + (m_col(3) - m_col(9)) * a9) + Ky2 * ((m_col(4) + 2 * m_col(10)) * a4 + (m_col(5) + 2 * m_col(11)) * a5 + (m_col(6) + 2 * m_col(12)) * a6)
                        pe(12) = Kz6 * ((m_col(1) - m_col(7)) * a4 + (m_col(2) - m_col(8)) * a5 + (m_col(3) - m_col(9)) * a6) + Kz2 * ((m_col(4) + 2 * m_col(10)) * a7 + (m_col(6) + 2 * m_col(12)) * a9)

                        ' A member with end releases takes its end forces from its released stiffness.
                        If Memb.Released_Stiff IsNot Nothing Then Memb.Released_End_Forces(m_col, pe)
                        Dim locaMem(2) As Double  'this is to set up local array for Memb end forces
                        locaMem(1) = Kz6 * ((m_col(1) - m_col(7)) * a4 + (m_col(2) - m_col(8)) * a5 + (m_col(3) - m_col(9)) * a6)
                        locaMem(2) = Kz2 * ((m_col(4) + 2 * m_col(10)) * a7 + (m_col(6) + 2 * m_col(12)) * a9)

                        ' The last argument here is 0, not Iteration, so these force records are
                        ' stored under iteration 0 whatever Iteration was passed, while GetForces
                        ' in the final pass reads with Iteration.
                        MembEndForces.AddToForces(Memb.Num, 1, j, pe(1), pe(2), pe(3), pe(4), pe(5), pe(6), 0)
                        MembEndForces.AddToForces(Memb.Num, 2, j, pe(7), pe(8), pe(9), pe(10), pe(11), pe(12), 0)

                        Dim cosx As Single = 0
                        Dim cosz As Single = 0
                        'handle divid by zero
                        If Memb.Cxz = 0 Then
                            cosx = -1
                            cosz = 0
                        Else
                            cosx = CSng(Memb.Cx / Memb.Cxz)
                            cosz = CSng(Memb.Cz / Memb.Cxz)
                        End If

                        'this takes the member end forces (pe) and adds them to the reactions of the restrained joints
                        For RestIdx As Integer = 0 To Restraints.Count - 1
                            Dim JtRestraint As clsJointRestraint = Restraints.Item(RestIdx)
                            Dim JointIndex As Integer = Joints.FindIndex(JtRestraint.JointNum)
                            With JtRestraint
                                Dim Reaction As clsReactions = Reacs.Find_Reactions(.JointNum, j, Iteration)
                                Reaction.Description = JtRestraint.Desc
                                If MembStart = JointIndex Then          '---joint is the start of the member
                                    If .Fx Then Reaction.Fx = Reaction.Fx + Memb.Cx * pe(1) - Memb.Cy * cosx * pe(2) - cosz * pe(3)
                                    If .Fy Then Reaction.Fy = Reaction.Fy + Memb.Cy * pe(1) + Memb.Cxz * pe(2)
                                    If .Fz Then Reaction.Fz = Reaction.Fz + Memb.Cz * pe(1) - Memb.Cy * cosz * pe(2) + cosx * pe(3)
                                    If .Mx Then Reaction.Mx = Reaction.Mx + Memb.Cx * pe(4) - Memb.Cy * cosx * pe(5) - cosz * pe(6)
                                    If .My Then Reaction.My = Reaction.My + Memb.Cy * pe(4) + Memb.Cxz * pe(5)
                                    If .Mz Then Reaction.Mz = Reaction.Mz + Memb.Cz * pe(4) - Memb.Cy * cosz * pe(5) + cosx * pe(6)
                                End If
                                If MembEnd = JointIndex Then            '---joint is the end of the member
                                    If .Fx Then Reaction.Fx = Reaction.Fx + Memb.Cx * pe(7) - Memb.Cy * cosx * pe(8) - cosz * pe(9)
                                    If .Fy Then Reaction.Fy = Reaction.Fy + Memb.Cy * pe(7) + Memb.Cxz * pe(8)
                                    If .Fz Then Reaction.Fz = Reaction.Fz + Memb.Cz * pe(7) - Memb.Cy * cosz * pe(8) + cosx * pe(9)
                                    If .Mx Then Reaction.Mx = Reaction.Mx + Memb.Cx * pe(10) - Memb.Cy * cosx * pe(11) - cosz * pe(12)
                                    If .My Then Reaction.My = Reaction.My + Memb.Cy * pe(10) + Memb.Cxz * pe(11)
                                    If .Mz Then Reaction.Mz = Reaction.Mz + Memb.Cz * pe(10) - Memb.Cy * cosz * pe(11) + cosx * pe(12)
                                End If
                            End With
                        Next RestIdx

                    Next L

                Next i

                ' Same near-vertical override as in Calc_MembForces_Reactions, reading each
                ' restrained joint's reaction at its latest stored iteration.
                For LoadIdx As Integer = 0 To LoadMatrix_NoBC.Cols - 1
                    Dim LoadNum As Integer = LoadIdx + 1
                    For MembIdx As Integer = 0 To Members.Count - 1
                        Dim Mb As clsMemb = Members.Item(MembIdx)
                        Dim JtStartNum As Integer = Mb.JointStart
                        Dim JtEndNum As Integer = Mb.JointEnd
                        Dim EndForce As clsMembEndForce = MembEndForces.GetForces(Mb.Num, ResultsStorage.EndForce, LoadNum, Iteration)
                        Dim StartForce As clsMembEndForce = MembEndForces.GetForces(Mb.Num, ResultsStorage.StartForce, LoadNum, Iteration)
                        For RestIdx As Integer = 0 To Restraints.Count - 1
                            Dim JtRestraint As clsJointRestraint = Restraints.Item(RestIdx)
                            Dim JointNum As Integer = JtRestraint.JointNum
                            Dim JointIndex As Integer = Joints.FindIndex(JointNum)
                            Dim MaxIterations As Integer = Reacs.Max_Iterations(JointNum, LoadNum)
                            Dim Reaction As clsReactions = Reacs.Find_Reactions(JointNum, LoadNum, MaxIterations)

                            'fix for vertical members
                            'the y channel becomes member axial resultant
                            If Math.Abs(Mb.Cy) > 0.99 Then
                                If JtStartNum = JointNum Or JtEndNum = JointNum Then
                                    If JtStartNum = JointNum Then          '---joint is the start of the member
                                        If JtRestraint.Fx Then StartForce.Fy = -Reaction.Fx
                                        If JtRestraint.Fy Then StartForce.Fx = -Reaction.Fy
                                        If JtRestraint.Fz Then StartForce.Fz = -Reaction.Fz
                                        If JtRestraint.Mx Then StartForce.My = -Reaction.Mx
                                        If JtRestraint.My Then StartForce.Mx = -Reaction.My
                                        If JtRestraint.Mz Then StartForce.Mz = -Reaction.Mz
                                    Else                                    '---joint is the end of the member
                                        If JtRestraint.Fx Then EndForce.Fy = -Reaction.Fx
                                        If JtRestraint.Fy Then EndForce.Fx = -Reaction.Fy
                                        If JtRestraint.Fz Then EndForce.Fz = -Reaction.Fz
                                        If JtRestraint.Mx Then EndForce.My = -Reaction.Mx
                                        If JtRestraint.My Then EndForce.Mx = -Reaction.My
                                        If JtRestraint.Mz Then EndForce.Mz = -Reaction.Mz
                                    End If
                                End If
                            End If
                        Next RestIdx
                    Next MembIdx
                Next LoadIdx

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Runs the static solve for all load columns at once. It builds the restrained matrices
        ''' from a copy of Loads, solves for Defl, and records each joint's six displacements per
        ''' load in JointDefl. It then computes member end forces and reactions. When
        ''' Members.IsError(Joints) reports an error, it returns at once and earlier results stay in
        ''' place.
        ''' </summary>
        Public Sub Solve_Linear()

            Try
                Dim KK As New Matrix(NEQ, NEQ)

                'Don't Run the analysis if members cross
                If Members.IsError(Joints) Then Exit Sub

                ' LoadsBC is a copy, so the restraints can zero its rows while Loads keeps the
                ' applied values that the reaction calculation starts from.
                LoadsBC = Loads.Clone

                Call Setup_Matricies(LoadsBC)
                KK.Clear()

                'invert the stiffness matrix and multiply by the load vectors
                Defl.Resize(NEQ, Loads.Cols)
                Defl.Clear()
                ' The product KGlobBC^-1 * LoadsBC replaces Defl outright, with one displacement
                ' column per load case.
                Defl = Matrix.Multiply(KGlobBC.Inverse, LoadsBC)

                '===========================================
                JointDefl.Clear()
                Dim l1, i, j, Rows, JointNum, sub_col As Integer
                ' JointDefl gets one entry per joint, DOF 1 to 6 and load number (column + 1),
                ' with 0 passed as the fourth argument.
                For l1 = 0 To Loads.Cols - 1
                    i = l1 + 1
                    For j = 0 To Joints.Count - 1
                        Rows = MatrixRow(j, 1) ' ROWS = jt*6
                        JointNum = Joints.Item(j).Num
                        For sub_col = 1 To 6
                            JointDefl.Add(JointNum, sub_col, i, 0, Defl((Rows + (sub_col - 1)), l1))

                        Next sub_col
                    Next j
                Next l1

                ' Loads.Clone is passed as the unrestrained load matrix, so reactions start from
                ' the loads applied at supports.
                Call Me.Calc_MembForces_Reactions(MemberEndForces, Reactions, Loads.Clone)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Finds up to CalcNumModes distinct natural modes from the restrained matrices and adds
        ''' them to DynModes, which is cleared first. KGlobBC and MGlobBC must already be built by
        ''' Setup_Matricies or Solve_Linear. Eigenpairs of KGlobBC^-1 * MGlobBC are scanned from
        ''' index 0 in the order the Eigen object gives them. A pair is kept only if its frequency
        ''' is positive and a number, is not already in DynModes, and its eigenvector has an X or Z
        ''' component of at least 0.001 at the first joint.
        ''' </summary>
        Public Sub Solve_Modes(ByVal CalcNumModes As Integer, ByVal NF_Override As Boolean, ByVal NF_Override_List As ArrayList)
            Try
                Dim Ratio As Single = 0
                Dim Bad As Boolean
                Dim max_ratio As Double = 0
                Dim min_ratio As Double = 0
                Dim Eig_stn As String = ""
                Dim SignFactor As Single

                'Step 1 - setup a test for enough members 1 member = 2 joints
                DynModes.Clear()
                Dim VectNorm As Single
                Dim Check As New Matrix
                Check.Resize(3, 3)
                ' At least three joints are required. With fewer, the user is asked to refine the
                ' elements and DynModes stays empty.
                If Not Joints.Count > 2 Then
                    MsgBox("There are not enough members to do a proper frequency anlaysis, " _
                           + "please perform analysis again and reduce the Minimum Element " _
                           + "size to give better results.")
                    Exit Sub
                End If

                'Setup Dynamic Matrix here for Modal
                Dim Row_1 As Integer = 0
                Dim Row_3 As Integer = 0
                Dim a_comma_cos As New Matrix()
                a_comma_cos.Clear()
                ' For K x = w^2 M x, the eigenvalues of K^-1 M are 1/w^2, so the frequency
                ' computed in the loop is sqrt(1 / eigenvalue) / (2 pi).
                a_comma_cos = Matrix.Multiply(KGlobBC.Inverse, MGlobBC)
                Dim Eigen As New Eigen(a_comma_cos)
                Dim Count As Integer = 0
                ' Candidates run from index 0 to 3 * Joints.Count, which is 3N + 1 of them, unless
                ' CalcNumModes modes are accepted earlier.
                For I1 As Integer = 0 To 3 * Joints.Count
                    'Freq = sqrt(1 / eigenvalue) / (2 * pi)

                    Ratio = CSng(1 / (2 * Math.PI) * (1 / Eigen.Eigenvalue(I1).Real) ^ 0.5)
                    ' Example: an eigenvalue of 0.0001 gives sqrt(10000) = 100 and Ratio = 100 /
                    ' 6.283, about 15.9. A negative eigenvalue makes the root NaN, and such a
                    ' result is rejected below along with non-positive ones.
                    Bad = False

                    If Ratio <= 0 Then
                        Bad = True
                    End If

                    If Double.IsNaN(Ratio) Then
                        Bad = True
                    End If


                    ' Entries 0 and 2 are the X and Z translations of the first joint in Joints; a
                    ' mode with both below 0.001 in magnitude there is marked bad.
                    Dim NX As Single = CSng(Eigen.Eigenvector(I1)(0).Real)
                    Dim NZ As Single = CSng(Eigen.Eigenvector(I1)(2).Real)

                    If Math.Abs(NX) < 0.001 And Math.Abs(NZ) < 0.001 Then
                        Bad = True
                    End If

                    'This makes sure that only unique modes go into the DynModes

                    If Not DynModes.MatchFreq(Ratio) And Bad = False Then
                        ' MatchFreq keeps a frequency already in DynModes from being added again;
                        ' Count only grows for modes that are accepted.
                        max_ratio = 0
                        Dim Row_increment As Integer
                        Dim i_breaker As Integer
                        Dim Xvector As New ArrayList
                        Dim Yvector As New ArrayList
                        Dim Zvector As New ArrayList
                        Dim Eig_Norm_vector As New ArrayList

                        ' For each joint, the X, Y and Z translation entries of this eigenvector
                        ' are collected, and max_ratio ends as the largest translational norm
                        ' found across all joints.
                        For i As Integer = 0 To Joints.Count - 1
                            Row_increment = MatrixRow(i, 1)
                            Xvector.Add(Eigen.Eigenvector(I1)(Row_increment).Real)
                            Yvector.Add(Eigen.Eigenvector(I1)(Row_increment + 1).Real)
                            Zvector.Add(Eigen.Eigenvector(I1)(Row_increment + 2).Real)
                            ' The reference direction is chosen from the first joint only: Eig_stn
                            ' is "Z" when Arraylist_Max of the one-entry Xvector exceeds
                            ' Arraylist_Min of Zvector, and "X" otherwise.
                            If i = 0 Then
                                If Arraylist_Max(Xvector, False) > Arraylist_Min(Zvector) Then
                                    Eig_stn = "Z"
                                Else
                                    Eig_stn = "X"
                                End If
                            End If

                            ' The joint's translational length sqrt(x^2 + y^2 + z^2); x = 3, y =
                            ' 0, z = 4 gives 5.
                            VectNorm = (Xvector.Item(i) ^ 2 + Yvector.Item(i) ^ 2 _
                                + Zvector.Item(i) ^ 2) ^ 0.5

                            Dim Eigen_Kat_value As Double
                            If Xvector.Item(i) > 0 Then
                                Eigen_Kat_value = Math.Atan(Zvector.Item(i) / Xvector.Item(i)) * 180 / Math.PI
                            Else
                                Eigen_Kat_value = 0.0
                            End If

                            If VectNorm > max_ratio Then
                                max_ratio = VectNorm
                            End If
                        Next i

                        ' All three lists are negated in place, so DynModes later receives the
                        ' sign-flipped shape.
                        For i_breaker = 0 To Joints.Count - 1
                            Xvector(i_breaker) = -Xvector.Item(i_breaker)
                            Yvector(i_breaker) = -Yvector.Item(i_breaker)
                            Zvector(i_breaker) = -Zvector.Item(i_breaker)
                            NX = Xvector.Item(i_breaker)
                            NZ = Zvector.Item(i_breaker)
                            ' Horizontal (X-Z) magnitude over the largest joint norm, signed by
                            ' the X or Z component chosen above; NX = 3, NZ = 4 and max_ratio = 10
                            ' give 0.5, and a zero component gives 0.
                            Dim NormVal As Double = Math.Pow(Math.Pow(NX, 2) + Math.Pow(NZ, 2), 0.5) / max_ratio
                            If Eig_stn = "X" Then
                                If NX <> 0 Then
                                    SignFactor = NX / Math.Abs(NX)
                                Else
                                    SignFactor = 0
                                End If
                            Else
                                If NZ <> 0 Then
                                    SignFactor = NZ / Math.Abs(NZ)
                                Else
                                    SignFactor = 0
                                End If
                            End If
                            Eig_Norm_vector.Add(NormVal * SignFactor)
                        Next i_breaker
                        ' Count is the mode number handed to AddMode, so the first accepted mode
                        ' is number 1.
                        Count = Count + 1
                        min_ratio = 0.0
                        ' With NF_Override set, accepted mode Count takes item Count - 1 of
                        ' NF_Override_List; a missing or too short list, or no override, gives 0.
                        If NF_Override Then
                            If NF_Override_List IsNot Nothing AndAlso NF_Override_List.Count >= Count Then
                                min_ratio = NF_Override_List.Item(Count - 1)
                            Else
                                min_ratio = 0.0
                            End If
                        Else
                            min_ratio = 0.0
                        End If
                        ' AddMode receives the negated X, Y and Z lists together with Config,
                        ' Joints, Members, Masses, RisElems and RisMasses, so these should be set
                        ' before the modal run.
                        DynModes.AddMode(Count, Config, Ratio, min_ratio, Xvector, Yvector, Zvector, Joints, Members, Masses, RisElems, RisMasses)

                    End If

                    ' Checked for every candidate, so a CalcNumModes of 0 or less stops the scan
                    ' after the first index.
                    If Count >= CalcNumModes Then
                        Exit For
                    End If
                Next I1
                ' Disposing the eigen objects and forcing a full collection releases the 6N x 6N
                ' work matrices before the method returns.
                a_comma_cos.Dispose()
                Eigen.Dispose()
                'call the garbage collector.
                GC.Collect(2)
                GC.WaitForPendingFinalizers()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Adds Force along Dir_Vector to the three translational rows of joint position JointIndex
        ''' in Load. Dir_Vector is first scaled to unit length, so only its direction matters and it
        ''' must not be zero. Example: direction (3, 0, 4) with Force 10 adds 6 to X, 0 to Y and 8
        ''' to Z.
        ''' </summary>
        Public Sub Apply_Joint_Force(ByVal JointIndex As Integer, ByVal Dir_Vector As Vector, _
                                     ByRef Load As Vector, ByVal Force As Double)
            Dim Mag As Double
            Try
                ' Magnitude of the direction; dividing by it turns (3, 0, 4) into (0.6, 0, 0.8).
                Mag = Math.Pow(Dir_Vector(0) ^ 2 + Dir_Vector(1) ^ 2 + Dir_Vector(2) ^ 2, 0.5)
                Dim UDir_Vector As Vector = Dir_Vector / Mag
                Dim Load_X As Double = Force * UDir_Vector(0)
                Dim Load_Y As Double = Force * UDir_Vector(1)
                Dim Load_Z As Double = Force * UDir_Vector(2)

                Dim Row2 As Integer = MatrixRow(JointIndex, 1)
                Load(Row2) = Load(Row2) + Load_X
                Row2 = MatrixRow(JointIndex, 2)
                Load(Row2) = Load(Row2) + Load_Y
                Row2 = MatrixRow(JointIndex, 3)
                Load(Row2) = Load(Row2) + Load_Z
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Same as Apply_Joint_Force, but on the rotational rows 4 to 6, so the moment acts about
        ''' Dir_Vector; direction (0, 2, 0) with Moment 5 adds 5 to My only.
        ''' </summary>
        Public Sub Apply_Joint_Moment(ByVal JointIndex As Integer, ByVal Dir_Vector As Vector, ByRef Load As Vector, ByVal Moment As Double)
            Dim Mag As Double
            Try
                Mag = Math.Pow(Dir_Vector(0) ^ 2 + Dir_Vector(1) ^ 2 + Dir_Vector(2) ^ 2, 0.5)
                Dim UDir_Vector As Vector = Dir_Vector / Mag
                Dim Load_X As Double = Moment * UDir_Vector(0)
                Dim Load_Y As Double = Moment * UDir_Vector(1)
                Dim Load_Z As Double = Moment * UDir_Vector(2)

                Dim Row1 As Integer = MatrixRow(JointIndex, 4)
                Load(Row1) = Load(Row1) + Load_X
                Row1 = MatrixRow(JointIndex, 5)
                Load(Row1) = Load(Row1) + Load_Y
                Row1 = MatrixRow(JointIndex, 6)
                Load(Row1) = Load(Row1) + Load_Z

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Turns a uniform load on member MembIndex into joint forces and moments. Each global
        ''' component of the load is multiplied by the member's projected length on the other axes,
        ''' and half goes to each end. The fixed-end moment w * L^2 / 12 is added with opposite signs
        ''' at the two ends, taking a vertical member to run from top to bottom. Example: w = 10
        ''' along X on a vertical member 120 long puts 600 on each end's X row, +12,000 on the start
        ''' Mz row and -12,000 on the end Mz row.
        ''' </summary>
        Public Sub Apply_Memb_Uni_Force(ByVal MembIndex As Integer, ByVal Dir_Vector As Vector, _
                                        ByRef Load As Vector, ByVal Force_Uni_lbperinch As Double)
            Try
                Dim Row As Integer
                Dim Memb As clsMemb = Members.Item(MembIndex)
                Dim JtIndex1 As Integer = Joints.FindIndex(Memb.JointStart)
                Dim JtIndex2 As Integer = Joints.FindIndex(Memb.JointEnd)

                Dim Mag As Double = Math.Pow(Dir_Vector(0) ^ 2 + Dir_Vector(1) ^ 2 + Dir_Vector(2) ^ 2, 0.5)
                ' As in Apply_Joint_Force, the magnitude of Dir_Vector is divided out and only its
                ' direction counts.
                Dim UDir_Vector As Vector = Dir_Vector / Mag

                Dim Load_unichangedX As Double = Force_Uni_lbperinch * UDir_Vector(0)
                Dim Load_unichangedY As Double = Force_Uni_lbperinch * UDir_Vector(1)
                Dim Load_unichangedZ As Double = Force_Uni_lbperinch * UDir_Vector(2)
                ' Projected lengths are absolute, so the sign of each contribution depends only on
                ' the load direction, not on which way the member runs between its joints.
                Dim Member_Length_x As Double = Math.Abs(Memb.Length * Memb.Cx)
                Dim Member_Length_y As Double = Math.Abs(Memb.Length * Memb.Cy)
                Dim Member_Length_z As Double = Math.Abs(Memb.Length * Memb.Cz)

                '==================================================================================
                'x1 load
                'the start force load is from jt1 and the end load is from jt 2
                Row = MatrixRow(JtIndex1, 1)
                Load(Row) = Load(Row) + 0.5 * Load_unichangedX * Member_Length_y
                ' JtIndex 2
                Row = MatrixRow(JtIndex2, 1)
                Load(Row) = Load(Row) + 0.5 * Load_unichangedX * Member_Length_y

                Row = MatrixRow(JtIndex1, 6)
                Load(Row) = Load(Row) + Load_unichangedX * Member_Length_y ^ 2 / 12
                Row = MatrixRow(JtIndex2, 6)
                Load(Row) = Load(Row) - Load_unichangedX * Member_Length_y ^ 2 / 12


                ' now z axis for same x-direction
                '==================================================================================
                'JtIndex1     this should be the start joint
                Row = MatrixRow(JtIndex1, 1)
                ' The X load also acts over the member's Z projection: another half goes to each
                ' end's X row, and w * Lz^2 / 12 goes into My, plus at the start and minus at the
                ' end. For a member lying along Z, the X load acts only through this block.
                Load(Row) = Load(Row) + 0.5 * Load_unichangedX * Member_Length_z
                'JtIndex2     this should be the end joint
                Row = MatrixRow(JtIndex2, 1)
                Load(Row) = Load(Row) + 0.5 * Load_unichangedX * Member_Length_z

                Row = MatrixRow(JtIndex1, 5)
                Load(Row) = Load(Row) + Load_unichangedX * Member_Length_z ^ 2 / 12
                Row = MatrixRow(JtIndex2, 5)
                Load(Row) = Load(Row) - Load_unichangedX * Member_Length_z ^ 2 / 12

                'y direction
                'm_x1c
                Row = MatrixRow(JtIndex1, 2)
                ' A Y load uses the X projection for bending about Z (Mz plus at the start, minus
                ' at the end) and the Z projection for bending about X (Mx minus at the start,
                ' plus at the end). Example: w = 3 along Y on a member along X of length 40 puts
                ' 60 on each Y row, +400 on the start Mz row and -400 on the end Mz row.
                Load(Row) = Load(Row) + 0.5 * Load_unichangedY * Member_Length_x
                Row = MatrixRow(JtIndex2, 2)
                Load(Row) = Load(Row) + 0.5 * Load_unichangedY * Member_Length_x
                Row = MatrixRow(JtIndex1, 6)
                Load(Row) = Load(Row) + Load_unichangedY * Member_Length_x ^ 2 / 12
                Row = MatrixRow(JtIndex2, 6)
                Load(Row) = Load(Row) - Load_unichangedY * Member_Length_x ^ 2 / 12

                'm_y1a
                Row = MatrixRow(JtIndex1, 2)
                ' Along the member's own Y projection, the Y load only adds half to each end's Y
                ' row, with no end moment.
                Load(Row) = Load(Row) + 0.5 * Load_unichangedY * Math.Abs(Member_Length_y)
                Row = MatrixRow(JtIndex2, 2)
                Load(Row) = Load(Row) + 0.5 * Load_unichangedY * Math.Abs(Member_Length_y)

                'm_y1c
                Row = MatrixRow(JtIndex1, 2)
                Load(Row) = Load(Row) + 0.5 * Load_unichangedY * Member_Length_z
                Row = MatrixRow(JtIndex2, 2)
                Load(Row) = Load(Row) + 0.5 * Load_unichangedY * Member_Length_z
                Row = MatrixRow(JtIndex1, 4)
                Load(Row) = Load(Row) - Load_unichangedY * Member_Length_z ^ 2 / 12
                Row = MatrixRow(JtIndex2, 4)
                Load(Row) = Load(Row) + Load_unichangedY * Member_Length_z ^ 2 / 12

                'for Z
                'z1a
                Row = MatrixRow(JtIndex1, 3)
                ' A Z load bends about Y over the X projection (My minus at the start, plus at the
                ' end) and about X over the Y projection (Mx minus at the start, plus at the end).
                ' Example: w = 2 along Z on a member along X of length 100 adds 100 to each Z row,
                ' -1666.67 to the start My row and +1666.67 to the end My row.
                Load(Row) = Load(Row) + 0.5 * Load_unichangedZ * Member_Length_x
                Row = MatrixRow(JtIndex2, 3)
                Load(Row) = Load(Row) + 0.5 * Load_unichangedZ * Member_Length_x
                Row = MatrixRow(JtIndex1, 5)
                Load(Row) = Load(Row) - Load_unichangedZ * Member_Length_x ^ 2 / 12
                Row = MatrixRow(JtIndex2, 5)
                Load(Row) = Load(Row) + Load_unichangedZ * Member_Length_x ^ 2 / 12

                'z1b
                Row = MatrixRow(JtIndex1, 3)
                Load(Row) = Load(Row) + 0.5 * Load_unichangedZ * Member_Length_y
                Row = MatrixRow(JtIndex2, 3)
                Load(Row) = Load(Row) + 0.5 * Load_unichangedZ * Member_Length_y
                'input these values into the global force vector
                Row = MatrixRow(JtIndex1, 4)
                Load(Row) = Load(Row) - Load_unichangedZ * Member_Length_y ^ 2 / 12
                Row = MatrixRow(JtIndex2, 4)
                Load(Row) = Load(Row) + Load_unichangedZ * Member_Length_y ^ 2 / 12
            Catch ex As Exception
                Throw ex
            End Try

        End Sub
        ''' <summary>
        ''' Builds a load vector from the masses already placed on members and joints, pointing
        ''' along Dir_Vector and scaled by Factor. Apply_Masses_to_MembJoints must run first to fill
        ''' those masses. Example: a member Mass of 40 with Factor 1 and direction (0, -1, 0) adds
        ''' -20 to the Y row of each end joint.
        ''' </summary>
        Public Function Create_Mass_Load_Vector(ByVal Dir_Vector As Vector, ByVal Factor As Double) As Vector
            Dim Load As Vector = New Vector()
            Try

                'Use this code to resize the vector
                If Joints.Count > 0 Then
                    Load.Resize(Joints.Count * 6)
                End If

                For i As Integer = 0 To Members.Count - 1
                    Dim Memb As clsMemb = Members.Item(i)
                    Dim JtIdx1 As Integer = Joints.FindIndex(Memb.JointStart)
                    Dim JtIdx2 As Integer = Joints.FindIndex(Memb.JointEnd)

                    'Add the dead load to the element Load Vector for each member
                    Apply_Joint_Force(JtIdx1, Dir_Vector, Load, Factor * (Memb.Mass * 0.5))
                    Apply_Joint_Force(JtIdx2, Dir_Vector, Load, Factor * (Memb.Mass * 0.5))

                Next i

                ' Add the joint mass
                For i As Integer = 0 To Joints.Count - 1

                    Dim Joint As clsJoint = Joints.Item(i)
                    ' Each joint's own mass is added once in full, using the loop index directly
                    ' as the joint position.
                    Apply_Joint_Force(i, Dir_Vector, Load, Factor * Joint.Mass)
                Next

                Return Load

            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Returns the 0-based global row 6 * Index + ForceType - 1 for DOF ForceType (1 = Fx
        ''' through 6 = Mz) at joint position Index; position 2 and type 3 give 14. ForceType is a
        ''' String compared with numbers, so "3" and 3 act alike, and a value outside 1 to 6 leaves
        ''' the offset at 0, giving the joint's Fx row.
        ''' </summary>
        Public Function MatrixRow(ByVal Index As Integer, ByVal ForceType As String) As Integer
            Dim Temp As Integer
            Try
                ForceType = UCase(ForceType)

                If ForceType = 1 Then Temp = 0
                If ForceType = 2 Then Temp = 1
                If ForceType = 3 Then Temp = 2
                If ForceType = 4 Then Temp = 3
                If ForceType = 5 Then Temp = 4
                If ForceType = 6 Then Temp = 5

                MatrixRow = (Index + 1) * 6 - 6 + Temp
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Builds one load vector from a list of member and joint loads along Dir_Vector, each
        ''' scaled by Factor. "Member Uniform Load" entries go through Apply_Memb_Uni_Force and
        ''' "Joint Load" entries through Apply_Joint_Force, and any other LoadingType is ignored.
        ''' Number holds a member or joint number, which FindIndex converts to a position.
        ''' </summary>
        Public Function Create_Load_Vector(ByVal Forces As clsMembJointLoad_Collection, ByVal Dir_Vector As Vector, Optional ByVal Factor As Double = 1.0) As Vector
            Try
                Dim Load As Vector = New Vector
                '===================================================================
                'Use this code to resize the vector
                If Joints.Count > 0 Then
                    Load.Resize(Joints.Count * 6)
                End If

                For i As Integer = 0 To Forces.Count - 1
                    Dim Lod As clsMembJointLoad = Forces.Item(i)
                    With Lod

                        If .LoadingType = "Member Uniform Load" Then
                            Dim MembIndex As Integer = Members.FindIndex(.Number)
                            Me.Apply_Memb_Uni_Force(MembIndex, Dir_Vector, Load, .Load * Factor)
                        ElseIf .LoadingType = "Joint Load" Then
                            Me.Apply_Joint_Force(Joints.FindIndex(.Number), Dir_Vector, Load, .Load * Factor)
                        End If
                    End With
                Next i
                Return Load
            Catch ex As Exception
                Throw ex
            End Try

        End Function
        ''' <summary>
        ''' Returns mass per unit of elevation between YBot and YTop. The numerator is the masses of
        ''' members lying fully in the range plus the masses of their joints within it. The divisor
        ''' is the span from the highest member start to the lowest member end among those members.
        ''' </summary>
        Public Function Avg_Weight_of_Range(ByVal YTop As Double, ByVal YBot As Double) As Double
            'Purpose: Returns the Average Weight Over Specified Range of Risers

            Try
                Dim Wt, YT, WT_String As Double
                Wt = 0
                YT = 0
                ' WT_String starts at 9.0E+99, so the first in-range member end replaces it.
                WT_String = 9.0E+99

                For mindex As Integer = 0 To Members.Count - 1
                    With Members.Item(mindex)
                        Dim MembR As Double = .Mass
                        Dim JtStart As clsJoint = Joints.FindInst(.JointStart)
                        Dim JtEnd As clsJoint = Joints.FindInst(.JointEnd)
                        ' Joint Y values are divided by 12 before any comparison, so YTop and YBot
                        ' must be given in those divided units.
                        Dim JtStartElev As Double = JtStart.Y / 12
                        Dim JtEndElev As Double = JtEnd.Y / 12

                        'this converts the joint ht to nearest 12 inches so that the member is included in calc
                        If ElevMatch(JtStartElev, YTop) Then JtStartElev = YTop
                        ' When ElevMatch reports that a joint elevation equals a bound, the
                        ' elevation is set onto that bound, so members ending exactly at YTop or
                        ' YBot pass the strict comparisons below.
                        If ElevMatch(JtEndElev, YTop) Then JtEndElev = YTop
                        If ElevMatch(JtStartElev, YBot) Then JtStartElev = YBot
                        If ElevMatch(JtEndElev, YBot) Then JtEndElev = YBot

                        'If the member is completely in range
                        If JtStartElev <= YTop And JtStartElev > YBot And _
                            JtEndElev >= YBot And JtEndElev < YTop Then
                            ' The full-member test expects the start joint above the end joint:
                            ' start in (YBot, YTop] and end in [YBot, YTop). With YTop 20 and YBot
                            ' 10, a member from 20 down to 15 counts, and so does one from 15 down
                            ' to 10.
                            Wt = Wt + .Mass
                            If JtStartElev > YT Then YT = JtStartElev
                            If JtEndElev < WT_String Then WT_String = JtEndElev
                        End If

                        ' add the joint masses in range
                        If JtStartElev <= YTop And JtStartElev >= YBot Then Wt = Wt + JtStart.Mass
                        ' Joint masses are added for each member end in range, separately from the
                        ' full-member test, so a joint shared by two members is counted once for
                        ' each of them.
                        If JtEndElev <= YTop And JtEndElev >= YBot Then Wt = Wt + JtEnd.Mass

                    End With
                Next mindex

                ' If no member is fully in range, YT stays 0 and WT_String stays 9.0E+99, so the
                ' result is a tiny negative number near zero; a span of zero divides by zero.
                Return Wt / (YT - WT_String)

            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Builds an output block holding one table: an Elevation column from the RisElems
        ''' elevations, then one column per mode holding DynModes(i).NormalizedModeShapeList with
        ''' the mode's frequency in the header. NumModes must not exceed the number of modes in
        ''' DynModes, and each shape list is expected to line up with the RisElems elevations.
        ''' </summary>
        Public Function Summary_Mode(ByVal NumModes As Integer, ByRef TOC As clsTOC_Collection, ByVal Units As String) As clsOutput_Collection
            'General Loading Section
            Try
                Dim Elevations As New ArrayList
                Dim EigenVectors As New Valretro_Arraylist.ArrayList_Collection
                For i As Integer = 0 To NumModes - 1
                    Dim VectorList As New ArrayList
                    EigenVectors.Add(VectorList)
                Next i

                For i As Integer = 0 To RisElems.Count - 1
                    ' Elevations are listed in RisElems order, without sorting.
                    Dim R As clsRisElem = RisElems.Item(i)
                    Elevations.Add(R.Elev)
                Next i

                For i As Integer = 0 To NumModes - 1
                    Dim NMShapes As New ArrayList
                    NMShapes = (DynModes(i).NormalizedModeShapeList)
                    EigenVectors.Item(i) = NMShapes
                Next i

                '-----------------------
                'Mode shape table
                '-----------------------
                Dim Table As New clsTableData
                Table.Cols.AddCol("Elevation", "", Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Elevations, "ENGLISH", Units)

                ' Unit_Hz formats the mode's frequency into the column header, and the shape
                ' values themselves are formatted with Unit_Mode.
                For i As Integer = 0 To NumModes - 1
                    Dim ModeList As ArrayList = EigenVectors.Item(i)
                    Dim Units_Hz As String = "(" & Unit_Hz.SendStrToForm(DynModes.Item(i).Frequency, Units, True, False) & ")"
                    Table.Cols.AddCol("Mode # " + StrInt(i + 1), Units_Hz, Unit_Mode, HorizontalAlignment.Right, HorizontalAlignment.Center, ModeList, "ENGLISH", Units)
                Next i

                ' Config.Desc goes into the table title, so tables from different configurations
                ' can be told apart in the report.
                Dim TableDesc As String = "    Mode Shape (" + Config.Desc + ")"
                Table.SetAll(TableDesc, TableDesc, "", 4, 85, Font_Normal, Font_Normal, True, False, True, True, True, HorizontalAlignment.Center, False)

                '---------------------
                'Create Return Object
                '----------------------
                Dim Out As New clsOutput_Collection
                Out.AddBlank()
                Out.AddTable(Table, Nothing)
                Out.AddBlank()

                Return Out

            Catch ex As Exception
                Throw ex
            End Try

        End Function
        ''' <summary>
        ''' Adds each guy's last-iteration tension for load LoadNum as a pair of equal and opposite
        ''' joint forces, into column 0 of JtForces only. The forces act along the line between the
        ''' guy's dummy joint (Jt1) and its DM joint (JT2), pushing Jt1 toward JT2 and JT2 toward
        ''' Jt1. Example: Jt1 at (0, 0, 0), JT2 at (30, 40, 0) and tension 100 add (60, 80, 0) at
        ''' Jt1 and (-60, -80, 0) at JT2.
        ''' </summary>
        Public Sub Apply_Cable_Preload_Forces(ByVal LoadNum As Integer, ByRef JtForces As Matrix)
            'Example F_x1 = F*(x1-x_dummy)/Length
            '             F_y1 = F*(y1-y_dummy)/Length
            '             F_z1 = F*(z1-z_dummy)/Length
            'the x_dummy variables are at a lower elevation
            'this adjusts the F direction so that it is always tension
            Try
                For CableTypeNum As Integer = 0 To GuySys.GuySets.Count - 1
                    Dim Gset As clsGuySet = GuySys.GuySets.Item(CableTypeNum)

                    For i As Integer = 0 To GuySys.GuysPerSet - 1

                        Dim MembNum = Gset.MembNum_Guy(i)
                        Dim Jt1 As clsJoint = Gset.Joints_Dummy(i)
                        Dim JT2 As clsJoint = Gset.Joints_DM(i)

                        Dim Del_X As Double = Jt1.X - JT2.X
                        Dim Del_Y As Double = Jt1.Y - JT2.Y
                        Dim Del_Z As Double = Jt1.Z - JT2.Z
                        ' Length comes from the current joint coordinates and must not be zero,
                        ' because every component below is divided by it.
                        Dim Length As Double = Math.Pow(Del_X ^ 2 + Del_Y ^ 2 + Del_Z ^ 2, 0.5)
                        ' The tension comes from GuyTensions.LastIteration for this set index, guy
                        ' index and load, so the preload follows the latest stored tension
                        ' iteration.
                        Dim PreLoad As Double = GuyTensions.LastIteration(CableTypeNum, i, LoadNum).Tension


                        Dim Jt1Index = Joints.FindIndex(Jt1.Num)
                        Dim JT2Index = Joints.FindIndex(JT2.Num)
                        Dim Row = Me.MatrixRow(Jt1Index, 1)
                        Dim Load As Double = 1.0

                        ' Subtracting at Jt1 and adding the same amounts at JT2 keeps the pair
                        ' self-balancing, so the net force on the structure from each guy is zero.
                        JtForces.Item(Row, 0) = JtForces.Item(Row, 0) - Load * PreLoad * Del_X / Length
                        JtForces.Item(Row + 1, 0) = JtForces.Item(Row + 1, 0) - Load * PreLoad * Del_Y / Length
                        JtForces.Item(Row + 2, 0) = JtForces.Item(Row + 2, 0) - Load * PreLoad * Del_Z / Length

                        Row = Me.MatrixRow(JT2Index, 1)

                        JtForces.Item(Row, 0) = JtForces.Item(Row, 0) + Load * PreLoad * Del_X / Length
                        JtForces.Item(Row + 1, 0) = JtForces.Item(Row + 1, 0) + Load * PreLoad * Del_Y / Length
                        JtForces.Item(Row + 2, 0) = JtForces.Item(Row + 2, 0) + Load * PreLoad * Del_Z / Length
                    Next i
                Next CableTypeNum
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Returns True as soon as any riser element has a nonzero Press, and False when none does
        ''' or RisElems is empty.
        ''' </summary>
        Public Function IsPressure() As Boolean
            Dim IsGood As Boolean = False
            Try
                For Each RE As clsRisElem In RisElems
                    If RE.Press <> 0.0 Then
                        IsGood = True
                        Return IsGood
                    End If
                Next

                Return IsGood
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Typed list of analyses, with selectors that return clones of the analysis holding the lowest
    ''' frequency or period, and report builders that read every entry.
    ''' </summary>
    Public Class clsRisFEA_Collection
        Inherits CollectionBase
        Private _Elev_Adj As Double

        ''' <summary>
        ''' Returns Nothing for an index past the end or when the list is empty; a negative index is
        ''' passed to the underlying list, which throws ArgumentOutOfRangeException.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsRisFEA
            Get
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return DirectCast(List.Item(Index), clsRisFEA)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Property Elev_Adj() As Double
            Get
                Return _Elev_Adj
            End Get
            Set(ByVal value As Double)
                _Elev_Adj = value
            End Set
        End Property

        ''' <summary>
        ''' Creates a new analysis through the SetAll overload that keeps RisElems and RisMasses,
        ''' then appends it.
        ''' </summary>
        Public Sub Add(ByVal Joints As clsJoint_Collection, ByVal Members As clsMemb_Collection, _
                    ByVal Restraints As clsJointRestraint_Collection, ByVal Loads As Matrix, _
                    ByVal RisElems As clsRisElem_Collection, _
                    ByVal RisMasses As clsRisMembJointLoad_Collection, ByVal Wt As Double, _
                    ByVal COG As Double)

            Dim FEA As New clsRisFEA
            With FEA
                .SetAll(Joints, Members, Restraints, Loads, RisElems, RisMasses, Wt, COG)
            End With
            List.Add(FEA)
        End Sub
        ''' <summary>
        ''' Appends the given analysis as it is, without cloning it.
        ''' </summary>
        Public Sub Add(ByVal FEA As clsRisFEA)

            List.Add(FEA)
        End Sub
        ''' <summary>
        ''' Builds a "Frequency Summary" table with one row per analysis: its Config description and
        ''' direction, then a column for each of the first NumModes mode frequencies. Every analysis
        ''' must hold at least NumModes modes in DynModes.
        ''' </summary>
        Public Function Summary_Frequency(ByVal NumModes As Integer, ByRef TOC As clsTOC_Collection, ByVal Units As String) As clsOutput_Collection
            Dim Out As New clsOutput_Collection
            Try
                Dim Num As New ArrayList
                Dim Corroded As New ArrayList
                Dim Hot As New ArrayList
                Dim Dir As New ArrayList
                Dim Ang As New ArrayList
                Dim Freqs As New Valretro_Arraylist.ArrayList_Collection
                Dim Notes As New ArrayList
                ' One frequency list is prepared per mode, so each column gathers mode k from
                ' every analysis, in list order.
                For i As Integer = 0 To NumModes - 1
                    Dim ModeList As New ArrayList
                    Freqs.Add(ModeList)
                Next i

                For i As Integer = 0 To List.Count - 1
                    Dim FEA As clsRisFEA = List.Item(i)
                    Dim Cfg As clsConfig = FEA.Config
                    Num.Add(i + 1)
                    If Cfg.Corroded = True Then
                        Corroded.Add("True")
                    Else
                        Corroded.Add("False")
                    End If
                    If Cfg.Hot = True Then
                        Hot.Add("True")
                    Else
                        Hot.Add("False")
                    End If
                    Notes.Add(Cfg.Desc)
                    Dir.Add(Cfg.Direction)
                    Ang.Add(Cfg.RiserAngle)
                    Cfg = Nothing

                    For j As Integer = 0 To NumModes - 1
                        Dim ModeList As ArrayList = Freqs.Item(j)
                        ' Modes are read by position, so analyses line up by the order in which
                        ' their modes were added, not by ModeNum.
                        ModeList.Add(FEA.DynModes.Item(j).Frequency)
                    Next j
                Next i

                Out.AddBlank()
                Dim Table As New clsTableData
                With Table
                    .Cols.AddCol("Description", "", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, Notes, "ENGLISH", Units)
                    .Cols.AddCol("Direction", "", Unit_Deg, HorizontalAlignment.Right, HorizontalAlignment.Center, Dir, "ENGLISH", Units)
                    For k As Integer = 0 To NumModes - 1
                        Dim Freq As ArrayList = Freqs.Item(k)
                        .Cols.AddCol("Mode", "# " & StrInt(k + 1), Unit_Hz, HorizontalAlignment.Right, HorizontalAlignment.Center, Freq, "ENGLISH", Units)
                    Next k
                    .SetAll("Frequency Summary", "Frequency Summary", "", 4, 85, Font_Normal, Font_Normal, True, False, True, True, True, HorizontalAlignment.Center, False)
                End With
                Out.AddTable(Table, Nothing)

                Out.AddBlank()
                Return Out

            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Scans every mode of every analysis and returns a clone of the analysis owning the single
        ''' lowest frequency; ties keep the first one found because the comparison is strict. An
        ''' empty list, or one with no modes, returns a new, empty clsRisFEA.
        ''' </summary>
        Public Function FEA_MinFreq() As clsRisFEA
            ' Min starts at 9.0E+99, so any real frequency replaces it on the first comparison.
            Dim Min As Double = 9.0E+99
            Dim Out As New clsRisFEA
            Try
                For Each FEA As clsRisFEA In List
                    Dim DynModes As clsDynMode_Collection = FEA.DynModes
                    For i As Integer = 0 To DynModes.Count - 1
                        Dim Freq As Double = DynModes.Item(i).Frequency
                        If Freq < Min Then
                            Min = Freq
                            ' A clone is taken at each new minimum, so one analysis may be cloned
                            ' several times before the scan ends.
                            Out = FEA.Clone
                        End If
                    Next i
                Next

                Return Out
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Works like FEA_MinFreq, but only modes whose ModeNum equals the argument are compared,
        ''' and the smallest Period wins. If no analysis has that mode number, a new, empty
        ''' clsRisFEA is returned.
        ''' </summary>
        Public Function FEA_MinPeriod(ByVal ModeNum As Integer) As clsRisFEA
            'Purpose:  This routine searches through the periods of each mode
            '          and then brings back the min.
            Dim Min As Double = 9.0E+99
            Dim Out As New clsRisFEA
            Try
                For Each FEA As clsRisFEA In List
                    Dim DynModes As clsDynMode_Collection = FEA.DynModes
                    For i As Integer = 0 To DynModes.Count - 1
                        ' Matching is by the mode's ModeNum value, not by its position in
                        ' DynModes.
                        With DynModes.Item(i)
                            Dim Period As Double = .Period
                            If .ModeNum = ModeNum Then
                                If Period < Min Then
                                    Min = Period
                                    Out = FEA.Clone
                                End If
                            End If
                        End With
                    Next i
                Next

                Return Out
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Joins each analysis's mode-shape table block in list order, by calling
        ''' clsRisFEA.Summary_Mode with the same arguments.
        ''' </summary>
        Public Function Summary_Mode(ByVal NumModes As Integer, ByRef TOC As clsTOC_Collection, ByVal Units As String) As clsOutput_Collection
            'General Loading Section
            Dim Out As New clsOutput_Collection
            Try
                Dim FEA As clsRisFEA

                For Each FEA In List
                    Out.Add(FEA.Summary_Mode(NumModes, TOC, Units))
                Next

                'Return Object
                Return Out

            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class
End Module
