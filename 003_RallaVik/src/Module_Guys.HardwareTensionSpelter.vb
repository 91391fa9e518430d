' Defines the guy-wire hardware model, the per-iteration guy tension records, and the spelter
' socket catalogue lookup. clsGuyHardware stores the chosen terminations and adjuster as text
' codes, together with the guy diameter and wire type. Its calculated functions compare those
' codes with the GuyTerm_* and GW_* constants to decide which component catalogue supplies each
' dimension: spelter socket, rope clips, shackle, turnbuckle or take-up. The component getters
' refill their objects on every read, so the values always follow the current GuyDia, WireType and
' ShackleSize. clsGuyTension_Collection numbers the tension results for each guy set, DM and load
' case, and can return the latest one.
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry
Imports devDept.Graphics
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports devDept.Eyeshot.Translators
Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows
Imports System.Data
Imports devDept.Eyeshot
Imports System.Numerics
Imports Bluebit.MatrixLibrary


Partial Public Module Module_Guys

#Region " clsGuyHardware "
    ''' <summary>
    ''' Holds the hardware/connections for a guy wire (e.g., type of adjustor, type of termination)
    ''' </summary>
    Partial Public Class clsGuyHardware
        Private _GuyTerm As String
        Private _Adj As String
        Private _EndTerm As String
        Private _AdjSize As String
        Private _AdjType As String
        Private _GuyDia As Double
        Private _WireType As String
        Private _MaxLoad As Double


        ''' <summary>
        ''' Each component object is created once per instance and then reused. The Spelter,
        ''' RopeClips, Shackle and Thimble getters refill their object in place, so a reference a
        ''' caller holds changes whenever a getter runs again.
        ''' </summary>
        Private _Turnbuckle As New clsTurnbuckle()
        Private _TakeUp As New clsTakeUp()
        Private _Spelter As New clsSpelter()
        Private _RopeClips As New clsRopeClips()
        Private _Shackle As New clsShackle()
        Private _Thimble As New clsThimble()

        ''' <summary>
        ''' Sets only the five text choices. GuyDia, WireType, MaxLoad and ShackleSize are assigned
        ''' separately.
        ''' </summary>
        Public Sub SetAll(_GuyTerm As String, _Adj As String, _EndTerm As String, _AdjSize As String, _AdjType As String)
            Me.GuyTerm = _GuyTerm
            Me.Adj = _Adj
            Me.EndTerm = _EndTerm
            Me.AdjSize = _AdjSize
            Me.AdjType = _AdjType
        End Sub

        Public ReadOnly Property Spelter() As clsSpelter
            Get
                ' Runs on every read. GetSpelterData reloads Spelter.xml and fetches the row for
                ' the current GuyDia and WireType. If GuyDia is 0 or WireType is Nothing, it exits
                ' early and the object keeps whatever values it last held.
                _Spelter.GetSpelterData(Me.GuyDia, Me.WireType)
                Return _Spelter
            End Get
        End Property

        Public ReadOnly Property RopeClips() As clsRopeClips
            Get
                ' The rope clip lookup depends on the guy diameter alone. Wire type and
                ' termination choices play no part in it.
                _RopeClips.GetRopeClipsData(Me.GuyDia)
                Return _RopeClips
            End Get
        End Property

        Public ReadOnly Property Shackle() As clsShackle
            Get

                ' Get Model from ShackleSize
                Dim strModel As String = "G-215/S-215"
                Dim dblCapacity As Double
                ' Splits ShackleSize at the first space. For example, "G-213/S-213 25" gives the
                ' model "G-213/S-213", and Val("25") gives a capacity of 25. Val reads only the
                ' leading number, so "25 ton" would also give 25.
                For i = 1 To Me.ShackleSize.Length
                    Dim strSingleChar As String = Mid(Me.ShackleSize, i, 1)
                    If strSingleChar = " " Then
                        strModel = Mid(Me.ShackleSize, 1, i - 1)
                        dblCapacity = Val(Mid(Me.ShackleSize, i + 1, Me.ShackleSize.Length - i))
                        Exit For
                    End If
                Next

                _Shackle.GetShackleData(dblCapacity, strModel)
                Return _Shackle
            End Get
        End Property

        Public ReadOnly Property Thimble() As clsThimble
            Get
                ' The thimble model is fixed, so only the guy diameter changes which entry is
                ' used.
                _Thimble.GetThimbleData(Me.GuyDia, "G-414")
                Return _Thimble
            End Get
        End Property

        ''' <summary>
        ''' Drives the spelter, rope clip and thimble lookups. A value of 0 makes the spelter lookup
        ''' skip and keep its previous values.
        ''' </summary>
        Public Property GuyDia() As Double
            Get
                Return _GuyDia
            End Get
            Set(ByVal Value As Double)
                _GuyDia = Value
            End Set
        End Property

        ''' <summary>
        ''' GetSpelterData compares this text with "Rope" and "Strand" without regard to case. Any
        ''' other text is looked up as rope.
        ''' </summary>
        Public Property WireType() As String
            Get
                Return _WireType
            End Get
            Set(ByVal Value As String)
                _WireType = Value
            End Set
        End Property

        Public Property MaxLoad() As Double 'ratedworkingload
            Get
                Return _MaxLoad
            End Get
            Set(ByVal Value As Double)
                _MaxLoad = Value
            End Set
        End Property

        ' Parameterless constructor:
        Public Sub New()
        End Sub

        ' For a text file:
        Public Sub FileIO(ByVal Variable As String, ByVal objSR As StreamReader, ByVal objSW As StreamWriter, ByVal ReadOrWrite As String, ByVal Extract As Boolean, ByVal TopEl As Double, ByVal BotEl As Double)
            ' These are declared as Object so the same two variables can carry both text values
            ' and fallback constants to LineIO.
            Dim DummyStr As Object
            Dim DummyDbl As Object
            ' Extract selects between two key lists. The False branch handles six keys, including
            ' ShackleSize; the True branch handles five and leaves ShackleSize out. Each key is
            ' Variable plus a suffix, so a Variable of "G1" gives "G1_GuyHardware_GuyTerm". In
            ' every call the current value is the first of the last two arguments and a constant
            ' is the second. The property is then copied back from that first argument.
            If Extract = False Then
                DummyStr = Me.GuyTerm
                DummyDbl = GuyTerm_Spelter
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_GuyHardware_GuyTerm", DummyStr, DummyDbl)
                Me.GuyTerm = DummyStr

                DummyDbl = Me.ShackleSize
                DummyStr = "G-213/S-213 25"
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_GuyHardware_ShackleSize", DummyDbl, DummyStr)
                Me.ShackleSize = DummyDbl

                DummyStr = Me.Adj
                DummyDbl = GW_Turnbuckle
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_GuyHardware_Adj", DummyStr, DummyDbl)
                Me.Adj = DummyStr

                DummyDbl = Me.EndTerm
                DummyStr = GuyTerm_RopeClips
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_GuyHardware_EndTerm", DummyDbl, DummyStr)
                Me.EndTerm = DummyDbl

                DummyStr = Me.AdjSize
                DummyDbl = "2.75x24"
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_GuyHardware_AdjSize", DummyStr, DummyDbl)
                Me.AdjSize = DummyStr

                DummyDbl = Me.AdjType
                DummyStr = GW_JawJaw
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_GuyHardware_AdjType", DummyDbl, DummyStr)
                Me.AdjType = DummyDbl
            Else
                ' Uses the same sequence of keys as above, minus ShackleSize. Each property is
                ' again copied back from the first of the two value arguments.
                DummyStr = Me.GuyTerm
                DummyDbl = GuyTerm_Spelter
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_GuyHardware_GuyTerm", DummyStr, DummyDbl)
                Me.GuyTerm = DummyStr

                DummyDbl = Me.Adj
                DummyStr = GW_Turnbuckle
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_GuyHardware_Adj", DummyDbl, DummyStr)
                Me.Adj = DummyDbl

                DummyStr = Me.EndTerm
                DummyDbl = GuyTerm_RopeClips
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_GuyHardware_EndTerm", DummyStr, DummyDbl)
                Me.EndTerm = DummyStr

                DummyDbl = Me.AdjSize
                DummyStr = "2.75x24"
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_GuyHardware_AdjSize", DummyDbl, DummyStr)
                Me.AdjSize = DummyDbl

                DummyStr = Me.AdjType
                DummyDbl = GW_JawJaw
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_GuyHardware_AdjType", DummyStr, DummyDbl)
                Me.AdjType = DummyStr
            End If
        End Sub

        ''' <summary>
        ''' Copies only the settings. The new instance creates its own component objects, which
        ''' refill from the copied GuyDia, WireType and ShackleSize on first access, so the two
        ''' instances share no catalogue objects.
        ''' </summary>
        Public Function Clone() As clsGuyHardware
            Dim NewInst As New clsGuyHardware
            With NewInst
                .GuyTerm = Me.GuyTerm
                .ShackleSize = Me.ShackleSize
                .Adj = Me.Adj
                .EndTerm = Me.EndTerm
                .AdjSize = Me.AdjSize
                .AdjType = Me.AdjType
                .GuyDia = Me.GuyDia
                .WireType = Me.WireType
                .MaxLoad = Me.MaxLoad
            End With
            Return NewInst
        End Function

        Public Function IsEmpty() As Boolean
            ' The hardware counts as empty when either GuyTerm or EndTerm is blank, Nothing or
            ' "0". Adj, AdjSize and AdjType are not checked, so an entry with only an adjuster
            ' chosen still counts as empty.
            If Me.GuyTerm = "" Or Me.EndTerm = "" Or Me.GuyTerm = Nothing Or Me.EndTerm = Nothing Or Me.GuyTerm = "0" Or Me.EndTerm = "0" Then
                Return True
            Else
                Return False
            End If
        End Function


        ' Calculated Data:
        Public Function GuyLug_PinDia() As Double
            ' Any guy termination other than rope clips is treated as a spelter socket and takes
            ' its pin from the spelter catalogue. A rope clip end connects through the shackle
            ' instead.
            If Me.GuyTerm <> GuyTerm_RopeClips Then
                Return Me.Spelter.D_Pin_Dia
            Else
                Return Me.Shackle.Pin_size
            End If
        End Function

        Public Function DM_PinDia() As Double
            ' The DM_ dimensions use turnbuckle data when EndTerm is rope clips or AdjType is a
            ' turnbuckle. Every other case uses take-up data. The condition tests AdjType here,
            ' whereas Adj_Capacity tests Adj.
            If Me.EndTerm = GuyTerm_RopeClips Then
                Return Me.Turnbuckle.OO_Pin_Dia
            ElseIf Me.AdjType = GW_Turnbuckle Then
                Return Me.Turnbuckle.OO_Pin_Dia
            Else
                Return Me.TakeUp.D_Pin_Dia
            End If
        End Function

        Public Function DM_JawWidth() As Double
            ' Uses the same selection as DM_PinDia, so the pin and jaw sizes reported for the DM
            ' end always come from the same component.
            If Me.EndTerm = GuyTerm_RopeClips Then
                Return Me.Turnbuckle.B_Jaw_Width
            ElseIf Me.AdjType = GW_Turnbuckle Then
                Return Me.Turnbuckle.B_Jaw_Width
            Else
                Return Me.TakeUp.H_Jaw_Spacing
            End If
        End Function

        Public Function DM_Jawdepth() As Double
            ' Uses the same selection again. The turnbuckle supplies G_Jaw_Depth and the take-up
            ' supplies R_Jaw_Depth.
            If Me.EndTerm = GuyTerm_RopeClips Then
                Return Me.Turnbuckle.G_Jaw_Depth
            ElseIf Me.AdjType = GW_Turnbuckle Then
                Return Me.Turnbuckle.G_Jaw_Depth
            Else
                Return Me.TakeUp.R_Jaw_Depth
            End If
        End Function

        Public Function DM_NumClips() As Double
            ' The DM_ clip values follow EndTerm, while NumClips, Turnback and Torque further down
            ' follow GuyTerm, so the two ends are judged independently. When the end has no clips,
            ' the result is 0.
            If Me.EndTerm = GuyTerm_RopeClips Then
                Return Me.RopeClips.Num_Clips
            Else
                Return 0
            End If
        End Function

        Public Function DM_Turnback() As Double
            ' Returns the rope turnback from the clip catalogue only for a rope clip end, and 0
            ' otherwise.
            If Me.EndTerm = GuyTerm_RopeClips Then
                Return Me.RopeClips.Rope_Turnback
            Else
                Return 0
            End If
        End Function

        Public Function DM_Torque() As Double
            ' Gives the clip torque for the DM end, or 0 when that end is not clipped.
            If Me.EndTerm = GuyTerm_RopeClips Then
                Return Me.RopeClips.Torque
            Else
                Return 0
            End If
        End Function

        Public Function NumClips() As Integer
            ' This is the guy lug end counterpart of DM_NumClips: 0 unless GuyTerm is rope clips.
            If Me.GuyTerm <> GuyTerm_RopeClips Then
                Return 0
            Else
                Return Me.RopeClips.Num_Clips
            End If
        End Function

        Public Function Turnback() As Double
            ' Turnback at the guy lug end, taken from the same RopeClips lookup that DM_Turnback
            ' uses.
            If Me.GuyTerm <> GuyTerm_RopeClips Then
                Return 0
            Else
                Return Me.RopeClips.Rope_Turnback
            End If
        End Function

        Public Function Torque() As Double
            ' Torque at the guy lug end, or 0 when that end uses a socket.
            If Me.GuyTerm <> GuyTerm_RopeClips Then
                Return 0
            Else
                Return Me.RopeClips.Torque
            End If
        End Function

        Public Function GuyLug_ModelNo() As String
            If Me.GuyTerm <> GuyTerm_RopeClips Then
                ' A spelter socket end returns fixed model text. A rope clip end builds a label
                ' from the shackle data: a Capacity of 4000 divided by 2000 gives "<model> 2 ton".
                Return "G416/S416"
            Else
                Return Me.Shackle.Model & " " & (Me.Shackle.Capacity / 2000).ToString() & " ton"
            End If
        End Function

        Public Function GuyLug_JawWidth() As Double
            ' Matches GuyLug_PinDia: the spelter C jaw width for a socket end, or the shackle jaw
            ' width for a rope clip end.
            If Me.GuyTerm <> GuyTerm_RopeClips Then
                Return Me.Spelter.C_Jaw_Width
            Else
                Return Me.Shackle.Jaw_Width
            End If
        End Function
        Public Function GuyLug_JawDepth() As Double
            ' The socket end uses the spelter L jaw depth, and the rope clip end uses the shackle
            ' inside depth.
            If Me.GuyTerm <> GuyTerm_RopeClips Then
                Return Me.Spelter.L_Jaw_Depth
            Else
                Return Me.Shackle.Inside_Depth
            End If
        End Function

        Public Function GuyLug_PartNo() As String
            ' The Integer part number is converted to text on return. A rope clip end has no part
            ' number here and gets an empty string.
            If Me.GuyTerm <> GuyTerm_RopeClips Then
                Return Me.Spelter.PartNo_G416
            Else
                Return ""
            End If
        End Function

        Public Function Adj_Capacity() As Double
            ' Capacity is selected by Adj, so it can come from a different component than the DM_
            ' dimensions, which test AdjType and EndTerm.
            If Me.Adj = GW_Turnbuckle Then
                Return Me.Turnbuckle.Work_Load
            Else
                Return Me.TakeUp.Capacity
            End If
        End Function

        Public Function Adj_HalfLen() As Double
            ' For a rope clip end, the half length is the turnbuckle jaw-eye value when AdjType is
            ' GW_JawEye, and the jaw-jaw value otherwise. A spelter end always uses jaw-eye.
            ' Take-up is used only when EndTerm is not applicable and Adj is a take-up. Any other
            ' combination reaches End Function and returns 0, the default for Double.
            If Me.EndTerm = GuyTerm_RopeClips Then
                If Me.AdjType = GW_JawEye Then
                    Return Me.Turnbuckle.Half_Len_JawEye
                Else
                    Return Me.Turnbuckle.Half_Len_JawJaw
                End If
            ElseIf Me.EndTerm = GuyTerm_Spelter Then
                Return Me.Turnbuckle.Half_Len_JawEye
            ElseIf Me.EndTerm = GuyTerm_NotApplicable And Me.Adj = GW_TakeUp Then
                Return Me.TakeUp.Half_Len
            End If
        End Function

    End Class
#End Region

#Region " clsGuyTension "
    ''' <summary>
    ''' A guy wire tension.  It is stored during each iteration of a FE analysis.
    ''' </summary>
    Public Class clsGuyTension
        ''' <summary>
        ''' GuySetNum, DMNum and LoadNum together form the key that identifies a result. Iteration
        ''' orders the successive results stored under one key.
        ''' </summary>
        Private _GuySetNum As Integer
        Private _DMNum As Integer
        Private _LoadNum As Integer
        Private _Iteration As Integer
        Private _Tension As Double
        Private _ActualLength As Double

        Public Sub New()
        End Sub

        Public Property GuySetNum() As Integer
            Get
                Return _GuySetNum
            End Get
            Set(ByVal Value As Integer)
                _GuySetNum = Value
            End Set
        End Property

        Public Property DMNum() As Integer
            Get
                Return _DMNum
            End Get
            Set(ByVal Value As Integer)
                _DMNum = Value
            End Set
        End Property

        Public Property LoadNum() As Integer
            Get
                Return _LoadNum
            End Get
            Set(ByVal Value As Integer)
                _LoadNum = Value
            End Set
        End Property

        Public Property Iteration() As Integer
            Get
                Return _Iteration
            End Get
            Set(ByVal Value As Integer)
                _Iteration = Value
            End Set
        End Property

        Public Property Tension() As Double
            Get
                Return _Tension
            End Get
            Set(ByVal Value As Double)
                _Tension = Value
            End Set
        End Property

        Public Property ActualLength() As Double
            Get
                Return _ActualLength
            End Get
            Set(ByVal Value As Double)
                _ActualLength = Value
            End Set
        End Property

        ''' <summary>
        ''' Assigns all six values through the public properties, including an explicit Iteration.
        ''' The collection's numbered Add relies on this to stamp the next iteration.
        ''' </summary>
        Public Sub SetAll(ByVal _GuySetNum As Integer, ByVal _DMNum As Integer, ByVal _LoadNum As Integer, ByVal _Iteration As Integer, ByVal _Tension As Double, ByVal _ActualLength As Double)
            Me.GuySetNum = _GuySetNum
            Me.DMNum = _DMNum
            Me.LoadNum = _LoadNum
            Me.Iteration = _Iteration
            Me.Tension = _Tension
            Me.ActualLength = _ActualLength
        End Sub

        ''' <summary>
        ''' Copies the backing fields directly, which private access within the same class allows.
        ''' The copy shares no state with the original.
        ''' </summary>
        Public Function Clone() As clsGuyTension
            Dim NewInst As New clsGuyTension
            With NewInst
                ._GuySetNum = Me._GuySetNum
                ._DMNum = Me._DMNum
                ._LoadNum = Me._LoadNum
                ._Iteration = Me._Iteration
                ._Tension = Me._Tension
                ._ActualLength = Me._ActualLength
            End With
            Return NewInst
        End Function
    End Class
