' Models a vertical riser stack as a top-down list of tube segments and reports their section
' properties, averages and thermal growth. It also holds the load-case results tied to those
' segments. clsRisElem works out each segment's area, inertia, section moduli and related values,
' either from ideal tube formulas or from a composite rectangle section. clsRisElem_Collection
' places the segments in height order: index 0 is the top, and each segment's bottom is the next
' segment's Elev, with the last segment ending at elevation 0. The collection's averages, lookups
' and output tables all rely on that order. clsLoadCase and clsLoadCase_Collection hold forces,
' restraints and deflections per load case, with clone support.
Imports System.Drawing
Imports System.Windows.Forms
''' <summary>
''' Riser Elements and Load cases
''' </summary>
''' <remarks></remarks>
Public Module Riser_Elements
    ''' <summary>
    ''' AvgOD and AvgThk compare their averaging-type argument with these two strings, so callers
    ''' must pass one of these constants; any other text makes those functions return 0.
    ''' </summary>
    Public Const Avg_WholeStack As String = "Whole Stack"
    Public Const Avg_TopThird As String = "Top Third"
    ''' <summary>
    ''' AvgOD and AvgODRange compare their DiaType argument with these values to choose between a
    ''' segment's OD and its WindOD.
    ''' </summary>
    Public Const DiaType_OD = "OD"
    Public Const DiaType_WindOD = "WindOD"

    ''' <summary>
    ''' One riser segment. The Corroded flag taken by most functions swaps Thk for Thk - CA, so each
    ''' property can be had in both conditions. The Hot flag picks the H or the C material value.
    ''' </summary>
    Public Class clsRisElem
        Property Elev As Double  'Property to correct for Elev_Adj
        ''' <summary>
        ''' OD is in feet: the section formulas below multiply it by 12 to work in inches, and ID
        ''' returns feet. Thk and CA are in inches, which is why ID divides them by 12.
        ''' </summary>
        Property OD As Double
        Property Thk As Double
        Property CA As Double
        Property Dens As Double
        Property FyH As Double
        Property FyC As Double
        Property EH As Double
        Property EC As Double
        Property AlphaH As Double
        Property AlphaC As Double
        Property AllowH As Double
        Property AllowC As Double
        Property TempH As Double
        Property TempC As Double
        Property TempInstall As Double
        Property Press As Double
        Property Circ_Joint_Eff As Double
        Property Long_Joint_Eff As Double
        Property WindOD As Double
        ''' <summary>
        ''' Expansion_Hot and Expansion_Cold are written by
        ''' clsRisElem_Collection.CalcThermalExpansion in inches and zeroed by ClearExpansion.
        ''' </summary>
        Property Expansion_Hot As Double
        Property Expansion_Cold As Double
        Property WindAreas As clsWindArea
        Property Ls As Double
        ''' <summary>
        ''' Leff is read by Slenderness, which divides it by the radius of gyration.
        ''' </summary>
        Property Leff As Double
        Property Lined As Boolean
        Property MatlSpec As String
        Property MembNum As Integer

        Property DiaType As String

        ''' <summary>
        ''' When Use_Composite is True, Area, MomOfInertia and SecMod read these collections in
        ''' place of the ideal tube formulas, and Zplastic uses them to scale its result. One
        ''' collection is used per corrosion state.
        ''' </summary>
        Property Composite_Uncorroded As New clsRectangle_Collection
        Property Composite_Corroded As New clsRectangle_Collection

        Property Use_Composite As Boolean

        ''' <summary>
        ''' Copies each argument into the matching property. Ls, Leff, Lined, MembNum, Use_Composite
        ''' and the two composite sections keep their current values, so callers must set those
        ''' separately.
        ''' </summary>
        Public Sub SetAll(_Elev As Double, _OD As Double, _Thk As Double, _CA As Double, _Dens As Double, _
                           _FyH As Double, _FyC As Double, _EH As Double, _EC As Double, _AlphaH As Double, _
                           _AlphaC As Double, _AllowH As Double, _AllowC As Double, _TempH As Double, _
                           _TempC As Double, _TempInstall As Double, _Press As Double, _Circ_Joint_Eff As Double, _
                           _Long_Joint_Eff As Double, _WindOD As Double, _
                           _WindAreas As clsWindArea, _MatlSpec As String, _DiaType As String)


            Elev = _Elev
            OD = _OD
            Thk = _Thk
            CA = _CA
            Dens = _Dens
            FyH = _FyH
            FyC = _FyC
            EH = _EH
            EC = _EC
            AlphaH = _AlphaH
            AlphaC = _AlphaC
            AllowH = _AllowH
            AllowC = _AllowC
            TempH = _TempH
            TempC = _TempC
            TempInstall = _TempInstall
            Press = _Press
            Circ_Joint_Eff = _Circ_Joint_Eff
            Long_Joint_Eff = _Long_Joint_Eff
            WindOD = _WindOD
            Expansion_Hot = _Expansion_Hot
            Expansion_Cold = _Expansion_Cold
            WindAreas = _WindAreas
            MatlSpec = _MatlSpec
            DiaType = _DiaType


        End Sub

        ''' <summary>
        ''' Builds a new element and copies the scalar properties into it. WindAreas is assigned by
        ''' reference, so the clone and the source share one clsWindArea. DiaType, Use_Composite and
        ''' the composite collections are not copied, so the clone starts with empty composite
        ''' sections, Use_Composite False (ideal formulas) and DiaType Nothing, which makes Dia
        ''' return OD.
        ''' </summary>
        Public Function Clone() As clsRisElem
            Clone = New clsRisElem
            With Clone
                .Elev = Elev
                .OD = OD
                .Thk = Thk
                .CA = CA
                .Dens = Dens
                .FyH = FyH
                .FyC = FyC
                .EH = EH
                .EC = EC
                .AlphaH = AlphaH
                .AlphaC = AlphaC
                .AllowH = AllowH
                .AllowC = AllowC
                .TempH = TempH
                .TempC = TempC
                .TempInstall = TempInstall
                .Press = Press
                .Circ_Joint_Eff = Circ_Joint_Eff
                .Long_Joint_Eff = Long_Joint_Eff
                .WindOD = WindOD
                .Expansion_Hot = Expansion_Hot
                .Expansion_Cold = Expansion_Cold
                .WindAreas = WindAreas
                .Ls = Ls
                .Leff = Leff
                .Lined = Lined
                .MatlSpec = MatlSpec
                .MembNum = MembNum
            End With


        End Function

        ''' <summary>
        ''' Lined starts False; every other property takes its type default until SetAll or a setter
        ''' runs.
        ''' </summary>
        Public Sub New()
            Lined = False
        End Sub

        ''' <summary>
        ''' Returns the inside diameter in feet. Example: OD = 10 ft, Thk = 0.5 in, CA = 0.125 in
        ''' gives 10 - 2*0.375/12 = 9.9375 ft corroded and 10 - 2*0.5/12 = 9.9167 ft uncorroded.
        ''' </summary>
        Public Function ID(Corroded As Boolean) As Double
            Try

                If Corroded Then
                    'Don't need to call FunC since we are only dealing with a Circle.
                    ID = OD - (2 * (Thk - CA) / 12)
                Else
                    ID = OD - (2 * (Thk) / 12)
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Function
        ''' <summary>
        ''' Returns the Diameter which is specified by the user.  Either OD or ID
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Dia() As Double
            ' Compares against the literal "ID", not the module constants. Any other DiaType,
            ' including Nothing, gives OD. ID is always taken uncorroded here.
            If DiaType = "ID" Then
                Return ID(False)
            Else
                Return OD
            End If
        End Function

        ''' <summary>
        ''' Cross-sectional area in square inches. Ideal case: OD = 10 ft gives 120 in, and t = 0.5
        ''' gives pi/4*(120^2 - 119^2) = pi/4*239, about 187.7 in^2.
        ''' </summary>
        Public Function Area(Corroded As Boolean) As Double

            Dim OD_Inch As Double = OD * 12
            Dim t As Double
            Try

                If Corroded Then
                    t = Thk - CA
                Else
                    t = Thk
                End If

                ' With a composite section, t is worked out but not used; the area comes from the
                ' stored section for the corrosion state asked for.
                If Use_Composite Then

                    If Corroded Then

                        Area = Composite_Corroded.Comb_Area

                    Else

                        Area = Composite_Uncorroded.Comb_Area

                    End If

                Else
                    Area = Math.PI / 4 * (OD_Inch ^ 2 - (OD_Inch - 2 * t) ^ 2)
                End If


            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Moment of inertia in in^4. The composite case returns the minimum principal value,
        ''' Comb_Imin.
        ''' </summary>
        Public Function MomOfInertia(Corroded As Boolean) As Double
            Dim OD_Inch As Double = OD * 12
            Dim t As Double
            Try

                If Corroded Then
                    t = Thk - CA
                Else
                    t = Thk
                End If

                If Use_Composite Then

                    If Corroded Then

                        MomOfInertia = Composite_Corroded.Comb_Imin

                    Else

                        MomOfInertia = Composite_Uncorroded.Comb_Imin

                    End If

                Else
                    ' Ideal tube: pi/64*(D^4 - d^4). Example: D = 120 in and d = 119 in give
                    ' pi/64*(207,360,000 - 200,533,921), about 335,075 in^4.
                    MomOfInertia = Math.PI / 64 * (OD_Inch ^ 4 - (OD_Inch - 2 * t) ^ 4)
                End If


            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Elastic section modulus in in^3. A composite section returns its minimum value,
        ''' Comb_Smin.
        ''' </summary>
        Public Function SecMod(Corroded As Boolean) As Double
            Try
                If Use_Composite Then

                    If Corroded Then

                        SecMod = Composite_Corroded.Comb_Smin

                    Else

                        SecMod = Composite_Uncorroded.Comb_Smin

                    End If


                Else
                    ' S = I / c, with c the outer radius in inches (OD*12/2). Example: 335,075 /
                    ' 60 is about 5,585 in^3.
                    SecMod = MomOfInertia(Corroded) / (OD * 12 / 2)
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Corrosion allowance in inches that applies to the state asked for. Zplastic,
        ''' PolarMomofInertia and Thick subtract it from Thk.
        ''' </summary>
        Public Function Corrosion(Corroded As Boolean) As Double
            If Corroded Then
                Corrosion = CA
            Else
                Corrosion = 0
            End If
            Corrosion = Corrosion
        End Function

        Public Function Zplastic(Corroded As Boolean) As Double
            'Not exactly correct equation, I took derivative of Elastic section Modulus.
            Try
                ' Ideal tube plastic modulus (D^3 - d^3)/6 in in^3. Example: (120^3 - 119^3)/6 =
                ' (1,728,000 - 1,685,159)/6, about 7,140 in^3.
                Zplastic = ((12 * OD) ^ 3 - (12 * OD - 2 * (Thk - Corrosion(Corroded))) ^ 3) / 6

                If Use_Composite Then

                    ' For a composite section, the ideal value is scaled by the ratio of the
                    ' composite minimum elastic modulus to the ideal tube elastic modulus.
                    ' Example: composite Smin 6,000 over ideal 5,585 gives a factor of about
                    ' 1.074, so 7,140 becomes about 7,670 in^3.
                    Dim Imin_UC As Double = Math.PI / 64 * ((OD * 12) ^ 4 - (12 * OD - 2 * Thick(Corroded)) ^ 4) 'in^4
                    Dim Ela_Sec_Mod_UC As Double = Imin_UC / (OD * 12 / 2) 'in^3
                    Dim T_Factor_UC As Double = SecMod(Corroded) / Ela_Sec_Mod_UC
                    Zplastic = T_Factor_UC * Zplastic

                End If
            Catch ex As Exception
                Throw ex
            End Try


        End Function

        ''' <summary>
        ''' Returns in inches
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function RadOfGyration(Corroded As Boolean) As Double
            ' r = sqrt(I/A), so composite elements use Comb_Imin and Comb_Area here. Example:
            ' sqrt(335,075 / 187.7) is about 42.3 in.
            RadOfGyration = (MomOfInertia(Corroded) / Area(Corroded)) ^ 0.5
        End Function

        Public Function PolarMomofInertia(Corroded As Boolean) As Double

            ' Polar moment pi/32*(D^4 - d^4), twice the ideal tube I, in in^4. Unlike Area and
            ' MomOfInertia, this has no composite branch.
            PolarMomofInertia = Math.PI / 32 * ((OD * 12) ^ 4 - (OD * 12 - 2 * (Thk - Corrosion(Corroded))) ^ 4)

        End Function

        ''' <summary>
        ''' Return the uniform weight of the ring
        ''' </summary>
        ''' <param name="Corroded">Boolean</param>
        ''' <returns>Return the uniform weight of the ring</returns>
        ''' <remarks></remarks>
        Public Function WtUni(Corroded As Boolean) As Double
            'Return the uniform weight of the ring
            WtUni = Area(Corroded) * Dens * (1 / 144)
        End Function

        ''' <summary>
        ''' Temp, E, Fy and Allow all follow the same rule: Hot = True returns the H property,
        ''' otherwise the C property.
        ''' </summary>
        Public Function Temp(Hot As Boolean) As Double
            If Hot Then
                Temp = TempH
            Else
                Temp = TempC
            End If
        End Function


        ''' <summary>
        ''' OD is formatted through Unit_Elev because it is held in feet, while Thk goes through
        ''' Unit_Len because it is in inches.
        ''' </summary>
        Public Function Desc() As String
            'Return Description of Element
            'ex. - r OD = 198", thk = 3/4"
            Desc = "RISER OD = " & Unit_Elev.SendStrToForm(OD, "ENGLISH", True, False) & ", " & _
                "Thk = " & Unit_Len.SendStrToForm(Thk, "ENGLISH", True, False)
            ' Desc = Desc is a self-assignment that changes nothing.
            Desc = Desc
        End Function

        Public Function E(Hot As Boolean) As Double
            If Hot Then
                E = EH
            Else
                E = EC
            End If

        End Function

        Public Function Fy(Hot As Boolean) As Double

            If Hot Then
                Fy = FyH
            Else
                Fy = FyC
            End If

        End Function

        Public Function Allow(Hot As Boolean) As Double

            If Hot Then
                Allow = AllowH
            Else
                Allow = AllowC
            End If

        End Function

        ''' <summary>
        ''' K scales the effective length, and the default of 1 uses Leff as it stands. The ratio is
        ''' Leff over the radius of gyration in inches for the chosen corrosion state.
        ''' </summary>
        Public Function Slenderness(Corroded As Boolean, Optional K As Double = 1) As Double


            Slenderness = K * Leff / RadOfGyration(Corroded)


        End Function

        ''' <summary>
        ''' Wall thickness in inches after the corrosion allowance, if any. Example: Thk 0.5 and CA
        ''' 0.125 give 0.375 when corroded.
        ''' </summary>
        Public Function Thick(Corroded As Boolean) As Double
            Thick = (Thk - Corrosion(Corroded))
            Thick = Thick
        End Function

    End Class

    ''' <summary>
    ''' Ordered list of segments from top (index 0) to base (last index). No segment stores its own
    ''' bottom: ElBot reads it from the next entry, and the last one ends at 0. Adding or removing
    ''' entries out of elevation order therefore changes every length, average and expansion derived
    ''' here.
    ''' </summary>
    Public Class clsRisElem_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' Elev_Adj is added only to elevations printed by CalcThermalExpansion (the table and the
        ''' restraint note); stored Elev values and every lookup stay unadjusted.
        ''' </summary>
        Public Elev_Adj As Double
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Builds an element through clsRisElem.SetAll and appends it at the end, which becomes the
        ''' lowest position. The A-suffixed arguments fill the C properties (FyC, EC, AlphaC,
        ''' TempC).
        ''' </summary>
        Public Sub Add(_EL As Double, _OD As Double, _Thk As Double, _CA As Double, _Dens As Double, _
                   _Fyh As Double, _FyA As Double, _EH As Double, _EA As Double, _AlphaH As Double, _
                   _AlphaA As Double, _AllowH As Double, _AllowA As Double, _TempH As Double, _
                   _TempA As Double, _TempInstall As Double, _Press As Double, _Circ_Joint_Eff As Double, _
                   _Long_Joint_Eff As Double, _WindOD As Double, _
                   _WindAreas As clsWindArea, _MatlSpec As String, _DiaType As String)

            Dim Inst As New clsRisElem
            Inst.SetAll(_EL, _OD, _Thk, _CA, _Dens, _Fyh, _FyA, _EH, _EA, _AlphaH, _AlphaA, _AllowH, _AllowA, _TempH, _TempA, _TempInstall, _Press, _Circ_Joint_Eff, _Long_Joint_Eff, _WindOD, _WindAreas, _MatlSpec, _DiaType)

            Me.List.Add(Inst)

        End Sub

        Public Sub Add(Inst As clsRisElem)
            Me.List.Add(Inst)
        End Sub

        ''' <summary>
        ''' An out-of-range index only shows a message box and leaves the list as it is; no
        ''' exception reaches the caller.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing only when the list is empty. On a non-empty list, an out-of-range index
        ''' is passed straight to List.Item and fails there.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsRisElem
            Get
                If List.Count > 0 Then
                    Return CType(List.Item(index), clsRisElem)
                Else
                    Return Nothing
                End If
            End Get
        End Property


        ''' <summary>
        ''' Walks the segments top-down and collects one value per segment into parallel lists, so
        ''' each list index is one table row. Composite segments also add a row to a second set of
        ''' lists that feed the numerical-section table. Both tables are appended to the returned
        ''' output after a blank line and a header that names the corrosion state.
        ''' </summary>
        Public Function Output(ByVal Corroded As Boolean, Units As String, ByRef TOC As clsTOC_Collection) As clsOutput_Collection
            Output = New clsOutput_Collection

            Try


                Dim List_El_Top As New ArrayList
                Dim List_El_Bot As New ArrayList
                Dim List_OD As New ArrayList
                Dim List_Thick As New ArrayList
                Dim List_R As New ArrayList
                Dim List_Area As New ArrayList
                Dim List_Zp As New ArrayList
                Dim List_Se As New ArrayList
                Dim List_Ix_Iy As New ArrayList

                Dim List_Composite_Type As New ArrayList

                Dim List_Row As New ArrayList

                Dim List_XC_Composite_UC As New ArrayList
                Dim List_YC_Composite_UC As New ArrayList
                Dim List_Angle_Composite_UC As New ArrayList
                Dim List_Area_Composite_UC As New ArrayList
                Dim List_Imin_Composite_UC As New ArrayList
                Dim List_Imax_Composite_UC As New ArrayList
                Dim List_Smin_Composite_UC As New ArrayList
                Dim List_rmin_Composite_UC As New ArrayList

                ' Running label for composite segments, starting at 1. The same number is written
                ' in the main table's Section Props column and in the first column of the second
                ' table, which ties the two rows together.
                Dim NumComposite As Integer = 1

                For i As Integer = 0 To Me.List.Count - 1

                    Dim Inst As clsRisElem = List.Item(i)

                    With Inst
                        List_El_Top.Add(.Elev)
                        List_El_Bot.Add(ElBot(Inst))
                        ' OD is converted to inches here so that it matches the Unit_Len column;
                        ' elevations stay in feet for the Unit_Elev2 columns.
                        List_OD.Add(.OD * 12)
                        List_Thick.Add(.Thick(Corroded))
                        List_R.Add(.RadOfGyration(Corroded))
                        List_Area.Add(.Area(Corroded))
                        List_Zp.Add(.Zplastic(Corroded))
                        List_Se.Add(.SecMod(Corroded))
                        List_Ix_Iy.Add(.MomOfInertia(Corroded))

                        If .Use_Composite Then

                            List_Composite_Type.Add(NumComposite.ToString)

                            ' Analyze runs on the copy returned by Clone, not on the element's own
                            ' composite collection. The value from New is replaced at once by the
                            ' clone.
                            Dim CompInst As New clsRectangle_Collection
                            If Corroded Then

                                CompInst = .Composite_Corroded.Clone

                            Else
                                CompInst = .Composite_Uncorroded.Clone
                            End If

                            CompInst.Analyze()

                            List_Row.Add(NumComposite)
                            List_XC_Composite_UC.Add(Val(CompInst.Comb_Xc))
                            List_YC_Composite_UC.Add(Val(CompInst.Comb_Yc))
                            List_Angle_Composite_UC.Add(Val(CompInst.Comb_Princ_Angle))
                            List_Area_Composite_UC.Add(Val(CompInst.Comb_Area))
                            List_Imin_Composite_UC.Add(Val(CompInst.Comb_Imin))
                            List_Imax_Composite_UC.Add(Val(CompInst.Comb_Imax))
                            List_Smin_Composite_UC.Add(Val(CompInst.Comb_Smin))
                            List_rmin_Composite_UC.Add(Val(CompInst.Comb_rmin))

                            CompInst = Nothing

                            NumComposite = NumComposite + 1

                        Else
                            ' Non-composite rows show "Ideal", meaning their values came from the
                            ' closed-form tube formulas.
                            List_Composite_Type.Add("Ideal")
                        End If


                    End With


                Next

                'Fill the data in  Table Object.
                Dim Option_Corroded As String

                If Corroded Then
                    Option_Corroded = "Corroded"
                Else
                    Option_Corroded = "Uncorroded"
                End If

                Dim Table_Segment As New clsTableData

                Output.AddBlank()
                Dim UnitStr As String

                UnitStr = Unit_Elev.UnitStr(Units)


                With Table_Segment


                    .Cols.AddCol("Top", "Elev", Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, List_El_Top, "ENGLISH", Units)
                    .Cols.AddCol("Bot", "Elev", Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, List_El_Bot, "ENGLISH", Units)
                    .Cols.AddCol("Outer", "Diameter", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, List_OD, "ENGLISH", Units)
                    .Cols.AddCol("Thick", "", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Thick, "ENGLISH", Units)
                    .Cols.AddCol("Rad of", "Gyration", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, List_R, "ENGLISH", Units)
                    .Cols.AddCol("Area", "", Unit_Len_2, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Area, "ENGLISH", Units)
                    .Cols.AddCol("Plastic", "Sec Mod", Unit_Len_3, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Zp, "ENGLISH", Units)
                    .Cols.AddCol("Elastic", "Sec Mod", Unit_Len_3, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Se, "ENGLISH", Units)
                    .Cols.AddCol("Mom of", "Inertia", Unit_Len_4, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Ix_Iy, "ENGLISH", Units)
                    .Cols.AddCol("Section", "Props", Unit_String, HorizontalAlignment.Center, HorizontalAlignment.Center, List_Composite_Type, "ENGLISH", Units)


                    ' Table layout and fonts are set after all columns are added; the meaning of
                    ' each positional argument is defined by clsTableData.SetAll.
                    .SetAll("    ", "", "", 4, 85, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, False, False, True, False, HorizontalAlignment.Left, False)

                    .AddNote("Section Props - If a number is shown, then the section contains something unusual")
                    .AddNote("                (Breech, nozzle, stiffeners, etc..) and so the propoerties were ")
                    .AddNote("                calculated using numerical methods.")
                    .AddNote("              - 'Ideal' indicates the properties calculated using ideal equations")


                End With

                Output.AddHdr("Section Properties", "Section Properties", "Properties calculated based upon " & Option_Corroded & " stack", "NEUTRAL", HorizontalAlignment.Center, Nothing, 12, FontStyle.Bold)
                Output.AddTable(Table_Segment, Nothing)


                '-----PLATES------
                If List_Row.Count > 0 Then
                    ' The numerical-section table is built only when at least one segment used a
                    ' composite section, since List_Row gains an entry only in that branch.
                    Dim Table_Plate As New clsTableData

                    With Table_Plate
                        .Cols.AddCol("Section", "Props", Unit_String, HorizontalAlignment.Center, HorizontalAlignment.Center, List_Row, "ENGLISH", Units)

                        .Cols.AddCol("Principal", "Axis", Unit_Deg, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Angle_Composite_UC, "ENGLISH", Units)
                        .Cols.AddCol("Centroid", "Xc", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, List_XC_Composite_UC, "ENGLISH", Units)
                        .Cols.AddCol("Centroid", "Yc", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, List_YC_Composite_UC, "ENGLISH", Units)
                        .Cols.AddCol("Area", "", Unit_Len_2, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Area_Composite_UC, "ENGLISH", Units)
                        .Cols.AddCol("Minimum", "Mom of Iner", Unit_Len_4, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Imin_Composite_UC, "ENGLISH", Units)
                        .Cols.AddCol("Maximum", "Mom of Iner", Unit_Len_4, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Imax_Composite_UC, "ENGLISH", Units)
                        .Cols.AddCol("Min Elas", "Sec Mod", Unit_Len_3, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Smin_Composite_UC, "ENGLISH", Units)
                        .Cols.AddCol("Minimum", "Rad of Gyr", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, List_rmin_Composite_UC, "ENGLISH", Units)

                        .SetAll("    ", "Section Propoerties calculated using Numerical Methods", _
                                "These sections contains unusual geometry (Nozzles, breech, stiffeners, etc..)", _
                                4, 85, _
                                ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, False, True, True, False, _
                                HorizontalAlignment.Center, False)

                    End With

                    Output.AddTable(Table_Plate, Nothing)
                    Output.AddBlank()
                End If

                Return Output

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Zeros the stored expansions on every segment. CalcThermalExpansion calls this first, so
        ''' the values are already cleared even if it then stops because of duplicate restraints.
        ''' </summary>
        Public Sub ClearExpansion()

            For i As Integer = 0 To Me.List.Count - 1

                Dim Inst As clsRisElem = List.Item(i)
                Inst.Expansion_Cold = 0
                Inst.Expansion_Hot = 0

            Next

        End Sub

        ''' <summary>
        ''' Remove any excess capacity from a list after deleting items from that list.  This is common
        '''  after completing any function that will add items the list.  'Trim the array to the appropriate size.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub TrimExcess()
            ' Shrinks the inner list's capacity to its current count; the items themselves are not
            ' affected.
            Capacity = Count
        End Sub

        ''' <summary>
        ''' Return index of the first  found which matches with ElevTop.  If the index at the end is reached 
        ''' and no match is found, then the last index is returned.
        ''' </summary>
        ''' <param name="Elev">Elevation to match row with </param>
        ''' <returns>Integer - Index</returns>
        ''' <remarks></remarks>
        Public Function FindIndex(ByVal Elev As Double) As Integer
            ' NaN maps to index 0. Otherwise the first segment whose top matches within ElevMatch
            ' tolerance wins, and no match gives the last (base) index. Example: tops 100, 60, 20
            ' and Elev 60 give 1, while Elev 55 gives 2.
            Try
                'If double is NaN, then go ahead and pass it on for the Old index.
                If Double.IsNaN(Elev) Then Return 0

                For i As Integer = 0 To Me.List.Count - 1

                    Dim Inst As clsRisElem = List.Item(i)

                    'Since LC.Elevations are doubles, need to use ElevMatch function which compares the single precision.
                    If ElevMatch(Inst.Elev, Elev) Then Return i

                Next
                'made it all the way through, then item at index of the ElevBot was not found, and so return
                'the last element in the array which is the riser base.
                Return Me.List.Count - 1
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns the segment whose top equals ElevTop, or the base segment when ElevTop is at
        ''' elevation 0; any other miss returns Nothing.
        ''' </summary>
        Public Function FindElem(ByVal ElevTop As Double) As clsRisElem
            'Added 9.23.10 to replace FindIndex_ElevTop
            'Returns the index of the RowInst whose Top Ovalizer is at the ElevTop specified.
            'ASSUMPTION - Assumed that BOE is at index 0; otherwise, this function won't work
            'properly.

            'Just added this routine so can use ElevTop to find the index for mapping

            Try
                For i As Integer = 0 To Me.List.Count - 1

                    Dim Inst As clsRisElem = List.Item(i)
                    ' Snapping ElevTop to the stored Elev lets the exact comparison on the next
                    ' line succeed for values that differ only within ElevMatch tolerance.
                    If ElevMatch(Inst.Elev, ElevTop) Then ElevTop = Inst.Elev
                    If Inst.Elev = ElevTop Then
                        Return Inst
                    ElseIf i = Me.List.Count - 1 And ElevMatch(ElevTop, 0) Then
                        Return Inst
                    End If

                Next

                ' Reached only when nothing matched inside the loop, so this uses an exact zero
                ' test.
                If ElevTop = 0 Then
                    Return List.Item(List.Count - 1)
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Matches on the computed bottom elevation instead of the stored top. The base segment's
        ''' bottom is 0, so ElevBot = 0 finds it.
        ''' </summary>
        Public Function FindElem_ElBot(ByVal ElevBot As Double) As clsRisElem
            'Added 9.23.10 to replace FindIndex_ElevBot

            Try
                For i As Integer = 0 To Me.List.Count - 1

                    Dim Inst As clsRisElem = List.Item(i)
                    Dim rr_ElBot As Double = ElBot(Inst)

                    If ElevMatch(rr_ElBot, ElevBot) Then Return Inst

                Next

                Return Nothing

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Returns TempH of the segment whose bottom matches ElevBot, or 0 when none does. A real
        ''' hot temperature of 0 looks the same as a miss.
        ''' </summary>
        Function GetTemperatureHot(ByVal ElevBot As Double) As Double

            Try
                For i As Integer = 0 To Me.List.Count - 1

                    Dim Inst As clsRisElem = List.Item(i)
                    Dim rr_ElBot As Double = ElBot(Inst)

                    If ElevMatch(rr_ElBot, ElevBot) Then Return Inst.TempH

                Next

                Return 0
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Same bottom-elevation match as GetTemperatureHot, returning the material spec, or
        ''' Nothing when no segment matches.
        ''' </summary>
        Function GetMaterial(ByVal ElevBot As Double) As String
            Try
                For i As Integer = 0 To Me.List.Count - 1

                    Dim Inst As clsRisElem = List.Item(i)
                    Dim rr_ElBot As Double = ElBot(Inst)

                    If ElevMatch(rr_ElBot, ElevBot) Then Return Inst.MatlSpec

                Next

                Return Nothing

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Bottom elevation of a segment, taken as the top of the entry below it. Example: tops
        ''' 100, 60, 20 give bottoms 60, 20 and 0. The last entry returns 0.
        ''' </summary>
        Function ElBot(RisElem As clsRisElem) As Double
            Try
                Dim Inst1 As clsRisElem = List.Item(0)
                ' Fallback when RisElem is not in the list: the top segment's elevation is
                ' returned. Item 0 is read before the loop, so an empty list fails here.
                Dim ElBase As Double = Inst1.Elev

                For i As Integer = 0 To Me.List.Count - 1

                    Dim Inst As clsRisElem = List.Item(i)
                    ' clsRisElem does not override Equals, so this is reference equality. A clone
                    ' of a listed element will not match and falls through to ElBase.
                    If RisElem.Equals(Inst) Then
                        If i < Me.List.Count - 1 Then
                            Dim IstBelow As clsRisElem = List.Item(i + 1)
                            ElBot = IstBelow.Elev
                            Exit Function
                        Else
                            Return 0
                        End If
                    End If

                Next

                'made it through loop, and so didn't find index match.  Return the Top Elevation of the Base

                Return ElBase

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' OD in feet of the last entry, the base segment.
        ''' </summary>
        Function ODBot() As Double
            Try
                Dim Inst1 As clsRisElem = List.Item(Count - 1)

                Return Inst1.OD
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Index = Count is allowed and returns the base segment's bottom (0). Larger indexes also
        ''' return 0. Example: three segments, El(3) = 0.
        ''' </summary>
        Function El(Index As Integer) As Double
            Try

                If Index <= Me.List.Count - 1 Then
                    Dim Inst As clsRisElem = List.Item(Index)
                    Return Inst.Elev
                ElseIf Index = List.Count Then
                    Return ElBot(List.Item(List.Count - 1))
                Else

                    Return 0
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' No range check here; the index goes straight to List.Item.
        ''' </summary>
        Function OD(Index As Integer) As Double
            Try

                Dim Inst As clsRisElem = List.Item(Index)
                Return Inst.OD

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Segment height in feet as top minus computed bottom. Example: tops 100 and 60 give the
        ''' upper segment a length of 40.
        ''' </summary>
        Public Function RisLen(RisElem As clsRisElem) As Double
            RisLen = RisElem.Elev - ElBot(RisElem)
            RisLen = RisLen
        End Function

        ''' <summary>
        ''' Index-based length with the same rule: the last segment runs down to 0, and other
        ''' segments end at the next segment's Elev.
        ''' </summary>
        Public Function RisLen(Index As Integer) As Double
            Try
                Dim ElBotInst As Double

                If Index < Me.List.Count - 1 Then
                    ElBotInst = El(Index + 1)
                Else
                    ElBotInst = 0
                End If
                RisLen = El(Index) - ElBotInst
                RisLen = RisLen
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Looks up the segment one position higher in the list, not an elevation above a point.
        ''' </summary>
        Public Function ElAbove(RisElem As clsRisElem) As Double
            'This function returns the elevation above the RisElem specified.
            'If RisElem is at top, then Elevation of 0 is returnedd
            'If RisELem is not in array Then 0 is returned.
            Try
                For i As Integer = 0 To Me.List.Count - 1

                    Dim Inst As clsRisElem = List.Item(i)

                    If RisElem.Equals(Inst) Then
                        If i > 0 Then
                            Dim InstAbove As clsRisElem = List.Item(i - 1)
                            ElAbove = InstAbove.Elev
                            Exit Function
                        Else
                            Return 0
                        End If
                    End If

                Next

                Return 0

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Length-weighted mean diameter in feet. Whole Stack uses every segment: tops 100 (OD 8)
        ''' and 60 (OD 10) give (8*40 + 10*60)/100 = 9.2. Whole Stack treats any DiaType other than
        ''' DiaType_OD as WindOD, while Top Third assigns a value only for the two constants.
        ''' </summary>
        Function AvgOD(AvgDia_Type As String, DiaType As String) As Double
            Try

                Dim Sum_OD As Double = 0
                Dim Denom As Double = 0
                Dim OD_Inst As Double

                If AvgDia_Type = Avg_WholeStack Then

                    For Each Inst As clsRisElem In List

                        If DiaType = DiaType_OD Then
                            OD_Inst = Inst.OD
                        Else
                            OD_Inst = Inst.WindOD
                        End If

                        Dim Length As Double = RisLen(Inst)

                        Sum_OD = Sum_OD + OD_Inst * Length
                        Denom = Denom + Length
                    Next

                    ' An empty list leaves Denom at 0, so 0/0 yields NaN rather than an exception.
                    AvgOD = Sum_OD / Denom

                ElseIf AvgDia_Type = Avg_TopThird Then

                    '2/3 of stack height
                    Dim Elev_2_3 As Double = ((2 * StackHt()) / 3)
                    Dim Length As Double

                    ' Top Third covers the part above 2/3 of the stack height, walking down from
                    ' the top. Example: StackHt 90 gives 60, and segments 90-70 (OD 8) and 70-0
                    ' (OD 10) give (8*20 + 10*10)/30, about 8.67.
                    For i As Integer = 0 To Me.List.Count - 1

                        Dim Inst As clsRisElem = List.Item(i)
                        Dim Elev_Top As Double = Inst.Elev
                        Dim Elev_Bot As Double = ElBot(Inst)
                        Length = 0

                        If DiaType = DiaType_OD Then
                            OD_Inst = Inst.OD
                        ElseIf DiaType = DiaType_WindOD Then
                            OD_Inst = Inst.WindOD
                        End If

                        ' The segment that straddles the 2/3 elevation adds only its part above
                        ' that level. The loop then stops, because every segment below lies wholly
                        ' in the lower two thirds.
                        If Elev_Top > Elev_2_3 And Elev_Bot <= Elev_2_3 Then
                            Length = Elev_Top - Elev_2_3
                            Sum_OD = Sum_OD + Length * OD_Inst
                            Denom = Denom + Length
                            'We found top elem, now need to get out of loop.
                            Exit For
                        Else
                            Length = RisLen(Inst)
                            Sum_OD = Sum_OD + Length * OD_Inst
                            Denom = Denom + Length
                        End If

                    Next

                    AvgOD = Sum_OD / Denom
                Else
                    Return 0
                End If
                AvgOD = AvgOD
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Length-weighted mean wall thickness in inches, with the same Whole Stack and Top Third
        ''' rules as AvgOD, using Thick(Corroded) for each segment.
        ''' </summary>
        Public Function AvgThk(Avg_Type As String, Corroded As Boolean) As Double
            Try

                Dim Sum_Thk As Double = 0
                Dim Denom As Double = 0
                If Avg_Type = Avg_WholeStack Then
                    For Each Inst As clsRisElem In List
                        Dim Length As Double = RisLen(Inst)
                        Dim Thk As Double = Inst.Thick(Corroded)
                        Sum_Thk = Sum_Thk + Thk * Length
                        Denom = Denom + Length
                    Next

                    AvgThk = Sum_Thk / Denom

                ElseIf Avg_Type = Avg_TopThird Then

                    '2/3 of stack height
                    Dim Elev_2_3 As Double = ((2 * StackHt()) / 3)
                    Dim Length As Double

                    For i As Integer = 0 To Me.List.Count - 1

                        Dim Inst As clsRisElem = List.Item(i)
                        Dim Elev_Top As Double = Inst.Elev
                        Dim Elev_Bot As Double = ElBot(Inst)
                        Length = 0
                        Dim Thk As Double = Inst.Thick(Corroded)

                        If Elev_Top > Elev_2_3 And Elev_Bot <= Elev_2_3 Then
                            Length = Elev_Top - Elev_2_3
                            Sum_Thk = Sum_Thk + Length * Thk
                            Denom = Denom + Length
                            'We found top elem, now need to get out of loop.
                            Exit For
                        Else
                            Length = RisLen(Inst)
                            Sum_Thk = Sum_Thk + Length * Thk
                            Denom = Denom + Length
                        End If

                    Next

                    AvgThk = Sum_Thk / Denom
                Else
                    Return 0
                End If
                AvgThk = AvgThk

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns the OD or WindOD of the segment whose range (bottom, top] contains Elev, or 0
        ''' when none does. Example: tops 100 and 60 with Elev 60 return the lower segment, because
        ''' the upper one excludes its bottom.
        ''' </summary>
        Public Function Find_OD(ByVal Elev As Double, UseWindOD As Boolean) As Double
            'Given elevation, return the OD at the location specified at the Elevation
            Try
                For Each Inst As clsRisElem In List
                    Dim Elev_Top As Double = Inst.Elev
                    Dim Elev_Bot As Double = ElBot(Inst)

                    'Fix Elevation if needed to make sure that it is within range.
                    If ElevMatch(Elev, Elev_Top) Then Elev = Elev_Top
                    ' Snapping to the stored top or bottom first keeps values that are off by
                    ' rounding from falling just outside both ranges.
                    If ElevMatch(Elev, Elev_Bot) Then Elev = Elev_Bot

                    If Elev <= Elev_Top And Elev > Elev_Bot Then
                        'Found the Elem we needed, not set OD value.
                        If UseWindOD Then
                            Find_OD = Inst.WindOD
                        Else
                            Find_OD = Inst.OD
                        End If
                        Exit For
                    End If
                Next

                Return Find_OD

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function AvgODRange(ytop As Double, ybot As Double, DiaType As String) As Double
            'Given elevation range of stack, return the average OD.
            'if there is a transition between elems, have to break it down.

            Dim listOD As New ArrayList
            ' listOD and listHt are parallel: entry k holds the diameter that applies from height
            ' k down to height k+1.
            Dim listHt As New ArrayList

            Dim SumOMer As Double
            Dim TotalHt As Double

            Try
                'Add the Top elevation first,
                listOD.Add(Find_OD(ytop, DiaType = DiaType_WindOD))
                listHt.Add(ytop)

                'NOTE - adjustment added 10/24/06 to adjust for the case where OD = OD and Elev is the same.
                For Each Inst As clsRisElem In List
                    Dim Elev_Top As Double = Inst.Elev
                    Dim Elev_Bot As Double = ElBot(Inst)

                    If ElevMatch(ytop, Elev_Top) Then ytop = Elev_Top
                    If ElevMatch(ytop, Elev_Bot) Then ytop = Elev_Bot
                    If ElevMatch(ybot, Elev_Top) Then ybot = Elev_Top
                    If ElevMatch(ybot, Elev_Bot) Then ybot = Elev_Bot

                    ' Every segment top strictly between the range ends starts a new interval at
                    ' that top, using that segment's diameter.
                    If Elev_Top < ytop And Elev_Top > ybot Then
                        If DiaType = DiaType_WindOD Then
                            listOD.Add(Inst.WindOD)
                        Else
                            listOD.Add(Inst.OD)
                        End If
                        listHt.Add(Elev_Top)
                    End If
                Next

                'Add the last one, which is the bottom elevation of the stack,
                listOD.Add(Find_OD(ybot, True))
                ' The bottom height closes the last interval. The diameter appended with it is
                ' never multiplied, because each interval uses the diameter at its upper end.
                listHt.Add(ybot)

                TotalHt = ytop - ybot

                ' Sums diameter times interval height and then divides by the whole span. Example:
                ' ytop 80, ybot 40, tops 100 (OD 8) and 60 (OD 10) give (8*20 + 10*20)/40 = 9.
                For i As Integer = 1 To listOD.Count - 1
                    Dim RR1 As Double = CDbl(listOD(i - 1))
                    Dim RR2 As Double = CDbl(listHt(i - 1) - listHt(i))
                    SumOMer += RR1 * RR2
                Next

                AvgODRange = SumOMer / TotalHt
                AvgODRange = AvgODRange

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Highest top elevation in the list. The running value starts at 0, so a stack lying
        ''' wholly below 0 reports 0.
        ''' </summary>
        Public Function StackHt() As Double

            Try
                Dim Elev_Top As Double = 0
                For Each Inst As clsRisElem In List
                    If Inst.Elev > Elev_Top Then Elev_Top = Inst.Elev
                Next

                Return Elev_Top
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Picks a segment whose top matches its own computed bottom, which is a zero-length entry
        ''' such as a last segment at elevation 0. The last match wins, and 0 is returned when there
        ''' is none.
        ''' </summary>
        Public Function BaseOD() As Double

            Try
                Dim ODBase As Double = 0
                'Get the base Inst of the support members.

                For Each Inst As clsRisElem In List
                    If ElevMatch(Inst.Elev, ElBot(Inst)) Then ODBase = Inst.OD
                Next
                Return ODBase
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' OD of the first segment whose top matches StackHt, or 0 when none does. StackHt is
        ''' recomputed on every pass.
        ''' </summary>
        Public Function TopOD() As Double
            Try
                For Each Inst As clsRisElem In List
                    If ElevMatch(Inst.Elev, StackHt()) Then
                        TopOD = Inst.OD
                        Exit Function
                    End If
                Next

                Return TopOD

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Unlike TopOD, this keeps looping, so the last segment matching the stack height supplies
        ''' the WindOD.
        ''' </summary>
        Public Function TopWindOD() As Double
            Try
                TopWindOD = 0
                For Each Inst As clsRisElem In List
                    If ElevMatch(Inst.Elev, StackHt()) Then
                        TopWindOD = Inst.WindOD
                    End If
                Next

                Return TopWindOD
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Thick(Index As Integer, Corroded As Boolean) As Double
            ' List(Index) returns Object, so Thick is resolved by late binding on the clsRisElem
            ' at that position.
            Return List(Index).Thick(Corroded)
        End Function

        ''' <summary>
        ''' Delete all Instances from the array that have an OD and Thk of zero.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Delete_Zeros()
            Try
                For i As Integer = 0 To Me.List.Count - 1
                    ' The For bound was fixed at the start and does not shrink as items are
                    ' removed, so this guard stops the loop once i passes the current count.
                    If i > Me.List.Count - 1 Then Exit For
                    Dim Inst As clsRisElem = List.Item(i)

                    If Inst.OD = 0 And Inst.Thk = 0 Then
                        List.RemoveAt(i)
                        ' Setting i to -1 below makes Next resume at 0, so the scan starts again
                        ' from the top after each removal.
                        If List.Count = 0 Then Exit Sub
                        'Starting loop over since removing item could potentially
                        'Upset the order and so need to re-evaluate the entire array again.
                        'This is just safe..
                        i = -1
                    End If

                Next

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Calculate the thermal expansion of each of the risers each element.  Current temperatures as well as
        ''' installation temperature can be provided.
        ''' </summary>
        ''' <param name="RisSupports">RisSupports - for finding index of element whose Top elevation 
        ''' matches the elevation of the FY restraint.</param>
        ''' <param name="InstallTemp">Installation Temperature</param>
        ''' <param name="Units">Output Units</param>
        ''' <param name="TOC">Table of Contents</param>
        ''' <returns>clsOutput_Collection with the Output Summaries</returns>
        ''' <remarks></remarks>
        Public Function CalcThermalExpansion(RisSupports As clsSupport_Collection, InstallTemp As Double, Units As String, ByRef TOC As clsTOC_Collection) As clsOutput_Collection
            ' Works out each segment's vertical growth relative to the single support with Fy = 1
            ' and stores it on the segments. It then returns a table of elevations, temperatures
            ' and expansions. With no such support, Elev_Fy stays 0 and growth is measured from
            ' elevation 0.
            CalcThermalExpansion = New clsOutput_Collection
            Try

                ClearExpansion() 'Clear the existing expansion

                Dim Count As Integer
                Count = 0

                'Storing elevation for restraint in the FY direction.
                Dim Elev_Fy As Single

                ' Counts supports restrained in Y. The last one found sets Elev_Fy, which is
                ' stored as Single, so ElevMatch is used later when comparing it against Double
                ' elevations.
                For i As Integer = 0 To RisSupports.Count - 1
                    Dim Inst As clsSupport = RisSupports(i)
                    If Inst.Fy = 1 Then
                        Count = Count + 1
                        Elev_Fy = Inst.Elev
                    End If
                Next

                'Throw and error if there is more than one restraint.
                If Count > 1 Then
                    ' With two or more Y restraints the user is warned and Nothing is returned;
                    ' expansions have already been cleared.
                    MsgBox("Error, there is more than one restraint in the FY direction.  This will be a problem for thermal expansion and must be corrected.  Please go to the 'Geometry' 'Boundary Condition' screen to correct.")
                    Return Nothing

                End If

                'Index for which riser should be used.
                Dim IndexFy As Integer

                Dim List_El_Seg As New ArrayList
                Dim List_Temp_Seg_Hot As New ArrayList
                Dim List_Temp_Seg_Cold As New ArrayList

                Dim List_Expansion_Hot As New ArrayList
                Dim List_Expansion_Cold As New ArrayList
                Dim List_InstallTemp As New ArrayList

                'Just added this routine so can use ElevTop to find the index for mapping
                IndexFy = FindIndex(Elev_Fy)

                'Start the loop through the array of RiserElements
                For i As Integer = 0 To List.Count - 1

                    ' For the segment at position i, its expansion is the sum over every segment
                    ' whose top is above the restraint and at or below segment i's top. Segments
                    ' lying wholly below the restraint therefore stay at 0.
                    Dim Inst As clsRisElem = List.Item(i)

                    'ElTop and ElBot - This will be segment specific for each segment, and so I am puting the values in a table.
                    Dim Elevs_DeltaT As Double = Inst.Elev
                    Dim Elevs_DeltaT_Bot As Double = ElBot(Inst)
                    Dim Sum_ExpansionHot As Double = 0
                    Dim Sum_ExpansionCold As Double = 0

                    For j As Integer = 0 To List.Count - 1

                        Dim Inst2 As clsRisElem = List.Item(j)
                        Dim El_Top As Double = Inst2.Elev
                        Dim El_Bot As Double = ElBot(Inst2)
                        Dim Delta_El As Double = El_Top - El_Bot

                        ' Growth is alpha*(T - InstallTemp)*length, with length in feet and *12
                        ' giving inches. Example: alpha 6.5e-6, TempH 500, install 70 and a 20 ft
                        ' segment give 6.5e-6*430*240, about 0.671 in.
                        If El_Top > Elev_Fy And Elevs_DeltaT >= El_Top Then
                            'Segment is beyond the FY.  Lets make sure we want to change the elevation.
                            Sum_ExpansionHot = Sum_ExpansionHot + Inst2.AlphaH * (Inst2.TempH - InstallTemp) * Delta_El * 12
                            Sum_ExpansionCold = Sum_ExpansionCold + Inst2.AlphaC * (Inst2.TempC - InstallTemp) * Delta_El * 12
                        End If
                    Next

                    'Store in the individual Instance.
                    With Inst
                        .Expansion_Hot = Sum_ExpansionHot
                        .Expansion_Cold = Sum_ExpansionCold
                        .TempInstall = InstallTemp
                    End With

                    'Updating array with loads to be put into the Grid
                    List_El_Seg.Add(Inst.Elev + Elev_Adj)
                    List_Temp_Seg_Hot.Add(Inst.TempH)
                    List_Temp_Seg_Cold.Add(Inst.TempC)
                    List_Expansion_Hot.Add(Inst.Expansion_Hot)
                    List_Expansion_Cold.Add(Inst.Expansion_Cold)
                    List_InstallTemp.Add(InstallTemp)

                Next


                '----Fill the data in  Table Object.
                Dim Table_Expan As New clsTableData

                With Table_Expan
                    .Cols.AddCol("Elev", "", Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, List_El_Seg, "ENGLISH", Units)
                    .Cols.AddCol("Installation", "Temperature", Unit_Temperature, HorizontalAlignment.Right, HorizontalAlignment.Center, List_InstallTemp, "ENGLISH", Units)
                    .Cols.AddCol("Hot", "Temperature", Unit_Temperature, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Temp_Seg_Hot, "ENGLISH", Units)
                    .Cols.AddCol("Hot", "Expansion", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Expansion_Hot, "ENGLISH", Units)
                    .Cols.AddCol("Cold", "Temperature", Unit_Temperature, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Temp_Seg_Cold, "ENGLISH", Units)
                    .Cols.AddCol("Cold", "Expansion", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Expansion_Cold, "ENGLISH", Units)

                    .SetAll("    ", "", "", 4, 85, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, False, False, True, True, HorizontalAlignment.Left, False)

                    .AddNote("Elevation for Y restraint          = " & Unit_Elev.SendStrToForm(Elev_Fy + Elev_Adj, Units, True, False))

                End With

                CalcThermalExpansion.AddBlank()
                CalcThermalExpansion.AddHdr("Thermal Expansion", "Thermal Expansion of Stack", _
                                            "+ values are in the +Y (up) direction and - values are in the -Y (Down)", "NEUTRAL", HorizontalAlignment.Center, Nothing, 12, FontStyle.Bold)

                CalcThermalExpansion.AddTable(Table_Expan, Nothing)
                CalcThermalExpansion.AddBlank()
                Return CalcThermalExpansion

            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Returns the lists in the form of arraylists.  This routine is primarily used for filling the Grid Controls
        ''' The lists need to be a certain length before data can be added to the list.  We want to initialize
        ''' the list to the length of List_INS.Count
        ''' </summary>
        ''' <param name="List_EL"></param>
        ''' <param name="List_Thk"></param>
        ''' <param name="List_CA"></param>
        ''' <param name="List_FyH"></param>
        ''' <param name="List_FyA"></param>
        ''' <param name="List_EH"></param>
        ''' <param name="List_EA"></param>
        ''' <param name="List_AlphaH"></param>
        ''' <param name="List_AlphaA"></param>
        ''' <param name="List_TempH"></param>
        ''' <param name="List_TempA"></param>
        ''' <param name="List_Press"></param>
        ''' <param name="List_CJE"></param>
        ''' <param name="List_LJE"></param>
        ''' <remarks></remarks>
        Public Sub Convert_To_Arraylist(ByRef List_EL As ArrayList, _
                                        ByRef List_Thk As ArrayList, _
                                        ByRef List_CA As ArrayList, _
                                        ByRef List_FyH As ArrayList, _
                                        ByRef List_FyA As ArrayList, _
                                        ByRef List_EH As ArrayList, _
                                        ByRef List_EA As ArrayList, _
                                        ByRef List_AlphaH As ArrayList, _
                                        ByRef List_AlphaA As ArrayList, _
                                        ByRef List_TempH As ArrayList, _
                                        ByRef List_TempA As ArrayList, _
                                        ByRef List_Press As ArrayList, _
                                        ByRef List_CJE As ArrayList, _
                                        ByRef List_LJE As ArrayList)
            ' Clears every list first, so the caller's lists end up with exactly one entry per
            ' segment, top-down. The A-suffixed lists receive the C properties.
            List_EL.Clear()
            List_Thk.Clear()
            List_CA.Clear()
            List_FyH.Clear()
            List_FyA.Clear()
            List_EH.Clear()
            List_EA.Clear()
            List_AlphaH.Clear()
            List_AlphaA.Clear()
            List_TempH.Clear()
            List_TempA.Clear()
            List_Press.Clear()
            List_CJE.Clear()
            List_LJE.Clear()

            Try

                For i As Integer = 0 To Me.List.Count - 1

                    Dim Inst As clsRisElem = List.Item(i)

                    With Inst

                        Dim EL As Double = .Elev
                        Dim Thk As Double = .Thk
                        Dim CA As Double = .CA
                        Dim FyH As Double = .FyH
                        Dim FyA As Double = .FyC
                        Dim EH As Double = .EH
                        Dim EA As Double = .EC
                        Dim AlphaH As Double = .AlphaH
                        Dim AlphaA As Double = .AlphaC
                        Dim TempH As Double = .TempH
                        Dim TempA As Double = .TempC
                        Dim Press As Double = .Press
                        Dim CJE As Double = .Circ_Joint_Eff
                        Dim LJE As Double = .Long_Joint_Eff

                        List_EL.Add(EL)
                        List_Thk.Add(Thk)
                        List_CA.Add(CA)
                        List_FyH.Add(FyH)
                        List_FyA.Add(FyA)
                        List_EH.Add(EH)
                        List_EA.Add(EA)
                        List_AlphaH.Add(AlphaH)
                        List_AlphaA.Add(AlphaA)
                        List_TempH.Add(TempH)
                        List_TempA.Add(TempA)
                        List_Press.Add(Press)
                        List_CJE.Add(CJE)
                        List_LJE.Add(LJE)

                    End With

                Next
            Catch ex As Exception
                Throw ex
            End Try

        End Sub


        ''' <summary>
        ''' Opens the file for input, seeks to position 1 (VB file positions are 1-based) and closes
        ''' it again without reading a record.
        ''' </summary>
        Public Sub FileIO_v5295(ByVal filename As String, ByVal versionnum As Integer)
            Try
                Dim newunit As Integer = FreeFile()
                FileOpen(newunit, filename, OpenMode.Input)
                Seek(newunit, 1)
                FileClose(newunit)


            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Scratch fields used by findkeyword. They persist on the instance, so after a call they
        ''' still hold the last line read.
        ''' </summary>
        Dim temp_input As String, input_stripped As String, first_char As String, _
                Length As Short, last_portion As String
        ''' <summary>
        ''' Reads lines from the open file number until it finds one whose first non-blank character
        ''' is "=" and whose remaining text matches keyword, ignoring case and surrounding spaces.
        ''' Example: a line "= GEOMETRY" matches keyword "geometry". retval is 0 when found and 99
        ''' at end of file.
        ''' </summary>
        Public Sub findkeyword(ByRef index As Short, ByRef keyword As String, Optional ByRef retval As Short = 0)
            'search through the file located at index until the keyword is found or EOF is reached.
            Try
                retval = 0

                Do
                    temp_input = LineInput(index)
                    input_stripped = StripQuotesEnds(temp_input)
                    first_char = Left(LTrim(input_stripped), 1)

                    If first_char = "=" Then

                        input_stripped = RTrim(LTrim(Right(input_stripped, Len(input_stripped) - 1)))
                        Length = Len(input_stripped)
                        ' Length is the full trimmed length, so Right returns the whole stripped
                        ' text after the "=".
                        last_portion = Right(input_stripped, Length)

                        If UCase(Trim(last_portion)) = UCase(Trim(keyword)) Then

                            Exit Sub

                        End If

                    End If

                Loop Until EOF(index)

                'If the program reaches this point, then EOF must be true, 
                'problem - this is not the desired behavior I want for this program.

                If EOF(index) = True Then
                    ' Only reached when the loop ended at end of file without a match, which
                    ' callers detect through retval 99.
                    retval = 99
                End If

            Catch ex As Exception
                Throw ex
            End Try


        End Sub

        Private ReadOnly Property getAppDataPath As String
            Get
                ' Builds a fixed subfolder under the user's roaming application-data folder.
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ValretroStack"
            End Get
        End Property


        ''' <summary>
        ''' Deep copy of each element through clsRisElem.Clone, so it carries the sharing and
        ''' omissions noted there. Elev_Adj is not copied and starts at 0.
        ''' </summary>
        Public Function Clone() As clsRisElem_Collection
            Clone = New clsRisElem_Collection

            For Each Inst As clsRisElem In List
                Clone.Add(Inst.Clone)
            Next
        End Function
    End Class

    ''' <summary>
    ''' Results of one load case: end and start member forces, joint restraint reactions and joint
    ''' deflections, each as a single value plus a collection per step.
    ''' </summary>
    Public Class clsLoadCase

        Public MembEndForce As New clsForces
        Public MembStartForce As New clsForces

        'These are the forces at the steps specified
        Public MembEndForce_Step As New clsForces_Collection
        Public MembStartForce_Step As New clsForces_Collection

        '----support restraints---
        Public Restraints As New clsJointRestraint
        Public Restraints_Step As New clsJointRestraint_Collection

        '----Joint Deflections---
        Public JointDefl As New clsJointRestraint
        Public JointDefl_Step As New clsJointRestraint_Collection

        ''' <summary>
        ''' Desc is a Double, so the load case is identified by a number rather than by text.
        ''' </summary>
        Public Desc As Double

        ''' <summary>
        ''' Stores the given objects by reference; no copies are made here.
        ''' </summary>
        Public Sub SetAll(_Desc As Double, _
                          _MembEndForce As clsForces, _
                          _MembStartForce As clsForces, _
                          _MembEndForce_Step As clsForces_Collection, _
                          _MembStartForce_Step As clsForces_Collection, _
                          _Restraints As clsJointRestraint, _
                          _Restraints_Step As clsJointRestraint_Collection, _
                          _JointDefl As clsJointRestraint, _
                          _JointDefl_Step As clsJointRestraint_Collection)

            Desc = _Desc
            MembEndForce = _MembEndForce
            MembStartForce = _MembStartForce
            MembEndForce_Step = _MembEndForce_Step
            MembStartForce_Step = _MembStartForce_Step
            Restraints = _Restraints
            Restraints_Step = _Restraints_Step
            JointDefl = _JointDefl
            JointDefl_Step = _JointDefl_Step

        End Sub

        ''' <summary>
        ''' Forces and step forces are copied through their own Clone methods. Restraints, JointDefl
        ''' and their step collections are assigned by reference, so the copy shares those objects
        ''' with the source.
        ''' </summary>
        Public Function Clone() As clsLoadCase
            'Returns a hard copy of the original 

            Clone = New clsLoadCase
            With Clone
                .Desc = Desc
                .MembEndForce = MembEndForce.Clone
                .MembEndForce_Step = MembEndForce_Step.Clone
                .MembStartForce = MembStartForce.Clone
                .MembStartForce_Step = MembStartForce_Step.Clone
                .Restraints = Restraints
                .Restraints_Step = Restraints_Step
                .JointDefl = JointDefl
                .JointDefl_Step = JointDefl_Step

            End With

        End Function

    End Class

    Public Class clsLoadCase_Collection
        Inherits CollectionBase

        Public Elev_Adj As Double

        ''' <summary>
        ''' Builds a clsLoadCase through SetAll and appends it; the objects passed in are shared,
        ''' not copied.
        ''' </summary>
        Public Sub Add(Desc As Double, _
                       MembEndForce As clsForces, _
                       MembStartForce As clsForces, _
                       MembEndForce_Step As clsForces_Collection, _
                       MembStartForce_Step As clsForces_Collection, _
                       Restraints As clsJointRestraint, _
                       Restraints_Step As clsJointRestraint_Collection, _
                       JointDefl As clsJointRestraint, _
                       JointDefl_Step As clsJointRestraint_Collection)

            Dim LoadCaseInst As New clsLoadCase
            LoadCaseInst.SetAll(Desc, MembEndForce, MembStartForce, MembEndForce_Step, MembStartForce_Step, _
                                Restraints, Restraints_Step, JointDefl, JointDefl_Step)
            List.Add(LoadCaseInst)

        End Sub

        Public Sub Add(ByVal Inst As clsLoadCase)
            List.Add(Inst)
        End Sub

        ''' <summary>
        ''' An out-of-range index only shows a message box; the list is left unchanged.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not Valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        ''' <summary>
        ''' Indexes above the last position and an empty list return Nothing. A negative index on a
        ''' non-empty list is passed to List.Item.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsLoadCase
            Get
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return CType(List.Item(Index), clsLoadCase)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Function Clone() As clsLoadCase_Collection
            'Returns a hard copy of the original 

            Clone = New clsLoadCase_Collection
            Dim LoadCaseInst As clsLoadCase
            ' Each load case is copied with clsLoadCase.Clone. Elev_Adj is not copied.
            For Each Inst In List
                LoadCaseInst = CType(Inst, clsLoadCase).Clone
                Clone.Add(LoadCaseInst)
            Next
        End Function

        Public Sub Empty()
            'Clears the list
            List.Clear()
            ' Capacity is reset along with the items, so the inner storage is released as well.
            Capacity = 0

        End Sub

        ''' <summary>
        ''' Remove any excess capacity from a list after deleting items from that list.  This is common
        '''  after completing any function that will add items the list.  'Trim the array to the appropriate size.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub TrimExcess()
            ' Shrinks capacity to the current count; the items are unchanged.
            Capacity = Count
        End Sub

    End Class

End Module
