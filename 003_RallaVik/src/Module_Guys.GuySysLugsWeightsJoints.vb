' Computes and reports guy-system quantities for a riser model. It writes guy-lug dimension
' tables, totals the weights of the guy lugs and guy wires with their center of gravity, and
' builds the finite-element joints and members for each guy. CalcGuyLen fills each set's LenIdeal
' and AngIdeal from deadman geometry, and WtGuyWires_COG reads LenIdeal, so CalcGuyLen must run
' first. Add_Joints_DM and Add_Joints_Dummy attach joint collections to every guy set, and
' Add_Membs_Guy then joins them with one member per guy and records that guy's pretension. Every
' loop walks GuySets, uses the shared GuysPerSet as the number of guys in a set, and looks up each
' set's deadmen in DMSets through its DM_Num.
Partial Public Module Module_Guys

    Partial Public Class clsGuySys



        ''' <summary>
        ''' Builds one RichTextBox with a one-row dimension table for each guy set, laid out by the
        ''' set's effective lug type. Sets whose type is neither single nor double add nothing, so
        ''' an empty GuySets returns an empty box. Each table goes through Table_Create, which also
        ''' receives TOC, and is then appended to RTB followed by a spacer line.
        ''' </summary>
        Public Function Lug_RTB_Out(ByVal Units As String, ByRef TOC As ValretroOutput.clsTOC_Collection) As RichTextBox
            'Called by Output_Create in Riser3D; Adds Guy Lug tables to output in RichTextBox.
            Dim RTB As New RichTextBox
            Dim Table1 As ValretroTables.clsTableData
            Dim RTBTable As RichTextBox  '12/19/14 TOC changes

            For i = 0 To GuySets.Count - 1
                With GuySets(i)
                    ' The effective type, not the stored GuyLugType, picks the layout, so these
                    ' tables use the same choice as the weight formulas in WtGuyLug_COG.
                    Select Case .GuyLug.EffGuyLugType()
                        Case GL_Type_Single
                            ' Each list holds exactly one value because each table row describes
                            ' one guy set's lug. The notes added after the columns spell out every
                            ' abbreviation used as a column heading.
                            Dim A As New ArrayList
                            Dim B As New ArrayList
                            Dim D As New ArrayList
                            Dim Bt As New ArrayList
                            Dim Hd As New ArrayList
                            Dim Rt As New ArrayList
                            Dim Rt1 As New ArrayList
                            Dim Pd As New ArrayList
                            Dim Tw As New ArrayList
                            Dim Rs As New ArrayList
                            Dim Pt As New ArrayList
                            Dim Elev As New ArrayList

                            With GuySets(i).GuyLug
                                A.Add(.A)
                                B.Add(.B)
                                D.Add(.D)
                                Bt.Add(.Bt)
                                Hd.Add(.Hd)
                                Rt.Add(.Rt)
                                Rt1.Add(.Rt1)
                                Rs.Add(.Rs)
                                Pt.Add(.Pt)
                                Pd.Add(.Pd)
                                Tw.Add(.Tw)
                            End With
                            ' The displayed elevation is shifted by Elev_Adj. The weight, COG and
                            ' joint code below use the unshifted Elev.
                            Elev.Add(GuySets(i).Elev + Elev_Adj)

                            ValretroRTB.RTB_Blank_Line(RTB)
                            ' Writes a header line ahead of each table. Because it sits inside the
                            ' loop, every guy set gets its own header.
                            ValretroRTB.RTB_Norm_Line(RTB, 0, "  ", CStr(1), ColorHdr, FontStyle.Regular)
                            Table1 = New ValretroTables.clsTableData
                            With Table1
                                .Cols.AddCol("Elev", "", Unit_Elev, HorizontalAlignment.Left,
                                    HorizontalAlignment.Center, Elev, "ENGLISH", Units)
                                .Cols.AddCol("A", "", Unit_Len, HorizontalAlignment.Right,
                                    HorizontalAlignment.Center, A, "ENGLISH", Units)
                                .Cols.AddCol("B", "", Unit_Len, HorizontalAlignment.Right,
                                    HorizontalAlignment.Center, B, "ENGLISH", Units)
                                .Cols.AddCol("D", "", Unit_Len, HorizontalAlignment.Right,
                                    HorizontalAlignment.Center, D, "ENGLISH", Units)
                                .Cols.AddCol("Bt", "", Unit_Len, HorizontalAlignment.Right,
                                    HorizontalAlignment.Center, Bt, "ENGLISH", Units)
                                .Cols.AddCol("Hd", "", Unit_Len, HorizontalAlignment.Right,
                                    HorizontalAlignment.Center, Hd, "ENGLISH", Units)
                                .Cols.AddCol("Rt", "", Unit_Len, HorizontalAlignment.Right,
                                    HorizontalAlignment.Center, Rt, "ENGLISH", Units)
                                .Cols.AddCol("Rt1", "", Unit_Len, HorizontalAlignment.Right,
                                    HorizontalAlignment.Center, Rt1, "ENGLISH", Units)
                                .Cols.AddCol("Rs", "", Unit_Len, HorizontalAlignment.Right,
                                    HorizontalAlignment.Center, Rs, "ENGLISH", Units)
                                .Cols.AddCol("Pt", "", Unit_Len, HorizontalAlignment.Right,
                                    HorizontalAlignment.Center, Pt, "ENGLISH", Units)
                                .Cols.AddCol("Pd", "", Unit_Len, HorizontalAlignment.Right,
                                    HorizontalAlignment.Center, Pd, "ENGLISH", Units)
                                .Cols.AddCol("Tw", "", Unit_Len, HorizontalAlignment.Right,
                                    HorizontalAlignment.Center, Tw, "ENGLISH", Units)
                                .SetAll("    Guy Lug Single", "Guy Lug Single", "", 7, 87, Font_Normal, Font_Normal,
                                    True, False, False, True, False, HorizontalAlignment.Left, False)
                                .AddNote("Elev = Elevation of Guy Lug             A = Pad OD to Center of Hole")
                                .AddNote("B = Radius of Corner                    D = Hole Center to Top of Lug")
                                .AddNote("Bt = Thickness of Guy Lug               Hd = Diameter of Hole")
                                .AddNote("Rt = Thk of Top Stiffening Ring         Rt1 = Thk of Reinf. Ring")
                                .AddNote("Rs = Top of Stiffener to Reinf. Ring    Pt = Thickness of Repad")
                                .AddNote("Pd = Diameter of Repad                  Tw = Fillet Welds")

                            End With
                            ' Clearing RTBTable means Table_Create is handed Nothing, not the box
                            ' built for the previous guy set.
                            RTBTable = Nothing '04/26/2017
                            RTBTable = Table1.Table_Create(TOC, RTBTable)
                            ValretroRTB.RTBAppend(RTB, RTBTable, 0)  '12/19/14 TOC changes
                            ValretroRTB.RTB_Norm_Line(RTB, 0, " ", "NORMAL", Nothing, FontStyle.Regular)

                        ' Double lugs report a different set of dimensions (H, Hl, R, Hs, Ts) in
                        ' place of the single-lug A, B, D, Rt, Rt1 and Rs, so they get a separate
                        ' table shape.
                        Case GL_Type_Double
                            Dim H As New ArrayList
                            Dim Hl As New ArrayList
                            Dim R As New ArrayList
                            Dim Bt As New ArrayList
                            Dim Hd As New ArrayList
                            Dim Hs As New ArrayList
                            Dim Ts As New ArrayList
                            Dim Pt As New ArrayList
                            Dim Pd As New ArrayList
                            Dim Tw As New ArrayList
                            Dim Elev As New ArrayList
                            With GuySets(i).GuyLug
                                H.Add(.H)
                                Hl.Add(.Hl)
                                R.Add(.R)
                                Bt.Add(.Bt)
                                Hd.Add(.Hd)
                                Hs.Add(.Hs)
                                Ts.Add(.Ts)
                                Pt.Add(.Pt)
                                Pd.Add(.Pd)
                                Tw.Add(.Tw)
                            End With
                            ' The same Elev_Adj shift as the single-lug table keeps both layouts
                            ' on one elevation basis.
                            Elev.Add(GuySets(i).Elev + Elev_Adj)

                            ValretroRTB.RTB_Blank_Line(RTB)
                            ValretroRTB.RTB_Norm_Line(RTB, 0, "  ", CStr(1), ColorHdr, FontStyle.Regular)
                            Table1 = New ValretroTables.clsTableData
                            With Table1
                                .Cols.AddCol("Elev", "", Unit_Elev, HorizontalAlignment.Left,
                                     HorizontalAlignment.Center, Elev, "ENGLISH", Units)
                                .Cols.AddCol("H", "", Unit_Len, HorizontalAlignment.Right,
                                     HorizontalAlignment.Center, H, "ENGLISH", Units)
                                .Cols.AddCol("Hl", "", Unit_Len, HorizontalAlignment.Right,
                                     HorizontalAlignment.Center, Hl, "ENGLISH", Units)
                                .Cols.AddCol("R", "", Unit_Len, HorizontalAlignment.Right,
                                     HorizontalAlignment.Center, R, "ENGLISH", Units)

                                .Cols.AddCol("Bt", "", Unit_Len, HorizontalAlignment.Right,
                                     HorizontalAlignment.Center, Bt, "ENGLISH", Units)
                                .Cols.AddCol("Hd", "", Unit_Len, HorizontalAlignment.Right,
                                     HorizontalAlignment.Center, Hd, "ENGLISH", Units)
                                .Cols.AddCol("Hs", "", Unit_Len, HorizontalAlignment.Right,
                                     HorizontalAlignment.Center, Hs, "ENGLISH", Units)
                                .Cols.AddCol("Ts", "", Unit_Len, HorizontalAlignment.Right,
                                     HorizontalAlignment.Center, Ts, "ENGLISH", Units)
                                .Cols.AddCol("Pt", "", Unit_Len, HorizontalAlignment.Right,
                                     HorizontalAlignment.Center, Pt, "ENGLISH", Units)
                                .Cols.AddCol("Pd", "", Unit_Len, HorizontalAlignment.Right,
                                     HorizontalAlignment.Center, Pd, "ENGLISH", Units)
                                .Cols.AddCol("Tw", "", Unit_Len, HorizontalAlignment.Right,
                                     HorizontalAlignment.Center, Tw, "ENGLISH", Units)

                                .SetAll("    Guy Lug Double", "Guy Lug Double", "", 7, 87, Font_Normal, Font_Normal,
                                    True, False, False, True, False, HorizontalAlignment.Left, False)
                                .AddNote("Elev = Elevation of Guy Lug             H = Height of Lug")
                                .AddNote("Hl = Edge Stiffener to Cntr of Hole     R = Radius of Lug")
                                .AddNote("Bt = Thickness of Guy Lug               Hd = Diameter of Hole")
                                .AddNote("Hs = Stack OD to Edge of Stiffener      Ts = Thk of Top Stiffening Ring")
                                .AddNote("Pt = Thickness of Repad                 Pd = Diameter of Repad")
                                .AddNote("Tw = Fillet Welds")


                            End With
                            RTBTable = Nothing '04/26/2017
                            RTBTable = Table1.Table_Create(TOC, RTBTable)
                            ValretroRTB.RTBAppend(RTB, RTBTable, 0) '12/19/14 TOC changes
                            ValretroRTB.RTB_Norm_Line(RTB, 0, " ", "NORMAL", Nothing, FontStyle.Regular)
                    End Select

                End With
            Next i
            Return RTB
        End Function

        ''' <summary>
        ''' Resets the system to an empty, symmetrical set-up with the default guy count. Any later
        ''' call that loops over GuySets then does nothing until sets are added again.
        ''' </summary>
        Public Sub Clear()

            ' Three is the count every GuyNo loop in this class uses after a reset.
            GuysPerSet = 3
            Symmetrical = True
            GuySets.Clear()
            DMSets.Clear()

        End Sub

        ''' <summary>
        ''' Reports whether lug input is disabled.
        ''' </summary>
        Public Function Lug_Disable() As Boolean
            'Returns True if no Guy Sets were added to Riser   - 12/27/15 change from DM_Disable
            'False if Guy Set has been added to Riser
            Dim x As Boolean

            If GuySets.Count = 0 Then Return True
            ' Only the first guy set's flag is read, so a different flag on any later set has no
            ' effect on the result.
            x = GuySets.Item(0).Lug_Disable

            Return x

        End Function

        ''' <summary>
        ''' Returns the stored GuyLugType of the zero-based set GuySetNo, or Nothing when there are
        ''' no sets. Add_Joints_Dummy passes its loop index here, so it sees the stored type, not
        ''' EffGuyLugType.
        ''' </summary>
        Public Function Lug_Type(ByVal GuySetNo As Integer) As String

            If GuySets.Count > 0 Then
                Return GuySets(GuySetNo).GuyLug.GuyLugType
            Else
                Return Nothing
            End If

        End Function  'Function Lug_Type (ByVal GuySetNo As Integer) As String


        Public Sub Set_Lug_Type(ByVal LugType As String)
            'In Stack Details of Guys Class Module

            For i = 0 To GuySets.Count - 1
                ' Writes the same lug type to every set. With no sets the loop body never runs.
                GuySets(i).Lug_Type = LugType
            Next  'For i = 0 To GuySets.Count - 1


        End Sub   'Sub Set_Lug_Type (ByVal LugType As String) 

        ''' <summary>
        ''' Adds the guy-lug steel weight to Wt and turns COG into a weight-averaged elevation. One
        ''' entry per set is registered as a dead joint load in RisMasses. A breakdown table goes to
        ''' Output only when the resulting Wt is positive. Wt and COG are ByRef accumulators, so any
        ''' value the caller passes in is carried into the totals.
        ''' </summary>
        Public Sub WtGuyLug_COG(ByRef Output As ValretroOutput.clsOutput_Collection, ByRef Wt As Double,
                                ByRef COG As Double, ByVal Units As String,
                                ByRef TOC As ValretroOutput.clsTOC_Collection,
                                ByVal Diameters As Riser_Diameters.clsDiameter_Collection,
                                ByVal Thickness As Riser_Thickness.clsThickness_Collection,
                                ByRef RisMasses As MembJointLoads.clsRisMembJointLoad_Collection)
            ' These components are Single, so each Double formula result is narrowed to Single
            ' precision before it is summed and listed.
            Dim WtTotalGuyLug_Ring, WtTotalGuyLug_Lugs, WtTotalGuyLug_Cheeks As Single
            Dim WtTotalGuyLug_Band, WtTotalGuyLug_Total As Single
            Dim StackDia, Elevation As Double
            Dim CalcGuyLug As clsGuySet


            If GuySets.Count > 0 Then
                Dim ElevList As New ArrayList
                Dim WtTotalGuyLug_RingList As New ArrayList
                Dim WtTotalGuyLug_LugsList As New ArrayList
                Dim WtTotalGuyLug_CheeksList As New ArrayList
                Dim WtTotalGuyLug_BandList As New ArrayList
                Dim WtTotalGuyLug_TotalList As New ArrayList
                For i = 0 To GuySets.Count - 1
                    With GuySets(i)

                        CalcGuyLug = GuySets(i) 'guysets(2).Guylug(which data type is Valretro_GuyLug.clsGuyLugDetail )
                        ' FindDia gives the stack diameter at the set's elevation, and multiplying
                        ' by 12 puts it in the inch units of the lug dimensions. Each formula
                        ' below is a steel volume in cubic inches times the factor 490 / 12^3.
                        StackDia = Diameters.FindDia(CalcGuyLug.Elev, Thickness, False) * 12

                        Select Case CalcGuyLug.GuyLug.EffGuyLugType()
                            Case GL_Type_Double
                                ' For a double lug there are two annular rings, each of width Hs
                                ' around the stack and thickness Ts. Example: StackDia 60, Hs 6,
                                ' Ts 0.5 gives pi/4 * (72^2 - 60^2) * 0.5 ≈ 622 cubic inches,
                                ' about 176.4 per ring after the factor, so 352.8 in total.
                                WtTotalGuyLug_Ring = 2 * (Math.PI / 4 * ((StackDia + 2 * CalcGuyLug.GuyLug.Hs) ^ 2 -
                                    StackDia ^ 2) * CalcGuyLug.GuyLug.Ts * 490 / (12 ^ 3))

                                ' Each guy has one rectangular plate. Its height is H less the two
                                ' ring thicknesses, its length reaches Hs + Hl + R out from the
                                ' stack face, and its thickness is Bt. The plate is counted once
                                ' per guy.
                                WtTotalGuyLug_Lugs = GuysPerSet * ((CalcGuyLug.GuyLug.H - 2 * CalcGuyLug.GuyLug.Ts) *
                                    (CalcGuyLug.GuyLug.Hs + CalcGuyLug.GuyLug.Hl + CalcGuyLug.GuyLug.R) *
                                    CalcGuyLug.GuyLug.Bt *
                                    490 / (12 ^ 3))

                                ' Each guy gets two annular pads of diameter Pd with a hole Hd and
                                ' thickness Pt, which is the source of the factor 2.
                                WtTotalGuyLug_Cheeks = GuysPerSet * (Math.PI / 4 * (CalcGuyLug.GuyLug.Pd ^ 2 -
                                    CalcGuyLug.GuyLug.Hd ^ 2) * 2 * CalcGuyLug.GuyLug.Pt *
                                    490 / (12 ^ 3))

                                ' Double lugs have no band, so the band column shows zero for
                                ' these rows.
                                WtTotalGuyLug_Band = 0

                                WtTotalGuyLug_Total = WtTotalGuyLug_Ring + WtTotalGuyLug_Lugs + WtTotalGuyLug_Cheeks

                            ' The single lug's ring is one annulus reaching A + B beyond the stack
                            ' radius, with thickness Rt. Example: StackDia 60, A 8, B 2, Rt 0.5
                            ' gives pi/4 * (80^2 - 60^2) * 0.5 ≈ 1099.6 cubic inches, about 311.8
                            ' after the factor.
                            Case GL_Type_Single
                                'conal ring portion
                                WtTotalGuyLug_Ring = Math.PI / 4 * ((StackDia + 2 * (CalcGuyLug.GuyLug.A + CalcGuyLug.GuyLug.B)) ^ 2 - StackDia ^ 2) *
                                    CalcGuyLug.GuyLug.Rt * 490 / (12 ^ 3)

                                ' Each single lug plate measures (D + B) by (A + B) with thickness
                                ' Bt, counted once per guy.
                                WtTotalGuyLug_Lugs = GuysPerSet * ((CalcGuyLug.GuyLug.D + CalcGuyLug.GuyLug.B) *
                                    CalcGuyLug.GuyLug.Bt * (CalcGuyLug.GuyLug.A + CalcGuyLug.GuyLug.B) * 490 / (12 ^ 3))

                                ' The pads use the same two-sided annular formula as the
                                ' double-lug case.
                                WtTotalGuyLug_Cheeks = GuysPerSet * (Math.PI / 4 * (CalcGuyLug.GuyLug.Pd ^ 2 - CalcGuyLug.GuyLug.Hd ^ 2) * 2 * CalcGuyLug.GuyLug.Pt *
                                                         490 / (12 ^ 3))

                                'Band portion
                                'reinforcing 
                                WtTotalGuyLug_Band = Math.PI / 4 * ((StackDia + 2 * CalcGuyLug.GuyLug.Rt1) ^ 2 - StackDia ^ 2) * (CalcGuyLug.GuyLug.B + CalcGuyLug.GuyLug.D + CalcGuyLug.GuyLug.Rt + 2 * CalcGuyLug.GuyLug.Rs) *
                                                    490 / (12 ^ 3)

                                ' Only single lugs add a band. The band is an annulus of thickness
                                ' Rt1 around the stack, with a height of B + D + Rt + 2 * Rs, and
                                ' it is included in the total here.
                                WtTotalGuyLug_Total = WtTotalGuyLug_Ring + WtTotalGuyLug_Lugs + WtTotalGuyLug_Cheeks + WtTotalGuyLug_Band

                            ' Any other type contributes a zero row to the table and no joint
                            ' load, but the set still takes up a row so the lists stay aligned
                            ' with GuySets.
                            Case Else
                                WtTotalGuyLug_Ring = 0
                                WtTotalGuyLug_Lugs = 0
                                WtTotalGuyLug_Cheeks = 0
                                WtTotalGuyLug_Band = 0
                                WtTotalGuyLug_Total = 0

                        End Select


                        ' The table shows the Elev_Adj-shifted elevation, while the moment and the
                        ' joint load below use the unshifted CalcGuyLug.Elev.
                        Elevation = CalcGuyLug.Elev + Elev_Adj
                        ElevList.Add(Elevation)
                        WtTotalGuyLug_RingList.Add(WtTotalGuyLug_Ring)
                        WtTotalGuyLug_LugsList.Add(WtTotalGuyLug_Lugs)
                        WtTotalGuyLug_CheeksList.Add(WtTotalGuyLug_Cheeks)
                        WtTotalGuyLug_BandList.Add(WtTotalGuyLug_Band)
                        WtTotalGuyLug_TotalList.Add(WtTotalGuyLug_Total)
                        Wt += WtTotalGuyLug_Total
                        ' COG temporarily holds the sum of weight times elevation. It becomes an
                        ' elevation only after the division after the loop.
                        COG = COG + WtTotalGuyLug_Total * CalcGuyLug.Elev

                        ' Zero-weight sets are skipped, so no empty joint loads are created. The
                        ' load name includes the elevation formatted in the requested units.
                        If WtTotalGuyLug_Total > 0 Then
                            RisMasses.AddJointLd("GuyLug Elev " & Unit_Elev.SendStrToForm(CalcGuyLug.Elev, Units, True, False),
                                CalcGuyLug.Elev, WtTotalGuyLug_Total, "Dead", WtTotalGuyLug_Total)
                        End If
                    End With 'GuySet
                Next

                ' Guards the division. Example: lug totals of 300 at 50 and 100 at 90 give (15000
                ' + 9000) / 400 = 60.
                If Wt = 0.0 Then
                    COG = 0.0
                Else
                    COG = COG / Wt
                End If
                ' Each sum is computed before it is appended, so it does not include itself. The
                ' appended values form a totals row, and ElevList gets the COG in that same row.
                WtTotalGuyLug_TotalList.Add(Arraylist_Summation(WtTotalGuyLug_TotalList))
                WtTotalGuyLug_LugsList.Add(Arraylist_Summation(WtTotalGuyLug_LugsList))
                WtTotalGuyLug_RingList.Add(Arraylist_Summation(WtTotalGuyLug_RingList))
                WtTotalGuyLug_CheeksList.Add(Arraylist_Summation(WtTotalGuyLug_CheeksList))
                WtTotalGuyLug_BandList.Add(Arraylist_Summation(WtTotalGuyLug_BandList))
                ElevList.Add(COG)
                ' The table and the Wt/COG entry are produced only for a positive weight. With
                ' zero weight, only Wt and COG change, and COG is set to 0.
                If Wt > 0 Then   'Do not output this table if Weights are zero
                    'Create Table
                    Dim Table As New ValretroTables.clsTableData

                    With Table
                        .Cols.AddCol("Elev", "", Unit_Elev, HorizontalAlignment.Right,
                            HorizontalAlignment.Center, ElevList, "ENGLISH", Units)
                        .Cols.AddCol("Wt Ring", "", Unit_Wt, HorizontalAlignment.Right,
                            HorizontalAlignment.Center, WtTotalGuyLug_RingList, "ENGLISH", Units)

                        .Cols.AddCol("Wt Lugs", "", Unit_Wt, HorizontalAlignment.Right,
                            HorizontalAlignment.Center, WtTotalGuyLug_LugsList, "ENGLISH", Units)

                        .Cols.AddCol("Wt Cheeks", "", Unit_Wt, HorizontalAlignment.Right,
                            HorizontalAlignment.Center, WtTotalGuyLug_CheeksList, "ENGLISH", Units)
                        .Cols.AddCol("Wt Band", "", Unit_Wt, HorizontalAlignment.Right,
                            HorizontalAlignment.Center, WtTotalGuyLug_BandList, "ENGLISH", Units)


                        .Cols.AddCol("Weight", "", Unit_Wt, HorizontalAlignment.Right,
                            HorizontalAlignment.Center, WtTotalGuyLug_TotalList, "ENGLISH", Units)


                        .SetAll("    ", "", "", 4, 85, Font_Normal, Font_Normal,
                            True, True, False, True, True, HorizontalAlignment.Left, False)
                    End With

                    'create strings for Wt and COG to be passed to AddWtCog
                    Dim WtStr As String
                    Dim COGStr As String
                    WtStr = Unit_Wt.SendStrToForm(Wt, Units, True, False)
                    COGStr = Unit_Elev.SendStrToForm(COG, Units, True, False)
                    ' Records the heading, total weight and COG through Output, which also
                    ' receives TOC, and then places the breakdown table and a blank line under it.
                    Output.AddWtCog("Guy Lugs", Wt, COG, TOC)

                    Output.AddTable(Table, Nothing)
                    Output.AddBlank()
                End If

            End If
        End Sub

        ''' <summary>
        ''' Adds the guy-wire weights to Wt and averages COG over the guy elevations. Each wire's
        ''' weight is length times uniform weight, and half of it is counted at the stack. A dead
        ''' joint load is registered for every guy set, and a per-guy table is output only when Wt
        ''' is positive. LenIdeal must already be filled by CalcGuyLen.
        ''' </summary>
        Public Sub WtGuyWires_COG(ByRef Output As ValretroOutput.clsOutput_Collection, ByRef Wt As Double,
                                  ByRef COG As Double, ByVal Units As String,
                                  ByRef TOC As ValretroOutput.clsTOC_Collection,
                                  ByRef RisMasses As MembJointLoads.clsRisMembJointLoad_Collection)

            Dim GuyNo As Integer
            ' The factor of 0.5 is applied to every wire, so half of each wire's weight is placed
            ' at the guy elevation. The same value is listed in the table as the stack joint
            ' factor.
            Dim StackJointFactor As Double = 0.5

            'Make sure guy wires are considered for weight and COG calcs only when they are added to the riser
            If GuySets.Count > 0 Then

                Dim GuySetList As New ArrayList
                Dim WtTetherdTotal_WiresList As New ArrayList
                Dim WtTetheredTotal_AccountedListDS As New ArrayList
                Dim LenList As New ArrayList
                Dim WtList As New ArrayList
                Dim StackJointFactorList As New ArrayList


                For i = 0 To GuySets.Count - 1
                    With GuySets(i)

                        ' Declared inside the loop, so each guy set starts its own subtotal at
                        ' zero.
                        Dim WtGuySetTotal As Single = 0.0
                        For GuyNo = 0 To GuysPerSet - 1
                            ' Example: LenIdeal 100 and Wt 2 give a total wire weight of 200,
                            ' which the factor reduces to an effective 100 at the stack.
                            Dim WtGuyWireTotal As Double = .LenIdeal.Item(GuyNo) * .Wt
                            WtTetherdTotal_WiresList.Add(WtGuyWireTotal)
                            WtGuyWireTotal = WtGuyWireTotal * StackJointFactor
                            ' Labels are one-based set and guy numbers, so set index 1 and guy
                            ' index 2 appear as "2-3".
                            GuySetList.Add(StrInt(i + 1) & "-" & StrInt(GuyNo + 1))
                            WtList.Add(.Wt)
                            LenList.Add(.LenIdeal.Item(GuyNo))
                            StackJointFactorList.Add(StackJointFactor)
                            WtTetheredTotal_AccountedListDS.Add(WtGuyWireTotal)
                            WtGuySetTotal = WtGuySetTotal + WtGuyWireTotal
                        Next
                        Wt = Wt + WtGuySetTotal
                        ' As in the lug routine, COG holds weight times elevation until it is
                        ' divided by Wt after the loop.
                        COG = COG + WtGuySetTotal * .Elev

                        '11/20/15
                        RisMasses.AddJointLd("GuyWire Elev " & Unit_Elev.SendStrToForm(.Elev, Units, True, False),
                            .Elev, WtGuySetTotal, "Dead", WtGuySetTotal)

                    End With  'End With GuySets

                Next  'End Next GuySets

                ' Example: effective set weights of 100 at 60 and 50 at 120 give (6000 + 6000) /
                ' 150 = 80.
                If Wt = 0.0 Then
                    COG = 0.0
                Else
                    COG = COG / Wt
                End If

                'Add the Wt to the wt list;
                WtTetheredTotal_AccountedListDS.Add(Wt)
                ' The effective-weight column gets Wt itself as its total row, including any
                ' weight the caller passed in. The total-wire column gets the sum of its own rows.
                ' The label, length, weight and factor columns get no total row.
                WtTetherdTotal_WiresList.Add(Arraylist_Summation(WtTetherdTotal_WiresList))

                ' The table appears only for a positive weight. Wt and COG are updated either way.
                If Wt > 0 Then  'Do not output this table if Weights are zero
                    'Create Table
                    Dim Table As New ValretroTables.clsTableData
                    With Table

                        .Cols.AddCol("Guy Set", "Number", Unit_String, HorizontalAlignment.Left,
                            HorizontalAlignment.Center, GuySetList, "ENGLISH", Units)
                        .Cols.AddCol("Length", "", Unit_Len_Big, HorizontalAlignment.Right,
                            HorizontalAlignment.Center, LenList, "ENGLISH", Units)
                        .Cols.AddCol("Uniform", "Weight", Unit_WtUni, HorizontalAlignment.Right,
                            HorizontalAlignment.Center, WtList, "ENGLISH", Units)
                        .Cols.AddCol("Total Guy", "Wire Weight", Unit_Wt, HorizontalAlignment.Right,
                            HorizontalAlignment.Center, WtTetherdTotal_WiresList, "ENGLISH", Units)
                        .Cols.AddCol("Stack Joint", "Factor", Unit_None3, HorizontalAlignment.Right,
                            HorizontalAlignment.Center, StackJointFactorList, "ENGLISH", Units)
                        .Cols.AddCol("Effective Guy", "Wire Weight", Unit_Wt, HorizontalAlignment.Right,
                            HorizontalAlignment.Center, WtTetheredTotal_AccountedListDS, "ENGLISH", Units)

                        .SetAll("    ", "", "", 4, 90, Font_Normal, Font_Normal,
                            True, True, False, True, True, HorizontalAlignment.Left, False)
                        .AddNote("Effective Guy Wire Weight at Guy Elevation = Total Guy Wire Weight * Factor ")
                    End With  'End With Table

                    Dim WtStr As String = Unit_Wt.SendStrToForm(Wt, Units, True, False)
                    Dim COGStr As String = Unit_Elev.SendStrToForm(COG, Units, True, False)

                    ' Records the wire weight and COG under its own heading, with TOC, ahead of
                    ' the table.
                    Output.AddWtCog("Guy Wire Weight", Wt, COG, TOC)

                    Output.AddTable(Table, Nothing)
                    Output.AddBlank()

                End If

            End If

        End Sub

        ''' <summary>
        ''' For each guy, measures the straight line from its stack attachment point to its deadman
        ''' in the vertical plane. The run is the deadman radius minus the stack offset, and the
        ''' rise is the stack elevation minus the deadman elevation, all in feet. Each set's
        ''' AngIdeal and LenIdeal receive one entry per guy in GuyNo order.
        ''' </summary>
        Public Sub CalcGuyLen(ByVal Diameters As Riser_Diameters.clsDiameter_Collection,
                        ByVal Thickness As Riser_Thickness.clsThickness_Collection)
            ' Calculates ideal length and ideal angle for all the guys
            'Called by Riser3D (module) & SOS_frm in Riser3D
            'Calls clsGuySet.Stack_Offset_Rad
            'clsGuySet.Stack_Offset_Rad - holds stack x-offset to the N - S center line for a guyset

            Dim NewX, NewY As Single  'NewX, NewY are Xd or Yd
            Dim Xs, Ys As Single
            Dim CalcGuyLen As clsGuySet
            Dim DM As clsDMSet
            Dim StackDiaFt As Single

            For i = 0 To GuySets.Count - 1
                CalcGuyLen = GuySets(i)
                ' Each set names its deadman layout through DM_Num, so several sets can share one
                ' DMSets entry.
                DM = DMSets(CalcGuyLen.DM_Num)
                ' ClearCalcVals runs before this set's Add calls. For index GuyNo in AngIdeal and
                ' LenIdeal to match guy GuyNo, those lists have to start empty.
                CalcGuyLen.ClearCalcVals()
                For GuyNo = 0 To GuysPerSet - 1
                    'set Xd = DM.Radius
                    NewX = DM.Radius(GuyNo)
                    NewY = DM.Elev.Item(GuyNo)

                    StackDiaFt = Diameters.FindDia(CalcGuyLen.Elev, Thickness, False) ' FindDia calculates the diameter
                    'of the stack (There are no circumferential joints at guy elevations)
                    Xs = CalcGuyLen.Stack_Offset_Rad(Diameters, Thickness) / 12

                    'set Ys = Stack elevation 
                    Ys = CalcGuyLen.Elev

                    'Calc orientation angle for both non-symmetrical and symmetrical construction
                    'With Symmetrical construction, the local y-axis coincides with the global radial axis

                    CalcGuyLen.AngIdeal.Add(Math.Atan((Ys - NewY) / (NewX - Xs)))

                    ' Xs is the stack offset divided by 12, which brings it to feet like
                    ' DM.Radius. Example: deadman radius 80 at elevation 0, a stack at elevation
                    ' 60 and offset 0 give length 100 and angle Atan(60/80) ≈ 0.6435 radians. Atan
                    ' returns radians between -pi/2 and pi/2.
                    CalcGuyLen.LenIdeal.Add((((NewY - Ys) ^ 2 + (NewX - Xs) ^ 2) ^ 0.5))


                Next GuyNo
            Next i

        End Sub  'Public Sub CalcGuyLen (ByVal Diameters As Riser_Diameters.clsDiameter_Collection, 
        'ByVal Thickness As Riser_Thickness.clsThickness_Collection)

        Public Function Masses() As MembJointLoads.clsMembJointLoad_Collection
            ' Builds one dead-load object per guy, carrying a uniform self-weight on that guy's
            ' member. Dividing by 12 turns the per-foot weight into per-inch, matching the inch
            ' units of the model joints. MembNum_Guy(i) is expected to name a member that already
            ' exists.
            Dim Wts As New MembJointLoads.clsMembJointLoad_Collection
            Dim Wt As MembJointLoads.clsMembJointLoad
            For Each cGuySet As clsGuySet In GuySets
                With cGuySet
                    For i = 0 To GuysPerSet - 1  '08/22/16
                        Wt = New MembJointLoads.clsMembJointLoad
                        Wt.AddMembUni("Guy Selfweight", .MembNum_Guy(i), .Wt / 12, "Dead")
                        Wts.Add(Wt)
                    Next
                End With
            Next
            Return Wts
        End Function

        ' Rebuild all Guy DM joints
        Public Sub Add_Joints_DM(ByRef Joints As Valretro_FEA.clsJoint_Collection,
                                 Optional ByVal Xshift As Double = 0, Optional ByVal Yshift As Double = 0,
                                 Optional ByVal Zshift As Double = 0)
            'Called by clsRiser.Renumber_Joints (in Riser3D Module) and 
            'clsRiser.Renumber_Joints_Est (in Riser3D module) to add guy Deadman joints
            'Called by Rise3DModule->Create_VALRETRO_Model if Not SOS to add guy deadman joint
            'Calls Valretro_FEA.clsJoint.SetAll, Valretro_FEA.clsJoint_Collection.FindJointNum &
            ', Valretro_FEA.clsJoint_Collection.FindInst

            Dim CalcGuyLen As clsGuySet
            Dim thisDM As clsDMSet
            Dim Xd, Yd, Zd As Double  'Global coordinates of deadmen in inches!
            Dim FindJt As Integer
            ' New deadman joints are numbered upward from the highest number already in Joints, so
            ' they never reuse an existing number.
            Dim JointNum As Integer = Joints.MaxJointNum()
            ' One collection gathers the deadman joints of all sets, which lets sets with a shared
            ' deadman position share one joint. Add_J_Collect2 holds the joints of a single set,
            ' in guy order.
            Dim Add_J_Collection As New Valretro_FEA.clsJoint_Collection
            Dim Add_J_Collect2 As Valretro_FEA.clsJoint_Collection
            Dim NewJoint As Valretro_FEA.clsJoint
            Dim NewJnt As Valretro_FEA.clsJoint

            For i = 0 To GuySets.Count - 1 Step 1
                CalcGuyLen = GuySets(i)
                Add_J_Collect2 = New Valretro_FEA.clsJoint_Collection
                For GuyNo = 0 To GuysPerSet - 1 Step 1
                    thisDM = DMSets(CalcGuyLen.DM_Num)
                    ' Radius and orientation in degrees are converted into inch coordinates in the
                    ' X-Z plane, with Y vertical. Example: radius 50 at 90 degrees gives Xd ≈ 0
                    ' and Zd = 600.
                    Xd = Val(thisDM.Radius(GuyNo)) * 12 * Math.Cos(DegToRad(thisDM.Orien(GuyNo)))
                    Yd = thisDM.Elev(GuyNo) * 12
                    Zd = Val(thisDM.Radius(GuyNo)) * 12 * Math.Sin(DegToRad(thisDM.Orien(GuyNo)))
                    Xd = Xd + Xshift  '07/02/09
                    Yd = Yd + Yshift  '07/02/09
                    Zd = Zd + Zshift  '07/02/09
                    ' Coordinates are given back in feet for the lookup. It returns 0 when nothing
                    ' matches, and it searches only the joints created in this call, not the
                    ' existing Joints.
                    FindJt = Add_J_Collection.FindJointNum(Xd / 12, Yd / 12, Zd / 12)
                    ' Check to see if this point exists at the current elevation
                    If FindJt = 0 Then
                        JointNum += 1
                        NewJoint = New Valretro_FEA.clsJoint()
                        ' A joint keeps the "Deadman set-guy" label of the first guy that created
                        ' it, even when later sets reuse it.
                        NewJoint.SetAll(JointNum, Xd, Yd, Zd, 0, "Deadman " & StrInt(i + 1) & "-" & StrInt(GuyNo + 1))
                        Add_J_Collection.Add(NewJoint)
                        Add_J_Collect2.Add(NewJoint)
                    Else ' joint exists
                        ' The existing instance is reused, so guys that share a deadman point at
                        ' one joint object.
                        NewJnt = Add_J_Collection.FindInst(FindJt)
                        Add_J_Collect2.Add(NewJnt)
                    End If
                Next GuyNo
                ' Joints_DM lists one joint per guy in GuyNo order. After the loop, all new
                ' deadman joints are added to Joints in one step.
                CalcGuyLen.Joints_DM = Add_J_Collect2
            Next i
            'Add joints to Valretro_FEA.clsModel.Joints
            Joints.Add(Add_J_Collection)

        End Sub
        ' Rebuild all Guy Dummy Joints
        Public Sub Add_Joints_Dummy(ByRef Joints As Valretro_FEA.clsJoint_Collection, ByVal Diameters As Riser_Diameters.clsDiameter_Collection,
                         Optional ByVal Xshift As Double = 0, Optional ByVal Yshift As Double = 0,
                                    Optional ByVal Zshift As Double = 0) '2/17/2010
            'Called by clsRiser.Renumber_Joints (in Riser3D Module) and 
            'clsRiser.Renumber_Joints_Est (in Riser3D module) to add guy dummy joints

            Dim CalcGuyLen As clsGuySet
            Dim thisDM As clsDMSet
            Dim Xd, Zd, Yd As Double  'Global coordinates of dummy joints in inches!
            Dim GuyLugType As String
            Dim FindJt As Integer
            Dim JointNum As Integer
            Dim Add_J_Collection As Valretro_FEA.clsJoint_Collection
            Dim Add_J_Collect2 As Valretro_FEA.clsJoint_Collection
            Dim NewJnt As Valretro_FEA.clsJoint
            Dim LugRad As Double '08/26/16
            Dim StkDia As Double '08/26/16

            ' Dummy joints get one new number per guy, with no deduplication. Numbering continues
            ' across sets because the counter is read once, before the loop.
            JointNum = Joints.MaxJointNum()

            For i = 0 To GuySets.Count - 1 Step 1
                CalcGuyLen = GuySets(i)
                Add_J_Collection = New Valretro_FEA.clsJoint_Collection
                Add_J_Collect2 = New Valretro_FEA.clsJoint_Collection
                For GuyNo = 0 To GuysPerSet - 1 Step 1
                    JointNum = JointNum + 1
                    thisDM = DMSets(CalcGuyLen.DM_Num)
                    ' The stack diameter is converted to inches, matching the lug dimensions added
                    ' to it below.
                    StkDia = Diameters.FindDia(CalcGuyLen.Elev, Nothing, False) * 12  '08/26/16
                    With CalcGuyLen.GuyLug
                        ' Uses the stored lug type through Lug_Type, not EffGuyLugType. A type
                        ' other than single or double puts the dummy joint on the stack surface.
                        GuyLugType = Lug_Type(i)
                        If GuyLugType = GL_Type_Double Then
                            ' Example: StkDia 60 with Hs 6 and Hl 4 puts the double-lug joint at
                            ' radius 30 + 6 + 4 = 40 inches. A single lug with A 8 gives 38.
                            LugRad = StkDia / 2 + .Hs + .Hl
                        ElseIf GuyLugType = GL_Type_Single Then
                            LugRad = StkDia / 2 + .A
                        Else
                            LugRad = StkDia / 2
                        End If
                    End With
                    ' Placed at the deadman's orientation, so each dummy joint lies on the line
                    ' from the stack toward its own deadman, at the guy set's elevation.
                    Xd = LugRad * Math.Cos(DegToRad(thisDM.Orien(GuyNo)))
                    Yd = CalcGuyLen.Elev * 12
                    Zd = LugRad * Math.Sin(DegToRad(thisDM.Orien(GuyNo)))
                    Xd = Xd + Xshift  '07/02/09
                    Yd = Yd + Yshift  '07/02/09
                    Zd = Zd + Zshift  '07/02/09

                    Add_J_Collection.Add(JointNum, Xd, Yd, Zd, 0, "Dummy Node")

                    ' Finds the stack joint on the X = 0, Z = 0 axis at the set's elevation in
                    ' feet, searching the full Joints collection. The shifts are not applied to
                    ' this lookup.
                    FindJt = Joints.FindJointNum(0, CalcGuyLen.Elev, 0)

                    NewJnt = Joints.FindInst(FindJt)
                    Add_J_Collect2.Add(NewJnt)
                Next GuyNo
                ' This set's dummy joints join Joints before the next set runs. Joints_Dummy and
                ' Joints_Stack are both indexed by GuyNo.
                Joints.Add(Add_J_Collection)
                CalcGuyLen.Joints_Dummy = Add_J_Collection
                CalcGuyLen.Joints_Stack = Add_J_Collect2
            Next i

        End Sub

        ' Add all Guy Members
        ' Calls from Rise3D->GenerateModel in ReplaceAll button - Traffic report; Param statement matters
        Public Sub Add_Membs_Guy(ByRef Members As Valretro_FEA.clsMemb_Collection, ByVal Joints As Valretro_FEA.clsJoint_Collection,
                                 ByVal Hot As Boolean, ByRef Tensions As clsGuyTension_Collection) 'traffic analysis '06/19/09'05/11/10
            'Called by clsRiser.Add_Membs (in Riser3D module), and Add_Membs
            'Calls clsGuyTension_Collection.Add and clsGuySet.PT
            'clsGuySet.Membs_Guy of type VALRETRO_FEA.clsMemb_Collection holds all the guy members for 
            'a given guy set
            Dim CalcGuyLen As clsGuySet
            Dim Add_M_Collection As Valretro_FEA.clsMemb_Collection
            Dim NewMemb As Valretro_FEA.clsMemb

            ' New guy members are numbered upward from the highest existing member number, and the
            ' numbering continues across sets.
            Dim MemberNum As Integer = Members.MaxMembNum()
            Dim Pretension As Double 'for a member.

            For i = 0 To GuySets.Count - 1
                'create a new (empty) collection of "Members" type
                CalcGuyLen = GuySets(i)
                Add_M_Collection = New Valretro_FEA.clsMemb_Collection
                ' Put pre-tensions in a collection where each element of the collection corresponds to a particular
                ' Guy in Guyset i.
                If CalcGuyLen.PT.Count = 0 Then CalcGuyLen.PT = Arraylist_Create(CalcGuyLen.Pretension, GuysPerSet)

                For GuyNo = 0 To GuysPerSet - 1
                    ' Each member runs from the guy's dummy joint to its deadman joint, both
                    ' looked up through GuyNo, so Add_Joints_Dummy and Add_Joints_DM must have run
                    ' first. Joints is passed so the member can be tied to those joints.
                    MemberNum = MemberNum + 1
                    ' retrieve the dummy joint at the particular offset of guyNo joint_num objects are listed here at memb_num.  A
                    ' joint number defines a joint without reference to coordinates.  The unit number/D point identifies a particular
                    ' object of joint type.  therefore two Memb objects with the same joint number are not necessarily the same
                    ' joint (from a different element) but, if they have the same unit number/ID, then they are the same.

                    ' A given node can be the dummy node for more than one element (m:1)
                    With CalcGuyLen 'replaces this.. CalcGuyLen.
                        ' Add_M_Collection.Add creates a memb  and then adds it to Add_M_Collection  
                        Add_M_Collection.Add(MemberNum, .JointNum_Dummy(GuyNo), .JointNum_DM(GuyNo), "GUY", Joints) '4th par is ValretroJoints
                    End With
                    ' The member is fetched back after it is added, so its computed Length can go
                    ' into the tension record.
                    NewMemb = Add_M_Collection.FindInst(MemberNum)
                    ' Pretension is multiplied by 1000. Example: a PT entry of 5 is recorded as
                    ' 5000.
                    Pretension = CalcGuyLen.PT.Item(GuyNo) * 1000

                    ' Records the set index, the guy index, 0, the scaled pretension and the
                    ' member length for later use.
                    Tensions.Add(i, GuyNo, 0, Pretension, NewMemb.Length)
                Next GuyNo
                ' The set keeps its own member collection for per-set lookups, and the same
                ' members are also added to the model-wide Members.
                CalcGuyLen.Membs_Guy = Add_M_Collection
                Members.Add(Add_M_Collection)
            Next
        End Sub    'Public Sub Add_Membs_Guy

    End Class

End Module
