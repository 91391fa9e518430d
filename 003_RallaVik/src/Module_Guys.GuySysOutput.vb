' Builds the printable guy wire section of a guyed stack report as a clsOutput_Collection of
' tables and text lines. Generate_Output first tabulates the deadmen of the first NumDM deadman
' sets by radius, elevation and orientation. It then writes text on the guy layout, the load
' direction sweep and the installation temperature. A second pass over the guy sets fills parallel
' ArrayLists, one per column. These feed a wire properties table, two hardware tables and a wire
' lengths table. The hardware tables hold one row per guy set and appear only when some set has
' termination hardware at that end.
Option Strict Off
Option Explicit On

Imports RallaVik.MathComputations
Imports RallaVik.ValretroOutput
Imports RallaVik.ValretroTables
Imports RallaVik.ValretroFunctions
Imports RallaVik.ValretroGeneral
Imports RallaVik.ValretroUnits
Imports Bluebit.MatrixLibrary

Partial Public Module Module_Guys

    Partial Public Class clsGuySys



        ''' <summary>
        ''' Returns the report items in print order: deadmen table, guy text block, wire table,
        ''' optional guy lug and deadman hardware tables, then lengths table. DirAngle only fills in
        ''' the step size in the load sweep text. Units is passed through to every column and to the
        ''' temperature string, while every column declares its source data as "ENGLISH".
        ''' </summary>
        Function Generate_Output(ByVal DirAngle As Integer, ByVal InstallTemp As Double, Units As String) As clsOutput_Collection

            ' Created before the guard, so a system with no guy sets gets back an empty collection
            ' rather than Nothing.
            Dim output As New clsOutput_Collection

            If Me.GuySets.Count > 0 Then
                ' Each ArrayList is one table column, and every list of the same table must get
                ' exactly one item per row so the columns line up.
                Dim Rad As New ArrayList
                Dim Elev_Dm As New ArrayList
                Dim Orien As New ArrayList
                Dim DM_Num As New ArrayList
                Dim Set_Num As New ArrayList


                Dim i As Integer
                Dim j As Integer
                Dim TableData As clsTableData
                Dim tocCollection As clsTOC_Collection

                ' Makes one row per deadman position, NumDM × GuysPerSet rows in all. For example,
                ' NumDM = 2 and GuysPerSet = 3 gives six rows, with Set # reading 1,1,1,2,2,2 and
                ' DM # reading 1,2,3,1,2,3. Both indices are shown one-based.
                For i = 0 To Me.NumDM - 1
                    For j = 0 To Me.GuysPerSet - 1
                        Dim set_ As clsGuySet = Me.GuySets.Item(i)
                        ' Each deadman set's Radius, Elev and Orien must hold at least GuysPerSet
                        ' entries, or Item(j) fails.
                        Dim dm_ As clsDMSet = Me.DMSets.Item(i)
                        Set_Num.Add(i + 1)
                        DM_Num.Add(j + 1)
                        ' Val reads the leading numeric part of the stored value and yields 0 when
                        ' there is none, so a blank radius or elevation prints as zero instead of
                        ' raising an error.
                        Rad.Add(Val(dm_.Radius.Item(j)))
                        Elev_Dm.Add(Val(dm_.Elev.Item(j)))
                        Orien.Add(dm_.Orien.Item(j))
                    Next
                Next

                TableData = New clsTableData
                tocCollection = New clsTOC_Collection

                With TableData
                    ' "Set #" is filled from the outer deadman set index i and "DM #" from the
                    ' inner position j.
                    .Cols.AddCol("Set #", "", ValretroUnits.Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, Set_Num, "ENGLISH", Units)
                    .Cols.AddCol("DM #", "", ValretroUnits.Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, DM_Num, "ENGLISH", Units)
                    .Cols.AddCol("Deadman", "Radius", ValretroUnits.Unit_Len_Big3, HorizontalAlignment.Right, HorizontalAlignment.Center, Rad, "ENGLISH", Units)
                    .Cols.AddCol("Deadman", "Elevation", ValretroUnits.Unit_Elev, HorizontalAlignment.Right, HorizontalAlignment.Center, Elev_Dm, "ENGLISH", Units)
                    .Cols.AddCol("Deadman", "Orientation", ValretroUnits.Unit_Deg, HorizontalAlignment.Right, HorizontalAlignment.Center, Orien, "ENGLISH", Units)
                    .SetAll("   Deadmen", "Deadmen", "", 4, 90, Font_Normal, Font_Normal, True, False, True, True, True, HorizontalAlignment.Left, False)
                End With

                ' The deadmen table comes first in the output, ahead of the guy wire header and
                ' text.
                output.AddTable(TableData, Nothing)
                output.AddBlank()

                output.AddHdr("   Guy Wire Information", "Guy Wire Information:", "", "NEUTRAL", HorizontalAlignment.Left, Nothing, 12, FontStyle.Bold)
                output.AddBlank()
                ' Str adds a leading space for a non-negative number, so the value appears after
                ' two spaces, for example "=  3".
                output.AddLine("Number of Sets of Guy Wires = " & Str(Me.NumGuys), , HorizontalAlignment.Left, 12, FontStyle.Regular)
                ' Only a value of exactly 3 takes the three-guy wording; any other GuysPerSet gets
                ' the four-guy, 90 degree wording.
                If Me.GuysPerSet = 3 Then
                    ' The symmetrical text gives a 0 to 60 degree load sweep, and the
                    ' non-symmetrical text gives a full 0 to 360 degree sweep. DirAngle is
                    ' inserted as the increment in both.
                    If Me.Symmetrical Then
                        output.AddLine("Each guy set consists of 3 guy wires evenly spaced 120 Deg. apart." & vbCrLf, , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        output.AddLine("Loads applied from 0 to 60 degrees in increments of " & DirAngle & " Deg," & vbCrLf, , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        output.AddLine("to find the worst case for the system." & vbCrLf, , HorizontalAlignment.Left, 12, FontStyle.Regular)
                    Else
                        output.AddLine("Each Guy set consists of 3 guys which are not symmetrical." & vbCrLf, , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        output.AddLine("Loads applied from 0 to 360 degrees in increments of " & DirAngle & " Deg," & vbCrLf, , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        output.AddLine("to find the worst case for the system." & vbCrLf, , HorizontalAlignment.Left, 12, FontStyle.Regular)
                    End If
                Else
                    If Me.Symmetrical Then
                        output.AddLine("Each guy set consists of 4 guy wires evenly spaced 90 Deg. apart." & vbCrLf, , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        output.AddLine("Loads applied from 0 to 60 degrees in increments of " & DirAngle & " Deg," & vbCrLf, , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        output.AddLine("to find the worst case for the system." & vbCrLf, , HorizontalAlignment.Left, 12, FontStyle.Regular)
                    Else
                        output.AddLine("Each guy set consists of 4 guys which are not symmetrical." & vbCrLf, , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        output.AddLine("Loads applied from 0 to 360 degrees in increments of " & DirAngle & " Deg," & vbCrLf, , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        output.AddLine("to find the worst case for the system." & vbCrLf, , HorizontalAlignment.Left, 12, FontStyle.Regular)

                    End If
                End If

                output.AddBlank()
                ' The temperature is turned into text by TemperatureConvertString for the
                ' requested Units rather than being placed in a table column.
                Dim instalTempStr As String = TemperatureConvertString(InstallTemp, Units, True)

                output.AddLine("Installation Temperature = " & instalTempStr, , HorizontalAlignment.Left, 12, FontStyle.Regular)

                ' These two lists are emptied and reused as the per-guy elevation and deadman
                ' label columns of the wire and lengths tables below.
                Elev_Dm.Clear()
                Set_Num.Clear()

                ' These lists are filled once per guy row, so the wire table and the lengths table
                ' have the same row count.
                Dim Dia As New ArrayList
                Dim Type As New ArrayList
                Dim [Mod] As New ArrayList
                Dim Area As New ArrayList
                Dim BS As New ArrayList
                Dim Wt As New ArrayList
                Dim PT As New ArrayList
                Dim Eff As New ArrayList

                Dim GL_PinToPin As New ArrayList
                Dim GL_Straight As New ArrayList
                Dim GL_Purchased As New ArrayList
                Dim GL_Turnback As New ArrayList
                Dim GL_DM_Turnback As New ArrayList
                Dim GL_AdjHalfLen As New ArrayList

                Dim GL_Clips_Extra As New ArrayList

                ' These lists are filled only on the first guy of each set (k = 0), so the two
                ' hardware tables have one row per guy set, however many guy rows that set adds.
                Dim Term_Deadman As New ArrayList
                Dim Elev_GuyLug As New ArrayList
                Dim Term_GuyLug As New ArrayList
                Dim ModelSize_GuyLug As New ArrayList
                Dim End_Deadman As New ArrayList
                Dim Pin_GuyLug As New ArrayList
                Dim Jaw_Width_GuyLug As New ArrayList
                Dim Jaw_Depth_GuyLug As New ArrayList
                Dim NumClips_GuyLug As New ArrayList
                Dim TurnbackClips_GuyLug As New ArrayList
                Dim TorqueClips_GuyLug As New ArrayList
                Dim AdjType As New ArrayList
                Dim AdjSize As New ArrayList

                Dim NumClips_DM As New ArrayList
                Dim TorqueClips_DM As New ArrayList
                Dim TurnbackClips_DM As New ArrayList

                Dim Pin_Dia_DM_Hd As New ArrayList
                Dim Jaw_Width_Dm_Hd As New ArrayList
                Dim Jaw_Depth_Gm_Hd As New ArrayList

                ' These flags decide whether the guy lug and deadman hardware tables are added to
                ' the output at all. Each starts False and is only ever set True.
                Dim GuyLugPresent As Boolean
                Dim DMPresent As Boolean


                GuyLugPresent = False
                DMPresent = False

                Dim k As Integer

                ' Walks the guy sets in GuySets order. NumGuys must not exceed the number of items
                ' in GuySets.
                For i = 0 To Me.NumGuys - 1 'this is all the data associated with the stack

                    ' A symmetrical set is reported as a single representative guy (k = 0 only). A
                    ' non-symmetrical set is reported once per guy, so with GuysPerSet = 4 it adds
                    ' four rows to the wire and lengths tables.
                    If Me.Symmetrical Then
                        j = 0
                    Else
                        j = Me.GuysPerSet - 1
                    End If

                    Dim set_ As clsGuySet = Me.GuySets.Item(i)
                    Dim dm_ As clsDMSet = Me.DMSets.Item(set_.DM_Num)

                    For k = 0 To j

                        With set_
                            ' Elev_Adj is added to the stored set elevation before display, and
                            ' the same adjusted value is used for Elev_GuyLug below.
                            Elev_Dm.Add(.Elev + Elev_Adj)
                            ' DM_Num is zero-based, so the label is the one-based deadman number,
                            ' a dash, then the one-based guy number. For example, DM_Num = 1 and k
                            ' = 2 gives "2-3".
                            Set_Num.Add((set_.DM_Num + 1).ToString() & "-" & (k + 1).ToString())
                            Dia.Add(.Dia)
                            Type.Add(.Type_Guy)
                            [Mod].Add(.Modulus)
                            Area.Add(.Area)
                            BS.Add(.BS)
                            ' Pretension is taken per guy through PT(k), while diameter, type,
                            ' modulus, area, breaking strength, efficiency and weight are single
                            ' values per set and repeat on each of its rows.
                            PT.Add(.PT(k))
                            Eff.Add(.Eff)
                            Wt.Add(.Wt)

                            ' These length values are divided by 12 for the Unit_Len_Big columns,
                            ' so 480 becomes 40. The hardware table further down shows
                            ' Hardware.Turnback undivided in a Unit_Len column.
                            GL_PinToPin.Add(.Len_PinToPin(k) / 12)
                            GL_Turnback.Add(.Hardware.Turnback / 12)
                            GL_DM_Turnback.Add(.Hardware.DM_Turnback / 12)
                            GL_AdjHalfLen.Add(.Hardware.Adj_HalfLen / 12)
                            ' The purchased length is not divided by 12. It is requested from
                            ' Len_Purchased with a clone of the settings and "ENGLISH" as the unit
                            ' argument.
                            GL_Purchased.Add(.Len_Purchased(k, Me.Settings.Clone(), "ENGLISH"))
                            ' Guy_Length(k) is divided by 12 like the other length columns.
                            GL_Straight.Add(.Guy_Length(k) / 12)

                            Dim ClipsExtra As Double
                            ' Extra length applies when rope clips are used at either end. It is
                            ' taken from Settings.Clips_Extra as stored and added without the
                            ' division by 12.
                            If .Hardware.GuyTerm = GuyTerm_RopeClips Or .Hardware.EndTerm = GuyTerm_RopeClips Then 'either a guy lug or deadman used rope clips
                                ClipsExtra = Settings.Clips_Extra
                            Else
                                ClipsExtra = 0
                            End If
                            GL_Clips_Extra.Add(ClipsExtra)


                            ' Hardware columns are filled only here, once per set. Every list
                            ' filled inside this block must get one item on each pass, including
                            ' the "N/A" branches, to keep the hardware rows aligned.
                            If k = 0 Then

                                Elev_GuyLug.Add(.Elev + Elev_Adj)
                                ' Rope clips show as "Shackle/Clips" and count as present hardware
                                ' at the guy lug.
                                If .Hardware.GuyTerm = GuyTerm_RopeClips Then
                                    Term_GuyLug.Add("Shackle/Clips")
                                    GuyLugPresent = True
                                Else
                                    Term_GuyLug.Add(.Hardware.GuyTerm)
                                    ' Any termination other than an empty string or "0" marks the
                                    ' guy lug table as needed.
                                    If .Hardware.GuyTerm <> "" And .Hardware.GuyTerm <> "0" Then
                                        GuyLugPresent = True
                                    End If
                                End If
                                ModelSize_GuyLug.Add(.Hardware.GuyLug_ModelNo)

                                ' Unlike the guy lug column, the deadman termination is shown as
                                ' stored, with no "Shackle/Clips" substitution when rope clips are
                                ' used.
                                Term_Deadman.Add(.Hardware.EndTerm) 'termination end should be displayed
                                ' As at the guy lug end, rope clips at the deadman count as
                                ' present hardware.
                                If .Hardware.EndTerm <> "" And .Hardware.EndTerm <> "0" Then
                                    DMPresent = True
                                End If

                                Pin_GuyLug.Add(.Hardware.GuyLug_PinDia)
                                Jaw_Width_GuyLug.Add(.Hardware.GuyLug_JawWidth)
                                Jaw_Depth_GuyLug.Add(.Hardware.GuyLug_JawDepth)

                                'Turnback-rope as a result of rope collapse
                                'Number of clips - 1 equals which side has the most clips
                                'Torque - as recommended by the rope clip manufacturer.
                                If .Hardware.NumClips = 0 Then
                                    ' With no clips at the guy lug, all three clip columns get
                                    ' "N/A" text in place of numbers. Each of the three lists
                                    ' still gains exactly one item, keeping it aligned with the
                                    ' other columns.
                                    NumClips_GuyLug.Add("N/A")
                                    TurnbackClips_GuyLug.Add("N/A")
                                    TorqueClips_GuyLug.Add("N/A")
                                Else
                                    ' The same Hardware.Turnback value appears here undivided and
                                    ' also divided by 12 in the GL_Turnback lengths column.
                                    NumClips_GuyLug.Add(.Hardware.NumClips)
                                    TurnbackClips_GuyLug.Add(.Hardware.Turnback)
                                    TorqueClips_GuyLug.Add(.Hardware.Torque)

                                End If

                                AdjType.Add(.Hardware.AdjType)
                                AdjSize.Add(.Hardware.AdjSize)

                                If .Hardware.DM_NumClips = 0 Then 'DM_NumClips is equal to zero when not used

                                    NumClips_DM.Add("N/A")
                                    TorqueClips_DM.Add("N/A")
                                    TurnbackClips_DM.Add("N/A")

                                Else

                                    ' DM_Turnback likewise appears here undivided and divided by
                                    ' 12 in the lengths table's "Turnback @ Deadman" column.
                                    NumClips_DM.Add(.Hardware.DM_NumClips)
                                    TorqueClips_DM.Add(.Hardware.DM_Torque)

                                    TurnbackClips_DM.Add(.Hardware.DM_Turnback)

                                End If

                                Pin_Dia_DM_Hd.Add(.Hardware.DM_PinDia)
                                Jaw_Width_Dm_Hd.Add(.Hardware.DM_JawWidth)
                                Jaw_Depth_Gm_Hd.Add(.Hardware.DM_Jawdepth)

                            End If

                        End With
                    Next

                Next

                ' The wire table uses the per-guy lists, so a non-symmetrical set shows one row
                ' per guy with labels such as "1-1", "1-2" and "1-3".
                Dim WireTable As New clsTableData
                Dim WireTOC As New clsTOC_Collection

                With WireTable
                    ' Elev_Dm and Set_Num now hold the per-guy values rebuilt in the loop, not the
                    ' deadman data they held for the first table.
                    .Cols.AddCol("Guy", "Elev", ValretroUnits.Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Elev_Dm, "ENGLISH", Units)
                    .Cols.AddCol("Deadman", "Number", ValretroUnits.Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, Set_Num, "ENGLISH", Units)
                    .Cols.AddCol("Dia", "", ValretroUnits.Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Dia, "ENGLISH", Units)
                    .Cols.AddCol("Type", "", ValretroUnits.Unit_String, HorizontalAlignment.Right, HorizontalAlignment.Center, Type, "ENGLISH", Units)
                    .Cols.AddCol("Elastic", "Modulus", ValretroUnits.Unit_Stress_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, [Mod], "ENGLISH", Units)
                    .Cols.AddCol("Area", "", ValretroUnits.Unit_Len_2, HorizontalAlignment.Right, HorizontalAlignment.Center, Area, "ENGLISH", Units)
                    .Cols.AddCol("Breaking", "Strength", ValretroUnits.Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, BS, "ENGLISH", Units)
                    .Cols.AddCol("Uniform", "Weight", ValretroUnits.Unit_WtUni, HorizontalAlignment.Right, HorizontalAlignment.Center, Wt, "ENGLISH", Units)
                    .Cols.AddCol("Pre-", "Tension", ValretroUnits.Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, PT, "ENGLISH", Units)
                    .Cols.AddCol("Effic-", "iency", ValretroUnits.Unit_None2, HorizontalAlignment.Right, HorizontalAlignment.Center, Eff, "ENGLISH", Units)
                    .SetAll("   Guy Wire", "Guy Wire", "", 4, 90, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, False, True, True, False, HorizontalAlignment.Center, False)
                    .AddNote("Initial Tensions shown are those required to achieve stack Equilibrium")
                    .AddNote("Breaking strengths are reduced by 10% to account for galvanized cables")
                    .AddNote("* Guy Wire End Connection Efficiency")
                End With

                output.AddTable(WireTable, Nothing)
                output.AddBlank()

                Dim ElevLug As clsTableData
                ElevLug = New clsTableData

                ' The guy lug hardware table uses only the lists filled at k = 0, plus Elev_GuyLug
                ' for its elevation column, so it has one row per guy set.
                With ElevLug
                    .Cols.AddCol("Guy", "Elev", ValretroUnits.Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Elev_GuyLug, "ENGLISH", Units)
                    .Cols.AddCol("Guy Lug", "Termination", ValretroUnits.Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, Term_GuyLug, "ENGLISH", Units)
                    .Cols.AddCol("Model", "& Size", ValretroUnits.Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, ModelSize_GuyLug, "ENGLISH", Units)

                    .Cols.AddCol("Pin", "Dia", ValretroUnits.Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Pin_GuyLug, "ENGLISH", Units)
                    .Cols.AddCol("Jaw", "Width", ValretroUnits.Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Jaw_Width_GuyLug, "ENGLISH", Units)
                    .Cols.AddCol("Jaw", "Depth", ValretroUnits.Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Jaw_Depth_GuyLug, "ENGLISH", Units)
                    .Cols.AddCol("# Rope", "Clips", ValretroUnits.Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, NumClips_GuyLug, "ENGLISH", Units)
                    .Cols.AddCol("Rope", "Turnback", ValretroUnits.Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, TurnbackClips_GuyLug, "ENGLISH", Units)
                    .Cols.AddCol("Clip", "Torque", ValretroUnits.Unit_Moment, HorizontalAlignment.Right, HorizontalAlignment.Center, TorqueClips_GuyLug, "ENGLISH", Units)

                    .SetAll("   Guy Wire Hardware at Stack Guy lug Attachment", "Guy Wire Hardware at Stack Guy lug Attachment", "", 4, 90, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, False, True, True, False, HorizontalAlignment.Center, False)

                    .AddNote("If Spelter socket is used then wire rope clip data is not used (values of zero)")
                    .AddNote("Clips are referring to wire rope clips")
                    .AddNote("Pin Dia:  The pin diameter of the hardware attached to the guy lug")
                    .AddNote("Jaw Width: Width of clevis jaw attached to guy lug")
                    .AddNote("Jaw Depth: Distance from pin to crotch of hardeware.")

                End With

                ' The table is built either way but only added to the output when some set has
                ' hardware at the guy lug.
                If GuyLugPresent = True Then
                    output.AddTable(ElevLug, Nothing)
                    output.AddBlank()
                End If


                ' Like the guy lug table, this deadman hardware table is built whether or not it
                ' will be shown.
                Dim ElevTable As clsTableData
                ElevTable = New clsTableData

                With ElevTable

                    ' Elev_GuyLug is reused so each deadman hardware row is keyed by the same
                    ' adjusted set elevation as the guy lug hardware row.
                    .Cols.AddCol("Guy", "Elev", ValretroUnits.Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Elev_GuyLug, "ENGLISH", Units)
                    .Cols.AddCol("Deadman", "Termination", ValretroUnits.Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, Term_Deadman, "ENGLISH", Units)
                    .Cols.AddCol("Adjustment", "Type", ValretroUnits.Unit_String, HorizontalAlignment.Right, HorizontalAlignment.Center, AdjType, "ENGLISH", Units)
                    .Cols.AddCol("Adjustment", "Size", ValretroUnits.Unit_String, HorizontalAlignment.Right, HorizontalAlignment.Center, AdjSize, "ENGLISH", Units)

                    .Cols.AddCol("Pin", "Dia", ValretroUnits.Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Pin_Dia_DM_Hd, "ENGLISH", Units)
                    .Cols.AddCol("Jaw", "Width", ValretroUnits.Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Jaw_Width_Dm_Hd, "ENGLISH", Units)
                    .Cols.AddCol("Jaw", "Depth", ValretroUnits.Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Jaw_Depth_Gm_Hd, "ENGLISH", Units)

                    .Cols.AddCol("# Rope", "Clips", ValretroUnits.Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, NumClips_DM, "ENGLISH", Units)
                    .Cols.AddCol("Rope", "Turnback", ValretroUnits.Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, TurnbackClips_DM, "ENGLISH", Units)
                    .Cols.AddCol("Clip", "Torque", ValretroUnits.Unit_Moment, HorizontalAlignment.Right, HorizontalAlignment.Center, TorqueClips_DM, "ENGLISH", Units)

                    .SetAll("   Guy Wire Hardware at Deadman", "Guy Wire Hardware at Deadman", "", 4, 90, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, False, True, True, False, HorizontalAlignment.Center, False)

                    .AddNote("If Spelter socket is used then wire rope clip data is not used (values of zero)")
                    .AddNote("Clips are referring to wire rope clips")
                    .AddNote("Pin Dia:  The pin diameter of the hardware attached to the guy lug")
                    .AddNote("Jaw Width: Width of clevis jaw attached to guy lug")
                    .AddNote("Jaw Depth: Distance from pin to crotch of hardeware.")

                End With

                ' Added only when at least one set's end termination is neither empty nor "0".
                If DMPresent = True Then
                    output.AddTable(ElevTable, Nothing)
                    output.AddBlank()
                End If

                ' The lengths table is always added once any guy sets exist. It shares the Elev_Dm
                ' and Set_Num columns with the wire table, so its rows match that table row for
                ' row.
                Dim GL_Table As clsTableData
                GL_Table = New clsTableData

                With GL_Table
                    .Cols.AddCol("Guy", "Elev", ValretroUnits.Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Elev_Dm, "ENGLISH", Units)
                    .Cols.AddCol("Deadman", "Number", ValretroUnits.Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, Set_Num, "ENGLISH", Units)
                    ' Both turnback columns and the adjustment half length come from per-set
                    ' hardware values, so they repeat on every guy row of a non-symmetrical set.
                    .Cols.AddCol("Turnback", "@ Guy Lug", ValretroUnits.Unit_Len_Big, HorizontalAlignment.Left, HorizontalAlignment.Center, GL_Turnback, "ENGLISH", Units)
                    .Cols.AddCol("Turnback", "@ Deadman", ValretroUnits.Unit_Len_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, GL_DM_Turnback, "ENGLISH", Units)
                    .Cols.AddCol("Adjustment", "Half Len", ValretroUnits.Unit_Len_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, GL_AdjHalfLen, "ENGLISH", Units)
                    .Cols.AddCol("Extra", "Length", ValretroUnits.Unit_Len_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, GL_Clips_Extra, "ENGLISH", Units)
                    .Cols.AddCol("Length", "Straight Line", ValretroUnits.Unit_Len_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, GL_Straight, "ENGLISH", Units)
                    .Cols.AddCol("Length", "Pin to Pin", ValretroUnits.Unit_Len_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, GL_PinToPin, "ENGLISH", Units)
                    ' This column shows the Len_Purchased result as returned; the note below
                    ' describes how it is composed from the other columns.
                    .Cols.AddCol("Length", "Purchased", ValretroUnits.Unit_Len_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, GL_Purchased, "ENGLISH", Units)
                    .SetAll("   Guy Wire Lengths", "Guy Wire Lengths", "", 4, 90, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, False, True, True, False, HorizontalAlignment.Center, False)
                    .AddNote("Length Purchaed: (Pin to Pin - Half Len) + (Turnback @ GL + Turnback @ DM + Extra) ")
                    .AddNote("                 length that would be purchased.  If spelters are used then the ")
                    .AddNote("                 lengths go to the spelter pin(s).  ")
                    .AddNote("Pin to Pin:      Length from the pin at the guy lug to the pin at the deadman w/ sag")
                    .AddNote("Straight Length: Ideal straight lenght from Guy Lug Pin to Deadman Pin with no sag.")
                End With
                output.AddTable(GL_Table, Nothing)
                output.AddBlank()
            End If
            ' The collection is returned whether or not any tables were added.
            Return output
        End Function
    End Class

End Module
