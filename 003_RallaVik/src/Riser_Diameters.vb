' Stores a riser's diameter profile as elevation/diameter pairs and answers questions about it:
' the diameter at an elevation, the stack height, and the tapered sections between stations.
' clsDiameter holds one station, and clsDiameter_Collection keeps the stations in list order,
' which FindDia and Extraction treat as running from the top elevation downward, with the last
' entry lowest. The profile is loaded or saved through one of three formats: a keyword-searched
' legacy text file, keyed lines older than version 5297, and keyed lines prefixed by a
' caller-supplied name. Setup_Cones turns each adjacent pair of stations whose diameters differ
' into a cone, using thickness and stiffening-ring collections supplied by the caller. Elev_Adj
' offsets only what Get_Elev reports and is not applied to stored values.
Option Explicit On

Public Module Riser_Diameters
    'new*c6-31-2007
    Public Class clsDiameter
        ''' <summary>
        ''' Elevation and Diameter are kept in the units they were given; the metric helpers below
        ''' only scale them on request.
        ''' </summary>
        Public Elevation As Double
        Public Diameter As Double
        Public Dia_Type As String
        ''' <summary>
        ''' The two-argument form always marks the diameter as outside diameter ("OD").
        ''' </summary>
        Public Sub SetAll(_Elevation As Double, _Diameter As Double)
            Elevation = _Elevation
            Diameter = _Diameter
            Dia_Type = Dia_Type_OD
        End Sub
        Public Sub SetAll(_Elevation As Double, _Diameter As Double, _Dia_Type As String)
            Elevation = _Elevation
            Diameter = _Diameter
            Dia_Type = _Dia_Type
        End Sub
        ''' <summary>
        ''' Multiplies the stored elevation by Unit_Elev.Metric_Per_English; the stored value itself
        ''' is left unchanged.
        ''' </summary>
        Public Function Elevation_metric() As Double
            Dim retval As Double = Unit_Elev.Metric_Per_English * Elevation
            Return retval
        End Function
        Public Function Diameter_metric() As Double
            Dim retval As Double = Unit_Elev.Metric_Per_English * Diameter
            Return retval
        End Function

        ''' <summary>
        ''' Returns Object rather than clsDiameter, so the collection's Clone hands the result to
        ''' its private Add(Object) overload.
        ''' </summary>
        Public Function Clone() As Object
            Dim retval As New clsDiameter
            With retval
                .Elevation = Me.Elevation
                .Diameter = Me.Diameter
                .Dia_Type = Me.Dia_Type
            End With
            Return retval
        End Function

    End Class

    ''' <summary>
    ''' Compared against Dia_Type in FindDia; only the exact "ID" value adds wall thickness there,
    ''' and any other value is handled as an outside diameter.
    ''' </summary>
    Public Const Dia_Type_OD As String = "OD"
    Public Const Dia_Type_ID As String = "ID"
    'new*c6-31-2007
    Public Class clsDiameter_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' Holds "OD" or "ID" for the whole collection, not per station; FindDia reads this field,
        ''' not the per-item Dia_Type.
        ''' </summary>
        Public Dia_Type As String

        ''' <summary>
        ''' A public backing field, so code that reads it directly sees 0 where the property would
        ''' report 3.
        ''' </summary>
        Public _Cone_Num_Elem As Integer
        Public Property Cone_Num_Elem As Integer
            Get
                ' Zero is treated as unset: the getter substitutes 3 and writes it back, so a
                ' stored 0 can never be read through the property.
                If _Cone_Num_Elem = 0 Then
                    'defaulted to 3 so user can specify no elements used in the cone
                    _Cone_Num_Elem = 3
                End If
                Return _Cone_Num_Elem
            End Get
            Set(value As Integer)
                _Cone_Num_Elem = value
            End Set
        End Property
        ''' <summary>
        ''' Persisted by the file routines and copied by Clone; nothing in this module reads it
        ''' otherwise.
        ''' </summary>
        Public Units_Small As Boolean

        ''' <summary>
        ''' Added only by Get_Elev and therefore Get_Elev_Str; FindDia, Extraction, StackHt and
        ''' Setup_Cones all use raw stored elevations.
        ''' </summary>
        Public Elev_Adj As Double

        ''' <summary>
        ''' Rebuilt from scratch by every Setup_Cones call, so its contents reflect the last
        ''' thickness and ring collections passed there.
        ''' </summary>
        Public Cones As New clsCone_Collection

        ''' <summary>
        ''' Appends at the end without sorting; callers must add stations top-down to satisfy the
        ''' ordering that FindDia and Extraction rely on.
        ''' </summary>
        Public Sub Add(Elevation As Double, Dia As Double)
            Dim new_dia As New clsDiameter
            new_dia.SetAll(Elevation, Dia)
            Me.List.Add(new_dia)
        End Sub
        ''' <summary>
        ''' Private overload used by Clone to insert already-built clsDiameter objects as they are.
        ''' </summary>
        Private Sub Add(Diameter As Object)
            Me.List.Add(Diameter)
        End Sub
        ''' <summary>
        ''' An out-of-range index only shows a message box and leaves the list unchanged; no
        ''' exception is raised.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                Me.List.RemoveAt(index)
            End If
        End Sub
        ''' <summary>
        ''' On an empty list this returns a new blank clsDiameter that is not added to the
        ''' collection, so changes made to it are lost; on a non-empty list a bad index throws from
        ''' the underlying list.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsDiameter
            Get
                If Me.List.Count > 0 Then
                    'Return the item requested
                    Return CType(List(index), clsDiameter)
                Else
                    Dim tmplatform As New clsDiameter
                    Return tmplatform
                End If
            End Get
        End Property
        ''' <summary>
        ''' Reads the legacy text format: finds the "riser dia" keyword, skips comment lines
        ''' beginning with "*", then reads a count, that many elevation/diameter pairs, the cone
        ''' element count, the diameter type, and, from version 5101 on, the small-units flag.
        ''' </summary>
        Public Sub FileIO_v5295(ByVal filename As String, ByVal versionnum As Integer)
            'reads and writes no longer used in newer versions--to v5115
            'new*c6-31-2007 changed all to I/O and Input 
            Dim lineinput As String
            Dim filenumber As Integer
            Try
                filenumber = FreeFile()
                FileOpen(filenumber, filename, OpenMode.Input, , , -1)
                Dim index As Integer
                ' Rewinding to the start lets the keyword search scan the whole file regardless of
                ' earlier reads on this file number.
                Seek(filenumber, 1)        'move to beginning of file
                ' index receives 99 when the keyword is not found and 0 otherwise; the match
                ' leaves the reader on the line after the keyword.
                findkeyword(filenumber, "riser dia", index)
                Dim dianum As Integer
                Dim Line_Read As String = ""
                Dim Diameter_Elevation As Double
                Dim Diameter_Diameter As Double
                Dim tmpnewway As Boolean = False
                Dim tmpnumelem As Integer
                ' When the keyword is missing, nothing is read and the fields below are set to an
                ' empty type, False and 0, so Cone_Num_Elem then reports 3.
                If index <> 99 Then
                    Do
                        lineinput = FileSystem.LineInput(filenumber)
                        lineinput = LTrim(RTrim(lineinput))
                    Loop Until Left(lineinput, 1) <> "*"
                    ' Val tolerates trailing text and returns 0 for a non-numeric line, in which
                    ' case no pairs are read.
                    dianum = Val(lineinput)
                    ' Each pair is appended to the existing entries; nothing in this method clears
                    ' the list first.
                    For index = 1 To dianum
                        Input(filenumber, Diameter_Elevation)
                        Input(filenumber, Diameter_Diameter)
                        Dim new_dia As New clsDiameter
                        new_dia.SetAll(Diameter_Elevation, Diameter_Diameter)
                        Me.List.Add(new_dia)
                    Next
                    Input(filenumber, tmpnumelem)
                    Input(filenumber, Line_Read)
                    ' A type field that starts with "=" is the next section's keyword, meaning the
                    ' type was never written; it is then taken as lowercase "od".
                    If Left(Line_Read, 1) = "=" Then
                        'not there--default to od
                        Line_Read = "od"
                    End If
                    If versionnum >= 5101 Then
                        Input(filenumber, tmpnewway)
                    End If
                End If
                Me.Dia_Type = Line_Read
                Me.Units_Small = tmpnewway
                Cone_Num_Elem = tmpnumelem
                FileClose(filenumber)
            Catch ex As Exception
                ' A file number of 0 means FreeFile had not yet been obtained, so the close is
                ' skipped before the exception is rethrown.
                If filenumber > 0 Then FileClose(filenumber)
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Scans forward line by line for a line whose first non-blank character, after
        ''' StripQuotesEnds, is "=" and whose remaining trimmed text equals the keyword, ignoring
        ''' case; retval is 0 on a match and 99 when end of file is reached first.
        ''' </summary>
        Public Sub findkeyword(ByRef index As Short, ByRef keyword As String, Optional ByRef retval As Short = 0)
            'new*c3-22-2007 made from code from metld223.bas
            'does not affect index/line# when called
            Try
                'used to be v_riser_keywords
                'a keyword must be preceded with an "=" and have same number # characters
                retval = 0 'found
                ' These Static locals keep values between calls, but every one is reassigned
                ' before use on each line, so no earlier call affects the result.
                Static tmpvar As String
                Static lineinput As String
                Static FirstNonBLank As String
                Static keyword_dtm As String
                Static keywordlen As Short
                Do
                    lineinput = FileSystem.LineInput(index)
                    keyword_dtm = StripQuotesEnds(lineinput)
                    FirstNonBLank = Left(LTrim(keyword_dtm), 1)
                    If FirstNonBLank = "=" Then
                        keyword_dtm = RTrim(LTrim(Mid(LTrim(keyword_dtm), 2)))
                        keywordlen = Len(keyword_dtm)
                        ' Right with the full length returns the whole trimmed string, so the
                        ' comparison is against the complete text after "=".
                        tmpvar = Right(keyword_dtm, keywordlen)
                        Dim tmpvar_done As String = UCase(Trim(tmpvar.ToCharArray))
                        Dim keyword_done As String = UCase(Trim(keyword.ToCharArray))
                        ' A match returns immediately with retval still 0, even when the keyword
                        ' sits on the last line of the file.
                        If tmpvar_done = keyword_done Then
                            Exit Sub
                        End If
                    End If
                Loop Until EOF(index)
                If EOF(index) Then
                    retval = 99
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Reads or writes the keyed format used before version 5297: a "RiserSect" count, then
        ''' "RiserEl_n" and "RiserDia_n" for n from 1 to the count, then cone elements, diameter
        ''' type and the "ChkDia" flag.
        ''' </summary>
        Public Sub FileIO_v5296(ByVal Variable As String, ByVal objSR As System.IO.StreamReader, ByVal objSW As System.IO.StreamWriter, ByVal ReadOrWrite As String, ByVal Extract As Boolean _
                                , ByVal TopEl As Double, ByVal BotEl As Double)
            'version after 5296
            Try
                Dim Diameter_Number As Integer = 0
                Call ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, "RiserSect", Diameter_Number, 0)
                ' The arrays hold at least 51 slots and are used from index 1. Values pass through
                ' Single, so elevations and diameters are reduced to single precision before Add
                ' widens them to Double.
                Dim Diameter_Elevation(Math.Max(50, Diameter_Number)) As Single
                Dim Diameter_Diameter(Math.Max(50, Diameter_Number)) As Single
                Dim DiameterStr As String = ""
                ' A count of 0 still yields one station at elevation 0 with diameter 0;
                ' Delete_Zeros removes exactly this kind of entry.
                If Diameter_Number > 0 Then
                    Dim ctr As Integer
                    For ctr = 1 To Diameter_Number
                        Call ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, "RiserEl_" & LTrim(RTrim(Str(ctr))), Diameter_Elevation(ctr), 0)
                        Call ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, "RiserDia_" & LTrim(RTrim(Str(ctr))), Diameter_Diameter(ctr), 0)
                        Add(Diameter_Elevation(ctr), Diameter_Diameter(ctr))
                    Next ctr
                Else
                    Dim Diameter As New clsDiameter
                    Diameter_Elevation(1) = 0
                    Diameter_Diameter(1) = 0
                    Add(Diameter_Elevation(1), Diameter_Diameter(1))
                End If

                Dim tmpnumelem As Integer
                Call ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, "ConeElem", tmpnumelem, 0)
                Call ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, "RiserDiaType", DiameterStr, Dia_Type_OD)
                Dim Temp As Integer
                Call ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, "ChkDia", Temp, 0)
                'I want to read the elements next because I need to know the sitffening rings are read in already
                Cone_Num_Elem = tmpnumelem
                ' Assigned only after all the keyed lines have been processed; a nonzero "ChkDia"
                ' value becomes True.
                Dia_Type = DiameterStr
                Units_Small = CType(Temp, Boolean)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Current keyed format, with every key prefixed by Variable: for example, a Variable of
        ''' "Riser" gives "Riser_Dia_Count", then "Riser_ElevDia_" and "Riser_Dia_" followed by the
        ''' index formatted by StrInt, counting from 0.
        ''' </summary>
        Public Sub FileIO(ByVal Variable As String, ByVal objSR As System.IO.StreamReader, ByVal objSW As System.IO.StreamWriter, ByVal ReadOrWrite As String, ByVal Extract As Boolean _
                          , ByVal TopEl As Double, ByVal BotEl As Double)
            Try
                If ReadOrWrite = "READ" Then
                    ' Older files are delegated entirely and the method returns, so the three
                    ' trailing keys below are not read for them.
                    If Ver.ReadVer < 5297 Then
                        FileIO_v5296(Variable, objSR, objSW, ReadOrWrite, Extract, TopEl, BotEl)
                        Exit Sub
                    End If
                    ' Read stations are appended in file order with full Double precision.
                    Dim Diameter_Count As Integer = 0
                    Call LineIO(objSR, objSW, ReadOrWrite, Variable & "_Dia_Count", Diameter_Count, 0)
                    Dim Ctr As Integer
                    For Ctr = 0 To Diameter_Count - 1
                        Dim Elevation As Double = 0
                        Dim Diameter As Double = 0
                        Call LineIO(objSR, objSW, ReadOrWrite, Variable & "_ElevDia_" & StrInt(Ctr), Elevation, 0)
                        Call LineIO(objSR, objSW, ReadOrWrite, Variable & "_Dia_" & StrInt(Ctr), Diameter, 0)
                        Add(Elevation, Diameter)
                    Next Ctr
                Else
                    ' Writing goes through temporary lists so that extraction can clip and rebase
                    ' the elevations without touching the stored stations.
                    Dim List_Elev As New ArrayList
                    Dim List_Doubler_Param As New ArrayList
                    ' With Extract set, only stations between TopEl and BotEl are written,
                    ' measured from BotEl; otherwise every station with elevation above 0 is
                    ' written.
                    If Extract = True Then
                        Call Extraction(TopEl, BotEl, List_Elev, List_Doubler_Param)
                    Else
                        Call Convert_To_Arraylist(List_Elev, List_Doubler_Param)
                    End If
                    ' The count written is the filtered list's size, which can be smaller than the
                    ' collection's Count.
                    Call LineIO(objSR, objSW, ReadOrWrite, Variable & "_Dia_Count", List_Elev.Count, 0)
                    If List_Elev.Count > 0 Then
                        Dim Ctr As Integer
                        For Ctr = 0 To List_Elev.Count - 1
                            Dim New_Dia_Object As clsDiameter = CType(List(Ctr), clsDiameter)
                            Call LineIO(objSR, objSW, ReadOrWrite, Variable & "_ElevDia_" & StrInt(Ctr), List_Elev(Ctr), 0)
                            Call LineIO(objSR, objSW, ReadOrWrite, Variable & "_Dia_" & StrInt(Ctr), List_Doubler_Param(Ctr), 0)
                        Next Ctr
                    End If
                End If
                ' These three keys are shared by both directions, with defaults of "OD", 3 and
                ' False when a key is absent on read.
                Call LineIO(objSR, objSW, ReadOrWrite, Variable & "_Dia_Type", Dia_Type, Dia_Type_OD)
                Call LineIO(objSR, objSW, ReadOrWrite, Variable & "_Cone_Num_Elem", Cone_Num_Elem, 3)
                Call LineIO(objSR, objSW, ReadOrWrite, Variable & "_Dia_Units_Small", Units_Small, False)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        'new*c2-13-2008
        Public Function Get_Dia(rownum As Integer) As Double
            ' Returns the stored diameter with no unit conversion and no ID-to-OD adjustment; a
            ' bad row index throws.
            Try
                Dim New_Dia_Object As clsDiameter = CType(List(rownum), clsDiameter)
                Dim retval As Double = New_Dia_Object.Diameter
                Return retval
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        'new*c2-13-2008
        Public Function Get_Dia_Str(rownum As Integer, units_current As String) As String
            Try
                ' Formatting into units_current is left to Unit_Elev.SendStrToForm.
                Dim dia_dbl As Double = Get_Dia(rownum)
                Dim retval As String = Unit_Elev.SendStrToForm(dia_dbl, units_current)
                Return retval
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Uses Get_Elev, so the displayed elevation already includes Elev_Adj.
        ''' </summary>
        Public Function Get_Elev_Str(rownum As Integer, units_current As String) As String
            Try
                Dim new_dbl As Double = Get_Elev(rownum)
                Dim retval As String = Unit_Elev.SendStrToForm(new_dbl, units_current)
                Return retval
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        'new*c2-13-2008
        Public Function Get_Elev(rownum As Integer) As Double
            Try
                Dim New_Dia_Object As clsDiameter = CType(List(rownum), clsDiameter)
                ' For example, a stored 40 with an Elev_Adj of 5 is reported as 45.
                Dim retval As Double = New_Dia_Object.Elevation + Elev_Adj
                Return retval
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Stores Elev and Dia exactly as passed; Elev_Adj is not subtracted here, unlike Get_Elev,
        ''' which adds it.
        ''' </summary>
        Public Sub Set_Elev_Dia(rownum As Integer, Elev As Double, Dia As Double)
            Try
                'assume metric
                Dim New_Dia_Object As clsDiameter = CType(List(rownum), clsDiameter)
                With New_Dia_Object
                    .Diameter = Dia
                    .Elevation = Elev
                End With
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


        ''' <summary>
        ''' Fills two parallel lists with elevations and diameters in list order; both are cleared
        ''' first so their indexes stay aligned.
        ''' </summary>
        Public Sub Convert_To_Arraylist(ByRef List_Elev As ArrayList, ByRef List_Param As ArrayList)
            Try
                List_Elev.Clear()
                List_Param.Clear()

                Dim Ctr As Integer
                ' Only stations above elevation 0 are kept; for example, (100,12), (50,14), (0,16)
                ' give elevations [100,50] and diameters [12,14].
                For Ctr = 0 To List.Count - 1
                    Dim New_Dia_Object As clsDiameter = CType(List(Ctr), clsDiameter)
                    Dim Elevation As Double = New_Dia_Object.Elevation
                    Dim Diameter As Double = New_Dia_Object.Diameter
                    'new*c8-12-2008
                    If Elevation > 0 Then
                        List_Elev.Add(Elevation)
                        List_Param.Add(Diameter)
                    End If
                Next Ctr

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Returns station elevations from Convert_To_Arraylist and, when cones are divided,
        ''' appends cone elevations after them without re-sorting; the diameter list built alongside
        ''' is discarded.
        ''' </summary>
        Public Function Arraylist_Elev(DivideConesIntoElems As Boolean, Diameters As clsDiameter_Collection, Thickness As clsThickness_Collection, RisStiffRings As clsRiserStiffeningRing_Collection) As ArrayList
            Try
                Dim tmplist_elev As New ArrayList
                Dim tmplist_param As New ArrayList
                Convert_To_Arraylist(tmplist_elev, tmplist_param)
                If DivideConesIntoElems = True Then
                    ' This rebuilds Cones as a side effect, so Cones afterwards reflects the
                    ' Thickness and RisStiffRings passed here.
                    Call Setup_Cones(Thickness, RisStiffRings)
                    Dim conelist_elev As ArrayList = Cones.Arraylist_Elev(Diameters)
                    Dim index As Integer
                    For index = 0 To conelist_elev.Count - 1
                        tmplist_elev.Add(conelist_elev(index))
                    Next
                End If
                Return tmplist_elev
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Clips the profile to the TopEl..BotEl window and rebases elevations on BotEl, keeping
        ''' each kept station's own diameter.
        ''' </summary>
        Public Sub Extraction(ByVal TopEl As Double, ByVal BotEl As Double,
                                ByRef List_Elev As ArrayList, ByRef List_Param As ArrayList)
            'for extraction--takes the diameter collection, finds the values between topel and botel &
            'Returns the values in list_elev and list_param.

            List_Elev.Clear()
            List_Param.Clear()
            Try
                Dim ctr As Integer
                If List.Count > 0 Then
                    For ctr = 0 To List.Count - 1
                        Dim New_Dia_Object As clsDiameter = CType(List(ctr), clsDiameter)
                        Dim CurElev As Double = New_Dia_Object.Elevation
                        Dim CurDia As Double = New_Dia_Object.Diameter

                        Dim New_Dia_Object_Next As New clsDiameter
                        Dim NextElev As Double
                        Dim NextDia As Double
                        ' The last station has no successor, so its next elevation is taken as 0
                        ' for the straddle test.
                        If ctr < List.Count - 1 Then
                            New_Dia_Object_Next = CType(List(ctr + 1), clsDiameter)
                            NextElev = New_Dia_Object_Next.Elevation
                            NextDia = New_Dia_Object_Next.Diameter
                        Else
                            NextElev = 0
                            NextDia = 0
                        End If

                        ' Three cases, checked in order. A station matching either bound within
                        ' ElevMatch's tolerance is kept. A station above TopEl whose successor is
                        ' at or below TopEl is moved to TopEl. A station inside the window is
                        ' kept. For example, with stations (100,12), (60,14), (20,16), TopEl 80
                        ' and BotEl 30, the result is (50,12) and (30,14), and 20 is dropped.
                        If ElevMatch(CurElev, TopEl) Or ElevMatch(CurElev, BotEl) Then
                            List_Elev.Add(CurElev - BotEl)
                            List_Param.Add(CurDia)
                        ElseIf CurElev > TopEl And NextElev <= TopEl Then
                            List_Elev.Add(TopEl - BotEl)
                            List_Param.Add(CurDia)
                        ElseIf CurElev <= TopEl And CurElev >= BotEl Then
                            List_Elev.Add(CurElev - BotEl)
                            List_Param.Add(CurDia)
                        Else
                        End If
                    Next ctr
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Returns a station and the one below it; for the last station the next elevation is 0 and
        ''' the next diameter repeats the current one, describing a constant section down to 0.
        ''' </summary>
        Public Sub Find_Cur_Next(ByVal Index As Integer, ByRef Elev_Cur As Double, ByRef Dia_Cur As Double, ByRef Elev_Next As Double, ByRef Dia_Next As Double)
            Try
                Dim New_Dia_Object As clsDiameter = CType(List(Index), clsDiameter)
                Elev_Cur = New_Dia_Object.Elevation
                Dia_Cur = New_Dia_Object.Diameter

                Dim NextDia As Double = 0
                If Index + 1 > List.Count - 1 Then
                    Elev_Next = 0
                    Dia_Next = Dia_Cur
                Else
                    Dim New_Dia_Object_Next As clsDiameter = CType(List(Index + 1), clsDiameter)
                    Elev_Next = New_Dia_Object_Next.Elevation
                    Dia_Next = New_Dia_Object_Next.Diameter
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


        ''' <summary>
        ''' Walks the top-down stations to find the interval where CurElev×1.01 &gt;= Elev &gt;
        ''' NextElev, then interpolates between the two end diameters; if no interval matches, the
        ''' function's default of 0 is returned.
        ''' </summary>
        Public Function FindDia(ByVal Elev As Double, Optional ByVal Thickness As clsThickness_Collection = Nothing _
                                , Optional ByVal Nominal As Boolean = False) As Double
            'return the diameter (OD) at the elevation in the same units as the elevation.
            'there is a verision for multiple calculations & single---use plain version

            Try
                Dim ctr As Integer
                For ctr = 0 To List.Count - 1
                    Dim New_Dia_Object As clsDiameter = CType(List(ctr), clsDiameter)
                    Dim CurElev As Double = New_Dia_Object.Elevation
                    Dim CurDia As Double = New_Dia_Object.Diameter
                    Dim NextElev As Double
                    Dim NextDia As Double

                    Dim retval As Double = 0

                    ' The last station pairs with elevation 0 and its own diameter, so elevations
                    ' between 0 and the lowest station return that station's diameter unchanged.
                    If ctr + 1 > List.Count - 1 Then
                        'myindex is the last value
                        NextElev = 0
                        NextDia = CurDia
                    Else
                        Dim New_Dia_Object_Next As clsDiameter = CType(List(ctr + 1), clsDiameter)
                        NextElev = New_Dia_Object_Next.Elevation
                        NextDia = New_Dia_Object_Next.Diameter
                    End If
                    ' The 1.01 factor lets slightly high elevations still match; for example, a
                    ' top station at 100 accepts elevations up to 101.
                    If Elev <= 1.01 * CurElev And Elev > NextElev Then
                        retval = New_Dia_Object.Diameter
                        ' Interpolate is skipped when the two elevations are equal or the lower
                        ' diameter is 0, and the current station's diameter is returned instead.
                        If CurElev <> NextElev And NextDia > 0 Then
                            retval = Interpolate(CurDia, NextDia, CurElev, Elev, NextElev)
                        End If
                        ' An ID profile is converted by adding twice the thickness divided by 12;
                        ' for example, ID 10 with a thickness of 0.5 gives 10.0833. Nominal or OD
                        ' returns the stored value, and a missing Thickness adds nothing.
                        If Dia_Type = Dia_Type_ID And Not Nominal Then
                            Dim thk As Double
                            If Thickness Is Nothing Then
                                thk = 0
                            Else
                                thk = Thickness.FindThk(Elev)
                            End If
                            FindDia = retval + 2 * thk / 12
                        Else 'od
                            FindDia = retval
                        End If
                        Exit For
                    End If
                Next
                'get it here if elevation < 1st (lowest) elevation

                If Elev = 0 And List.Count > 0 Then
                    ' Elevation exactly 0 overrides the loop with the lowest station's raw
                    ' diameter, without the ID thickness adjustment.
                    Dim New_Dia_Object As clsDiameter = CType(List(List.Count - 1), clsDiameter)
                    FindDia = New_Dia_Object.Diameter
                End If

                Return FindDia
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Removes stations at or below elevation 0 whose diameter is 0, such as the placeholder
        ''' created by FileIO_v5296 for an empty section.
        ''' </summary>
        Public Sub Delete_Zeros()
            Try
                Dim ctr As Integer
                ' Walking backward means RemoveAt only shifts entries that have already been
                ' checked.
                For ctr = List.Count - 1 To 0 Step -1
                    Dim New_Dia_Object As clsDiameter = CType(List(ctr), clsDiameter)
                    With New_Dia_Object
                        If .Elevation <= 0 And .Diameter = 0 Then
                            List.RemoveAt(ctr)
                        End If
                    End With
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Builds one cone per adjacent station pair whose diameters differ, taking the upper
        ''' station as the cone top; fewer than two stations gives no cones.
        ''' </summary>
        Public Sub Setup_Cones(Thickness As clsThickness_Collection, RiserStiffRings As clsRiserStiffeningRing_Collection)
            Try
                Cones.Clear()
                ' The element count is copied before the early exit, so even an empty Cones
                ' carries the current setting.
                Cones.Cone_Num_Elem = Me.Cone_Num_Elem

                If List.Count <= 1 Then
                    Exit Sub
                End If

                Dim ctr As Integer
                For ctr = 0 To List.Count - 2
                    'create cone object
                    Dim TopDia As Double = List(ctr).Diameter
                    Dim BotDia As Double = List(ctr + 1).Diameter
                    Dim TopElev As Double = List(ctr).Elevation
                    Dim BotElev As Double = List(ctr + 1).Elevation
                    ' A difference of 0.1 or less counts as a straight section; for example, 12 to
                    ' 14 makes a cone, while 14 to 14.05 does not. A zero lower diameter never
                    ' makes a cone.
                    If Math.Abs(TopDia - BotDia) > 0.1 And BotDia > 0 Then
                        Dim tmpcone As New clsCone
                        With tmpcone
                            .Elev_Top = TopElev
                            .Elev_Bot = BotElev
                            .Dia_Top = TopDia
                            .Dia_Bot = BotDia
                            ' Thickness is looked up at the cone's top elevation only, so a
                            ' thickness change partway down the cone is not reflected.
                            .Thk = Thickness.FindThk(.Elev_Top)
                            Dim stiffctr As Integer
                            ' Records ring indexes, not elevations, for rings within 0.5 of either
                            ' cone end; when several rings qualify, the last in ring order wins,
                            ' and with none the clsCone values are left untouched.
                            For stiffctr = 0 To RiserStiffRings.Count - 1
                                Dim StiffElev As Double = RiserStiffRings(stiffctr).Elevation
                                If Math.Abs(StiffElev - .Elev_Top) <= 0.5 Then
                                    .Stiff_Top = stiffctr
                                End If
                                If Math.Abs(StiffElev - .Elev_Bot) <= 0.5 Then
                                    .Stiff_Bot = stiffctr
                                End If
                            Next
                            Cones.Add(tmpcone)
                        End With
                    End If

                Next

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        'clone new v5_1_0
        Public Function Clone() As clsDiameter_Collection
            'create a copy of this list
            Dim retval As New clsDiameter_Collection
            ' Stations are copied one by one through clsDiameter.Clone, so editing the copy's
            ' stations leaves this collection's stations unchanged.
            Dim oDiameter As clsDiameter
            For Each oDiameter In Me.List
                retval.Add(oDiameter.Clone)
            Next
            'clone strings 
            retval.Dia_Type = Me.Dia_Type
            ' Copied through the property, so an unset count of 0 arrives in the clone as 3.
            retval.Cone_Num_Elem = Me.Cone_Num_Elem
            retval.Units_Small = Me.Units_Small
            retval.Elev_Adj = Me.Elev_Adj
            ' How deep the copy of Cones goes is decided by clsCone_Collection.Clone.
            retval.Cones = Me.Cones.Clone
            Return retval
        End Function

        ''' <summary>
        ''' Scans all stations rather than trusting list order, and ignores Elev_Adj.
        ''' </summary>
        Public Function StackHt() As Double
            'return largest value of elevation
            Try
                ' Starting at 0 means an empty list, or one with only negative elevations, reports
                ' a height of 0.
                StackHt = 0 'default value
                Dim ctr As Integer
                For ctr = 0 To List.Count - 1
                    Dim new_dia As clsDiameter = CType(List(ctr), clsDiameter)
                    If new_dia.Elevation > StackHt Then
                        StackHt = new_dia.Elevation
                    End If
                Next ctr
                StackHt = StackHt
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class
End Module