#End Region

#Region " clsGuyTension_Collection "
    ''' <summary>
    ''' A collection of all the guy wire tensions in a staad or fe analysis.
    ''' </summary>
    Public Class clsGuyTension_Collection
        Inherits CollectionBase

        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As clsGuyTension
            Get
                ' An index past the end returns Nothing instead of throwing. A negative index
                ' still reaches List.Item, which throws ArgumentOutOfRangeException.
                If List.Count > 0 And Index <= (List.Count - 1) Then
                    Return DirectCast(List.Item(Index), clsGuyTension)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Overloads Sub Add(ByVal GuySetNum As Integer, ByVal DMNum As Integer, ByVal LoadNum As Integer, ByVal Tens As Double, ByVal ActLen As Double)
            ' Iterations are numbered per key. If iterations 1 and 2 are already stored for set 1,
            ' DM 2, load 3, MaxIterations returns 2 and the new entry becomes 3. The first entry
            ' for a key becomes 1. Each Add scans the whole list.
            Dim IterationNum As Integer = MaxIterations(GuySetNum, DMNum, LoadNum)
            Dim NewInst As New clsGuyTension
            With NewInst
                .SetAll(GuySetNum, DMNum, LoadNum, IterationNum + 1, Tens, ActLen)
            End With
            List.Add(NewInst)
        End Sub

        Public Overloads Sub Add(ByVal Inst As clsGuyTension)
            ' Stores the given instance itself, not a copy, and keeps its Iteration unchanged.
            ' Clone depends on this to keep the original numbering.
            List.Add(Inst)
        End Sub

        Public Function LastIteration(ByVal GuySetNum As Integer, ByVal DM_Num As Integer, ByVal LoadNum As Integer) As clsGuyTension
            ' Works in two passes. It finds the highest iteration for the key, then returns the
            ' first entry that has that key and that iteration. If nothing matches, it returns
            ' Nothing.
            Dim MaxIteration As Integer = Me.MaxIterations(GuySetNum, DM_Num, LoadNum)
            Dim GuyTension As clsGuyTension
            For I As Integer = 0 To List.Count - 1
                GuyTension = DirectCast(List.Item(I), clsGuyTension)
                With GuyTension
                    If .LoadNum = LoadNum And .DMNum = DM_Num And .Iteration = MaxIteration And .GuySetNum = GuySetNum Then
                        Return GuyTension
                    End If
                End With
            Next
            Return Nothing
        End Function

        Public Function MaxIterations(ByVal GuySetNum As Integer, ByVal DMNum As Integer, ByVal LoadNum As Integer) As Integer
            ' Starts at 0, so a key with no entries returns 0, and only iterations above 0 can
            ' raise the result.
            Dim MaxIter As Integer = 0
            Dim GuyTension As clsGuyTension
            For I As Integer = 0 To List.Count - 1
                GuyTension = DirectCast(List.Item(I), clsGuyTension)
                With GuyTension
                    If .GuySetNum = GuySetNum And .DMNum = DMNum And .LoadNum = LoadNum Then
                        If .Iteration > MaxIter Then MaxIter = .Iteration
                    End If
                End With
            Next
            Return MaxIter
        End Function

        ''' <summary>
        ''' A value of -1 turns off the matching filter. Called with no arguments, the method prints
        ''' every entry.
        ''' </summary>
        Public Sub ConsoleWriteline(Optional ByVal DMNum As Integer = -1, Optional ByVal LoadNum As Integer = -1)
            For Each GT As clsGuyTension In List
                With GT
                    Dim flagWrite As Boolean = True
                    If DMNum > -1 AndAlso .DMNum <> DMNum Then flagWrite = False
                    If LoadNum > -1 AndAlso .LoadNum <> LoadNum Then flagWrite = False
                    If flagWrite = True Then
                        Dim strTemp As String = ""
                        strTemp &= " LoadNum = " & StrInt(.LoadNum)
                        strTemp &= " GuySetNum = " & StrInt(.GuySetNum)
                        strTemp &= " DMNum = " & StrInt(.DMNum)
                        strTemp &= " Iteration = " & StrInt(.Iteration)
                        ' Tension always shows two decimals. The length format "#.##" drops
                        ' trailing zeros, so 12.5 prints as "12.5" and 12.0 prints as "12".
                        strTemp &= " Tension = " & Format(.Tension, "0.00")
                        strTemp &= " ActualLength = " & Format(.ActualLength, "#.##")
                        Console.WriteLine(strTemp)
                    End If
                End With
            Next
        End Sub

        Public Function Clone() As clsGuyTension_Collection
            Dim NewInst As New clsGuyTension_Collection
            ' Adds each cloned element through the instance overload, so iteration numbers are
            ' copied unchanged instead of being renumbered.
            For Each GTension As clsGuyTension In List
                NewInst.Add(GTension.Clone())
            Next
            Return NewInst
        End Function

    End Class
#End Region

#Region " clsSpelter "
    ''' <summary>
    ''' Reads and holds the spelter components from a datatable that in turn was read from an XML file.
    ''' </summary>
    Public Class clsSpelter
        ''' <summary>
        ''' The file is found next to the application's base directory, regardless of the current
        ''' working directory.
        ''' </summary>
        Private SpelterFilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Spelter.xml")
        Private dsSpelterXMLdata As DataSet
        Private dtSpelter As DataTable
        Public Property Dia_Rope As Double
        Public Property Dia_Strand As Double
        Public Property PartNo_G416 As Integer
        Public Property PartNo_S416 As Integer
        Public Property Weight As Double
        Public Property A_Overall_Length As Double
        Public Property C_Jaw_Width As Double
        Public Property D_Pin_Dia As Double
        Public Property F_End_ID As Double
        Public Property G_End_OD As Double
        Public Property H_Cone_OD As Double
        Public Property J_Cone_Length As Double
        Public Property L_Jaw_Depth As Double
        Public Property M_Eye_OD As Double
        Public Property N_Jaw_Thk As Double
        Public Property Closed_PartNo As Integer
        Public Property Closed_Weight As Double
        Public Property Closed_D_Hole_ID As Double
        Public Property Closed_K_Thk As Double
        Public Property Closed_L_Hole_Depth As Double

        Public Sub SetAll(ByVal _Dia_Rope As Double, ByVal _Dia_Strand As Double, ByVal _PartNo_G416 As Integer, ByVal _PartNo_S416 As Integer, ByVal _Weight As Double, ByVal _A_Overall_Length As Double, ByVal _C_Jaw_Width As Double, ByVal _D_Pin_Dia As Double, ByVal _f_End_ID As Double, ByVal _G_End_OD As Double, ByVal _H_Cone_OD As Double, ByVal _J_Cone_Length As Double, ByVal _L_Jaw_Depth As Double, ByVal _M_Eye_OD As Double, ByVal _N_Jaw_Thk As Double, ByVal _Closed_PartNo As Integer, ByVal _Closed_Weight As Double, ByVal _Closed_D_Hole_ID As Double, ByVal _Closed_K_Thk As Double, ByVal _Closed_L_Hole_Depth As Double)
            Me.Dia_Rope = _Dia_Rope
            Me.Dia_Strand = _Dia_Strand
            Me.PartNo_G416 = _PartNo_G416
            Me.PartNo_S416 = _PartNo_S416
            Me.Weight = _Weight
            Me.A_Overall_Length = _A_Overall_Length
            Me.C_Jaw_Width = _C_Jaw_Width
            Me.D_Pin_Dia = _D_Pin_Dia
            Me.F_End_ID = _f_End_ID
            Me.G_End_OD = _G_End_OD
            Me.H_Cone_OD = _H_Cone_OD
            Me.J_Cone_Length = _J_Cone_Length
            Me.L_Jaw_Depth = _L_Jaw_Depth
            Me.M_Eye_OD = _M_Eye_OD
            Me.N_Jaw_Thk = _N_Jaw_Thk
            Me.Closed_PartNo = _Closed_PartNo
            Me.Closed_Weight = _Closed_Weight
            Me.Closed_D_Hole_ID = _Closed_D_Hole_ID
            Me.Closed_K_Thk = _Closed_K_Thk
            Me.Closed_L_Hole_Depth = _Closed_L_Hole_Depth
        End Sub

        ''' <summary>
        ''' Reads the whole file on every call and copies out the table named by GuyTerm_Spelter. On
        ''' failure it shows the message, and dtSpelter keeps its previous value.
        ''' </summary>
        Public Sub ReadDataFromSpelterXML()
            Try
                dsSpelterXMLdata = New DataSet
                dsSpelterXMLdata.ReadXml(SpelterFilePath)
                dtSpelter = dsSpelterXMLdata.Tables(GuyTerm_Spelter).Copy
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        Public Sub GetSpelterData(ByVal Dia As Double, ByVal GuyType As String)
            Try
                ' A zero diameter or a missing wire type leaves every property as it was.
                If Dia = 0 Or GuyType Is Nothing Then Exit Sub

                ReadDataFromSpelterXML()
                Dim DiaStr As String = Dia.ToString
                ' A DataTable filter expression needs a period as the decimal separator. Under a
                ' culture that uses commas, 0.5 converts to "0,5", and this line turns it back
                ' into "0.5".
                DiaStr = DiaStr.Replace(",", ".")
                Dim criteria As String
                Dim sort As String
                ' The comparison ignores case. Any type other than rope or strand, including an
                ' empty string, is looked up in the rope column.
                If GuyType.ToLower.Equals("Rope".ToLower) Then
                    criteria = "Convert(Dia_Rope, 'System.Decimal') >=" & DiaStr
                    sort = "Dia_Rope ASC"
                ElseIf GuyType.ToLower.Equals("Strand".ToLower) Then
                    ' Rows whose strand size is 'none' are excluded, so only sockets listed for
                    ' strand can match.
                    criteria = "Dia_Strand <> 'none' AND Convert(Dia_Strand, 'System.Decimal') >=" & DiaStr
                    sort = "Dia_Strand ASC"
                Else
                    criteria = "Convert(Dia_Rope, 'System.Decimal') >=" & DiaStr
                    sort = "Dia_Rope ASC"
                End If
                ' Sorting ascending makes rows(0) the smallest catalogued size at or above the
                ' request. With sizes 0.5, 0.625 and 0.75 and a Dia of 0.55, it picks 0.625. When
                ' no row matches, nothing changes.
                Dim rows() As DataRow = dtSpelter.Select(criteria, sort)
                If rows.Length > 0 Then
                    Me.Dia_Rope = Val(rows(0)("Dia_Rope"))
                    ' A 'none' strand size in the chosen row leaves Dia_Strand at its previous
                    ' value, not 0.
                    If Not rows(0)("Dia_Strand").ToString.Trim.ToLower.Equals("none") Then
                        Me.Dia_Strand = Val(rows(0)("Dia_Strand"))
                    End If
                    ' CInt and Convert.ToInt32 throw on non-numeric text, whereas Val simply
                    ' returns 0. A throw is caught below after the earlier properties from this
                    ' row have already been set.
                    Me.PartNo_G416 = CInt(rows(0)("PartNo_G416"))
                    Me.PartNo_S416 = CInt(rows(0)("PartNo_S416"))
                    Me.Weight = Val(rows(0)("Weight"))
                    Me.A_Overall_Length = Val(rows(0)("A_Overall_Length"))
                    Me.C_Jaw_Width = Val(rows(0)("C_Jaw_Width"))
                    Me.D_Pin_Dia = Val(rows(0)("D_Pin_Dia"))
                    Me.F_End_ID = Val(rows(0)("F_End_ID"))
                    Me.G_End_OD = Val(rows(0)("G_End_OD"))
                    Me.H_Cone_OD = Val(rows(0)("H_Cone_OD"))
                    Me.J_Cone_Length = Val(rows(0)("J_Cone_Length"))
                    Me.L_Jaw_Depth = Val(rows(0)("L_Jaw_Depth"))
                    Me.M_Eye_OD = Val(rows(0)("M_Eye_OD"))
                    Me.N_Jaw_Thk = Val(rows(0)("N_Jaw_Thk"))
                    Me.Closed_PartNo = Convert.ToInt32(rows(0)("Closed_PartNo"))
                    Me.Closed_Weight = Val(rows(0)("Closed_Weight"))
                    Me.Closed_D_Hole_ID = Val(rows(0)("Closed_D_Hole_ID"))
                    Me.Closed_K_Thk = Val(rows(0)("Closed_K_Thk"))
                    Me.Closed_L_Hole_Depth = Val(rows(0)("Closed_L_Hole_Depth"))
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

    End Class
#End Region

#Region "clsSpelter_Collection"
    Partial Public Class clsSpelter_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' A public field with no validation. It starts at 0 until a caller assigns it.
        ''' </summary>
        Public Elev_Adj As Double

    End Class
#End Region

End Module
