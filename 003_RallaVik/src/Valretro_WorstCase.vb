' Records pass/fail checks of an engineering evaluation as rows keyed by description, each holding
' an actual value, a limit, a load number and hot, corroded and direction flags. clsWorstCase
' turns a row into a utilization ratio and a PASS or FAIL text according to its WorstType string.
' clsWorstCase_Collection can append rows as given. Its merging Add methods instead replace the
' row already held for a description when the new value is worse. Readers then summarize rows by
' description and pick maxima overall or per load number. They also export rows to a check-output
' collection, the console or a formatted table built by Create_Table.
Imports RallaVik.ValretroUnits
Imports RallaVik.ValretroTables
Imports RallaVik.ValretroFunctions

Public Module Valretro_WorstCase

    ' ''WORSTCASE TYPES
    Public Const Worst_MaxStress As String = "Maximum Stress"
    Public Const Worst_MinDim As String = "Minimum Dimension"
    Public Const Worst_MaxDim As String = "Maximum Dimension"
    Public Const Worst_MinCapacity As String = "Minimum Capacity"
    Public Const Worst_MaxForce As String = "Maximum Force"
    Public Const Worst_Boolean As String = "Boolean"
    Public Const Worst_Ratio As String = "Ratio"

    ''' <summary>
    ''' One check row whose Value_Act and Value_Reqd are read according to WorstType; Value_Boolean
    ''' is not separate storage but a view over Value_Act.
    ''' </summary>
    Public Class clsWorstCase

        Public Property Description As String
        Public Property LoadNum As Integer
        Public Property Direction As Integer
        Public Property Hot As Boolean
        Public Property Corroded As Boolean
        Public Property WorstType As String
        Public Property Value_Reqd As Double
        Public Property Value_Act As Double
        ''' <summary>
        ''' Reading gives true for any nonzero Value_Act. Writing multiplies the Boolean by 1, and
        ''' VB converts True to -1, so True stores -1 and False stores 0; setting it overwrites any
        ''' numeric actual value.
        ''' </summary>
        Public Property Value_Boolean As Boolean
            Get
                Return Me.Value_Act <> 0
            End Get
            Set(value As Boolean)
                Me.Value_Act = value * 1
            End Set
        End Property
        Public Property Unit As clsUnit

        ''' <summary>
        ''' Assigns every field except Unit, which keeps its current value (Nothing on a fresh
        ''' instance), so rows built only through this need Unit set before anything formats them.
        ''' </summary>
        Public Sub SetAll(
            ByVal _Description As String,
            ByVal _LoadNum As Integer,
            ByVal _Direction As Integer,
            ByVal _Hot As Boolean,
            ByVal _Corroded As Boolean,
            ByVal _WorstType As String,
            ByVal _Value_Reqd As Double,
            ByVal _Value_Act As Double)

            Me.Description = _Description
            Me.LoadNum = _LoadNum
            Me.Direction = _Direction
            Me.Hot = _Hot
            Me.Corroded = _Corroded
            Me.WorstType = _WorstType
            Me.Value_Reqd = _Value_Reqd
            Me.Value_Act = _Value_Act

        End Sub

        ''' <summary>
        ''' Utilization where above 1 means the limit is exceeded. Stress, maximum dimension,
        ''' capacity and ratio types use actual over limit, and Minimum Dimension uses the inverse,
        ''' e.g. required 10 against actual 8 gives 1.25. Any other WorstType, including Boolean and
        ''' Maximum Force, leaves the Select and returns 0. Division is Double, so a zero
        ''' denominator gives infinity or NaN rather than an exception.
        ''' </summary>
        Public Function Ratio() As Double
            Select Case Me.WorstType
                Case Worst_MaxStress
                    Return Me.Value_Act / Me.Value_Reqd
                Case Worst_MaxDim
                    Return Me.Value_Act / Me.Value_Reqd
                Case Worst_MinDim
                    Return Me.Value_Reqd / Me.Value_Act
                Case Worst_MinCapacity
                    Return Me.Value_Act / Me.Value_Reqd
                Case Worst_Ratio
                    Return Me.Value_Act / Me.Value_Reqd

            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Compares strictly with 1, so a ratio of exactly 1 passes; e.g. actual stress 160 against
        ''' a limit of 150 gives 1.067 and FAIL. Rows whose Ratio is 0 always report PASS.
        ''' </summary>
        Public Function Result() As String
            Dim ratio As Double = Me.Ratio
            If ratio > 1 Then Return "FAIL"
            Return "PASS"
        End Function

    End Class

    ''' <summary>
    ''' Typed wrapper over the untyped List of CollectionBase; every reader casts List items to
    ''' clsWorstCase, so only clsWorstCase instances should go into it.
    ''' </summary>
    Public Class clsWorstCase_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' An index past the end returns Nothing instead of throwing; a negative index passes this
        ''' check and reaches List.Item.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Integer) As Valretro_WorstCase.clsWorstCase
            Get
                If Me.List.Count > 0 And Index <= Me.List.Count - 1 Then
                    Return CType(List.Item(Index), Valretro_WorstCase.clsWorstCase)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Appends without looking for an existing description and leaves Unit unset, so a row
        ''' added this way needs Unit assigned before Create_Table formats it.
        ''' </summary>
        Public Overloads Sub Add(
            ByVal Description As String,
            ByVal LoadNum As Integer,
            ByVal Direction As Integer,
            ByVal Hot As Boolean,
            ByVal Corroded As Boolean,
            ByVal WorstType As String,
            ByVal Value_Reqd As Double,
            ByVal Value_Act As Double)

            Dim newCase As New clsWorstCase()
            With newCase
                .SetAll(Description,
                            LoadNum,
                            Direction,
                            Hot,
                            Corroded,
                            WorstType,
                            Value_Reqd,
                            Value_Act)

            End With
            List.Add(newCase)
        End Sub

        ''' <summary>
        ''' Stores the instance passed in, so later changes to that object show up in this
        ''' collection too.
        ''' </summary>
        Public Overloads Sub Add(
            ByVal WorstCase As Valretro_WorstCase.clsWorstCase)

            List.Add(WorstCase)
        End Sub

        ''' <summary>
        ''' This always appends and never merges by description, so repeated calls give repeated
        ''' rows. Unit is set to the unity unit here, because Create_Table reads Unit for every row.
        ''' </summary>
        Public Overloads Sub AddBoolean(
            ByVal Description As String,
            ByVal Value_Boolean As Boolean,
            Optional LoadNum As Integer = 1,
            Optional Hot As Boolean = False,
            Optional Corroded As Boolean = False,
            Optional Direction As Integer = 0)

            Dim newCase As New clsWorstCase()
            With newCase
                .Description = Description
                .Value_Boolean = Value_Boolean
                .LoadNum = LoadNum
                .Hot = Hot
                .Corroded = Corroded
                .Direction = Direction
                .WorstType = Worst_Boolean
                .Unit = ValretroUnits.Unit_Unity
            End With
            List.Add(newCase)
        End Sub


        ''' <summary>
        ''' With SummarizeWorstByDesc false every row is appended as is. With true each row is
        ''' routed by WorstType to the matching merge method, so rows sharing a description collapse
        ''' into the worse one. Boolean rows and any unrecognized type match no Case and are
        ''' dropped, and Ratio rows are rebuilt with the unity unit instead of their own.
        ''' </summary>
        Public Overloads Sub Add(
            ByVal WorstCase_Col As Valretro_WorstCase.clsWorstCase_Collection,
            ByVal SummarizeWorstByDesc As Boolean)

            For Each Worst As clsWorstCase In WorstCase_Col
                If SummarizeWorstByDesc = True Then
                    Select Case Worst.WorstType
                        Case Worst_MaxStress
                            Me.AddMaxStress(Worst.Description, Worst.Value_Act, Worst.Value_Reqd, Worst.Unit, Worst.LoadNum, Worst.Hot, Worst.Corroded, Worst.Direction)

                        Case Worst_MaxForce
                            Me.AddMaxForce(Worst.Description, Worst.Value_Act, Worst.Value_Reqd, Worst.Unit, Worst.LoadNum, Worst.Hot, Worst.Corroded, Worst.Direction)

                        Case Worst_Ratio
                            Me.AddRatio(Worst.Description, Worst.Value_Act, Worst.Value_Reqd, Worst.LoadNum, Worst.Hot, Worst.Corroded, Worst.Direction)

                        Case Worst_MaxDim
                            Me.AddMaxDim(Worst.Description, Worst.Value_Act, Worst.Value_Reqd, Worst.Unit, Worst.LoadNum, Worst.Hot, Worst.Corroded, Worst.Direction)

                        Case Worst_MinDim
                            Me.AddMinDim(Worst.Description, Worst.Value_Act, Worst.Value_Reqd, Worst.Unit, Worst.LoadNum, Worst.Hot, Worst.Corroded, Worst.Direction)

                        Case Worst_MinCapacity
                            Me.AddMinCap(Worst.Description, Worst.Value_Act, Worst.Value_Reqd, Worst.Unit, Worst.LoadNum, Worst.Hot, Worst.Corroded, Worst.Direction)

                    End Select
                Else
                    Me.Add(Worst)
                End If

            Next Worst

        End Sub

        ''' <summary>
        ''' Builds the candidate row, then looks up the first row with the same description. A match
        ''' is replaced only when the new actual value is strictly greater, so ties keep the earlier
        ''' row. Neither limit enters the comparison, e.g. held actual 100 with limit 150 is
        ''' replaced by actual 120 with limit 200 although the ratio falls from 0.67 to 0.6. Without
        ''' a match the row is appended.
        ''' </summary>
        Public Sub AddMaxStress(
            ByVal Description As String,
            ByVal Value_Actual As Double,
            ByVal Value_Reqd As Double,
            ByVal Unit As clsUnit,
            Optional LoadNum As Integer = 1,
            Optional Hot As Boolean = False,
            Optional Corroded As Boolean = False,
            Optional Direction As Integer = 0)

            Try
                Dim newCase As New clsWorstCase()
                With newCase
                    .Description = Description
                    .Value_Act = Value_Actual
                    .Value_Reqd = Value_Reqd
                    .LoadNum = LoadNum
                    .Hot = Hot
                    .Corroded = Corroded
                    .Direction = Direction
                    .WorstType = Worst_MaxStress
                    .Unit = Unit
                End With
                Dim Index As Integer
                Dim WorstCase As clsWorstCase = Me.FindWorstCase(Description, Index)

                If Not WorstCase Is Nothing Then
                    ' Assigning Me.List(Index) overwrites the slot in place, so the row keeps its
                    ' position in the collection.
                    If Value_Actual > WorstCase.Value_Act Then Me.List(Index) = newCase
                Else
                    Me.List.Add(newCase)
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub


        ''' <summary>
        ''' Uses the same merge rule as AddMaxStress: the first row with this description is
        ''' replaced only when the new actual force is strictly larger, and a new description is
        ''' appended.
        ''' </summary>
        Public Sub AddMaxForce(
            ByVal Description As String,
            ByVal Value_ActualForce As Double,
            ByVal Value_AllowForce As Double,
            ByVal Unit As clsUnit,
            Optional LoadNum As Integer = 1,
            Optional Hot As Boolean = False,
            Optional Corroded As Boolean = False,
            Optional Direction As Integer = 0)

            Try
                Dim newCase As New clsWorstCase()
                With newCase
                    .Description = Description
                    .Value_Act = Value_ActualForce
                    .Value_Reqd = Value_AllowForce
                    .LoadNum = LoadNum
                    .Hot = Hot
                    .Corroded = Corroded
                    .Direction = Direction
                    .WorstType = Worst_MaxStress
                    .Unit = Unit
                End With
                Dim Index As Integer
                Dim WorstCase As clsWorstCase = Me.FindWorstCase(Description, Index)

                If Not WorstCase Is Nothing Then
                    If Value_ActualForce > WorstCase.Value_Act Then Me.List(Index) = newCase
                Else
                    Me.List.Add(newCase)
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub


        ''' <summary>
        ''' Value_Ratio is stored as the actual and Value_MaxRatio as the limit, with the unit
        ''' forced to unity. The held row is replaced only when the new ratio is strictly larger,
        ''' and the limit plays no part in that comparison.
        ''' </summary>
        Public Sub AddRatio(
            ByVal Description As String,
            ByVal Value_Ratio As Double,
            ByVal Value_MaxRatio As Double,
            Optional LoadNum As Integer = 1,
            Optional Hot As Boolean = False,
            Optional Corroded As Boolean = False,
            Optional Direction As Integer = 0)

            Try
                Dim newCase As New clsWorstCase()
                With newCase
                    .Description = Description
                    .Value_Act = Value_Ratio
                    .Value_Reqd = Value_MaxRatio
                    .LoadNum = LoadNum
                    .Hot = Hot
                    .Corroded = Corroded
                    .Direction = Direction
                    .WorstType = Worst_Ratio
                    .Unit = ValretroUnits.Unit_Unity
                End With
                Dim Index As Integer
                Dim WorstCase As clsWorstCase = Me.FindWorstCase(Description, Index)

                If Not WorstCase Is Nothing Then
                    If Value_Ratio > WorstCase.Value_Act Then Me.List(Index) = newCase
                Else
                    Me.List.Add(newCase)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' A smaller actual dimension is worse, so rows are compared by required over actual. A
        ''' held 10 over 12 gives 0.833, and a new 10 over 11 gives 0.909, so the new row replaces
        ''' it. An actual of 0 makes the quotient infinite, or NaN when the requirement is also 0,
        ''' instead of throwing.
        ''' </summary>
        Public Sub AddMinDim(
            ByVal Description As String,
            ByVal Value_Actual As Double,
            ByVal Value_ReqdMin As Double,
            ByVal Unit As clsUnit,
            Optional LoadNum As Integer = 1,
            Optional Hot As Boolean = False,
            Optional Corroded As Boolean = False,
            Optional Direction As Integer = 0)

            Try
                Dim newCase As New clsWorstCase()
                With newCase
                    .Description = Description
                    .Value_Act = Value_Actual
                    .Value_Reqd = Value_ReqdMin
                    .LoadNum = LoadNum
                    .Hot = Hot
                    .Corroded = Corroded
                    .Direction = Direction
                    .WorstType = Worst_MinDim
                    .Unit = Unit
                End With
                Dim Index As Integer
                Dim WorstCase As clsWorstCase = Me.FindWorstCase(Description, Index)

                If Not WorstCase Is Nothing Then
                    ' Both quotients are recomputed from stored fields, so the held row's own
                    ' limit counts in the comparison as much as the new one.
                    If Value_ReqdMin / Value_Actual > WorstCase.Value_Reqd / WorstCase.Value_Act Then Me.List(Index) = newCase
                Else
                    Me.List.Add(newCase)
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Replaces the held row only on a strictly larger actual dimension, whatever either limit
        ''' is, and appends when the description is new.
        ''' </summary>
        Public Sub AddMaxDim(
            ByVal Description As String,
            ByVal Value_Actual As Double,
            ByVal Value_ReqdMax As Double,
            ByVal Unit As clsUnit,
            Optional LoadNum As Integer = 1,
            Optional Hot As Boolean = False,
            Optional Corroded As Boolean = False,
            Optional Direction As Integer = 0)

            Try
                Dim newCase As New clsWorstCase()
                With newCase
                    .Description = Description
                    .Value_Act = Value_Actual
                    .Value_Reqd = Value_ReqdMax
                    .LoadNum = LoadNum
                    .Hot = Hot
                    .Corroded = Corroded
                    .Direction = Direction
                    .WorstType = Worst_MaxDim
                    .Unit = Unit
                End With
                Dim Index As Integer
                Dim WorstCase As clsWorstCase = Me.FindWorstCase(Description, Index)

                If Not WorstCase Is Nothing Then
                    If Value_Actual > WorstCase.Value_Act Then Me.List(Index) = newCase
                Else
                    Me.List.Add(newCase)
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Compares actual over required for both rows, so a row with a lower limit can win at a
        ''' lower actual value. For example, held 80 of 100 gives 0.8, while new 70 of 80 gives
        ''' 0.875 and replaces it.
        ''' </summary>
        Public Sub AddMinCap(
            ByVal Description As String,
            ByVal Value_Actual As Double,
            ByVal Value_ReqdCap As Double,
            ByVal Unit As clsUnit,
            Optional LoadNum As Integer = 1,
            Optional Hot As Boolean = False,
            Optional Corroded As Boolean = False,
            Optional Direction As Integer = 0)

            Try
                Dim newCase As New clsWorstCase()
                With newCase
                    .Description = Description
                    .Value_Act = Value_Actual
                    .Value_Reqd = Value_ReqdCap
                    .LoadNum = LoadNum
                    .Hot = Hot
                    .Corroded = Corroded
                    .Direction = Direction
                    .WorstType = Worst_MinCapacity
                    .Unit = Unit
                End With
                Dim Index As Integer
                Dim WorstCase As clsWorstCase = Me.FindWorstCase(Description, Index)

                If Not WorstCase Is Nothing Then
                    ' The largest actual/required ratio is kept, and on a tie the earlier entry stays.
                    If Value_Actual / Value_ReqdCap > WorstCase.Value_Act / WorstCase.Value_Reqd Then Me.List(Index) = newCase
                Else
                    Me.List.Add(newCase)
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Linear scan returning the first row whose Description equals Desc. Index is written only
        ''' on a match, so callers must check for Nothing before using it. Every merge method relies
        ''' on this first-match rule when several rows share a description.
        ''' </summary>
        Public Function FindWorstCase(ByVal Desc As String,
                                      ByRef Index As Integer) As clsWorstCase

            Try
                For I As Integer = 0 To Me.List.Count - 1
                    Dim WorstCase As clsWorstCase = Me.List(I)
                    With WorstCase
                        If .Description = Desc Then
                            Index = I
                            Return WorstCase
                        End If
                    End With
                Next
                Return Nothing

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' This starts from 0, so an empty collection, or one holding only uncounted types, returns
        ''' 0. Only Ratio, Maximum Stress, Maximum Dimension, Minimum Dimension and Minimum Capacity
        ''' entries count.
        ''' Ratio entries contribute Value_Act directly rather than Value_Act / Value_Reqd as in
        ''' Ratio().
        ''' </summary>
        Public Function FindMaxRatio() As Double
            Dim MaxRatio As Double = 0
            Try
                For I As Integer = 0 To Me.List.Count - 1
                    Dim Worst As Valretro_WorstCase.clsWorstCase = Me.List(I)
                    Select Case Worst.WorstType
                        Case Worst_Ratio
                            If Worst.Value_Act > MaxRatio Then MaxRatio = Worst.Value_Act
                        Case Worst_MaxStress, Worst_MaxDim
                            If Worst.Value_Act / Worst.Value_Reqd > MaxRatio Then MaxRatio = Worst.Value_Act / Worst.Value_Reqd
                        Case Worst_MinDim
                            If Worst.Value_Reqd / Worst.Value_Act > MaxRatio Then MaxRatio = Worst.Value_Reqd / Worst.Value_Act
                        Case Worst_MinCapacity
                            If Worst.Value_Act / Worst.Value_Reqd > MaxRatio Then MaxRatio = Worst.Value_Act / Worst.Value_Reqd
                    End Select
                Next
                Return MaxRatio
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Applies the same per-type ratio rules as FindMaxRatio, but only to rows whose LoadNum
        ''' equals the argument. A load number with no rows, or only uncounted types, gives 0.
        ''' </summary>
        Public Function FindMaxRatio_for_LC(ByVal LoadNum As Integer) As Double
            Dim MaxRatio As Double = 0
            Try
                For I As Integer = 0 To Me.List.Count - 1
                    Dim Worst As Valretro_WorstCase.clsWorstCase = Me.List(I)
                    If LoadNum = Worst.LoadNum Then
                        Select Case Worst.WorstType
                            Case Worst_Ratio
                                If Worst.Value_Act > MaxRatio Then MaxRatio = Worst.Value_Act
                            Case Worst_MaxStress, Worst_MaxDim
                                If Worst.Value_Act / Worst.Value_Reqd > MaxRatio Then MaxRatio = Worst.Value_Act / Worst.Value_Reqd
                            Case Worst_MinDim
                                If Worst.Value_Reqd / Worst.Value_Act > MaxRatio Then MaxRatio = Worst.Value_Reqd / Worst.Value_Act
                            Case Worst_MinCapacity
                                If Worst.Value_Act / Worst.Value_Reqd > MaxRatio Then MaxRatio = Worst.Value_Act / Worst.Value_Reqd
                        End Select
                    End If

                Next
                Return MaxRatio
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns the LoadNum of the first row with this description. With no match, Return
        ''' Nothing yields 0 for an Integer, which looks the same as a row whose LoadNum is 0.
        ''' </summary>
        Public Function FindWorst_LoadNum(ByVal Desc As String) As Integer
            Try
                For I As Integer = 0 To Me.List.Count - 1
                    Dim WorstCase As clsWorstCase = Me.List(I)
                    With WorstCase
                        If .Description = Desc Then
                            Return WorstCase.LoadNum
                        End If
                    End With
                Next
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The local List shadows the inherited List property. This builds a new ArrayList by
        ''' passing each row's LoadNum, in collection order, to Arraylist_Add_Unique_Object.
        ''' </summary>
        Public Function List_LoadNum() As ArrayList
            Dim List As New ArrayList
            Try
                For Each Item As clsWorstCase In Me
                    Arraylist_Add_Unique_Object(List, Item.LoadNum)
                Next
                Return List
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Joins the descriptions of every row with this LoadNum in collection order, separated by
        ''' a comma and space, e.g. rows A and C on load 2 give "A, C". No match returns an empty
        ''' string, and descriptions are not deduplicated here.
        ''' </summary>
        Public Function Controlling(ByVal LoadNum As Integer) As String
            Dim text As String = ""
            Try
                For Each Item As clsWorstCase In Me
                    If Item.LoadNum = LoadNum Then
                        If text <> "" Then
                            text = text + ", " + Item.Description
                        Else
                            text = Item.Description
                        End If
                    End If
                Next
                Return text
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Passes each row's description, in collection order, to Arraylist_Add_Unique_Object;
        ''' Summarize_Worst_by_Desc takes its output order from this list.
        ''' </summary>
        Public Function Desc_List() As ArrayList
            Dim List As New ArrayList
            Try
                For I As Integer = 0 To Me.List.Count - 1
                    Dim WorstCase As clsWorstCase = Me.List(I)
                    Arraylist_Add_Unique_Object(List, WorstCase.Description)
                Next
                Return List
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' For each description from Desc_List, adds the first row that holds it; rows are not
        ''' compared here. The result is the worst row per description only if the merge methods
        ''' already kept one row each. The rows are shared references, and the found index is
        ''' discarded.
        ''' </summary>
        Public Function Summarize_Worst_by_Desc() As clsWorstCase_Collection
            Dim List As New clsWorstCase_Collection
            Try
                Dim DescList As ArrayList = Me.Desc_List
                Dim WorstCase As clsWorstCase
                For I = 0 To DescList.Count - 1
                    WorstCase = Me.FindWorstCase(DescList(I), Nothing)
                    List.Add(WorstCase)
                Next
                Return List
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Writes two entries per row, keyed by the description plus "|LoadNum" and "|UR", the
        ''' second holding Ratio(). Two rows with the same description produce the same keys.
        ''' </summary>
        Public Sub Add_To_CheckOut(ByRef Checkout As Valretro_CheckOutput.clsCheckOutput_Collection)
            For Each WorstCase As clsWorstCase In Me
                Checkout.Add(WorstCase.Description & "|LoadNum", WorstCase.LoadNum)
                Checkout.Add(WorstCase.Description & "|UR", WorstCase.Ratio)
            Next
        End Sub

        ''' <summary>
        ''' Prints one line per row with every field. Value_Act uses the "#.###" pattern, Value_Reqd
        ''' uses default ToString, and the printed Value_Boolean is derived from Value_Act.
        ''' </summary>
        Public Sub Consolewriteline()
            For Each Worst As clsWorstCase In Me
                Dim S As String = ""
                With Worst
                    S = S & .Description & "   "
                    S = S & "LoadNum = " & .LoadNum.ToString() & "   "
                    S = S & "Dir= " & .Direction.ToString() & "  "
                    S = S & "Hot = " & .Hot.ToString() & "  "
                    S = S & "Corroded= " & .Corroded.ToString() & "  "
                    S = S & "WorstType= " & .WorstType & "  "
                    S = S & "Value_Reqd= " & .Value_Reqd.ToString() & "  "
                    S = S & "Value_Act= " & Format(.Value_Act, "#.###") & "  "
                    S = S & "Value_Boolean= " & .Value_Boolean.ToString() & "  "
                End With
                Console.WriteLine(S)
            Next
        End Sub

        ''' <summary>
        ''' Reports the Summarize_Worst_by_Desc view rather than the raw rows, so each description
        ''' appears once, with its first row. Each row's own Unit turns the actual and limit values
        ''' into text using the Units argument, which every column also receives. The ratio and
        ''' result columns come from Ratio and Result.
        ''' </summary>
        Public Function Create_Table(ByVal TOCentry As String,
                                    ByVal Title1 As String,
                                    ByVal Title2 As String,
                                    ByVal Units As String,
                                    Optional Show_LoadNum As Boolean = False) As clsTableData

            Try
                Dim WorstList As clsWorstCase_Collection = Me.Summarize_Worst_by_Desc

                Dim DescList As New ArrayList
                Dim TypeList As New ArrayList
                Dim ValList1 As New ArrayList
                Dim ValList2 As New ArrayList
                Dim ValList3 As New ArrayList
                Dim ValList4 As New ArrayList
                Dim ValList5 As New ArrayList
                Dim LoadNumList As New ArrayList

                ' Every row must carry a Unit here. The lists gain one entry per row, so each
                ' column's nth cell describes the same check.
                For Each Worst As clsWorstCase In WorstList
                    DescList.Add(Worst.Description)
                    TypeList.Add(Worst.WorstType)
                    ValList1.Add(Worst.Unit.SendStrToForm(Worst.Value_Act, Units, True, False))
                    ValList2.Add(Worst.Unit.SendStrToForm(Worst.Value_Reqd, Units, True, False))
                    ValList3.Add(Worst.Ratio)
                    ValList4.Add(Worst.Result)
                    LoadNumList.Add(Worst.LoadNum)
                Next
                Dim Data As New clsTableData
                With Data
                    .Cols.AddCol("Description", "", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Left, DescList, "ENGLISH", Units)
                    .Cols.AddCol("Check Type", "", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, TypeList, "ENGLISH", Units)
                    ' The load column is inserted between Check Type and Actual only when
                    ' requested, so every later column shifts by one position.
                    If Show_LoadNum Then
                        .Cols.AddCol("Load", "Num", Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, LoadNumList, "ENGLISH", Units)
                    End If
                    .Cols.AddCol("Actual", "Value", Unit_String, HorizontalAlignment.Right, HorizontalAlignment.Center, ValList1, "ENGLISH", Units)
                    .Cols.AddCol("Limit", "Value", Unit_String, HorizontalAlignment.Right, HorizontalAlignment.Center, ValList2, "ENGLISH", Units)
                    ' The second header line reuses the Worst_Ratio text, and the cells are the
                    ' Double values from Ratio paired with the unity unit rather than preformatted
                    ' strings.
                    .Cols.AddCol("Unity", Worst_Ratio, Unit_Unity, HorizontalAlignment.Center, HorizontalAlignment.Center, ValList3, "ENGLISH", Units)
                    .Cols.AddCol("Result", "", Unit_String, HorizontalAlignment.Center, HorizontalAlignment.Center, ValList4, "ENGLISH", Units)
                    .SetAll(TOCentry, Title1, Title2, 4, 85, Font_Normal, Font_Normal, True, False, True, True, False, HorizontalAlignment.Center, False)
                End With

                Return Data
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class

End Module
