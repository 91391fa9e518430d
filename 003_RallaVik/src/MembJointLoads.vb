' Holds two kinds of load records and the collections that manage them. Numbered records attach a
' uniform load to a member number or a point load to a joint number. Riser records place the same
' kinds of load by elevation instead, with a corroded variant. ConvertToMembJointLoads turns riser
' records into numbered records by looking up joints at those elevations and members between them.
' The numbered collection then feeds totals, effective-mass figures, report tables and
' StaadPro_Out text. LoadingType always holds one of the two constants below, and every branch in
' the module dispatches on that string.
Imports System.Math
Imports System.Drawing
Imports System.Windows.Forms

Public Module MembJointLoads

    ''' <summary>
    ''' Stored in LoadingType to mark a load spread along a member. Every dispatch in this module
    ''' compares against this exact text, so changing it changes every branch.
    ''' </summary>
    Public Const LoadType_Uni As String = "Member Uniform Load"
    ''' <summary>
    ''' Stored in LoadingType to mark a concentrated load at a joint. It is the only other value the
    ''' branches recognise.
    ''' </summary>
    Public Const LoadType_Joint As String = "Joint Load"

    ''' <summary>
    ''' One numbered load. Number is a member number when LoadingType is the uniform constant and a
    ''' joint number when it is the joint constant. The uniform-load adders in the collection store
    ''' Load per inch.
    ''' </summary>
    Public Class clsMembJointLoad

        Public Property Desc As String
        Public Property LoadingType As String
        ''' <summary>
        ''' LoadType is a caller-supplied category passed through unchanged, unlike LoadingType,
        ''' which drives the uniform-versus-joint dispatch.
        ''' </summary>
        Public Property LoadType As String
        Public Property Number As Integer
        ''' <summary>
        ''' For uniform loads this is force per unit length, and callers such as TotalLoad multiply
        ''' it by member length. For joint loads it is a force.
        ''' </summary>
        Public Property Load As Double

        ''' <summary>
        ''' Fills this instance in place as a uniform member load. The value is stored exactly as
        ''' given, with no unit conversion, unlike the per-foot adders in the collection.
        ''' </summary>
        Public Sub AddMembUni(ByVal _Desc As String, ByVal _MemberNumber As Integer, ByVal _UniformLoad As Double, ByVal _LoadType As String)
            LoadingType = MembJointLoads.LoadType_Uni
            Desc = _Desc
            Number = _MemberNumber
            Load = _UniformLoad
            LoadType = _LoadType
        End Sub
        ''' <summary>
        ''' Fills this instance in place as a joint load on the given joint number, storing the load
        ''' unchanged.
        ''' </summary>
        Public Sub AddJointLd(ByVal _Desc As String, ByVal _JointNumber As Integer, ByVal _JointLoad As Double, ByVal _LoadType As String)
            LoadingType = MembJointLoads.LoadType_Joint
            Desc = _Desc
            Number = _JointNumber
            Load = _JointLoad
            LoadType = _LoadType
        End Sub
        ''' <summary>
        ''' Writes all fields on one console line for debugging, with Load rounded to two decimals.
        ''' </summary>
        Public Sub ConsoleWriteline()
            Dim output As String
            output = ""
            output &= " Desc = " & Desc
            output &= " LoadingType = " & LoadingType
            output &= " LoadType = " & LoadType
            output &= " Number = " & Number.ToString
            output &= " Load = " & Format(Load, "0.00")
            System.Console.WriteLine(output)
        End Sub
        ''' <summary>
        ''' Returns a new instance with every property copied. All properties are strings or value
        ''' types, so the copy shares no mutable state with the original.
        ''' </summary>
        Public Function Clone() As clsMembJointLoad
            Dim returnVal As New clsMembJointLoad
            With returnVal
                .Desc = Desc
                .LoadingType = LoadingType
                .LoadType = LoadType
                .Number = Number
                .Load = Load
            End With
            Return returnVal
        End Function

    End Class

    ''' <summary>
    ''' Typed list of numbered loads built on CollectionBase. The Add overloads convert units before
    ''' storing, so every uniform Load in this list is per inch whichever adder created it.
    ''' </summary>
    Public Class clsMembJointLoad_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' Stores the per-inch value as given, because per inch is already the internal unit.
        ''' </summary>
        Public Sub AddMembUni_lb_per_in(ByVal _Desc As String, _
                               ByVal _MemberNumber As Integer, _
                               ByVal _UniformLoad_lb_per_in As Double, _
                               ByVal _LoadType As String)

            Dim NewInstance As New clsMembJointLoad
            With NewInstance
                .LoadingType = MembJointLoads.LoadType_Uni
                .Desc = _Desc
                .Number = _MemberNumber
                .Load = _UniformLoad_lb_per_in
                .LoadType = _LoadType
            End With
            List.Add(NewInstance)
        End Sub

        ''' <summary>
        ''' Converts per foot to per inch before storing. For example, 120 lb/ft is stored as 120 ×
        ''' 1/12 = 10.
        ''' </summary>
        Public Sub AddMembUni_lb_per_ft(ByVal _Desc As String, ByVal _MemberNumber As Integer, ByVal _UniformLoad_lb_per_ft As Double, ByVal _LoadType As String)
            Dim NewInstance As New clsMembJointLoad
            With NewInstance
                .LoadingType = MembJointLoads.LoadType_Uni
                .Desc = _Desc
                .Number = _MemberNumber
                ' This division by 12 is undone in the report methods, which multiply Load by 12
                ' to print per-foot values.
                .Load = _UniformLoad_lb_per_ft * (1 / 12)
                .LoadType = _LoadType
            End With
            List.Add(NewInstance)
        End Sub
        ''' <summary>
        ''' Adds one uniform load per member number in the list, each with the same converted load.
        ''' An empty list adds nothing. Items must convert to Integer, because each is assigned to
        ''' Number.
        ''' </summary>
        Public Sub AddMembUni_lb_per_ft(ByVal _Desc As String, ByVal _MemberNumberList As ArrayList, ByVal _UniformLoad_lb_per_ft As Double, ByVal _LoadType As String)
            Try
                ' Items are added in list order. A duplicate member number yields two separate
                ' records, and later sums add both.
                For i As Integer = 0 To _MemberNumberList.Count - 1
                    Dim NewInstance As New clsMembJointLoad
                    With NewInstance
                        .LoadingType = MembJointLoads.LoadType_Uni
                        .Desc = _Desc
                        .Number = _MemberNumberList(i)
                        .Load = _UniformLoad_lb_per_ft * (1 / 12)
                        .LoadType = _LoadType
                    End With
                    List.Add(NewInstance)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Converts an N/m value with the fixed factor and then the 1/12 step, for example 100 →
        ''' 100 × 0.0685218… × 1/12 ≈ 0.571. The result is stored with the same per-inch meaning as
        ''' the other uniform adders.
        ''' </summary>
        Public Sub AddMembUni_N_per_m(ByVal _Desc As String, _
                               ByVal _MemberNumber As Integer, _
                               ByVal _UniformLoad_N_per_m As Double, _
                               ByVal _LoadType As String)

            Dim NewInstance As New clsMembJointLoad
            With NewInstance
                .LoadingType = MembJointLoads.LoadType_Uni
                .Desc = _Desc
                .Number = _MemberNumber
                .Load = _UniformLoad_N_per_m * 0.06852186150446359 * (1 / 12)
                .LoadType = _LoadType
            End With
            List.Add(NewInstance)
        End Sub
        ''' <summary>
        ''' List version of the per-inch adder. One record per member number, with no conversion.
        ''' </summary>
        Public Sub AddMembUni_lb_per_in(ByVal _Desc As String, ByVal _MemberNumberList As ArrayList, ByVal _UniformLoad_lb_per_in As Double, ByVal _LoadType As String)
            Try
                For i As Integer = 0 To _MemberNumberList.Count - 1
                    Dim NewInstance As New clsMembJointLoad
                    With NewInstance
                        .LoadingType = MembJointLoads.LoadType_Uni
                        .Desc = _Desc
                        .Number = _MemberNumberList(i)
                        .Load = _UniformLoad_lb_per_in
                        .LoadType = _LoadType
                    End With
                    List.Add(NewInstance)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Adds a single joint load with the force stored unchanged.
        ''' </summary>
        Public Sub AddJointLd(ByVal _Desc As String, _
                              ByVal _JointNumber As Integer, _
                              ByVal _JointLoad As Double, _
                              ByVal _LoadType As String)

            Dim NewInstance As New clsMembJointLoad
            With NewInstance
                .LoadingType = MembJointLoads.LoadType_Joint
                .Desc = _Desc
                .Number = _JointNumber
                .Load = _JointLoad
                .LoadType = _LoadType
            End With
            List.Add(NewInstance)
        End Sub
        ''' <summary>
        ''' Adds one identical joint load to every joint number from start to end inclusive.
        ''' ConvertToMembJointLoads passes the same number twice to get exactly one record.
        ''' </summary>
        Public Sub AddJointLd(ByVal _Desc As String, _
                       ByVal _JointNumberStart As Integer, _
                       ByVal _JointNumberEnd As Integer, _
                       ByVal _JointLoad As Double, _
                       ByVal _LoadType As String)
            Try
                ' When start is greater than end, the loop body never runs and nothing is added.
                ' When they are equal, one record is added.
                For i As Integer = _JointNumberStart To _JointNumberEnd
                    Dim NewInstance As New clsMembJointLoad
                    With NewInstance
                        .LoadingType = MembJointLoads.LoadType_Joint
                        .Desc = _Desc
                        .Number = i
                        .Load = _JointLoad
                        .LoadType = _LoadType
                    End With
                    List.Add(NewInstance)
                Next

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Adds the instance itself, not a copy, so later edits to it show up in this list.
        ''' </summary>
        Public Sub Add(ByVal Inst As clsMembJointLoad)
            List.Add(Inst)
        End Sub
        ''' <summary>
        ''' Appends the other collection's items by reference. Both collections then share the same
        ''' load objects; use Clone first if they must stay independent.
        ''' </summary>
        Public Sub Add(ByVal Collection As clsMembJointLoad_Collection)
            For Each itm As clsMembJointLoad In Collection
                List.Add(itm)
            Next
        End Sub
        ''' <summary>
        ''' An out-of-range index shows a message box and leaves the list unchanged, so callers get
        ''' no exception and no return value signalling failure.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub
        ''' <summary>
        ''' Casts the stored object back to the load type. An out-of-range index raises the
        ''' underlying list's exception here, not a message box.
        ''' </summary>
        Public Default ReadOnly Property Item(ByVal index As Integer) As clsMembJointLoad
            Get
                Return List(index)
            End Get
        End Property
        ''' <summary>
        ''' Deep copy: each item is cloned, so editing the copy never changes this collection.
        ''' </summary>
        Public Function Clone() As clsMembJointLoad_Collection
            Dim returnval As New clsMembJointLoad_Collection
            For Each i As clsMembJointLoad In List
                returnval.Add(i.Clone)
            Next
            Return returnval
        End Function

        ''' <summary>
        ''' Returns the uniform load on one member plus shares of the joint loads at its two ends,
        ''' expressed per unit length. Each joint load is split evenly among the members counted at
        ''' that joint. For example: a 120-inch member with 2 lb/in of uniform load; 300 lb at the
        ''' start joint with 3 members counted; 200 lb at the end joint with 2 members counted. That
        ''' gives (2 × 120 + 100 + 100) / 120 ≈ 3.67.
        ''' </summary>
        Public Function EffMembMass_lb_per_in(ByVal MembNum As Integer,
                                         ByVal Members As Valretro_FEA.clsMemb_Collection,
                                         ByVal Joints As Valretro_FEA.clsJoint_Collection,
                                         Optional ByVal Incl_Rigid As Boolean = True,
                                         Optional ByVal Incl_Guy As Boolean = True) As Double
            Try
                ' Member and end joints are looked up once, before the loop; the loop then only
                ' compares numbers.
                Dim MembIndx As Integer = Members.FindIndex(MembNum)
                Dim memb As Valretro_FEA.clsMemb = Members(MembIndx)
                Dim JointStart As Valretro_FEA.clsJoint = Joints.FindInst(memb.JointStart)
                Dim JointEnd As Valretro_FEA.clsJoint = Joints.FindInst(memb.JointEnd)

                Incl_Rigid = False
                Incl_Guy = False

                ' These counts are the divisors for joint loads at each end.
                Dim NumMembsStart As Integer = Members.NumMembsConnectedToJoint(JointStart.Num, Incl_Rigid, Incl_Guy)
                Dim NumMembsEnd As Integer = Members.NumMembsConnectedToJoint(JointEnd.Num, Incl_Rigid, Incl_Guy)
                Dim TotUniLoad_lb_per_in As Double = 0
                Dim TotJntLoadStart_lb As Double = 0
                Dim TotJntLoadEnd_lb As Double = 0

                ' One pass over all loads collects both kinds. Several loads on the same member or
                ' joint all accumulate.
                For i As Integer = 0 To List.Count - 1
                    Dim clsMbJnLd As clsMembJointLoad = List(i)
                    With clsMbJnLd
                        If .LoadingType = LoadType_Joint Then
                            ' The start and end tests are separate Ifs, so a joint number matching
                            ' both ends would contribute twice.
                            If JointStart.Num = .Number Then TotJntLoadStart_lb += .Load / NumMembsStart
                            If JointEnd.Num = .Number Then TotJntLoadEnd_lb += .Load / NumMembsEnd
                        ElseIf .LoadingType = LoadType_Uni Then
                            If MembNum = .Number Then TotUniLoad_lb_per_in += .Load
                        End If

                    End With
                Next
                ' Uniform load is turned into a force over the member length, the two joint shares
                ' are added, and the sum is divided back by the length to give a per-length
                ' figure.
                EffMembMass_lb_per_in = TotUniLoad_lb_per_in * memb.Length + TotJntLoadStart_lb + TotJntLoadEnd_lb
                EffMembMass_lb_per_in /= memb.Length

            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Lumps mass at a joint: the joint's own Mass plus half the Mass of each member connected
        ''' to it. For example, a 50 joint with members of 100 and 60 gives 50 + 50 + 30 = 130.
        ''' </summary>
        Public Function EffJointMass_lb(ByVal JointNum As Integer, _
                                        ByVal Members As Valretro_FEA.clsMemb_Collection, _
                                        ByVal Joints As Valretro_FEA.clsJoint_Collection) As Double
            Try
                Dim NumMembs As Double = Members.NumMembsConnectedToJoint(JointNum, True, True)
                Dim MembList As ArrayList = Members.MembsConnectedToJoint(JointNum)
                Dim Jtindx As Integer = Joints.FindIndex(JointNum)
                Dim Jnt As Valretro_FEA.clsJoint = Joints(Jtindx)
                ' The running total starts from the joint's own mass, so a joint with no connected
                ' members returns just that.
                Dim ReturnVal As Double = Jnt.Mass
                For i As Integer = 0 To MembList.Count - 1
                    Dim MembNum As Integer = MembList(i)
                    Dim MembIndx As Integer = Members.FindIndex(MembNum)
                    Dim Memb As Valretro_FEA.clsMemb = Members(MembIndx)
                    ' Halving splits each member's mass between its two end joints.
                    ReturnVal += Memb.Mass / 2
                Next
                Return ReturnVal
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Sums the total force in the collection. Joint loads are added as given. Each uniform
        ''' load is multiplied by its member's Length. Passing MembTypes restricts uniform loads to
        ''' members whose MembType appears in the list; joint loads are always counted. An empty,
        ''' non-Nothing MembTypes list therefore excludes every uniform load.
        ''' </summary>
        Public Function TotalLoad(ByVal Members As Valretro_FEA.clsMemb_Collection,
                                  Optional ByVal MembTypes As ArrayList = Nothing) As Double
            Try
                Dim ReturnVal As Double = 0
                For i As Integer = 0 To List.Count - 1
                    Dim Ld As clsMembJointLoad = List(i)
                    With Ld
                        ' Joint loads ignore the MembTypes filter entirely.
                        If .LoadingType = LoadType_Joint Then
                            ReturnVal += .Load
                        ElseIf .LoadingType = LoadType_Uni Then
                            ' Looks up the member by number so its length and type can be used.
                            ' Number on uniform loads is a member number.
                            Dim Memb As Valretro_FEA.clsMemb = Members.FindInst(.Number)
                            Dim len As Double = Memb.Length
                            Dim addlength As Boolean = False
                            ' Any single match turns addlength on. Later non-matches never turn it
                            ' off, so duplicate types in the list are harmless.
                            If MembTypes IsNot Nothing Then
                                For j As Integer = 0 To MembTypes.Count - 1
                                    Dim MbTp As String = MembTypes(j)
                                    If Memb.MembType = MbTp Then addlength = True
                                Next
                            Else
                                addlength = True
                            End If
                            ' Per-length load times length gives force. For example, 10 per inch
                            ' on a 120-inch member adds 1200.
                            If addlength Then ReturnVal += (.Load * len)
                        End If
                    End With
                Next
                Return ReturnVal
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Builds report output with a uniform-load table and a joint-load table. Elevations are
        ''' joint Y divided by 12. Uniform loads are shown multiplied by 12, with a total-force
        ''' column. The header is added only when the collection has any loads. This variant applies
        ''' no elevation offset and adds no total row to the joint table.
        ''' </summary>
        Public Function Generate_Output(ByVal FEA As Valretro_RisFEA.clsRisFEA,
                              ByVal Elev_Adj As Double, ByVal TOCentry As String,
                              ByVal Title1 As String, ByVal Title2 As String,
                              ByVal Units As String,
                              ByRef TOC As ValretroOutput.clsTOC_Collection) As ValretroOutput.clsOutput_Collection
            Try
                Dim Output As New ValretroOutput.clsOutput_Collection
                Dim Elev_Top_in As New ArrayList
                Dim Elev_Bot_in As New ArrayList
                Dim UnifLoad_lb_per_ft As New ArrayList
                Dim Total_Force_lbs As New ArrayList
                Dim Elev_Top_Lft As New ArrayList
                Dim Elev_Bot_Lft As New ArrayList
                Dim JtElevs As New ArrayList
                Dim JtForces_lb As New ArrayList

                '*****************************MEMBER UNIFORM LOADS*******************************

                If List.Count > 0 Then
                    ' A blank line precedes the header, unlike in Output.
                    Output.AddBlank()
                    Output.AddHdr(TOCentry, Title1, Title2, "NEUTRAL", HorizontalAlignment.Center, Color.Empty, 12, FontStyle.Bold)
                End If
                ' Uniform and joint rows are gathered into separate parallel lists in one pass,
                ' keeping the collection's order within each table.
                For Each itm As clsMembJointLoad In List
                    With itm
                        If .LoadingType = LoadType_Uni Then
                            Dim indx As Integer = FEA.Members.FindIndex(.Number)
                            Dim Memb As Valretro_FEA.clsMemb = FEA.Members(indx)
                            Dim JtTop As Valretro_FEA.clsJoint = FEA.Joints.FindInst(Memb.JointStart)
                            Dim JtBot As Valretro_FEA.clsJoint = FEA.Joints.FindInst(Memb.JointEnd)
                            ' Y is divided by 12 before display. The same division feeds the
                            ' total-force product below, so both use one length unit.
                            Dim ElevTop As Double = JtTop.Y / 12
                            Dim ElevBot As Double = JtBot.Y / 12
                            Elev_Top_in.Add(ElevTop)
                            Elev_Bot_in.Add(ElevBot)
                            UnifLoad_lb_per_ft.Add(.Load * 12)
                            ' The per-inch load is scaled by 12 and multiplied by the elevation
                            ' span. For example, Load 10 with Y of 240 and 120 gives 12 × 10 × (20
                            ' − 10) = 1200. The sign follows top minus bottom.
                            Dim LoadTotal As Double = 12 * .Load * (ElevTop - ElevBot)
                            Total_Force_lbs.Add(LoadTotal)
                        ElseIf .LoadingType = LoadType_Joint Then
                            Dim Jt As Valretro_FEA.clsJoint = FEA.Joints.FindInst(.Number)
                            Dim Elev As Double = Jt.Y / 12
                            JtElevs.Add(Elev)
                            JtForces_lb.Add(.Load)
                        End If
                    End With
                Next
                ' The total row is appended to all four uniform columns so they stay the same
                ' length. Because it is always appended, the uniform table below is emitted even
                ' when only joint loads exist, holding just the Total row.
                Dim TotalForce As Double = ValretroFunctions.Arraylist_Summation(Total_Force_lbs)
                Elev_Top_in.Add("Total")
                Elev_Bot_in.Add("")
                UnifLoad_lb_per_ft.Add("")
                Total_Force_lbs.Add(TotalForce)

                'ADD MEMBER UNIFORM LOADS TABLE TO OUTPUT
                If Elev_Top_in.Count > 0 Then
                    ' Column lists are handed to the table as built. Their order and equal lengths
                    ' define the table rows.
                    Dim td As New ValretroTables.clsTableData
                    With td
                        .Cols.AddCol("Top", "Elev", ValretroUnits.Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Elev_Top_in, "ENGLISH", Units)
                        .Cols.AddCol("Bot", "Elev", ValretroUnits.Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Elev_Bot_in, "ENGLISH", Units)
                        .Cols.AddCol("Uniform", "Load", ValretroUnits.Unit_UniForce_lb_ft, HorizontalAlignment.Right, HorizontalAlignment.Center, UnifLoad_lb_per_ft, "ENGLISH", Units)
                        .Cols.AddCol("Total", "Load", ValretroUnits.Unit_Force, HorizontalAlignment.Right, HorizontalAlignment.Center, Total_Force_lbs, "ENGLISH", Units)
                        .SetAll("", Title1 & " : Uniform Loads", Title2, 20, 85, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, True, False, True, False, HorizontalAlignment.Center, False)
                    End With
                    Dim tcLocal As New ValretroOutput.clsTOC_Collection
                    Output.AddTable(td, Nothing)
                    Output.AddBlank()
                End If

                '*****************************JOINT LOADS*******************************

                'ADD JOINT LOADS TABLE TO OUTPUT
                If JtElevs.Count > 0 Then
                    ' The joint table receives TOCentry, so it becomes the table-of-contents entry
                    ' here, while the uniform table passes an empty entry.
                    Dim td As New ValretroTables.clsTableData
                    With td
                        .Cols.AddCol("Elevation", "", ValretroUnits.Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, JtElevs, "ENGLISH", Units)
                        .Cols.AddCol("Load", "", ValretroUnits.Unit_Force, HorizontalAlignment.Right, HorizontalAlignment.Center, JtForces_lb, "ENGLISH", Units)
                        .SetAll(TOCentry, Title1 & " : Joint Loads", Title2, 4, 85, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, True, False, True, False, HorizontalAlignment.Center, False)
                    End With
                    Output.AddTable(td, Nothing)
                    Output.AddBlank()
                End If
                Return Output
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Same report as Generate_Output, with three differences: every elevation, member and
        ''' joint alike, is offset by Elev_Adj; the joint table gets a Total row; and no blank line
        ''' precedes the header.
        ''' </summary>
        Public Function Output(ByVal FEA As Valretro_RisFEA.clsRisFEA,
                              ByVal Elev_Adj As Double, ByVal TOCentry As String,
                              ByVal Title1 As String, ByVal Title2 As String,
                              ByVal Units As String,
                              ByRef TOC As ValretroOutput.clsTOC_Collection) As ValretroOutput.clsOutput_Collection
            Try
                Dim OutputColl As New ValretroOutput.clsOutput_Collection
                Dim Elev_Top_in As New ArrayList
                Dim Elev_Bot_in As New ArrayList
                Dim UnifLoad_lb_per_ft As New ArrayList
                Dim Total_Force_lbs As New ArrayList
                Dim Elev_Top_Lft As New ArrayList
                Dim Elev_Bot_Lft As New ArrayList
                Dim JtElevs As New ArrayList
                Dim JtForces_lb As New ArrayList

                '*****************************MEMBER UNIFORM LOADS*******************************

                If List.Count > 0 Then OutputColl.AddHdr(TOCentry, Title1, Title2, "NEUTRAL", HorizontalAlignment.Center, Color.Empty, 12, FontStyle.Bold)
                ' Elev_Adj is added only to the displayed elevations. The total force below uses
                ' the unadjusted difference, so the offset never changes it.
                For Each itm As clsMembJointLoad In List
                    With itm
                        If .LoadingType = LoadType_Uni Then
                            Dim indx As Integer = FEA.Members.FindIndex(.Number)
                            Dim Memb As Valretro_FEA.clsMemb = FEA.Members(indx)
                            Dim JtTop As Valretro_FEA.clsJoint = FEA.Joints.FindInst(Memb.JointStart)
                            Dim JtBot As Valretro_FEA.clsJoint = FEA.Joints.FindInst(Memb.JointEnd)
                            Dim ElevTop As Double = JtTop.Y / 12
                            Dim ElevBot As Double = JtBot.Y / 12
                            Elev_Top_in.Add(ElevTop + Elev_Adj)
                            Elev_Bot_in.Add(ElevBot + Elev_Adj)
                            UnifLoad_lb_per_ft.Add(.Load * 12)
                            ' The offset would cancel in top minus bottom anyway, so using the raw
                            ' values gives the same total. For example, 12 × 10 × (20 − 10) =
                            ' 1200.
                            Dim LoadTotal As Double = .Load * 12 * (ElevTop - ElevBot)
                            Total_Force_lbs.Add(LoadTotal)
                        ElseIf .LoadingType = LoadType_Joint Then
                            Dim Jt As Valretro_FEA.clsJoint = FEA.Joints.FindInst(.Number)
                            ' Unlike Generate_Output, this version offsets joint Y / 12 by
                            ' Elev_Adj and adds a Total row to the joint table.
                            Dim Elev As Double = Jt.Y / 12 + Elev_Adj
                            JtElevs.Add(Elev)
                            JtForces_lb.Add(.Load)
                        End If
                    End With
                Next
                Dim TotalForce As Double = ValretroFunctions.Arraylist_Summation(Total_Force_lbs)
                Elev_Top_in.Add("Total")
                Elev_Bot_in.Add("")
                UnifLoad_lb_per_ft.Add("")
                Total_Force_lbs.Add(TotalForce)

                'ADD MEMBER UNIFORM LOADS TABLE TO OUTPUT
                If Elev_Top_in.Count > 0 Then
                    ' The uniform table shows the same Total-row behaviour as in Generate_Output.
                    Dim td As New ValretroTables.clsTableData
                    With td
                        .Cols.AddCol("Top", "Elev", ValretroUnits.Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Elev_Top_in, "ENGLISH", Units)
                        .Cols.AddCol("Bot", "Elev", ValretroUnits.Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Elev_Bot_in, "ENGLISH", Units)
                        .Cols.AddCol("Uniform", "Load", ValretroUnits.Unit_UniForce_lb_ft, HorizontalAlignment.Right, HorizontalAlignment.Center, UnifLoad_lb_per_ft, "ENGLISH", Units)
                        .Cols.AddCol("Total", "Load", ValretroUnits.Unit_Force, HorizontalAlignment.Right, HorizontalAlignment.Center, Total_Force_lbs, "ENGLISH", Units)
                        .SetAll("", Title1 & " : Uniform Loads", Title2, 20, 85, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, True, False, True, False, HorizontalAlignment.Center, False)
                    End With
                    Dim tcLocal As New ValretroOutput.clsTOC_Collection
                    OutputColl.AddTable(td, Nothing)
                    OutputColl.AddBlank()
                End If

                '*****************************JOINT LOADS*******************************

                'ADD JOINT LOADS TABLE TO OUTPUT
                If JtElevs.Count > 0 Then
                    ' The Total row is appended only here, after the emptiness check, so it is
                    ' never the table's only row.
                    Dim td As New ValretroTables.clsTableData
                    JtElevs.Add("Total")
                    ' The sum is taken before being appended to JtForces_lb, so the total does not
                    ' include itself.
                    JtForces_lb.Add(ValretroFunctions.Arraylist_Summation(JtForces_lb))
                    With td
                        .Cols.AddCol("Elevation", "", ValretroUnits.Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, JtElevs, "ENGLISH", Units)
                        .Cols.AddCol("Load", "", ValretroUnits.Unit_Force, HorizontalAlignment.Right, HorizontalAlignment.Center, JtForces_lb, "ENGLISH", Units)
                        ' This table passes an empty TOC entry, so only the header carries
                        ' TOCentry in this variant.
                        .SetAll("", Title1 & " : Joint Loads", Title2, 29, 85, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, True, False, True, False, HorizontalAlignment.Center, False)
                    End With
                    OutputColl.AddTable(td, Nothing)
                    OutputColl.AddBlank()
                End If
                Return OutputColl
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Prints every load through its own ConsoleWriteline, one line each, in list order.
        ''' </summary>
        Public Sub ConsoleWriteline()
            For Each itm As clsMembJointLoad In List
                itm.ConsoleWriteline()
            Next
        End Sub

        ''' <summary>
        ''' Produces load command text. X, Y and Z are multipliers applied to each load. A direction
        ''' is written only when its multiplier is non-zero, so (0, −1, 0) yields only GY or FY
        ''' terms with the sign flipped. Uniform loads are written per inch through the per-inch
        ''' unit converter. When Consolidate is set, numbers with matching load text are grouped by
        ''' StaadPro_Consolidate. Otherwise each load becomes one numbered line.
        ''' </summary>
        Public Function StaadPro_Out(ByVal X As Double,
                                     ByVal Y As Double,
                                     ByVal Z As Double,
                                     ByVal Units As String,
                                     ByVal Consolidate As Boolean) As ValretroOutput.clsOutput_Collection

            Dim StaadOutMemb As New ValretroOutput.clsOutput_Collection
            Dim JtMbList As New ArrayList
            Dim MLuniList As New ArrayList
            Dim JtMbRmk As New ArrayList
            Dim UnifMbList As New ArrayList

            Dim UnifListX As New ArrayList
            Dim UnifListY As New ArrayList
            Dim UnifListZ As New ArrayList
            Dim UnifRmkListX As New ArrayList
            Dim UnifRmkListY As New ArrayList
            Dim UnifRmkListZ As New ArrayList

            For Each itm As clsMembJointLoad In List
                Select Case itm.LoadingType
                    Case LoadType_Uni ' MEMBER LOADS
                        ' Because X, Y and Z are fixed for the whole call, each of the three text
                        ' lists ends up either empty or exactly as long as UnifMbList. The
                        ' unconsolidated loops rely on that to pair text with member numbers by
                        ' index.
                        If X <> 0 Then
                            Dim uniLoadX As Double = itm.Load * X
                            UnifListX.Add("UNI GX " & ValretroUnits.Unit_UniForce_lb_in.SendStrToForm(uniLoadX, Units, False, False))
                        End If
                        If Y <> 0 Then
                            Dim uniLoadY As Double = itm.Load * Y
                            UnifListY.Add("UNI GY " & ValretroUnits.Unit_UniForce_lb_in.SendStrToForm(uniLoadY, Units, False, False))
                        End If
                        If Z <> 0 Then
                            Dim uniLoadZ As Double = itm.Load * Z
                            UnifListZ.Add("UNI GZ " & ValretroUnits.Unit_UniForce_lb_in.SendStrToForm(uniLoadZ, Units, False, False))
                        End If
                        ' Member number and description are recorded for every uniform load, even
                        ' when all three multipliers are zero.
                        UnifMbList.Add(itm.Number)
                        UnifRmkListX.Add(itm.Desc)
                        UnifRmkListY.Add(itm.Desc)
                        UnifRmkListZ.Add(itm.Desc)
                    Case LoadType_Joint ' JOINT LOADS
                        ' The joint components are concatenated into one statement, for example "
                        ' FX … FY …". With all multipliers zero the statement stays empty but is
                        ' still listed against the joint number.
                        Dim stmt As String = ""
                        If X <> 0 Then
                            stmt &= " FX " & ValretroUnits.Unit_Force.SendStrToForm(itm.Load * X, Units, False, False)
                        End If
                        If Y <> 0 Then
                            stmt &= " FY " & ValretroUnits.Unit_Force.SendStrToForm(itm.Load * Y, Units, False, False)
                        End If
                        If Z <> 0 Then
                            stmt &= " FZ " & ValretroUnits.Unit_Force.SendStrToForm(itm.Load * Z, Units, False, False)
                        End If
                        ' JtMbList, JtMbRmk and MLuniList are parallel: index i in each refers to
                        ' the same joint load.
                        JtMbList.Add(stmt)
                        JtMbRmk.Add(itm.Desc)
                        MLuniList.Add(itm.Number)
                End Select
            Next

            'WRITE MEMBER LOAD DATA TO STAADPRO
            Dim StaadMbLdList As New ArrayList
            ' In consolidate mode the X result replaces the empty list, and the Y and Z results
            ' are appended. Output is therefore grouped by direction, not by member.
            If Consolidate Then 'consoidate members with identical loadings
                If UnifListX.Count > 0 Then
                    StaadMbLdList = ValretroFunctions.StaadPro_Consolidate(UnifMbList, UnifListX, UnifRmkListX, 1, True)
                End If
                If UnifListY.Count > 0 Then
                    StaadMbLdList.AddRange(ValretroFunctions.StaadPro_Consolidate(UnifMbList, UnifListY, UnifRmkListY, 1, True))
                End If
                If UnifListZ.Count > 0 Then
                    StaadMbLdList.AddRange(ValretroFunctions.StaadPro_Consolidate(UnifMbList, UnifListZ, UnifRmkListZ, 1, True))
                End If
            Else
                ' Each direction is written as its own block of lines. A member loaded in X and Y
                ' appears once in each block.
                For i As Integer = 0 To UnifListX.Count - 1
                    StaadMbLdList.Add(UnifMbList(i).ToString + " " + UnifListX(i))
                Next
                For i As Integer = 0 To UnifListY.Count - 1
                    StaadMbLdList.Add(UnifMbList(i).ToString + " " + UnifListY(i))
                Next
                For j As Integer = 0 To UnifListZ.Count - 1
                    StaadMbLdList.Add(UnifMbList(j).ToString + " " + UnifListZ(j))
                Next
            End If
            If StaadMbLdList.Count > 0 Then
                StaadOutMemb.AddLine("MEMBER LOAD", Color.Empty, HorizontalAlignment.Left, 12, FontStyle.Regular)
                For i As Integer = 0 To StaadMbLdList.Count - 1
                    StaadOutMemb.AddLine(StaadMbLdList(i), Color.Empty, HorizontalAlignment.Left, 12, FontStyle.Regular)
                Next
                StaadOutMemb.AddBlank()
            End If

            'WRITE JOINT LOADS DATA TO STAADPRO
            Dim StaadJtLd As New ArrayList
            ' Joint lines are consolidated the same way, using joint numbers and the combined
            ' component statement.
            If Consolidate Then
                StaadJtLd = ValretroFunctions.StaadPro_Consolidate(MLuniList, JtMbList, JtMbRmk, 1, True)
            Else
                For i As Integer = 0 To JtMbList.Count - 1
                    StaadJtLd.Add(MLuniList(i).ToString + " " + JtMbList(i))
                Next
            End If
            If StaadJtLd.Count > 0 Then
                StaadOutMemb.AddLine("JOINT LOAD", Color.Empty, HorizontalAlignment.Left, 12, FontStyle.Regular)
                For i As Integer = 0 To StaadJtLd.Count - 1
                    StaadOutMemb.AddLine(StaadJtLd(i), Color.Empty, HorizontalAlignment.Left, 12, FontStyle.Regular)
                Next
                StaadOutMemb.AddBlank()
            End If
            Return StaadOutMemb

        End Function

    End Class

    ''' <summary>
    ''' Riser load placed by elevation rather than by member or joint number. Uniform loads use
    ''' ElevTop and ElevBot; joint loads use Elev. Each has an uncorroded and a corroded magnitude.
    ''' </summary>
    Public Class clsRisMembJointLoad

        Public Property Desc As String
        Public Property LoadingType As String
        Public Property LoadType As String
        Public Property ElevTop As Double
        Public Property ElevBot As Double
        Public Property UniformLoad As Double
        ''' <summary>
        ''' The adders set this equal to UniformLoad whenever no corroded value, or zero, is given.
        ''' </summary>
        Public Property UniformLoadCorroded As Double
        Public Property Elev As Double
        Public Property JtLoad As Double
        Public Property JtLoadCorroded As Double

        ''' <summary>
        ''' Fills this instance as a uniform load between two elevations. A corroded value of 0,
        ''' including the default, means use the uncorroded load, so an actual corroded load of zero
        ''' cannot be stored.
        ''' </summary>
        Public Sub AddMembUni(ByVal _Desc As String,
                              ByVal _ElevTop As Double,
                              ByVal _ElevBot As Double,
                              ByVal _UniformLoad As Double,
                              Optional ByVal _UniformLoadCorroded As Double = 0)
            LoadingType = MembJointLoads.LoadType_Uni
            Desc = _Desc
            ElevTop = _ElevTop
            ElevBot = _ElevBot
            UniformLoad = _UniformLoad
            ' Zero is the "not supplied" marker for the corroded value.
            If _UniformLoadCorroded = 0 Then
                UniformLoadCorroded = _UniformLoad
            Else
                UniformLoadCorroded = _UniformLoadCorroded
            End If
        End Sub
        ''' <summary>
        ''' Fills this instance as a joint load at one elevation. As with uniform loads, a corroded
        ''' value of 0 falls back to the uncorroded load.
        ''' </summary>
        Public Sub AddJointLd(ByVal _Desc As String,
                              ByVal _Elev As Double,
                              ByVal _JtLoad As Double,
                              Optional ByVal _JtLoadCorroded As Double = 0)
            LoadingType = MembJointLoads.LoadType_Joint
            Desc = _Desc
            Elev = _Elev
            JtLoad = _JtLoad
            If _JtLoadCorroded = 0 Then
                JtLoadCorroded = JtLoad
            Else
                JtLoadCorroded = _JtLoadCorroded
            End If
        End Sub
        ''' <summary>
        ''' Copies every property into a new instance; all of them are strings or doubles.
        ''' </summary>
        Public Function Clone() As clsRisMembJointLoad
            Dim returnVal As New clsRisMembJointLoad
            With returnVal
                .Desc = Desc
                .LoadingType = LoadingType
                .LoadType = LoadType
                .ElevTop = ElevTop
                .ElevBot = ElevBot
                .UniformLoad = UniformLoad
                .UniformLoadCorroded = UniformLoadCorroded
                .Elev = Elev
                .JtLoad = JtLoad
                .JtLoadCorroded = JtLoadCorroded
            End With
            Return returnVal
        End Function

    End Class

    ''' <summary>
    ''' Typed list of elevation-based riser loads. It can compute stack height and average weight
    ''' over an elevation range, and can be converted into numbered loads against a model.
    ''' </summary>
    Public Class clsRisMembJointLoad_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' Adds a uniform load between two elevations, stored as given. The per-foot conversion
        ''' happens later, in ConvertToMembJointLoads.
        ''' </summary>
        Public Sub AddMembUni_lb_per_ft(ByVal _Desc As String,
                                ByVal _ElevTop As Double,
                                ByVal _ElevBot As Double,
                                ByVal _UniformLoad As Double,
                                ByVal _LoadType As String,
                                ByVal _UniformLoadCorroded As Double)

            Dim NewInstance As New clsRisMembJointLoad
            With NewInstance
                .LoadingType = MembJointLoads.LoadType_Uni
                .LoadType = _LoadType
                .Desc = _Desc
                .ElevTop = _ElevTop
                .ElevBot = _ElevBot
                .UniformLoad = _UniformLoad
                ' Same rule as the instance adder: a zero corroded value copies the uncorroded
                ' load.
                If _UniformLoadCorroded = 0 Then
                    .UniformLoadCorroded = _UniformLoad
                Else
                    .UniformLoadCorroded = _UniformLoadCorroded
                End If
            End With
            List.Add(NewInstance)
        End Sub

        ''' <summary>
        ''' Adds a joint load at an elevation. A zero corroded value copies JtLoad, which was
        ''' assigned on the line before.
        ''' </summary>
        Public Sub AddJointLd(ByVal _Desc As String,
                              ByVal _Elev As Double,
                              ByVal _JtLoad As Double,
                              ByVal _LoadType As String,
                              ByVal _JtLoadCorroded As Double)

            Dim NewInstance As New clsRisMembJointLoad
            With NewInstance
                .LoadingType = MembJointLoads.LoadType_Joint
                .LoadType = _LoadType
                .Desc = _Desc
                .Elev = _Elev
                .JtLoad = _JtLoad
                If _JtLoadCorroded = 0 Then
                    .JtLoadCorroded = .JtLoad
                Else
                    .JtLoadCorroded = _JtLoadCorroded
                End If
            End With
            List.Add(NewInstance)
        End Sub

        ''' <summary>
        ''' Adds the instance itself, so the caller and this list share it.
        ''' </summary>
        Public Sub Add(ByVal Inst As clsRisMembJointLoad)
            List.Add(Inst)
        End Sub
        ''' <summary>
        ''' An invalid index only shows a message box; the list is unchanged and nothing is thrown.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub
        ''' <summary>
        ''' Casts the stored object back to the riser load type.
        ''' </summary>
        Public Default ReadOnly Property Item(ByVal index As Integer) As clsRisMembJointLoad
            Get
                Return List(index)
            End Get
        End Property
        ''' <summary>
        ''' Deep copy through each item's Clone.
        ''' </summary>
        Public Function Clone() As clsRisMembJointLoad_Collection
            Dim returnval As New clsRisMembJointLoad_Collection
            For Each i As clsRisMembJointLoad In List
                returnval.Add(i.Clone)
            Next
            Return returnval
        End Function
        ''' <summary>
        ''' Maps each elevation-based load onto the model's numbered joints and members, keeping
        ''' list order. With LiftAnal off, elevations are looked up on the vertical axis at (0,
        ''' elev, 0). With it on, they are projected along the configured riser angle. Only the
        ''' uncorroded loads are carried over, and LoadType passes through.
        ''' </summary>
        Public Function ConvertToMembJointLoads(ByVal FEA As Valretro_RisFEA.clsRisFEA, ByVal LiftAnal As Boolean) As clsMembJointLoad_Collection
            Dim returnval As New clsMembJointLoad_Collection
            Try
                For i As Integer = 0 To List.Count - 1
                    Dim itm As clsRisMembJointLoad = List(i)
                    With itm

                        If .LoadingType = LoadType_Uni Then
                            'GET MEMBER NUMBERS BETWEEN TOP AND BOTTOM ELEVATIONS
                            Dim JtNm1, JtNm2 As Integer
                            ' Both ends are needed to find the run of members between them.
                            Dim ElevTop As Double = itm.ElevTop
                            Dim ElevBot As Double = itm.ElevBot
                            ' The vertical case looks up joints with X and Z fixed at zero.
                            If LiftAnal = False Then
                                JtNm1 = FEA.Joints.FindJointNum(0, ElevTop, 0)
                                JtNm2 = FEA.Joints.FindJointNum(0, ElevBot, 0)
                            Else
                                ' Places the elevation along a line at RiserAngle. For example, at
                                ' 30° an elevation of 100 becomes X ≈ 86.6 and Y = 50.
                                Dim XTop As Double = ElevTop * Cos(DegToRad(FEA.Config.RiserAngle))
                                Dim YTop As Double = ElevTop * Sin(DegToRad(FEA.Config.RiserAngle))
                                Dim XBot As Double = ElevBot * Cos(DegToRad(FEA.Config.RiserAngle))
                                Dim YBot As Double = ElevBot * Sin(DegToRad(FEA.Config.RiserAngle))
                                JtNm1 = FEA.Joints.FindJointNum(XTop, YTop, 0)
                                JtNm2 = FEA.Joints.FindJointNum(XBot, YBot, 0)
                            End If
                            ' Every member between the two joints found receives the same uniform
                            ' load.
                            Dim MbList As ArrayList = FEA.Members.GetMembRange(JtNm1, JtNm2)
                            ' The per-foot adder divides the load by 12, so riser uniform loads
                            ' are treated as per foot here. For example, 120 becomes 10 on each
                            ' member.
                            returnval.AddMembUni_lb_per_ft(itm.Desc, MbList, itm.UniformLoad, .LoadType)

                        Else 'IF NOT A UNIFORM LOAD ASSIGN TO A JOINT
                            ' Any LoadingType other than the uniform constant is handled as a
                            ' joint load, using Elev and JtLoad.
                            Dim Elev As Double = itm.Elev
                            Dim JtNm1 As Integer
                            If LiftAnal = False Then
                                JtNm1 = FEA.Joints.FindJointNum(0, Elev, 0)
                            Else
                                Dim XTop As Double = Elev * Cos(DegToRad(FEA.Config.RiserAngle))
                                Dim YTop As Double = Elev * Sin(DegToRad(FEA.Config.RiserAngle))
                                JtNm1 = FEA.Joints.FindJointNum(XTop, YTop, 0)
                            End If
                            ' Passing the same joint number as start and end makes the range adder
                            ' create exactly one joint load.
                            returnval.AddJointLd(itm.Desc, JtNm1, JtNm1, itm.JtLoad, itm.LoadType)

                        End If
                    End With
                Next
                Return returnval
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Highest elevation reached by any load: Elev for joint loads, ElevTop for all others.
        ''' Because it starts at 0, a list that is empty or entirely below zero returns 0.
        ''' </summary>
        Public Function StackHt() As Double
            ' Assigning to the function name uses it as the running maximum.
            StackHt = 0
            For Each lds As clsRisMembJointLoad In List
                Select Case lds.LoadingType
                    Case LoadType_Joint
                        If lds.Elev > StackHt Then StackHt = lds.Elev
                    Case Else
                        If lds.ElevTop > StackHt Then StackHt = lds.ElevTop
                End Select
            Next
            Return StackHt
        End Function
        ''' <summary>
        ''' Average load per unit height over ElBot..ElTop: the load found in that range divided by
        ''' its height. For example, with a uniform 10 from 0 to 100, the range 60..40 gives 10 × 20
        ''' / 20 = 10. Adding a joint load of 30 at elevation 50, with stack height 100, gives (200
        ''' + 15) / 20 = 10.75. ElTop equal to ElBot divides by zero, which for Double gives
        ''' infinity or NaN rather than an exception.
        ''' </summary>
        Public Function Avg_Weight_of_Range(ByVal ElTop As Double,
                                             ByVal ElBot As Double,
                                             ByVal Corroded As Boolean) As Double
            Dim ReturnVal As Double = 0
            Try
                For i As Integer = 0 To List.Count - 1
                    Dim itm As clsRisMembJointLoad = List(i)
                    Select Case itm.LoadingType
                        Case LoadType_Joint
                            With itm
                                ' The bounds are inclusive, so a joint load exactly at ElTop or
                                ' ElBot is counted.
                                If .Elev <= ElTop And .Elev >= ElBot Then
                                    If Corroded Then
                                        ' Joint loads at the stack top or at elevation 0 count in
                                        ' full. Any other joint load counts at half. StackHt
                                        ' rescans the whole list on each evaluation.
                                        If ElevMatch(StackHt, .Elev) = True Or ElevMatch(0, .Elev) = True Then
                                            ReturnVal += .JtLoadCorroded
                                        Else
                                            ReturnVal += .JtLoadCorroded / 2
                                        End If
                                    Else
                                        If ElevMatch(StackHt, .Elev) = True Or ElevMatch(0, .Elev) = True Then
                                            ReturnVal += .JtLoad
                                        Else
                                            ReturnVal += .JtLoad / 2
                                        End If
                                    End If
                                End If
                            End With
                        ' Only uniform loads whose span contains the whole requested range
                        ' contribute.
                        Case LoadType_Uni
                            With itm
                                ' Nearly matching bounds are snapped onto the load's own
                                ' elevations. The parameters themselves change, so the snap
                                ' carries into later items and into the final divisor.
                                If ElevMatch(ElTop, .ElevTop) = True Then
                                    ElTop = .ElevTop
                                End If
                                If ElevMatch(ElBot, .ElevBot) = True Then
                                    ElBot = .ElevBot
                                End If

                                ' The requested top must lie in (ElevBot, ElevTop] and the bottom
                                ' in [ElevBot, ElevTop). A range that straddles a load's top or
                                ' bottom edge gets nothing from that load.
                                If ElTop <= .ElevTop And ElTop > .ElevBot And _
                                    ElBot >= .ElevBot And ElBot < .ElevTop Then
                                    ' Given the containment test, ElTop never exceeds ElevTop
                                    ' here, so ElT ends up equal to ElTop.
                                    Dim ElT As Double
                                    If ElTop > .ElevTop Then
                                        ElT = .ElevTop
                                    ElseIf ElevMatch(ElTop, .ElevTop) = True Then
                                        ElT = ElTop
                                    Else
                                        ElT = ElTop
                                    End If
                                    ' Likewise ElBot is at least ElevBot here, so ElB is ElBot,
                                    ' and the span equals the requested height.
                                    Dim ElB As Double
                                    If ElBot > .ElevBot Then
                                        ElB = ElBot
                                    Else
                                        ElB = .ElevBot
                                    End If
                                    ' Load per height times the height inside the range gives the
                                    ' force this uniform load contributes.
                                    Dim ElRange As Double = ElT - ElB
                                    If Corroded Then
                                        ReturnVal += .UniformLoadCorroded * ElRange
                                    Else
                                        ReturnVal += .UniformLoad * ElRange
                                    End If
                                End If
                            End With
                    End Select
                Next
                ' Dividing by the possibly snapped height turns the summed force back into a
                ' per-height average.
                Return ReturnVal / (ElTop - ElBot)
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Averages over one riser element. Its Elev is used as the top and the collection's ElBot
        ''' for that element as the bottom, with the work delegated to Avg_Weight_of_Range.
        ''' </summary>
        Public Function Avg_Weight_of_RisElem(ByVal RisElem As Riser_Elements.clsRisElem,
                                              ByVal RisElems As Riser_Elements.clsRisElem_Collection,
                                              ByVal Corroded As Boolean)

            Try
                Dim Elev As Double = RisElem.Elev
                ' The element's bottom comes from the element collection, so the element must
                ' belong to RisElems for the range to be meaningful.
                Dim Bot As Double = RisElems.ElBot(RisElem)
                Dim AvgWeight As Double = Avg_Weight_of_Range(Elev, Bot, Corroded)
                Return AvgWeight
            Catch ex As Exception
                Throw ex
            End Try

        End Function
        '***************************************************************************************
        '
        'VERSION CONTROL CODE FOR FILE LOADING EDITING
        '
        '***************************************************************************************

        Public Sub FileIO_v5295(ByVal filename As String, ByVal versionnum As Integer)
            ' Opens the named file for input on a free file number, seeks to the first byte and
            ' closes it. Any failure is reported in a message box and not rethrown, so callers
            ' continue either way.
            Try
                Dim FileIn As Integer = FreeFile()
                'OPEN SPECIFIED FILENAME
                FileOpen(FileIn, filename, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
                ' With nothing read, the file is closed straight after positioning.
                Seek(FileIn, 1)
                FileClose(FileIn)
            Catch ex As Exception
                MessageBox.Show("there was a problem loading the file, the error occured while loading data for  " & ex.Message & ".  the file will continue loading, but please go back and double check this input for errors.")
            End Try
        End Sub
        ''' <summary>
        ''' Reads lines from the already-open file number until it finds a line whose text, after
        ''' quote stripping and trimming, starts with "=" followed by the keyword. The comparison
        ''' ignores case and surrounding spaces. On a match it returns with retval 0 and the file
        ''' positioned just after that line. Reaching end of file without a match sets retval to 99.
        ''' </summary>
        Public Sub findkeyword(ByRef index As Short, ByRef keyword As String, Optional ByRef retval As Short = 0)
            ' Static locals keep their values between calls; here they only hold scratch text for
            ' the current line.
            Static first_character As String
            Static char1 As String
            Static myString As String
            Static str As String
            Static length As Short
            Try
                retval = 0
                ' At least one line is read before any end-of-file test, so calling this when
                ' already at end of file makes LineInput raise an error, which is rethrown.
                Do
                    str = LineInput(index)
                    char1 = StripQuotesEnds(str)
                    first_character = Left(LTrim(char1), 1)
                    ' Only lines marked with a leading "=" are treated as keyword lines; all other
                    ' lines are skipped.
                    If first_character = "=" Then
                        char1 = RTrim(LTrim(Mid(LTrim(char1), 2)))
                        length = Len(char1)
                        myString = Right(char1, length)
                        ' For example, a line "= Loads " matches the keyword "LOADS".
                        If UCase(Trim$(myString)) = UCase(Trim$(keyword)) Then
                            Exit Sub
                        End If
                    End If
                    If EOF(index) Then Exit Do
                Loop
                ' A match found on the last line exits above before this test, so retval stays 0
                ' in that case.
                If EOF(index) Then retval = 99
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Builds a folder path under the current user's roaming application data folder.
        ''' </summary>
        Private ReadOnly Property getAppDataPath() As String
            Get
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ValretroStack"
            End Get
        End Property


        ''' <summary>
        ''' Prints one console line per load. Uniform loads show top, bottom and UniformLoad; joint
        ''' loads show Elev and JtLoad. Records with any other LoadingType print nothing, and
        ''' corroded values are not shown.
        ''' </summary>
        Public Sub ConsoleWriteline()
            For i As Integer = 0 To List.Count - 1
                Dim itm As clsRisMembJointLoad = List(i)
                With itm
                    If .LoadingType = LoadType_Uni Then
                        Dim output As String = ""
                        ' Elevations use up to two decimals and loads up to three.
                        output = " ElevTop = " & Format(.ElevTop, "#.##")
                        output &= " ElevBot = " & Format(.ElevBot, "#.##")
                        output &= "  " & .LoadingType
                        output &= "  " & .LoadType
                        output &= "  " & .Desc
                        output &= "  " & Format(.UniformLoad, "#.###")
                        System.Console.WriteLine(output)
                    ElseIf .LoadingType = LoadType_Joint Then
                        Dim output As String = ""
                        output = " Elev = " & Format(.Elev, "#.##")
                        output &= "  " & .LoadingType
                        output &= "  " & .LoadType
                        output &= "  " & .Desc
                        output &= "  " & Format(.JtLoad, "#.###")
                        System.Console.WriteLine(output)
                    End If
                End With
            Next
        End Sub
    End Class

End Module
