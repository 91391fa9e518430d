Module Valretro_Arraylist

    Public Class clsArrayList
        Inherits Object

        ''' <summary>Get - Set some Description associated with teh List</summary>
        Public Property Desc As String

        ''' <summary>Get - Set the Number associated with the List</summary>
        Public Property Num As Integer

        ''' <summary>Gte - Set the List data</summary>
        Public Property List As ArrayList

        ''' <summary>Permet de donner les 3 proprietes en meme temps</summary>
        Public Sub SetAll(_Desc As String, _Num As Integer, _List As ArrayList)
            Desc = _Desc
            Num = _Num
            ' The given ArrayList is kept by reference, so later changes to it show in this item.
            List = _List
        End Sub
    End Class

    Public Class clsArrayList_Collection
        Inherits CollectionBase

        ''' <summary>Get the Element at a specified index</summary>
        Default Public ReadOnly Property Item(Index As Integer) As clsArrayList
            Get
                ' Indexes past the end return Nothing instead of failing, and an empty collection
                ' gives Nothing for any index. A negative index passes this test and goes on to
                ' List.Item.
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return CType(List.Item(Index), clsArrayList)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>Add an Element to the list</summary>
        Public Overloads Sub Add(Desc As String, Num As Integer, List As ArrayList)
            Dim newList As New clsArrayList()

            With newList
                .SetAll(Desc, Num, List)
            End With

            ' The List parameter hides the inherited List property here, so MyBase.List is needed
            ' to reach the collection.
            MyBase.List.Add(newList)
        End Sub

        ''' <summary>Add an Element to the list</summary>
        Public Overloads Sub Add(Inst As clsArrayList)
            List.Add(Inst)
        End Sub
    End Class

    Public Class ArrayList_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' Get - Set an Element at a specified index
        ''' </summary>
        Default Public Property Item(Index As Integer) As ArrayList
            Get
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return CType(List.Item(Index), ArrayList)
                Else
                    Return Nothing
                End If
            End Get

            Set(value As ArrayList)
                ' Unlike Get, an index outside the list is not turned into Nothing; it goes
                ' straight to List.Item.
                List.Item(Index) = value
            End Set
        End Property

        ''' <summary>
        ''' Add an Element to the list
        ''' </summary>
        Public Overloads Sub Add(Inst As ArrayList)
            List.Add(Inst)
        End Sub

    End Class

End Module
