' Keeps a riser's wall thickness as a list of elevation and thickness breakpoints, and moves that
' list between memory, keyed data files and an older text format. Each clsThickness holds one
' breakpoint, and clsThickness_Collection keeps them in list order. Extraction, Find_Cur_Next and
' FindThk treat that order as descending elevation: each thickness applies from its own elevation
' down to the next entry's, or down to 0 after the last entry. FileIO picks the read layout from
' the file version, and when writing it can first clip the list to a top and bottom range with
' Extraction. Get_Elev adds the Elev_Adj offset, which the other methods ignore.
Imports System.Windows.Forms
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry

Public Module Riser_Thickness
    ''' <summary>
    ''' One breakpoint. Values are held in English units, and the metric functions multiply by the
    ''' ValretroUnits factors on every call instead of storing a second copy.
    ''' </summary>
    Public Class clsThickness

        Private _Elevation As Double
        Private _Thickness As Double

        Public Property Elevation() As Double
            Get
                Return _Elevation
            End Get
            Set(value As Double)
                _Elevation = value
            End Set
        End Property

        Public Property Thickness() As Double
            Get
                Return _Thickness
            End Get
            Set(value As Double)
                _Thickness = value
            End Set
        End Property

        ''' <summary>
        ''' The parameters hide the private fields, so the unqualified names on the left resolve to
        ''' the properties and the values reach the fields through the setters.
        ''' </summary>
        Public Sub SetAll(_Elevation As Double, _Thickness As Double)
            Elevation = _Elevation
            Thickness = _Thickness
        End Sub

        Public Function Elevation_metric() As Double
            Elevation_metric = ValretroUnits.Unit_Elev.Metric_Per_English * Elevation
        End Function
        Public Function Thickness_metric() As Double
            Thickness_metric = ValretroUnits.Unit_Len.Metric_Per_English * Thickness
        End Function
        ''' <summary>
        ''' Returns Object, so the collection's Clone binds to its private Add(Object) overload and
        ''' stores this copy directly.
        ''' </summary>
        Public Function Clone() As Object
            Dim NewThkSegment As New clsThickness
            With NewThkSegment
                .Elevation = Elevation
                .Thickness = Thickness
            End With
            Clone = NewThkSegment
        End Function
    End Class
    Public Class clsThickness_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' Offset added only by Get_Elev and therefore Get_Elev_Str. Stored elevations, Extraction,
        ''' FindThk, Convert_To_Arraylist and the file routines all use the raw values.
        ''' </summary>
        Public Elev_Adj As Double

        Sub New()

        End Sub

        Public Sub Add(Elevation As Double, Thickness As Double)
            Dim newthksegment As New clsThickness()
            newthksegment.SetAll(Elevation, Thickness)
            List.Add(newthksegment)
        End Sub
        ''' <summary>
        ''' Takes an already built segment. Clone uses it to add copies without rebuilding them
        ''' through SetAll.
        ''' </summary>
        Private Sub Add(Thickness As Object)
            List.Add(Thickness)
        End Sub
        ''' <summary>
        ''' An out-of-range index shows a message box and leaves the list unchanged instead of
        ''' raising.
        ''' </summary>
        Public Sub Remove(index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub
        ''' <summary>
        ''' An index past the end returns Nothing. A negative index is passed to List and raises
        ''' there.
        ''' </summary>
        Default Public ReadOnly Property Items(index As Integer) As clsThickness
            Get
                If index > List.Count - 1 Then
                    Return Nothing
                Else
                    Return CType(List(index), clsThickness)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Builds parallel lists of elevations relative to BotEl and their thicknesses, limited to
        ''' TopEl..BotEl. Take entries (100, 0.5), (60, 0.4), (20, 0.3) with TopEl 80 and BotEl 10,
        ''' and assume no ElevMatch hits. The first entry starts above 80 but the next starts below,
        ''' so it gives (70, 0.5). The others lie inside the range and give (50, 0.4) and (10, 0.3).
        ''' </summary>
        Public Sub Extraction(TopEl As Double,
                              BotEl As Double,
                              ByRef List_Elev As ArrayList,
                              ByRef List_Param As ArrayList)

            Try
                List_Elev.Clear()
                List_Param.Clear()
                If List.Count > 0 Then
                    For i As Integer = 0 To List.Count - 1
                        Dim lclThkSegment As clsThickness = CType(List(i), clsThickness)

                        Dim lclCurElev As Double = lclThkSegment.Elevation
                        Dim lclCurThk As Double = lclThkSegment.Thickness
                        Dim lclNextElev As Double
                        Dim lclNextThk As Double
                        ' After the last entry the next elevation is taken as 0, so the last
                        ' segment runs down to zero.
                        Dim lclNextThkSegment As New clsThickness

                        If i < List.Count - 1 Then
                            lclNextThkSegment = CType(List(i + 1), clsThickness)
                            lclNextElev = lclNextThkSegment.Elevation
                            lclNextThk = lclNextThkSegment.Thickness
                        Else
                            lclNextElev = 0
                            lclNextThk = 0
                        End If

                        ' Values that ElevMatch pairs with a limit are replaced by that exact
                        ' limit, so the comparisons below behave at the boundaries.
                        If ElevMatch(lclCurElev, TopEl) Then lclCurElev = TopEl
                        If ElevMatch(lclCurElev, BotEl) Then lclCurElev = BotEl
                        If ElevMatch(lclNextElev, TopEl) Then lclNextElev = TopEl
                        If ElevMatch(lclCurElev, BotEl) Then lclNextElev = BotEl

                        ' An entry sitting on a limit is kept where it is, so the top gives TopEl
                        ' - BotEl and the bottom gives 0.
                        If ElevMatch(lclCurElev, TopEl) Or ElevMatch(lclCurElev, BotEl) Then
                            List_Elev.Add(lclCurElev - BotEl)
                            List_Param.Add(lclCurThk)
                        Else
                            ' A segment that starts above TopEl and ends below it is cut at TopEl
                            ' and keeps its thickness. Segments lying wholly above the range, or
                            ' starting below BotEl, add nothing.
                            If lclCurElev > TopEl And lclNextElev < TopEl Then
                                List_Elev.Add(TopEl - BotEl)
                                List_Param.Add(lclCurThk)
                            ElseIf lclCurElev <= TopEl And lclCurElev >= BotEl Then
                                List_Elev.Add(lclCurElev - BotEl)
                                List_Param.Add(lclCurThk)
                            Else
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Older key layout: a count under "TotalThk", then pairs keyed ThkEl_n and RiserThk_n with
        ''' n starting at 1. Variable plays no part in these keys. The list is cleared first.
        ''' </summary>
        Public Sub FileIO_v5296(Variable As String, objSR As IO.StreamReader, objSW As IO.StreamWriter, ReadOrWrite As String)
            Try
                List.Clear()
                Dim ThkCount As Integer
                LineIO(objSR, objSW, ReadOrWrite, "TotalThk", ThkCount, 0)
                If ThkCount > 0 Then
                    For i As Integer = 1 To ThkCount
                        Dim StrNum As String
                        ' Str$ gives a positive number a leading space, and the trims remove it so
                        ' the key reads as "ThkEl_1".
                        StrNum = LTrim(RTrim(Str$(i)))
                        Dim lclCurElev As Double
                        LineIO(objSR, objSW, ReadOrWrite, "ThkEl_" & StrNum, lclCurElev, 0)
                        Dim lclCurThk As Double
                        LineIO(objSR, objSW, ReadOrWrite, "RiserThk_" & StrNum, lclCurThk, 0)
                        Add(lclCurElev, lclCurThk)
                    Next
                Else
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


        Public Sub FileIO(Variable As String,
                          objSR As IO.StreamReader,
                          objSW As IO.StreamWriter,
                          ReadOrWrite As String,
                          Extract As Boolean,
                          TopEl As Double,
                          BotEl As Double)
            Try
                If ReadOrWrite = "READ" Then
                    ' Files below version 5297 were written with the older layout.
                    If Valretro_Version.Ver.ReadVer < 5297 Then
                        FileIO_v5296(Variable, objSR, objSW, ReadOrWrite)
                        Return
                    End If

                    Dim Thkcount As Integer = 0

                    LineIO(objSR, objSW, ReadOrWrite, Variable & "_Thk_Count", Thkcount, 0)

                    ' Newer layout with zero-based keys prefixed by Variable. Entries are appended
                    ' to whatever the collection already holds, because only the older path clears
                    ' first.
                    For i As Integer = 0 To Thkcount - 1
                        Dim Thkelev As Double = 0
                        Dim Thk As Double = 0

                        LineIO(objSR, objSW, ReadOrWrite, Variable & "_ElevThk_" & StrInt(i), Thkelev, 0)
                        LineIO(objSR, objSW, ReadOrWrite, Variable & "_Thk_" & StrInt(i), Thk, 0)
                        ' A pair with a zero or negative elevation or thickness is not added. An
                        ' entry written at relative elevation 0 by the Extract path is therefore
                        ' not restored.
                        If Thkelev > 0 And Thk > 0 Then
                            Add(Thkelev, Thk)
                        End If
                    Next

                Else
                    Dim List_Elev As New ArrayList
                    Dim List_Param As New ArrayList

                    ' With Extract the written elevations are relative to BotEl and clipped.
                    ' Without it they are the raw stored values.
                    If Extract = True Then
                        Extraction(TopEl, BotEl, List_Elev, List_Param)
                    Else
                        Convert_To_Arraylist(List_Elev, List_Param)
                    End If

                    ' The count goes out before the pairs so the read path knows how many keyed
                    ' pairs follow. Key names must stay identical between the two paths.
                    LineIO(objSR, objSW, ReadOrWrite, Variable & "_Thk_Count", List_Elev.Count, 0)

                    For i As Integer = 0 To List_Elev.Count - 1
                        LineIO(objSR, objSW, ReadOrWrite, Variable & "_ElevThk_" & StrInt(i), List_Elev(i), 0)
                        LineIO(objSR, objSW, ReadOrWrite, Variable & "_Thk_" & StrInt(i), List_Param(i), 0)
                    Next
                End If



            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Copies raw elevations, without Elev_Adj, and thicknesses into the two lists in
        ''' collection order. Both lists are cleared first.
        ''' </summary>
        Public Sub Convert_To_Arraylist(ByRef List_Elev As ArrayList,
                                        ByRef List_Param As ArrayList)

            Try
                List_Elev.Clear()
                List_Param.Clear()

                For i As Integer = 0 To List.Count - 1
                    Dim ThkSegment As clsThickness = CType(List(i), clsThickness)

                    Dim lclCurElev As Double = ThkSegment.Elevation
                    Dim lclCurThk As Double = ThkSegment.Thickness

                    List_Elev.Add(lclCurElev)
                    List_Param.Add(lclCurThk)
                Next

            Catch ex As Exception
                Throw ex
            End Try

        End Sub
        ''' <summary>
        ''' Edits the stored segment in place. An out-of-range rownum raises from List.
        ''' </summary>
        Public Sub Set_Elev_Thk(rownum As Integer, Elev As Double, Thk As Double)
            Try
                Dim lclSegment As clsThickness = CType(List(rownum), clsThickness)
                lclSegment.Thickness = Thk
                lclSegment.Elevation = Elev
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Returns the breakpoint at Index and the one after it, which together bound one segment.
        ''' </summary>
        Public Sub Find_Cur_Next(Index As Integer,
                                ByRef Elev_Cur As Double, ByRef Thk_Cur As Double,
                                ByRef Elev_Next As Double, ByRef Thk_Next As Double)
            Try
                Dim lclThkSegment As clsThickness = CType(List(Index), clsThickness)
                Elev_Cur = lclThkSegment.Elevation
                Thk_Cur = lclThkSegment.Thickness

                Dim lclNextThk As Double = 0

                ' For the last entry the next elevation is 0 and the next thickness repeats the
                ' current one, so the last thickness holds down to zero.
                If Index + 1 > List.Count - 1 Then
                    Elev_Next = 0
                    Thk_Next = Thk_Cur
                Else
                    Dim lclNextThkSegment As clsThickness = CType(List(Index + 1), clsThickness)
                    Elev_Next = lclNextThkSegment.Elevation
                    Thk_Next = lclNextThkSegment.Thickness
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Removes every entry whose elevation is zero or negative.
        ''' </summary>
        Public Sub Delete_Zeros()
            Try
                ' Walks backward so a RemoveAt does not shift entries that are still to be
                ' visited.
                For i As Integer = List.Count - 1 To 0 Step -1
                    Dim lclThkSegment As clsThickness = CType(List(i), clsThickness)
                    With lclThkSegment
                        If .Elevation <= 0 Then List.RemoveAt(i)
                    End With
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Reads the older plain-text format. It finds the "riser thk" key line, skips lines
        ''' starting with "*", reads a count from the next line, then reads that many elevation and
        ''' thickness values.
        ''' </summary>
        Public Sub FileIO_v5295(filename As String)

            Dim fileNr As Integer = FreeFile()
            Try

                Dim index As Short

                FileOpen(fileNr, filename, OpenMode.Input)
                ' Starts reading from the first byte of the file.
                Seek(fileNr, 1)

                Dim line As String

                Dim retval As Short
                index = fileNr
                findkeyword(index, "riser thk", retval)

                fileNr = index

                ' A retval of 99 means the key was never found, so the collection is left
                ' untouched.
                If retval <> 99 Then
                    Do
                        line = LineInput(fileNr)
                        line = LTrim(RTrim(line))
                    Loop While Left(line, 1) = "*"


                    Dim thkcount As Integer
                    thkcount = Val(line)

                    ' The collection is emptied only once the key and the count have been found.
                    Clear()

                    Dim dblCurElev As Double
                    Dim dblCurThk As Double
                    For i As Integer = 1 To thkcount
                        Input(fileNr, dblCurElev)
                        Input(fileNr, dblCurThk)
                        Add(dblCurElev, dblCurThk)
                    Next
                Else
                    'riser count = 0
                End If

            Catch ex As Exception
                Throw ex
            Finally
                ' Closes the file number on both success and error.
                FileClose(fileNr)
            End Try

        End Sub
        ''' <summary>
        ''' Reads lines from the open file number until a line of the form "=keyword" matches,
        ''' ignoring case and surrounding quotes. The file is then left just after that line with
        ''' retval 0. Otherwise retval becomes 99 at end of file.
        ''' </summary>
        Sub findkeyword(ByRef index As Short, ByRef keyword As String, Optional ByRef retval As Short = 0)

            ' Static locals keep their values between calls, but each one is reassigned before it
            ' is read.
            Static line As String
            Static tempstripped As String
            Static parsedline As String
            Static index2 As Short
            Static thekeyword As String

            Try

                retval = 0

                ' EOF is tested only after the body runs, so an empty file makes LineInput raise
                ' on the first pass.
                Do

                    line = LineInput(index)

                    tempstripped = StripQuotesEnds(line)

                    parsedline = Left(LTrim(tempstripped), 1)

                    ' For example, the line "= Riser Thk" in quotes has its quotes removed, then
                    ' its "=" dropped, and "RISER THK" matches "riser thk" once both are
                    ' upper-cased.
                    If parsedline = "=" Then    ' key to look for

                        tempstripped = RTrim(LTrim(Mid(LTrim(tempstripped), 2)))
                        index2 = Len(tempstripped)
                        thekeyword = Right(tempstripped, index2)

                        If UCase(Trim(thekeyword)) = UCase(Trim(keyword)) Then      ' should look for the keyword

                            Return      'keyword is present in the datafile!

                        End If
                    End If


                Loop Until EOF(index)

                If EOF(index) Then

                    retval = 99      ' EOF reached

                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Sub
        ''' <summary>
        ''' Builds a ValretroStack folder path under the user's roaming application data folder.
        ''' </summary>
        Private ReadOnly Property getAppDataPath() As String
            Get
                Dim appDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                Return appDataPath & "\ValretroStack"
            End Get
        End Property
        ''' <summary>
        ''' Returns only the raw elevations, without Elev_Adj. The thickness list is built and then
        ''' discarded.
        ''' </summary>
        Public Function Arraylist_Elev() As ArrayList
            Dim List_Elev As New ArrayList
            Dim List_Param As New ArrayList
            Try
                Convert_To_Arraylist(List_Elev, List_Param)
                Arraylist_Elev = List_Elev
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Get_Thk(rownum As Integer) As Double
            Try
                Dim lclThkSegment As clsThickness = CType(List(rownum), clsThickness)
                Get_Thk = lclThkSegment.Thickness
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Formatting for the given unit system is left to ValretroUnits.
        ''' </summary>
        Public Function Get_Thk_Str(rownum As Integer, units_current As String) As String
            Try
                Dim Thk As Double = Get_Thk(rownum)
                Get_Thk_Str = ValretroUnits.Unit_Len.SendStrToForm(Thk, units_current, False, False)
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function Get_Elev_Str(rownum As Integer, units_current As String) As String
            Try
                Dim Elev As Double = Get_Elev(rownum)
                Get_Elev_Str = ValretroUnits.Unit_Elev.SendStrToForm(Elev, units_current, False, False)
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' The only accessor that applies Elev_Adj. Get_Thk returns the stored thickness unchanged.
        ''' </summary>
        Public Function Get_Elev(rownum As Integer) As Double
            Try
                Dim lclThkSegment As clsThickness = CType(List(rownum), clsThickness)
                Get_Elev = lclThkSegment.Elevation + Elev_Adj
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Returns the thickness of the segment containing Elev, or 0 when no segment matches. With
        ''' (100, 0.5), (60, 0.4), (20, 0.3), an Elev of 80 gives 0.5, 10 gives 0.3 from the last
        ''' segment, and 60 gives 0.4. A boundary elevation takes the segment that starts there,
        ''' because the strict test fails against the upper segment.
        ''' </summary>
        Public Function FindThk(Elev As Double) As Double
            Try
                For i As Integer = 0 To Count - 1
                    Dim lclThk_Cur As Double
                    Dim lclElev_Cur As Double
                    Dim lclElev_Next As Double
                    Dim lclThk_Next As Double
                    Find_Cur_Next(i, lclElev_Cur, lclThk_Cur, lclElev_Next, lclThk_Next)
                    ' Snapping Elev to a nearby breakpoint lets the exact comparisons work. Elev
                    ' is passed ByVal, so the caller's value is unchanged.
                    If ElevMatch(Elev, lclElev_Cur) Then
                        Elev = lclElev_Cur
                    End If
                    If ElevMatch(Elev, lclElev_Next) Then
                        Elev = lclElev_Next
                    End If
                    If ElevMatch(Elev, lclElev_Cur) Or (Elev < lclElev_Cur And Elev > lclElev_Next) Or (Elev = 0 And lclElev_Next = 0) Then
                        ' This branch is reached when the next elevation is 0, which is normally
                        ' the last entry. It sets the result without Exit For because the loop is
                        ' ending anyway.
                        If lclElev_Next = 0 And lclElev_Cur > 0 Then
                            lclThk_Next = lclThk_Cur
                            FindThk = lclThk_Cur
                        Else
                            FindThk = lclThk_Cur
                            Exit For
                        End If
                    End If
                Next

                FindThk = FindThk
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Removes one double quote from each end only when both ends have one, so a quoted "abc"
        ''' becomes abc.
        ''' </summary>
        Public Function StripQuotesEnds(ByVal temp As String) As String
            Try
                If Left(temp, 1) = Chr(34) And Right(temp, 1) = Chr(34) Then
                    StripQuotesEnds = Mid(temp, 2, Len(temp) - 2)
                Else
                    StripQuotesEnds = temp
                End If

                StripQuotesEnds = StripQuotesEnds

            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Deep copy: each segment is cloned and stored through the private Add. Elev_Adj is not
        ''' copied, so the new collection's offset stays at 0.
        ''' </summary>
        Public Function Clone() As clsThickness_Collection
            Dim NewThkCollection As New clsThickness_Collection
            For Each Thickness As clsThickness In List
                NewThkCollection.Add(Thickness.Clone)
            Next
            Clone = NewThkCollection
        End Function

      End Class
End Module
