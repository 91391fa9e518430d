' Holds guy hardware choices as strings and turns them into turnbuckle and take-up data on demand.
' Each read of Turnbuckle or TakeUp refills its backing object and returns that same instance.
Partial Public Module Module_Guys

    Partial Public Class clsGuyHardware

        Public Property GuyTerm() As String
            Get
                Return _GuyTerm
            End Get
            Set(ByVal Value As String)
                _GuyTerm = Value
            End Set
        End Property
        Public Property Adj() As String
            Get
                Return _Adj
            End Get
            Set(ByVal Value As String)
                _Adj = Value
            End Set
        End Property
        Public Property EndTerm() As String
            Get
                Return _EndTerm
            End Get
            Set(ByVal Value As String)
                _EndTerm = Value
            End Set
        End Property
        Private _ShackleSize As String
        Public Property AdjSize() As String
            Get
                Return _AdjSize
            End Get
            Set(ByVal Value As String)
                _AdjSize = Value
            End Set
        End Property
        Public Property ShackleSize() As String
            Get
                Return _ShackleSize
            End Get
            Set(ByVal Value As String)
                _ShackleSize = Value
            End Set
        End Property
        Public Property AdjType() As String
            Get
                Return _AdjType
            End Get
            Set(ByVal Value As String)
                _AdjType = Value
            End Set
        End Property

        ''' <summary>
        ''' AdjSize is upper-cased and written back, then split on "X": "0.75x18" gives a diameter
        ''' of 0.75 and a length of 18. Without an "X", indexing Adj(1) throws. A non-integer length
        ''' makes Convert.ToInt32 throw, while a non-numeric diameter reads as 0 through Val.
        ''' </summary>
        ReadOnly Property Turnbuckle() As clsTurnbuckle
            Get
                AdjSize = UCase(AdjSize)
                Dim Adj() As String = AdjSize.Split("X"c)
                Dim TD As Double = Val(Adj(0))
                Dim Len As Integer = Convert.ToInt32(Adj(1))
                _Turnbuckle.GetTurnbuckleData(TD, Len)
                Return _Turnbuckle
            End Get
        End Property
        ReadOnly Property TakeUp() As clsTakeUp
            Get
                ' The lookup uses GuyDia and WireType, not the string properties above.
                _TakeUp.GetTakeUpData(GuyDia, WireType)
                Return _TakeUp
            End Get
        End Property
    End Class

End Module
