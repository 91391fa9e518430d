' Holds load-case records (a number, short and long descriptions, a direction value, two column
' indexes and a flag that tells primary loads from combinations) along with a typed list of them.
' The list either builds each record through SetAll or takes an existing one, finds records by
' load number, and copies itself record by record through each record's Clone. Desc turns a record
' into a display label marked by its primary/combo flag. IsPretension compares a primary record
' with the "Guy Pretension" entry of a separate primary-load collection.
Option Strict On
Option Explicit On

Public Module Valretro_LoadInfo
    '************************************************************************
    '* CLASS clsLoadInfo
    '************************************************************************
    Public Class clsLoadInfo
        Private _LoadNum As Integer
        Private _LoadDesc_Short As String
        Private _LoadDesc_Long As String
        Private _Direction As Double
        Private _PrimaryColIndex As Integer
        Private _ComboColIndex As Integer
        ''' <summary>
        ''' Tells which prefix Desc uses and whether IsPretension checks the record at all.
        ''' </summary>
        Private _PrimaryLoad As Boolean         'only for combos, did combo contain primary load?
        '******************************************************************
        '* Public Propeties
        '******************************************************************
        Public Property LoadNum() As Integer
            Get
                Return _LoadNum
            End Get
            Set(ByVal Value As Integer)
                _LoadNum = Value
            End Set
        End Property
        Public Property LoadDesc_Short() As String
            Get
                Return _LoadDesc_Short
            End Get
            Set(ByVal Value As String)
                _LoadDesc_Short = Value
            End Set
        End Property
        Public Property LoadDesc_Long() As String
            Get
                Return _LoadDesc_Long
            End Get
            Set(ByVal Value As String)
                _LoadDesc_Long = Value
            End Set
        End Property
        Public Property Direction() As Double
            Get
                Return _Direction
            End Get
            Set(ByVal Value As Double)
                _Direction = Value
            End Set
        End Property
        Public Property PrimaryColIndex() As Integer
            Get
                Return _PrimaryColIndex
            End Get
            Set(ByVal Value As Integer)
                _PrimaryColIndex = Value
            End Set
        End Property
        Public Property ComboColIndex() As Integer
            Get
                Return _ComboColIndex
            End Get
            Set(ByVal Value As Integer)
                _ComboColIndex = Value
            End Set
        End Property
        Public Property PrimaryLoad() As Boolean
            Get
                Return _PrimaryLoad
            End Get
            Set(ByVal Value As Boolean)
                _PrimaryLoad = Value
            End Set
        End Property
        '******************************************************************
        '* Public Methods
        '******************************************************************
        Public Sub SetAll(ByVal _LoadNum As Integer, ByVal _LoadDesc_Short As String, ByVal _LoadDesc_Long As String, ByVal _Direction As Double,
                          ByVal _PrimaryColIndex As Integer, ByVal _ComboColIndex As Integer, ByVal _PrimaryLoad As Boolean)
            Me.LoadNum = _LoadNum
            Me.LoadDesc_Short = _LoadDesc_Short
            Me.LoadDesc_Long = _LoadDesc_Long
            Me.Direction = _Direction
            Me.PrimaryColIndex = _PrimaryColIndex
            Me.ComboColIndex = _ComboColIndex
            Me.PrimaryLoad = _PrimaryLoad
        End Sub
        ''' <summary>
        ''' Writes the fields of the new instance directly, which is allowed because it is the same
        ''' class, so every value is copied and the copy shares no state with this record except the
        ''' references to its string values.
        ''' </summary>
        Public Function Clone() As clsLoadInfo
            Clone = New clsLoadInfo
            With Clone
                ._LoadNum = _LoadNum
                ._LoadDesc_Short = _LoadDesc_Short
                ._LoadDesc_Long = _LoadDesc_Long
                ._Direction = _Direction
                ._PrimaryColIndex = _PrimaryColIndex
                ._ComboColIndex = _ComboColIndex
                ._PrimaryLoad = _PrimaryLoad
            End With
        End Function
        '-------------- G E T   D E S C R I P T I O N -----------------------
        Public Function Desc(Optional ByVal MaxLength As Integer = 0) As String
            Dim sPrefix As String
            If Me.PrimaryLoad = True Then
                sPrefix = "(P)"
            Else
                sPrefix = "(C)"
            End If
            Desc = sPrefix & Me.LoadDesc_Long
            If MaxLength > 0 Then
                Desc = Microsoft.VisualBasic.Left(Desc, MaxLength)
            End If
            Desc = Desc
        End Function
        '-------------- I S    P R E T E N S I O N ---------------------------
        Public Function IsPretension(ByVal PrimaryLoads As clsLoadPrimary_Collection) As Boolean
            If Me.PrimaryLoad = True Then
                Dim PLInst As clsLoadPrimary
                PLInst = PrimaryLoads.Find_LoadType("Guy Pretension")
                Dim PreTensionLoadNum As Integer
                PreTensionLoadNum = PLInst.Number
                If Me.LoadNum = PreTensionLoadNum Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function
    End Class
    '************************************************************************
    '* CLASS clsLoadInfo_Collection
    Public Class clsLoadInfo_Collection
        Inherits CollectionBase
        ''' <summary>
        ''' Gives Nothing instead of raising an error when the list is empty or when Index is past
        ''' the last element, so callers must handle a Nothing result.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsLoadInfo
            Get
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Item = DirectCast(Me.List.Item(Index), clsLoadInfo)   'explicit cast from Object to class of type Inst
                Else
                    Item = Nothing
                End If
            End Get
        End Property
        ''' <summary>
        ''' Builds a new record from separate values through SetAll, so the list keeps a record that
        ''' no caller holds.
        ''' </summary>
        Public Sub Add(ByVal LoadNum As Integer, ByVal LoadDesc_Short As String, ByVal LoadDesc_Long As String, ByVal Direction As Double,
                       ByVal PrimaryColIndex As Integer, ByVal ComboColIndex As Integer, ByVal PrimaryLoad As Boolean)
            Dim Inst As clsLoadInfo
            Inst = New clsLoadInfo
            With Inst
                .SetAll(LoadNum, LoadDesc_Short, LoadDesc_Long, Direction, PrimaryColIndex, ComboColIndex, PrimaryLoad)
            End With
            Me.List.Add(Inst)
        End Sub
        ''' <summary>
        ''' Stores the given instance itself, so later changes made by the caller show up in the
        ''' list.
        ''' </summary>
        Public Sub Add(ByVal Inst As clsLoadInfo)
            Me.List.Add(Inst)
        End Sub
        ''' <summary>
        ''' Deep-copies the list by cloning each record, so editing the copy's records leaves this
        ''' list unchanged.
        ''' </summary>
        Public Function Clone() As clsLoadInfo_Collection
            Clone = New clsLoadInfo_Collection
            Dim Inst As clsLoadInfo
            For Each Inst In Me.List
                Clone.Add(Inst.Clone)
            Next
        End Function
        '-------- F I N D ----------------------------------
        Public Function Find(ByVal LoadNum As Integer) As clsLoadInfo
            Dim i As Integer
            For i = 0 To Me.List.Count - 1
                Dim Inst As clsLoadInfo
                Inst = CType(List.Item(i), clsLoadInfo)
                If Inst.LoadNum = LoadNum Then
                    Return Inst
                End If
            Next
            Return Nothing
        End Function
    End Class
End Module
