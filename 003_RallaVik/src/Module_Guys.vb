' Holds the guy-wire data model: string constants naming guy types, guy-load modes and
' terminations, a deadman set class with its collection, and the guy set class. Deadman sets keep
' lists of elevation, radius and orientation values and are saved or loaded through FileIO, which
' uses one code path and the same key names for both reading and writing. A guy set links to its
' deadman set through DM_Num, which FindDM matches. Setting Elev, Dia, Type_Guy or BS on a guy set
' pushes derived values into the lug and hardware objects it owns. GetWtAreaBS fills Area, Wt and
' BS from a per-type XML table chosen by Type_Guy.
Imports System.IO
Imports Valretro_FEA
Imports devDept.Eyeshot
Imports Bluebit.MatrixLibrary

Partial Public Module Module_Guys

#Region "Constants"

    ''' <summary>
    ''' These type strings are compared exactly by the Type_Guy setter and the Modulus getter, and
    ''' ReadDataFromGuyTypeXML upper-cases Type_Guy to build the XML file and table name, so STRAND
    ''' selects GuyWireSTRAND.xml and its STRAND table.
    ''' </summary>
    Public Const Guy_Type_UserStrand = "USER_STRAND" ' User defined Preformed Wire Strand
    Public Const Guy_Type_UserRope = "USER_ROPE" ' User defined Wire Rope
    Public Const Guy_Type_EXIWRC = "EXIWRC" ' Improved Plow Steel, Wire Rope, Independent Wire Rope Core
    Public Const Guy_Type_IWRC = "IWRC" ' Improved Plow Steel, Wire Rope, Independent Wire Rope Core

    ''' <summary>
    ''' STRAND and SS_STRAND get the fixed modulus 24000 and are not treated as wire rope. FIBER is
    ''' grouped with the rope types for both the lug flag and the 13500 modulus. USER_STRAND and
    ''' USER_ROPE keep whatever modulus was set.
    ''' </summary>
    Public Const Guy_Type_Strand = "STRAND" ' Extra High Strength Strand (1960 MPa)
    Public Const Guy_Type_Fiber = "FIBER"
    Public Const Guy_Type_SS_Strand = "SS_STRAND"
    Public Const Guy_Type_None = "NONE"

    ''' <summary>
    ''' GL_Type_None and Guy_Type_None share the text NONE, so a string check alone cannot tell
    ''' which of the two lists a NONE value belongs to.
    ''' </summary>
    Public Const GL_Type_Single = "Single" ' Only single catenary
    Public Const GL_Type_Double = "Double" ' Allow double catenary
    Public Const GL_Type_None = "NONE" ' no Guy Load assigned to Guy Set

    ''' <summary>
    ''' Termination names are matched as exact strings; Eff compares both Hardware.GuyTerm and
    ''' Hardware.EndTerm against GuyTerm_RopeClips.
    ''' </summary>
    Public Const GuyTerm_Spelter = "Spelter"
    Public Const GW_JawJaw = "Jaw-Jaw"
    Public Const GW_JawEye = "Jaw-Eye"
    Public Const GW_TakeUp = "Take Up"
    Public Const GW_Turnbuckle = "Turnbuckle"
    Public Const GuyTerm_RopeClips = "Rope Clips"
    Public Const GuyTerm_NotApplicable = "Not Applicable"

#End Region

