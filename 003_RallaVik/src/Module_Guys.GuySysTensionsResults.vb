' Turns frame-analysis results into guy-wire tensions and report tables, and reads guy data from a
' keyword-based text file. Set_Initial_Tensions stores a starting tension for each guy and load
' number. Calc_New_Tensions then reads that stored tension back through LastIteration and adjusts
' it by the guy member's axial force, so seeding must come first for a load. GuyWire_Results reads
' the latest tension for each set, guy and load. It builds a detailed table, an allowables table
' and a governing-load table, and writes each guy's peak tension back onto its set. findkeyword
' positions the file reader for FileIO_v5295.
Imports System.Windows.Forms
Imports RallaVik.Module_Guys

Partial Public Module Module_Guys

    Partial Public Class clsGuySys

        ''' <summary>
        ''' Member numbers continue from Members.MaxMembNum, one per guy, in set order: with
        ''' MaxMembNum 40 and two sets of three guys, set 0 gets 41–43 and set 1 gets 44–46.
        ''' </summary>
        Public Sub Add_Membs_Dummy(ByRef Members As clsMemb_Collection, Joints As clsJoint_Collection)
            Dim MemberNum As Integer = Members.MaxMembNum
            For i As Integer = 0 To GuySets.Count - 1
                With GuySets.Item(i)
                    ' A new collection is made for each set; that same object is assigned to the
                    ' set's Membs_Dummy and passed to Members.Add.
                    Dim Membs_Dummy As New clsMemb_Collection
                    For j As Integer = 0 To GuysPerSet - 1
                        MemberNum += 1
                        With GuySets.Item(i)
                            ' Each member runs from the guy's stack joint to its dummy joint and
                            ' is typed "RIGID"; Joints is passed along with the two joint numbers.
                            Membs_Dummy.Add(MemberNum, .JointNum_Stack(j), .JointNum_Dummy(j), "RIGID", Joints)
                        End With
                    Next j
                    GuySets.Item(i).Membs_Dummy = Membs_Dummy
                    Members.Add(Membs_Dummy)
                End With
            Next i
        End Sub
        ''' <summary>
        ''' Requires LI.ComboColIndex to be a valid index into LoadsCombo whenever LoadsCombo is
        ''' supplied.
        ''' </summary>
        Public Sub Set_Initial_Tensions(LI As clsLoadInfo, LoadsCombo As clsLoadCombo_Collection, ByRef Tensions As clsGuyTension_Collection)
            Dim LC As New clsLoadCombo
            ' With no combination collection, a default clsLoadCombo is used; its factors are read
            ' only for non-primary loads.
            If LoadsCombo IsNot Nothing Then
                LC = LoadsCombo.Item(LI.ComboColIndex)
            Else
                LC = New clsLoadCombo
            End If

            Dim PT_Fact As Double = 0
            Dim GT_Hot_Fact As Double = 0
            Dim GT_Cold_Fact As Double = 0
            ' A primary load always takes full pretension, plus at most one thermal term chosen by
            ' an exact match on LoadDesc_Long; any other primary description gets pretension
            ' alone. Combination loads take all three factors by name from the combination.
            If LI.PrimaryLoad Then
                PT_Fact = 1
                If LI.LoadDesc_Long = "Thermal Hot" Then
                    GT_Hot_Fact = 1
                ElseIf LI.LoadDesc_Long = "Thermal Cold" Then
                    GT_Cold_Fact = 1
                End If
            Else
                PT_Fact = LC.Load_Factors.Get_Factor("Guy Pretension")
                GT_Hot_Fact = LC.Load_Factors.Get_Factor("Thermal Hot")
                GT_Cold_Fact = LC.Load_Factors.Get_Factor("Thermal Cold")
            End If

            For i As Integer = 0 To GuySets.Count - 1
                With GuySets.Item(i)
                    For j As Integer = 0 To GuysPerSet - 1
                        ' Set values are scaled by 1000 before storing, and GuyWire_Results
                        ' divides by 1000 again. Example: PT 5 and GuyTh_Hot -1.5, with factors
                        ' 1.2 and 1.0, give 6000 - 1500 = 4500; a hot value of -8 gives -2000,
                        ' which is clamped to 0 so no guy starts in compression.
                        Dim PT As Double = .PT(j) * 1000 * PT_Fact
                        Dim GT_Hot As Double = .GuyTh_Hot(j) * 1000 * GT_Hot_Fact
                        Dim GT_Cold As Double = .GuyTh_Cold(j) * 1000 * GT_Cold_Fact
                        Dim TensionLoad As Double = PT + GT_Hot + GT_Cold
                        If TensionLoad < 0 Then TensionLoad = 0
                        ' The seeded length uses the same thermal factors as the tension and is
                        ' stored with it.
                        Dim L As Double = GuySets.Item(i).Guy_Length(j, GT_Hot_Fact, GT_Cold_Fact, 0, 0, 0)

                        ' Keyed by set index, guy index and load number; this is the entry
                        ' Calc_New_Tensions reads back as the previous iteration.
                        Tensions.Add(i, j, LI.LoadNum, TensionLoad, L)

                    Next j
                End With
            Next i
        End Sub
        ''' <summary>
        ''' New tension is the previous iteration's tension minus the guy member's start axial
        ''' force, which is positive in compression. Example: 3500 with a compressive 200 gives
        ''' 3300; with a tensile -200 it gives 3700.
        ''' </summary>
        Public Sub Calc_New_Tensions(LoadNum As Integer, MemberEndForces As clsMembEndForce_Collection, Joints As clsJoint_Collection, ByRef Tensions As clsGuyTension_Collection, PrimaryLoad As Boolean)
            For i As Integer = 0 To GuySets.Count - 1
                'each guy set
                With GuySets.Item(i)
                    For j As Integer = 0 To Me.GuysPerSet - 1
                        'each guy in a set
                        With GuySets.Item(i)
                            'the guy defm defined by Tension * Length
                            'for the previous iteration use this equation
                            'Guy_DeFm(last) = Tension(last) * L_Guy(last)
                            'for this iteration use this equation, where Guy Stretch is the change in length of the guy DeFm_Guy(this)=Tension(last) * GuyStretch(last->this)
                            'Tension(this) = Tension(last)+DeFM_Guy(this)
                            'Therefore Tension(this) = Tension(last)+Tension(last)*GuyStretch
                            Dim LastTension_Guy As clsGuyTension = Tensions.LastIteration(i, j, LoadNum)

                            ' The force is fetched at the iteration count reported by the same
                            ' force collection, so it is the latest stored iteration.
                            Dim Max_Iterations As Integer = MemberEndForces.Max_Iterations
                            Dim GuyForce = MemberEndForces.GetForce(GuySets.Item(i).MembNum_Guy(j), MemberLocation_Cols.LoadNum, EndsOfElement.AxialForce, ResultsStorage.StartForce, Max_Iterations)

                            Dim Tension_Guy As Double = LastTension_Guy.Tension - GuyForce 'the start axial force is positive in compression
                            ' Only non-primary loads are floored at zero; primary loads keep
                            ' negative results, matching the table notes about reductions in
                            ' tensile load.
                            If PrimaryLoad = False Then
                                If Tension_Guy < 0 Then Tension_Guy = 0
                            End If
                            ' This length comes from the current Joints collection, not from the
                            ' thermal-factor overload used when seeding.
                            Dim L As Double = GuySets.Item(i).Guy_Length(Joints, j)
                            Tensions.Add(i, j, LoadNum, Tension_Guy, L) 'add to the results
                        End With 'GuySets.Item(i)
                    Next j
                End With 'GuySets.Item(i)
            Next i

        End Sub
        ''' <summary>
        ''' Detail rows are added set by set, and within a set in LoadInfo order, so row r for set i
        ''' and load n is i*LoadInfo.Count + n. Every per-row column list grows in step, so a shared
        ''' row index picks matching entries across them.
        ''' </summary>
        Public Function GuyWire_Results(LoadInfo As clsLoadInfo_Collection, ASD As Double, ByRef TOC As clsTOC_Collection, Units As String, ByRef Tensions As clsGuyTension_Collection) As clsOutput_Collection
            Dim Outputs As New clsOutput_Collection

            Dim GuySetNum_Col As New ArrayList
            Dim LoadNum_Col As New ArrayList
            Dim Desc_Col As New ArrayList
            Dim Dir_Col As New ArrayList
            Dim Tension_DL_Col As New ArrayList
            Dim AllowT_Col_Sum As New ArrayList
            Dim UnityRatio_Col_Sum As New ArrayList
            Dim UnityRatio_Col As New ArrayList
            Dim Unity_Col As New List(Of ArrayList)

            Dim AllowT_Col As New ArrayList
            Dim BS_Col_Sum As New ArrayList
            Dim GuySetNum_Col_Sum As New ArrayList
            Dim Dia_Col_Sum As New ArrayList
            Dim Eff_Col As New ArrayList
            Dim SF_Col_Sum As New ArrayList

            Dim j As Integer
            'create the columns of data which gets filled out below
            'load number is an index to Tensions - 1 (Tensions(i, j, LoadNum), the set is the i value, and the j is theGuyNum-1
            For i As Integer = 0 To GuySets.Count - 1
                With GuySets.Item(i)
                    For j = 0 To Me.GuysPerSet - 1
                        Dim Unity_Col_GuySet As New ArrayList
                        Unity_Col.Add(Unity_Col_GuySet)
                    Next j
                    Dim Load As Double = .BS
                    Dim Efficiency As Double = .Eff
                    Dim SF As Double = 0
                    ' ASD equal to -1 selects Settings.Guy_SF_ASD, and any other value selects
                    ' Settings.Guy_SF_Strength. Example: BS 100, Eff 0.9 and SF 2 give an
                    ' allowable of 45.
                    If ASD = -1 Then
                        SF = Settings.Guy_SF_ASD
                    Else
                        SF = Settings.Guy_SF_Strength
                    End If
                    Dim Allowable As Double = Load * Efficiency / SF

                    AllowT_Col.Add(Allowable)
                    Eff_Col.Add(Efficiency)
                    SF_Col_Sum.Add(SF)
                    Dia_Col_Sum.Add(.Dia)
                    BS_Col_Sum.Add(Load)
                    GuySetNum_Col_Sum.Add(i + 1)

                    ' Per-guy maximums start at 0 for every set and are stored on the set after
                    ' all loads. A set whose loads are all primary therefore stores zeros.
                    Dim MaxTension_Col As ArrayList = Arraylist_Create(0, GuysPerSet)
                    Dim MinTension_Col As ArrayList = Arraylist_Create(0, GuysPerSet)

                    For Each LI As clsLoadInfo In LoadInfo
                        GuySetNum_Col.Add(i + 1)
                        LoadNum_Col.Add(LI.LoadNum)
                        Desc_Col.Add(LI.Desc(0))
                        Dir_Col.Add(LI.Direction)
                        Dim Temp_Tension As Double = 0
                        Dim MaxTension As Double = 0
                        For j = 0 To GuysPerSet - 1
                            'this is where you actually get the tension from the results
                            Temp_Tension = Tensions.LastIteration(i, j, LI.LoadNum).Tension / 1000

                            'only save if it is NOT a Primary load (we will add the guy pretension back in to all guy loads at the end
                            If LI.PrimaryLoad = False Then
                                ' Only non-primary loads put their tension into the guy column and
                                ' the maxima. Primary rows get 0, so every guy column keeps one
                                ' entry per detail row and stays aligned with the other columns.
                                Unity_Col.Item(j).Add(Temp_Tension)
                                If Temp_Tension > MaxTension Then MaxTension = Temp_Tension

                                If Temp_Tension > MaxTension_Col(j) Then MaxTension_Col(j) = Temp_Tension
                            Else
                                Unity_Col.Item(j).Add(0)
                            End If
                        Next j
                        ' MaxTension starts at 0, so it is never negative. Example: guys at 30, 42
                        ' and 18 with an allowable of 45 give 42/45 ≈ 0.933. A zero allowable
                        ' gives Infinity or NaN from Double division.
                        Dim UnityRatio As Double = MaxTension / Allowable
                        Tension_DL_Col.Add(MaxTension)
                        AllowT_Col_Sum.Add(Allowable)
                        UnityRatio_Col_Sum.Add(UnityRatio)

                        Dim PassFail As String
                        If UnityRatio > 1 Then PassFail = "FAIL" Else PassFail = "PASS"
                    Next LI

                    .MaxTension = MaxTension_Col

                End With 'GuySets.Item(i)
            Next i
            'write both into tables for final output
            Dim Table_Data1 As New clsTableData
            ' This detailed table is built here but added to Outputs last, after the allowables
            ' summary and the governing-load summary.
            With Table_Data1
                .Cols.AddCol("Set", "Num", Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, GuySetNum_Col, "ENGLISH", Units)
                .Cols.AddCol("Load", "Num", Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, LoadNum_Col, "ENGLISH", Units)
                .Cols.AddCol("Load Case", "(P)=Primary (C)=Combo", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, Desc_Col, "ENGLISH", Units)
                .Cols.AddCol("Dir", "", Unit_Deg0, HorizontalAlignment.Right, HorizontalAlignment.Center, Dir_Col, "ENGLISH", Units)
                For j = 0 To GuysPerSet - 1
                    Dim Col_Header As String = "# " & StrInt(j + 1)
                    .Cols.AddCol("Guy", Col_Header, Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, Unity_Col(j), "ENGLISH", Units)
                Next j
                .Cols.AddCol("Max", "Tension", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, Tension_DL_Col, "ENGLISH", Units)
                .Cols.AddCol("Allow", "Tension", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, AllowT_Col_Sum, "ENGLISH", Units)
                .Cols.AddCol("Unity", "Ratio", Unit_Unity, HorizontalAlignment.Right, HorizontalAlignment.Center, UnityRatio_Col_Sum, "ENGLISH", Units)
                .SetAll("Detailed Guy Wire Loads", "Detailed Guy Wire Loads", "Positive Forces are Tensile Loads, and Negative are Reductions in Tensile Loads", 4, 85, Font_Normal, Font_Normal, True, False, True, True, False, HorizontalAlignment.Center, False)
                .AddNote("Unity Ratio = Max Tension / Allowable Tension (<= 1 is Passing)  Only Combination load cases checked")
                .AddNote("All Primary (P) load cases (except Guy Pretension) have the Pretension force removed")
            End With

            Dim Table_Data2 As New clsTableData
            With Table_Data2
                .Cols.AddCol("Set", "Num", Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, GuySetNum_Col_Sum, "ENGLISH", Units)
                .Cols.AddCol("Guy", "Dia", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Dia_Col_Sum, "ENGLISH", Units)
                .Cols.AddCol("Breaking", "Strength", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, BS_Col_Sum, "ENGLISH", Units)
                .Cols.AddCol("End", "Efficiency", Unit_None3, HorizontalAlignment.Right, HorizontalAlignment.Center, Eff_Col, "ENGLISH", Units)
                .Cols.AddCol("Safety", "Factor", Unit_None2, HorizontalAlignment.Right, HorizontalAlignment.Center, SF_Col_Sum, "ENGLISH", Units)
                .Cols.AddCol("Allowable", "Tension", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, AllowT_Col, "ENGLISH", Units)
                .SetAll("Summary Guy Wire Allowables", "Summary of Guy Wire Allowable Tensile Load", "The maximum allowable load for each set of guy wires = BS * Eff / SF", 4, 85, Font_Normal, Font_Normal, True, False, True, True, False, HorizontalAlignment.Center, False)
                ' The note always shows both safety factors, whichever one was applied above.
                .AddNote("Safety Factor taken as " & Settings.Guy_SF_ASD.ToString & "  for ASD loads, and " & Settings.Guy_SF_Strength.ToString & " for LRFD loads")
            End With
            Outputs.AddTable(Table_Data2, Nothing)
            Outputs.AddBlank()

            Dim GuySetNum_Col_DL As New ArrayList
            Dim Desc_Col_DL As New ArrayList
            Dim LoadNum_Col_DL As New ArrayList
            Dim Dir_Col_DL As New ArrayList
            Dim MaxTension_Col_DL As New ArrayList
            Dim AllowT_Col_DL As New ArrayList
            Dim UnityRatio_Col_DL As New ArrayList

            Dim Unity_Col_DL As New List(Of ArrayList)
            For i As Integer = 0 To GuysPerSet - 1
                Dim Unity_Col_Group As New ArrayList
                Unity_Col_DL.Add(Unity_Col_Group)
            Next i


            ' Scans every detail row of this set across all guy columns for the single largest guy
            ' tension. Ties keep the earlier row because the test is strict. Example: the set's
            ' rows hold peaks 10, 25 and 25, so the first 25 row is chosen. If no value exceeds 0,
            ' the set's first row is used.
            For i As Integer = 0 To GuySets.Count - 1
                Dim ColMaxT As Double = 0
                ' Starts at the first detail row of this set.
                Dim ColI As Integer = GuySetNum_Col.IndexOf(i + 1)
                For j = 0 To GuySetNum_Col.Count - 1
                    If GuySetNum_Col(j) = i + 1 Then
                        For k As Integer = 0 To GuysPerSet - 1
                            Dim Temp As Double = Unity_Col.Item(k)(j)
                            If Temp > ColMaxT Then
                                ColMaxT = Temp
                                ColI = j
                            End If
                        Next k
                    End If
                Next j
                ' Each set gets exactly one summary row, copied entirely from its governing detail
                ' row, so all columns describe the same load.
                GuySetNum_Col_DL.Add(i + 1)
                Desc_Col_DL.Add(Desc_Col(ColI))
                LoadNum_Col_DL.Add(LoadNum_Col(ColI))
                Dir_Col_DL.Add(Dir_Col(ColI))
                MaxTension_Col_DL.Add(Tension_DL_Col(ColI))
                UnityRatio_Col_DL.Add(UnityRatio_Col_Sum(ColI))
                AllowT_Col_DL.Add(AllowT_Col_Sum(ColI))

                For GuyNum As Integer = 0 To GuysPerSet - 1
                    ' Guy columns here are taken from the same governing row, not from each guy's
                    ' own maximum.
                    Unity_Col_DL.Item(GuyNum).Add(Unity_Col.Item(GuyNum)(ColI))
                Next GuyNum
            Next i

            Dim Table_Data_DL As New clsTableData
            With Table_Data_DL
                .Cols.AddCol("Set", "Num", Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, GuySetNum_Col_DL, "ENGLISH", Units)
                .Cols.AddCol("Load", "Num", Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, LoadNum_Col_DL, "ENGLISH", Units)
                .Cols.AddCol("Load Case", "(P)=Primary (C)=Combo", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, Desc_Col_DL, "ENGLISH", Units)
                .Cols.AddCol("Dir", "", Unit_Deg0, HorizontalAlignment.Right, HorizontalAlignment.Center, Dir_Col_DL, "ENGLISH", Units)
                For j = 0 To GuysPerSet - 1
                    Dim Col_Header As String = "# " & StrInt(j + 1)
                    .Cols.AddCol("Guy", Col_Header, Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, Unity_Col_DL(j), "ENGLISH", Units)
                Next j
                .Cols.AddCol("Max", "Tension", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, MaxTension_Col_DL, "ENGLISH", Units)
                .Cols.AddCol("Allow", "Tension", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, AllowT_Col_DL, "ENGLISH", Units)
                .Cols.AddCol("Unity", "Ratio", Unit_Unity, HorizontalAlignment.Right, HorizontalAlignment.Center, UnityRatio_Col_DL, "ENGLISH", Units)
                .SetAll("Summary Guy Wire Loads", "Summary Guy Wire Loads", "Positive Forces are Tensile Loads, and Negative are Reductions in Tensile Loads", 4, 85, Font_Normal, Font_Normal, True, False, True, True, False, HorizontalAlignment.Center, False)
                .AddNote("Unity Ratio = Max Tension / Allowable Tension (<= 1 is Passing)")
                .AddNote("All Primary (P) load cases (except Guy Pretension) have the Pretension force removed")
            End With

            Outputs.AddTable(Table_Data_DL, Nothing)
            Outputs.AddBlank()

            Outputs.AddTable(Table_Data1, Nothing)

            Outputs.AddBlank()
            Return Outputs
        End Function

        ''' <summary>
        ''' closei is fixed at 3, so only the first branch runs. Seek(fnum, 1) returns to the file
        ''' start so the keyword search covers the whole file. keynum 99 from findkeyword means
        ''' "guy" was not found, and then no guy data is read or cleared.
        ''' </summary>
        Public Sub FileIO_v5295(filename As String, versionnum As Integer)
            Dim key As String
            Dim fnum As Integer
            Dim keynum, test, closei, num, DM_Num1 As Short
            Dim label As String
            Dim reason As String
            Dim ReadOK, teststring As String
            Dim inumber, iGuyNum, j, DMnum4 As Integer
            Try

                key = ""
                reason = ""
                fnum = FreeFile()
                FileOpen(fnum, filename, OpenMode.Input)


                'backwards compatibility so they can still load the file
                closei = 3
                Seek(fnum, 1)

                'read in guy wire data if there is any
                If closei = 2 Or closei = 3 Then
                    '--- read in Guys from file ---
                    findkeyword(fnum, "guy", keynum)

                    ' Lines starting with "*" after the keyword are skipped. The first other line
                    ' gives the set count through Val, so a non-numeric line reads as 0.
                    If keynum <> 99 Then
                        Do
                            key = LineInput(fnum)
                            key = LTrim(RTrim(key))
                        Loop While Left(key, 1) = "*"

                        num = Val(key)
                        'pre load notes for version 5.2
                        If num = 0 Then
                            If closei = 3 Or closei = 1 Then
                                test = 1
                            Else
                                test = closei
                                MsgBox("you have loaded a file with no guy wires, and you are only registered to use the guy wire module.  the file will continue to load, but you must add guy wires to perform an analysis.")
                            End If
                        Else
                            test = 2
                        End If

                        ' Existing sets are cleared only once the keyword is found, so a file with
                        ' a zero count leaves GuySets empty.
                        GuySets.Clear()
                        'inum is the number of Guy sets in total (not individual guys)

                        For inumber = 1 To num
                            Dim gyset As New clsGuySet

                            With gyset
                                ' Each set is ten delimited fields in this fixed order; the tenth
                                ' is read and discarded. DM_Num is decremented so it lines up with
                                ' the zero-based group numbers DMnum - 1 used below.
                                Input(fnum, .Elev)
                                Input(fnum, .DM_Num)
                                Input(fnum, .Dia)
                                Input(fnum, .Type_Guy)
                                Input(fnum, .Pretension)
                                Input(fnum, .Area)
                                Input(fnum, .BS)
                                Input(fnum, .Wt)
                                Input(fnum, .Modulus)
                                Input(fnum, teststring) 'this is the Guy Wire name parameter... not used

                                'it is only used for file info (versions < 5.2.0.1)
                                .DM_Num = .DM_Num - 1
                            End With 'gyset

                            GuySets.Add(gyset)
                        Next

                        ' With no sets, nothing further is read. The file is closed here because
                        ' Exit Sub skips the close at the end of the Try.
                        If num = 0 Then
                            FileClose(fnum)
                            Exit Sub
                        End If

                        ' After the sets come a discarded field, the guy count per set, a flag
                        ' where 1 means not symmetrical, and one more integer.
                        Input(fnum, teststring)
                        Input(fnum, GuysPerSet)
                        Input(fnum, DM_Num1)
                        Input(fnum, DMnum4)

                        If DM_Num1 = 1 Then Symmetrical = False Else Symmetrical = True
                        GuySetNo = GuysPerSet

                        Dim DMnum As Integer
                        Dim PolarAng As Double
                        Dim TopL As Double
                        Dim ZValue As Double


                        ' The file always holds 4 groups of 4 triples (angle, top length, Z), and
                        ' all 48 values are read to keep the reader aligned. Only triples with a
                        ' positive angle and an index within GuysPerSet are kept. Example:
                        ' GuysPerSet 3 and angles 0, 120, 240, 0 keep only 120 and 240. A group
                        ' with nothing kept is not added to DMSets.
                        For DMnum = 1 To 4
                            Dim _PolarAng As New ArrayList
                            Dim _TopL As New ArrayList
                            Dim _ZValue As New ArrayList
                            For i As Integer = 1 To 4
                                Input(fnum, PolarAng)
                                Input(fnum, TopL)
                                Input(fnum, ZValue)

                                If PolarAng > 0 And i <= GuysPerSet Then
                                    _PolarAng.Add(PolarAng)
                                    _TopL.Add(TopL)
                                    _ZValue.Add(ZValue)
                                End If
                            Next

                            Dim DesignGroup As New clsDMSet
                            If _PolarAng.Count > 0 Then
                                DesignGroup.SetAll("", DMnum - 1, _TopL, _PolarAng, _ZValue)
                                DMSets.Add(DesignGroup)
                            End If
                        Next DMnum

                        'Read in Eff values for each GuySet
                        For iGuyNum = 1 To num
                            With GuySets.Item(iGuyNum - 1)
                                Input(fnum, .Eff)
                            End With 'GuySets.Item(iGuyNum - 1)
                        Next iGuyNum
                    End If 'keynum<>99

                    Seek(fnum, 1)
                Else
                    '--- read in Guys from file ---
                    findkeyword(fnum, "guy", keynum)

                    If keynum <> 99 Then
                        Do
                            key = LineInput(fnum)
                            key = LTrim(RTrim(key))
                        Loop While Left(key, 1) = "*"

                    End If 'keynum<>99

                End If 'closei=2 or closei=3

                FileClose(fnum)

            Catch ex As Exception
                ' On any read error the file is closed if a number was assigned, and a message is
                ' shown. Sets and groups added before the error stay in place.
                If fnum > 0 Then FileClose(fnum)
                MessageBox.Show("there was a problem loading the file, the error occured while loading data for  " & ex.Message & ".  the file will continue loading, but please go back and double check this input for errors.")
            End Try


        End Sub

        ''' <summary>
        ''' Reads forward from the current position of file number index. Only lines whose first
        ''' non-blank character, after StripQuotesEnds, is "=" are tested. The rest of such a line
        ''' is compared to the keyword trimmed and case-insensitive, so "= GUY" matches "guy". On a
        ''' match it returns with retval 0 and the reader just past that line. If the end is reached
        ''' without a match, retval is 99; a match on the last line still returns 0.
        ''' </summary>
        Sub findkeyword(ByRef index As Short, ByRef keyword As String, Optional ByRef retval As Short = 0)
            'function attempts to locate keyword in input data file.  begins searching from current location!
            retval = 0
            Static test As String
            Static teststring2 As String
            Static teststring As String
            Static linestring As String
            Static elen As Short
            Do
                linestring = LineInput(index)
                teststring2 = StripQuotesEnds(linestring)
                test = Left(LTrim(teststring2), 1)
                If test = "=" Then
                    teststring2 = RTrim(LTrim(Right(teststring2, Len(teststring2) - 1)))
                    elen = Len(teststring2)
                    teststring = Right(teststring2, elen)
                    If UCase(Trim(teststring)) = UCase(Trim(keyword)) Then Exit Sub
                End If
            Loop Until EOF(index)
            If EOF(index) Then retval = 99
        End Sub


        ''' <summary>
        ''' Builds the per-user roaming application data folder path with a fixed subfolder name
        ''' appended by string concatenation.
        ''' </summary>
        Private ReadOnly Property getAppDataPath() As String 'this is the functions we can 
            Get 'call in order to obtain the folder name and path
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\ValretroStack"
            End Get
        End Property
        ''' <summary>
        ''' Each set's effective lug type picks single or double analysis; sets of any other type
        ''' add nothing. Results are appended in GuySets order.
        ''' </summary>
        Public Function GuyLugAnal(FEA As clsRisFEA, ASD As Boolean, Units As String, TOC As clsTOC_Collection) As clsOutput_Collection
            Dim Outputs As New clsOutput_Collection
            For Each GySet As clsGuySet In GuySets
                If GySet.GuyLug.EffGuyLugType() = GL_Type_Single Then
                    Outputs.Add(GySet.GuyLug.GuyLugAnalSingle(GySet, FEA, ASD, Units, TOC))
                ElseIf GySet.GuyLug.EffGuyLugType = GL_Type_Double Then
                    Outputs.Add(GySet.GuyLug.GuyLugAnalDouble(GySet, FEA, ASD, Units, TOC))
                End If
            Next
            Return Outputs
        End Function
    End Class

End Module
