''' <summary>
''' Stores named check results as variable/value pairs and moves them to and from a stream. Entries
''' are added one at a time, copied from another collection, or zipped from parallel description and
''' value lists under a shared prefix. FileIO walks the entries in order and passes each one to
''' LineIO under the key Prefix|Variable. Before that call, Double or Single values are rounded;
''' when reading, the resulting value replaces the stored one.
''' </summary>
Public Module Valretro_CheckOutput

    Public Class clsCheckOutput

        ' variable name
        Private _Variable As String
        Public Property Variable As String
            Get
                Return _Variable
            End Get
            Set(value As String)
                _Variable = value
            End Set
        End Property

        ' value of variable
        Private _Value As Object
        Public Property Value As Object
            Get
                Return _Value
            End Get
            Set(value As Object)
                _Value = value
            End Set
        End Property

        Public Sub SetAll(_Variable As String, _Value As Object)

            Variable = _Variable
            Value = _Value

        End Sub

    End Class

    Public Class clsCheckOutput_Collection
        Inherits CollectionBase

        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As clsCheckOutput

            Get
                ' Indices past the end return Nothing rather than raising an error.
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return DirectCast(List(Index), clsCheckOutput)
                Else
                    Return Nothing
                End If
            End Get

        End Property

        Public Sub Add(Variable As String, Value As Object)

            Dim New_Item As New clsCheckOutput
            With New_Item
                .SetAll(Variable, Value)
            End With
            List.Add(New_Item)

        End Sub

        Public Sub Add(CheckOut_Col As clsCheckOutput_Collection)

            ' Entries are appended after the existing ones with the same name and value; repeated
            ' names are kept, not merged.
            For Each CheckOut As clsCheckOutput In CheckOut_Col

                Add(CheckOut.Variable, CheckOut.Value)

            Next

        End Sub

        Public Sub FileIO(Prefix As String,
                          objSR As System.IO.StreamReader,
                          objSW As System.IO.StreamWriter,
                          ReadOrWrite As String)

            Dim Val_Out As Object

            For Each CheckOut As clsCheckOutput In List

                ' Doubles and Singles whose magnitude exceeds 0.01 are rounded to four decimals,
                ' away from zero, before LineIO; e.g. 2.123456 becomes 2.1235, while 0.004567
                ' passes through unrounded so small values keep their digits.
                If TypeOf (CheckOut.Value) Is Double Or TypeOf (CheckOut.Value) Is Single Then
                    If Math.Abs(CDbl(CheckOut.Value)) > 0.01 Then
                        Val_Out = Math.Round(CDbl(CheckOut.Value), 4, MidpointRounding.AwayFromZero)
                    Else
                        Val_Out = CheckOut.Value
                    End If
                Else
                    Val_Out = CheckOut.Value
                End If

                LineIO(objSR, objSW, ReadOrWrite, Prefix & "|" & CheckOut.Variable, Val_Out, "")
                ' On READ, whatever Val_Out holds after LineIO is written back into the entry, so
                ' the entry reflects the file.
                If ReadOrWrite = "READ" Then CheckOut.Value = Val_Out

            Next

        End Sub

        Public Sub AddLists(Prefix As String, Desc As ArrayList, Vals As ArrayList)

            ' Only the shorter list's length is used, so extra descriptions or values are ignored;
            ' two empty lists give -1 and the loop does not run.
            Dim N_Des As Integer = Math.Min(Desc.Count, Vals.Count) - 1

            For i = 0 To N_Des

                Add(Prefix + "|" + Desc(i), Vals(i))

            Next i


        End Sub

    End Class


End Module