#Region "Deadman Set"

    ''' <summary>
    ''' One deadman set. DM_Num is what FindDM matches against a guy set's DM_Num. Elev, Radius and
    ''' Orien are kept in step by index, since FileIO walks all three over the index range of Elev.
    ''' </summary>
    Public Class clsDMSet

        Public Label As String
        Public DM_Num As Integer 'DM Number
        Public Elev As ArrayList
        Public Radius As ArrayList
        Public Orien As ArrayList

        Public Sub New()
            Elev = New ArrayList
            Radius = New ArrayList
            Orien = New ArrayList
        End Sub

        ''' <summary>
        ''' Stores the passed lists themselves rather than copies, so later changes the caller makes
        ''' to those lists show up in this set.
        ''' </summary>
        Public Sub SetAll(ByVal _Label As String, ByVal _DM_Num As Integer, ByVal _Elev As ArrayList, ByVal _Radius As ArrayList, ByVal _Orien As ArrayList)
            Label = _Label
            DM_Num = _DM_Num
            Elev = _Elev
            Radius = _Radius
            Orien = _Orien
        End Sub

        ''' <summary>
        ''' Builds a one-based label from the zero-based DM_Num and orientation index: DM_Num 0 with
        ''' Orien_Num 2 gives the numbers 1 and 3 joined by a hyphen.
        ''' </summary>
        Public Function ID(ByVal Orien_Num As Integer) As String
            ID = StrInt(DM_Num + 1) & "-" & StrInt(Orien_Num + 1)
        End Function

        ''' <summary>
        ''' The new set receives the same Elev, Radius and Orien list objects, so editing a list
        ''' through the clone also changes the original; only Label and DM_Num are independent.
        ''' </summary>
        Public Function Clone() As clsDMSet
            Clone = New clsDMSet
            With Clone
                .Label = Label
                .DM_Num = DM_Num
                .Elev = Elev
                .Radius = Radius
                .Orien = Orien
            End With
        End Function

    End Class

    ''' <summary>
    ''' Typed list of deadman sets built on CollectionBase; items stay in insertion order and are
    ''' looked up by position or, through FindDM, by DM_Num.
    ''' </summary>
    Public Class clsDMSet_Collection
        Inherits CollectionBase


        Public Elev_Adj As Double

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Wraps the values in a new clsDMSet through SetAll, so the lists stay shared with the
        ''' caller.
        ''' </summary>
        Public Overloads Sub Add(ByVal Label As String, ByVal DM_Num As Integer, ByVal Elev As ArrayList, ByVal Radius As ArrayList, ByVal Orien As ArrayList)
            Dim Inst As clsDMSet = New clsDMSet
            Inst.SetAll(Label, DM_Num, Elev, Radius, Orien)
            MyBase.List.Add(Inst)
        End Sub

        Public Overloads Sub Add(ByVal Inst As clsDMSet)
            MyBase.List.Add(Inst)
        End Sub

        ''' <summary>
        ''' An out-of-range index shows a message box and leaves the list unchanged instead of
        ''' throwing.
        ''' </summary>
        Public Overloads Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not Valid!")
            Else
                MyBase.List.RemoveAt(index)
            End If
        End Sub 'Remove

        ''' <summary>
        ''' Returns Nothing for an index past the end; only the upper bound is checked here.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsDMSet
            Get
                If Index <= MyBase.List.Count - 1 Then
                    Return CType(MyBase.List.Item(Index), clsDMSet)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' ReadOrWrite picks the direction, and each item key is Variable plus a fixed suffix plus
        ''' the zero-based item index, so a file written here reads back only with the same
        ''' Variable. With Extract False, READ appends new items, and both directions convert DM_Num
        ''' and the list entries with Val. With Extract True, the current items are walked, nothing
        ''' is appended and no conversion runs.
        ''' </summary>
        Public Sub FileIO(ByVal Variable As String, ByVal objSR As StreamReader, ByVal objSW As StreamWriter, _
        ByVal ReadOrWrite As String, ByVal Extract As Boolean, ByVal TopEl As Double, ByVal BotEl As Double)

            Dim j, iCount As Integer
            Dim DMItem As clsDMSet

            If Not (Extract) Then

                ' On WRITE the count is the current item total. On READ iCount starts at 0, so the
                ' loop runs only when LineIO has set it above zero.
                iCount = 0
                If ReadOrWrite = "WRITE" Then iCount = Me.List.Count
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_Deadman_Num", iCount, 0)

                If iCount > 0 Then
                    For i As Integer = 0 To iCount - 1

                        j = i + 1
                        ' A fresh set is made for READ. On WRITE it is replaced by the stored
                        ' item, so the Val conversions below then rewrite that stored item's
                        ' values in place.
                        DMItem = New clsDMSet

                        If ReadOrWrite = "WRITE" Then DMItem = Me.List.Item(i)

                        With DMItem
                            ' Str puts a leading space before non-negative numbers, which LTrim
                            ' and RTrim remove, so item 0 gives keys such as
                            ' Variable_Deadman_Label_0.
                            LineIO(objSR, objSW, ReadOrWrite, Variable & "_Deadman_Label_" & LTrim(RTrim(Str(i))), .Label, "")
                            LineIO(objSR, objSW, ReadOrWrite, Variable & "_Deadman_DM_Num_" & LTrim(RTrim(Str(i))), .DM_Num, 0)
                            ArrayListIO(objSR, objSW, ReadOrWrite, Variable & "_Deadman_Elev_" & LTrim(RTrim(Str(i))), .Elev, True)
                            ArrayListIO(objSR, objSW, ReadOrWrite, Variable & "_Deadman_Radius_" & LTrim(RTrim(Str(i))), .Radius, True)
                            ArrayListIO(objSR, objSW, ReadOrWrite, Variable & "_Deadman_Orien_" & LTrim(RTrim(Str(i))), .Orien, True)
                            ' Val turns text read from the file into numbers. The loop uses Elev's
                            ' count for all three lists, so Radius and Orien must hold at least as
                            ' many entries as Elev or the index goes out of range.
                            .DM_Num = Val(.DM_Num)
                            For k As Integer = 0 To .Elev.Count - 1
                                .Elev(k) = Val(.Elev(k))
                                .Radius(k) = Val(.Radius(k))
                                .Orien(k) = Val(.Orien(k))
                            Next
                        End With

                        ' Only READ appends; the write pass leaves the collection's membership
                        ' unchanged.
                        If ReadOrWrite = "READ" Then Me.List.Add(DMItem)

                    Next
                End If
            Else

                ' Extract mode works on a snapshot of the item references and uses the same keys
                ' as the branch above. It neither converts values nor adds items to this
                ' collection.
                Dim ItemsToUse As New clsDMSet_Collection
                Dim ItemToAdd As clsDMSet

                For Each ItemToAdd In Me.List
                    ItemsToUse.Add(ItemToAdd)
                Next

                LineIO(objSR, objSW, ReadOrWrite, Variable & "_Deadman_Num", ItemsToUse.Count, 0)

                For i As Integer = 0 To ItemsToUse.Count - 1
                    j = i + 1
                    DMItem = ItemsToUse.Item(i)

                    With DMItem
                        LineIO(objSR, objSW, ReadOrWrite, Variable & "_Deadman_Label_" & LTrim(RTrim(Str(i))), .Label, "")
                        LineIO(objSR, objSW, ReadOrWrite, Variable & "_Deadman_DM_Num_" & LTrim(RTrim(Str(i))), .DM_Num, 0)
                        ArrayListIO(objSR, objSW, ReadOrWrite, Variable & "_Deadman_Elev_" & LTrim(RTrim(Str(i))), .Elev, True)
                        ArrayListIO(objSR, objSW, ReadOrWrite, Variable & "_Deadman_Radius_" & LTrim(RTrim(Str(i))), .Radius, True)
                        ArrayListIO(objSR, objSW, ReadOrWrite, Variable & "_Deadman_Orien_" & LTrim(RTrim(Str(i))), .Orien, True)
                    End With

                Next

            End If

        End Sub

        ''' <summary>
        ''' Each item is copied through clsDMSet.Clone, so the new collection holds new set objects.
        ''' Those objects still share their Elev, Radius and Orien lists with the originals, and
        ''' Elev_Adj is not carried over.
        ''' </summary>
        Public Function Clone() As clsDMSet_Collection

            Clone = New clsDMSet_Collection
            Dim itemToClone, NewItem As clsDMSet
            For Each itemToClone In Me.List
                NewItem = itemToClone
                Clone.Add(NewItem.Clone)
            Next

        End Function

        Public Function Arraylist_Elev() As ArrayList
            Arraylist_Elev = New ArrayList
            For Each Item As clsDMSet In List
            Next
        End Function

        ''' <summary>
        ''' Linear search that returns the first set whose DM_Num equals the guy set's DM_Num. With
        ''' duplicate numbers the later sets are never returned, and Nothing comes back when none
        ''' match.
        ''' </summary>
        Public Function FindDM(ByVal Guy As clsGuySet) As clsDMSet

            For Each DM As clsDMSet In List
                With DM
                    If .DM_Num = Guy.DM_Num Then Return DM
                End With
            Next

            Return Nothing

        End Function

    End Class

#End Region

#Region "Guy Set"

    Partial Public Class clsGuySet

        ''' <summary>
        ''' The base folder of the running application, where ReadDataFromGuyTypeXML looks for the
        ''' per-type XML files. The data set and table below are filled by that method and read by
        ''' GetWtAreaBS.
        ''' </summary>
        Dim GuyTypeFilePath As String = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "")
        Dim dsGuyTypeXMLdata As DataSet
        Dim dtGuyType As DataTable

        Dim _Elev As Double
        ''' <summary>
        ''' Setting Elev also moves the owned lug to the same elevation when one is attached,
        ''' keeping the two in step.
        ''' </summary>
        Property Elev As Double
            Set(value As Double)
                _Elev = value
                If _GuyLug IsNot Nothing Then _GuyLug.Elevation = value
            End Set
            Get
                Return _Elev
            End Get
        End Property
        Property DM_Num As Integer
        Property Orien_Num As Integer

        Dim _Dia As Double
        ''' <summary>
        ''' Dia is pushed to the lug's wire diameter and to the hardware's guy diameter, each only
        ''' when that object exists.
        ''' </summary>
        Property Dia As Double
            Set(value As Double)
                _Dia = value
                If _GuyLug IsNot Nothing Then GuyLug.GuyWireDia = value
                If _Hardware IsNot Nothing Then _Hardware.GuyDia = value
            End Set
            Get
                Return _Dia
            End Get
        End Property

        Dim _Type_Guy As String
        ''' <summary>
        ''' Sets the lug's wire-rope flag from the type: EXIWRC, IWRC, FIBER and USER_ROPE count as
        ''' rope, and every other value, including STRAND and NONE, does not. This setter reads
        ''' GuyLug without a Nothing check, so GuyLug must be assigned first. The hardware gets the
        ''' raw type string.
        ''' </summary>
        Public Property Type_Guy() As String
            Set(value As String)
                _Type_Guy = value
                Select Case _Type_Guy
                    Case Module_Guys.Guy_Type_EXIWRC, Module_Guys.Guy_Type_IWRC, Module_Guys.Guy_Type_Fiber, Module_Guys.Guy_Type_UserRope
                        GuyLug.IsWireRope = True
                    Case Else
                        GuyLug.IsWireRope = False
                End Select
                If Hardware IsNot Nothing Then Hardware.WireType = value

            End Set
            Get
                Return _Type_Guy
            End Get

        End Property

        Dim _Pretension As Double
        Public Property Pretension() As Double
            Set(value As Double)
                _Pretension = value
            End Set
            Get

                Return _Pretension

            End Get

        End Property

        Dim _BS As Double
        ''' <summary>
        ''' Storing the breaking strength also sets the hardware's maximum load to a third of it;
        ''' for example, BS 30000 gives MaxLoad 10000. GetWtAreaBS sets BS through this property, so
        ''' a table lookup updates the hardware too.
        ''' </summary>
        Public Property BS() As Double
            Set(value As Double)
                _BS = value
                If _Hardware IsNot Nothing Then _Hardware.MaxLoad = _BS / 3
            End Set
            Get
                Return _BS
            End Get

        End Property

        Dim _Modulus As Double
        ''' <summary>
        ''' The getter ignores the stored value for the built-in types: IWRC, EXIWRC and FIBER
        ''' return 13500, STRAND and SS_STRAND return 24000, and only the user types and NONE return
        ''' what was set. Setting Modulus on a built-in type therefore has no visible effect until
        ''' the type changes.
        ''' </summary>
        Public Property Modulus() As Double
            Get

                Select Case Type_Guy
                    Case Guy_Type_IWRC, Guy_Type_EXIWRC, Guy_Type_Fiber
                        Return 13500
                    Case Guy_Type_Strand, Guy_Type_SS_Strand
                        Return 24000
                    Case Else
                        Return _Modulus
                End Select

            End Get
            Set(value As Double)
                _Modulus = value
            End Set
        End Property

        Dim _Area As Double
        Public Property Area() As Double
            Set(value As Double)
                _Area = value
            End Set
            Get
                Return _Area
            End Get
        End Property

        Dim _Wt As Double
        Public Property Wt() As Double
            Set(value As Double)
                _Wt = value
            End Set
            Get
                Return _Wt
            End Get
        End Property

        Dim _Stack_Offset_Elev As Double
        Public Property Stack_Offset_Elev() As Double
            Set(value As Double)
                _Stack_Offset_Elev = value
            End Set
            Get
                Return _Stack_Offset_Elev
            End Get
        End Property

        Dim _DM_Offset_Rad As Double
        Public Property DM_Offset_Rad() As Double
            Set(value As Double)
                _DM_Offset_Rad = value
            End Set
            Get
                Return _DM_Offset_Rad
            End Get
        End Property

        Dim _DM_Offset_Elev As Double
        Public Property DM_Offset_Elev() As Double
            Set(value As Double)
                _DM_Offset_Elev = value
            End Set
            Get
                Return _DM_Offset_Elev
            End Get
        End Property

        Dim _Eff As Double
        ''' <summary>
        ''' The efficiency is worked out from the hardware on every read: 0.8 when either the
        ''' guy-end or far-end termination is Rope Clips, otherwise 1. Hardware must not be Nothing
        ''' when this is read.
        ''' </summary>
        Public Property Eff() As Double

            Get
                Dim Wire_Eff As Double = 0
                If Hardware.GuyTerm = Module_Guys.GuyTerm_RopeClips Or Hardware.EndTerm = Module_Guys.GuyTerm_RopeClips Then
                    Wire_Eff = 0.8
                Else
                    Wire_Eff = 1
                End If
                Return Wire_Eff
            End Get
            Set(value As Double)
                _Eff = value
            End Set
        End Property

        Dim _StkEff As Double
        Public Property StkEff() As Double
            Get
                Return _StkEff
            End Get
            Set(value As Double)
                _StkEff = value
            End Set
        End Property

        Dim _DeMEff As Double
        Public Property DeMEff() As Double
            Get
                Return _DeMEff
            End Get
            Set(value As Double)
                _DeMEff = value
            End Set
        End Property

        Dim _Lug_Type As String
        Public Property Lug_Type() As String
            Set(value As String)
                _Lug_Type = value
            End Set
            Get
                Return _Lug_Type
            End Get
        End Property

        Dim _Lug_Disable As Boolean
        Public Property Lug_Disable() As Boolean
            Set(value As Boolean)
                _Lug_Disable = value
            End Set
            Get
                Return _Lug_Disable
            End Get
        End Property

        ''' <summary>
        ''' Created with the guy set so the Elev, Dia and Type_Guy setters have a lug to update.
        ''' Replacing it through GuyLug does not carry over the values already pushed into the old
        ''' one.
        ''' </summary>
        Dim _GuyLug As Valretro_GuyLug.clsGuyLugDetail = New Valretro_GuyLug.clsGuyLugDetail
        Public Property GuyLug() As Valretro_GuyLug.clsGuyLugDetail
            Set(value As Valretro_GuyLug.clsGuyLugDetail)
                _GuyLug = value
            End Set
            Get
                Return _GuyLug
            End Get
        End Property

        ''' <summary>
        ''' Created with the guy set. Eff reads its terminations, and the Dia, Type_Guy and BS
        ''' setters write into it.
        ''' </summary>
        Dim _Hardware As Module_Guys.clsGuyHardware = New Module_Guys.clsGuyHardware
        Public Property Hardware() As Module_Guys.clsGuyHardware
            Set(value As Module_Guys.clsGuyHardware)
                _Hardware = value
            End Set
            Get
                Return _Hardware
            End Get
        End Property

        Dim _Joint As Integer
        Public Property Joint() As Integer
            Set(value As Integer)
                _Joint = value
            End Set
            Get
                Return _Joint
            End Get
        End Property

        Dim _GuysPerSet As Integer
        Public Property GuysPerSet() As Integer
            Set(value As Integer)
                _GuysPerSet = value
            End Set
            Get
                Return _GuysPerSet
            End Get
        End Property

        Dim _Stack_Hot_Exp As Double
        Public Property Stack_Hot_Exp() As Double
            Set(value As Double)
                _Stack_Hot_Exp = value
            End Set
            Get
                Return _Stack_Hot_Exp
            End Get
        End Property

        Dim _Stack_Cold_Exp As Double
        Public Property Stack_Cold_Exp() As Double
            Set(value As Double)
                _Stack_Cold_Exp = value
            End Set
            Get
                Return _Stack_Cold_Exp
            End Get
        End Property

        Dim _AngIdeal As ArrayList = New ArrayList
        Public Property AngIdeal() As ArrayList
            Set(value As ArrayList)
                _AngIdeal = value
            End Set
            Get
                Return _AngIdeal
            End Get
        End Property

        Dim _LenIdeal As ArrayList = New ArrayList
        Public Property LenIdeal() As ArrayList
            Set(value As ArrayList)
                _LenIdeal = value
            End Set
            Get
                Return _LenIdeal
            End Get
        End Property

        Dim _Xvector As ArrayList = New ArrayList
        Public Property Xvector() As ArrayList
            Set(value As ArrayList)
                _Xvector = value
            End Set
            Get
                Return _Xvector
            End Get
        End Property

        Dim _Yvector As ArrayList = New ArrayList
        Public Property Yvector() As ArrayList
            Set(value As ArrayList)
                _Yvector = value
            End Set
            Get
                Return _Yvector
            End Get
        End Property

        Dim _Zvector As ArrayList = New ArrayList
        Public Property Zvector() As ArrayList
            Set(value As ArrayList)
                _Zvector = value
            End Set
            Get
                Return _Zvector
            End Get
        End Property

        Dim _PT As ArrayList = New ArrayList
        Public Property PT() As ArrayList
            Set(value As ArrayList)
                _PT = value
            End Set
            Get
                Return _PT
            End Get
        End Property

        Dim _GuyTh_Cold As ArrayList = New ArrayList
        Public Property GuyTh_Cold() As ArrayList
            Set(value As ArrayList)
                _GuyTh_Cold = value
            End Set
            Get
                Return _GuyTh_Cold
            End Get
        End Property

        Dim _GuyTh_Hot As ArrayList = New ArrayList
        Public Property GuyTh_Hot() As ArrayList
            Set(value As ArrayList)
                _GuyTh_Hot = value
            End Set
            Get
                Return _GuyTh_Hot
            End Get
        End Property

        Dim _Elev_Adj As Double
        Public Property Elev_Adj() As Double
            Set(value As Double)
                _Elev_Adj = value
            End Set
            Get
                Return _Elev_Adj
            End Get
        End Property

        ''' <summary>
        ''' Per-orientation joint and member collections. The indexed read-only properties return
        ''' the Num of the entry at Orien_Num, and JointNum_DM is the default property, so guySet(i)
        ''' gives the deadman joint number for index i.
        ''' </summary>
        Dim _Joints_DM As New clsJoint_Collection
        Default Public Overloads ReadOnly Property JointNum_DM(ByVal Orien_Num As Integer) As Integer
            Get
                Return _Joints_DM(Orien_Num).Num
            End Get
        End Property

        Dim _Joints_Dummy As New clsJoint_Collection
        Public Overloads ReadOnly Property JointNum_Dummy(Orien_Num As Integer) As Integer
            Get
                Return _Joints_Dummy.Item(Orien_Num).Num
            End Get
        End Property

        Dim _Joints_Stack As New clsJoint_Collection
        Public Overloads ReadOnly Property JointNum_Stack(Orien_Num As Integer) As Integer
            Get
                Return _Joints_Stack.Item(Orien_Num).Num
            End Get
        End Property

        Dim _Membs_Guy As New clsMemb_Collection
        Public Overloads ReadOnly Property MembNum_Guy(ByVal Orien_Num As Integer) As Integer
            Get

                Return _Membs_Guy(Orien_Num).Num

            End Get
        End Property

        Dim _Membs_Dummy As New clsMemb_Collection
        Public Overloads ReadOnly Property MembNum_Dummy(Orien_Num As Integer) As Integer
            Get

                Return _Membs_Dummy.Item(Orien_Num).Num

            End Get
        End Property

        Public Property Joints_DM() As clsJoint_Collection
            Set(value As clsJoint_Collection)
                _Joints_DM = value
            End Set
            Get
                Return _Joints_DM
            End Get
        End Property

        Public Property Joints_Dummy() As clsJoint_Collection
            Set(value As clsJoint_Collection)
                _Joints_Dummy = value
            End Set
            Get
                Return _Joints_Dummy
            End Get
        End Property

        Public Property Joints_Stack() As clsJoint_Collection
            Set(value As clsJoint_Collection)
                _Joints_Stack = value
            End Set
            Get
                Return _Joints_Stack
            End Get
        End Property

        Public Property Membs_Guy() As clsMemb_Collection
            Set(value As clsMemb_Collection)
                _Membs_Guy = value
            End Set
            Get
                Return _Membs_Guy
            End Get
        End Property

        Public Property Membs_Dummy() As clsMemb_Collection
            Set(value As clsMemb_Collection)
                _Membs_Dummy = value
            End Set
            Get
                Return _Membs_Dummy
            End Get
        End Property

        ''' <summary>
        ''' MaxTension and MaxTension_IsHot are not copied by Clone, so a clone starts with both
        ''' lists empty.
        ''' </summary>
        Dim _MaxTension As ArrayList = New ArrayList
        Public Property MaxTension() As ArrayList
            Set(value As ArrayList)
                _MaxTension = value
            End Set
            Get
                Return _MaxTension
            End Get
        End Property

        Dim _MaxTension_IsHot As ArrayList = New ArrayList
        Public Property MaxTension_IsHot() As ArrayList
            Set(value As ArrayList)
                _MaxTension_IsHot = value
            End Set
            Get
                Return _MaxTension_IsHot
            End Get
        End Property

        ''' <summary>
        ''' Not created with the guy set, so Settings is Nothing until assigned, and Clone does not
        ''' copy it.
        ''' </summary>
        Dim _Settings As clsSettings_Guy
        Public Property Settings() As clsSettings_Guy
            Set(value As clsSettings_Guy)
                _Settings = value
            End Set
            Get
                Return _Settings
            End Get
        End Property

        ''' <summary>
        ''' Copies the value fields and clones the owned objects and lists. The assignments to Elev,
        ''' Dia and Type_Guy first push into the new set's default lug and hardware. The later
        ''' GuyLug and Hardware assignments then replace those with clones of this set's own, so the
        ''' clone's lug and hardware match the source's. Modulus and Eff are copied through their
        ''' getters, so the clone stores the derived values.
        ''' </summary>
        Public Function Clone() As clsGuySet

            Clone = New clsGuySet
            With Clone
                .GuyTypeFilePath = GuyTypeFilePath.Clone
                If dsGuyTypeXMLdata IsNot Nothing Then .dsGuyTypeXMLdata = dsGuyTypeXMLdata.Clone Else .dsGuyTypeXMLdata = New DataSet
                If dtGuyType IsNot Nothing Then .dtGuyType = dtGuyType.Clone Else .dtGuyType = New DataTable
                .Elev = Elev
                .DM_Num = DM_Num
                .Orien_Num = Orien_Num
                .Dia = Dia
                .Type_Guy = Type_Guy
                .Pretension = Pretension
                .BS = BS
                .Modulus = Modulus
                .Area = Area
                .Wt = Wt
                .Stack_Offset_Elev = Stack_Offset_Elev
                .DM_Offset_Elev = DM_Offset_Elev
                .DM_Offset_Rad = DM_Offset_Rad
                .Eff = Eff
                .StkEff = StkEff
                .DeMEff = DeMEff
                .Lug_Type = Lug_Type
                .Lug_Disable = Lug_Disable
                .GuyLug = GuyLug.Clone()
                .Hardware = Hardware.Clone()
                .Joint = Joint
                .GuysPerSet = GuysPerSet
                .Stack_Hot_Exp = Stack_Hot_Exp
                .Stack_Cold_Exp = Stack_Cold_Exp

                ' ArrayList.Clone gives a new list holding the same elements, so adding or
                ' removing entries in the clone does not affect this set.
                .AngIdeal = AngIdeal.Clone
                .LenIdeal = LenIdeal.Clone
                .Xvector = Xvector.Clone
                .Yvector = Yvector.Clone
                .Zvector = Zvector.Clone
                .PT = PT.Clone
                .GuyTh_Cold = GuyTh_Cold.Clone
                .GuyTh_Hot = GuyTh_Hot.Clone

                .Joints_DM = Joints_DM.Clone
                .Joints_Dummy = Joints_Dummy.Clone
                .Joints_Stack = Joints_Stack.Clone
                .Membs_Guy = Membs_Guy.Clone
                .Membs_Dummy = Membs_Dummy.Clone

                .Elev_Adj = Elev_Adj


            End With

        End Function

        ''' <summary>
        ''' Assigns through the properties, so the Dia, Type_Guy and BS side effects on the lug and
        ''' hardware run here, and GuyLug must exist before Type_Guy is set. The passed modulus and
        ''' efficiency are stored, but Modulus returns a fixed value for built-in types and Eff is
        ''' worked out from the hardware.
        ''' </summary>
        Public Sub SetAll(ByVal _Elev As Double, ByVal _DM_Num As Integer, ByVal _Orien_Num As Integer, ByVal _Dia As Double, ByVal _Type_Cable As String, _
        ByVal _Pretension As Double, ByVal _BS As Double, ByVal _Modulus As Double, ByVal _Area As Double, ByVal _Wt As Double, ByVal _DM_Offset_Elev As Double, _
        ByVal _DM_Offset_Rad As Double, ByVal _Eff As Double)

            Elev = _Elev
            DM_Num = _DM_Num
            Orien_Num = _Orien_Num
            Dia = _Dia
            Type_Guy = _Type_Cable
            Pretension = _Pretension
            BS = _BS
            Modulus = _Modulus
            Area = _Area
            Wt = _Wt
            DM_Offset_Elev = _DM_Offset_Elev
            DM_Offset_Rad = _DM_Offset_Rad
            Eff = _Eff
        End Sub

        Sub ReadDataFromGuyTypeXML()
            ' Any failure is shown in a message box and not rethrown. If the read throws, the data
            ' set is left empty and dtGuyType is left as Nothing.
            Try
                dtGuyType = Nothing
                dsGuyTypeXMLdata = New DataSet
                ' A Type_Guy of Nothing throws at ToUpper and is reported through the message box
                ' below.
                dsGuyTypeXMLdata.ReadXml(Path.Combine(GuyTypeFilePath, "GuyWire" & Type_Guy.ToUpper & ".xml"))
                ' If the file has no table named after the upper-cased type, Tables returns
                ' Nothing, Copy throws, and dtGuyType stays Nothing. Copy gives a table detached
                ' from the data set.
                dtGuyType = dsGuyTypeXMLdata.Tables(Type_Guy.ToUpper).Copy()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Looks up the row for the current Dia in the type's table. The filter is built from
        ''' Dia.ToString, so Dia 0.5 gives Dia = '0.5'. When no row matches, Area, Wt and BS keep
        ''' their old values, and with several matches only the first is used.
        ''' </summary>
        Sub GetWtAreaBS()
            Try
                ReadDataFromGuyTypeXML()
                ' Stops quietly when the read failed, since ReadDataFromGuyTypeXML has already
                ' shown the error.
                If dtGuyType Is Nothing Then Exit Sub
                Dim RowItem = dtGuyType.Select("Dia = '" & Dia.ToString & "'")
                If RowItem.Count > 0 Then
                    Area = RowItem(0)("Area")
                    Wt = RowItem(0)("Weight")
                    BS = RowItem(0)("BS")
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Empties only the geometry lists; PT, GuyTh_Cold, GuyTh_Hot, MaxTension and the joint and
        ''' member collections are left as they are.
        ''' </summary>
        Public Sub ClearCalcVals()
            AngIdeal.Clear()
            LenIdeal.Clear()
            Xvector.Clear()
            Yvector.Clear()
            Zvector.Clear()
        End Sub

    End Class


#End Region


End Module
