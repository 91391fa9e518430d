''' <summary>
''' Holds design tips as lines of text, each carrying the font style, color and size used to show
''' it. The collection is the only way shown to build tips. Its Add takes size, style, color and
''' text in that order and rearranges them into the text-first order SetAll expects. Items are read
''' back by index, with out-of-range high indices giving Nothing.
''' </summary>
Public Module Valretro_DesignTips

    Public Class clsDesignTip

        ' actual design tip
        Private _Line As String
        Public Property Line As String
            Get
                Return _Line
            End Get
            Set(value As String)
                _Line = value
            End Set
        End Property

        ' style to use in presenting this design tip
        Private _Style As FontStyle
        Public Property Style As FontStyle
            Get
                Return _Style
            End Get
            Set(value As FontStyle)
                _Style = value
            End Set
        End Property

        ' Color to use in presenting this design tip
        Private _Color As Color
        Public Property Color As Color
            Get
                Return _Color
            End Get
            Set(value As Color)
                _Color = value
            End Set
        End Property

        ' Size to use in presenting this design tip
        Private _Size As Single
        Public Property Size As Single
            Get
                Return _Size
            End Get
            Set(value As Single)
                _Size = value
            End Set
        End Property

        Public Sub SetAll(_Line As String, _Style As FontStyle, _Color As Color, _Size As Single)

            Line = _Line
            Style = _Style
            Color = _Color
            Size = _Size

        End Sub

    End Class

    Public Class clsDesignTip_Collection
        Inherits CollectionBase

        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As clsDesignTip

            Get
                ' A request past the last tip returns Nothing, so callers must check before using
                ' the result.
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return DirectCast(List(Index), clsDesignTip)
                Else
                    Return Nothing
                End If
            End Get

        End Property


        ''' <summary>
        ''' The argument order here differs from clsDesignTip.SetAll, so changing either signature
        ''' means changing the call inside this method as well.
        ''' </summary>
        Public Sub Add(Size As Single, Style As FontStyle, Color As Color, Line As String)

            Dim New_Item As New clsDesignTip
            With New_Item
                .SetAll(Line, Style, Color, Size)
            End With
            List.Add(New_Item)

        End Sub

    End Class

End Module
