' Checks tapered riser cones against axial, bending, localized bending and hoop stress limits at
' three stations: the small end, along the taper and the large end. It also reports whether each
' end needs a stiffening ring and whether the ring provided is adequate. clsCone holds one cone's
' end elevations and diameters. Its Cone_Analysis reads material, thickness and ring data from the
' FEA model's riser elements and stiffening-ring collection, takes member end forces for one load
' case, builds a formatted report and returns a governing unity ratio through a ByRef argument.
' clsCone_Collection stores the cones, supplies interior mesh elevations and interpolated local
' diameters, and runs the analysis for every non-primary stress load combination. For each cone it
' keeps only the report whose ratio is highest; this requires the FEA model to already hold
' elements, rings and end forces at each cone's two elevations.
Imports System.Drawing
Imports System.Windows.Forms
Imports RallaVik.ValretroGeneral

Public Module Valretro_Cone

    ''' <summary>
    ''' Ring_Reqd and Ring_Not_Reqd are the two values held by the small-end and large-end ring
    ''' flags, and Cone_Pass and Cone_Fail are the two values of the taper flag; later code compares
    ''' the flags against these constants, so the texts within each pair must stay distinct.
    ''' </summary>
    Public Const Ring_Reqd As String = "Ring Req'd"
    Public Const Ring_Not_Reqd As String = "Not Req'd"
    Public Const Cone_Pass As String = "Cone OK"
    Public Const Cone_Fail As String = "Cone Too Thin"

    ''' <summary>
    ''' One cone, described by its two end elevations and diameters, with SetAll and Clone copying
    ''' all eight fields. Cone_Analysis reads only the elevations and diameters; wall thickness,
    ''' yield, modulus and allowable stress come from the riser elements found at those elevations.
    ''' </summary>
    Public Class clsCone

        ''' <summary>
        ''' Cone_Analysis multiplies the difference between these two end elevations by 12 to get
        ''' the cone height. The collection uses them to find the members whose end forces feed the
        ''' analysis and to place interior mesh nodes.
        ''' </summary>
        Public Elev_Top As Double
        Public Elev_Bot As Double
        ''' <summary>
        ''' Either end may be the wider one; Cone_Analysis sorts the two diameters into a small end
        ''' and a large end before any check, so callers need not order them.
        ''' </summary>
        Public Dia_Top As Double
        Public Dia_Bot As Double
        Public Dia_Type As String
        ''' <summary>
        ''' Stored, set and copied, but Cone_Analysis takes wall thickness from the riser elements
        ''' rather than from this field.
        ''' </summary>
        Public Thk As Double
        Public Stiff_Top As Double
        Public Stiff_Bot As Double

        ''' <summary>
        ''' Assigns all eight fields in one call, in the same argument order as the collection's
        ''' eight-value Add.
        ''' </summary>
        Public Sub SetAll(ByVal _Elev_Top As Double, ByVal _Elev_Bot As Double, ByVal _Dia_Top As Double, _
                          ByVal _Dia_Bot As Double, ByVal _Dia_Type As String, _
                          ByVal _Thk As Double, ByVal _Stiff_Top As Double, ByVal _Stiff_Bot As Double)
            Elev_Top = _Elev_Top
            Elev_Bot = _Elev_Bot
            Dia_Top = _Dia_Top
            Dia_Bot = _Dia_Bot
            Dia_Type = _Dia_Type
            Thk = _Thk
            Stiff_Top = _Stiff_Top
            Stiff_Bot = _Stiff_Bot
        End Sub

        ''' <summary>
        ''' Builds a new cone and copies each field across, so later changes to the copy's numeric
        ''' fields leave this cone unchanged; Dia_Type is a String, which is immutable, so sharing
        ''' it has no side effects.
        ''' </summary>
        Public Function Clone() As clsCone

            Dim NewCone As New clsCone

            With NewCone
                .Elev_Top = Elev_Top
                .Elev_Bot = Elev_Bot
                .Dia_Top = Dia_Top
                .Dia_Bot = Dia_Bot
                .Dia_Type = Dia_Type
                .Thk = Thk
                .Stiff_Top = Stiff_Top
                .Stiff_Bot = Stiff_Bot
            End With

            Return NewCone

        End Function

        ''' <summary>
        ''' Checks one load case at three stations. The small end uses the element there; the taper
        ''' uses the element at Elev_Top with the small-end diameter and a cosine-of-angle
        ''' correction; the large end uses its own element. Loads_Top and Loads_Bot are the end
        ''' forces of the members at Elev_Top and Elev_Bot, and they are routed to the small or
        ''' large end according to which diameter is smaller. MaxRatio receives the governing unity
        ''' ratio; the TOC argument is not used in this method. Returns Nothing when the height or
        ''' either diameter is zero.
        ''' </summary>
        Public Function Cone_Analysis(FEA As Valretro_RisFEA.clsRisFEA, ASD As Boolean, Loads_Top As Valretro_FEA.clsMembEndForce, Loads_Bot As Valretro_FEA.clsMembEndForce, _
                                 ByRef MaxRatio As Double, Units As String, ByRef TOC As ValretroOutput.clsTOC_Collection) As ValretroOutput.clsOutput_Collection

            'CHECKS AXIAL + BENDING STRESSES, LOCALIZED BENDING AND HOOP STRESSES
            'AT THE SMALL END, ALONG THE CONE AND AT THE LARGE END
            'CHECKS LOCAL BUCKLING AND WHETHER STIFFENING RINGS ARE REQUIRED AND ADEQUATE

            Dim Output As ValretroOutput.clsOutput_Collection
            ' Hot and Corroded come from FEA.Config: Hot selects the hot values of Allow, Fy and E
            ' for each element, and Corroded selects the corroded wall thickness.
            Dim Hot As Boolean
            Dim Corroded As Boolean
            Dim StifRing As Stiffening_Rings.clsRiserStiffeningRing_Collection
            Dim RisElems As Riser_Elements.clsRisElem_Collection

            ' Both run values are in the same units as Dia_Top and Dia_Bot; they are scaled by 12
            ' into OD_Bot and OD_Top below, and every station's formula uses those scaled values.
            Dim Dia_Bot_Run As Single      'SMALL END DIAMETER
            Dim Dia_Top_Run As Single      'LARGE END DIAMETER

            Dim Temp_Top As String
            Dim Temp_Bot As String

            Dim Vert As Single
            Dim Vert_Top As Single
            Dim C8 As Single    'MOMENT TERM
            Dim C8_Top As Single

            Dim Ratio_Fh_Bot As Single
            Dim Result_Stot As Single
            Dim Result_Stot1 As Single
            Dim Result_Shp As Single

            Dim Criteria_1 As String
            Dim Criteria_2 As String
            Dim Criteria_3 As String
            Dim Flag_Ring_Req_Small As String

            Dim Ratio_Fh_Run As Single
            Dim Result_Stot_Run As Single
            Dim Result_Stot1_Run As Single
            Dim Result_Shp_Run As Single

            Dim Criteria_1_Run As String
            Dim Criteria_2_Run As String
            Dim Criteria_3_Run As String
            Dim Flag_Cone_Pass_Fail As String

            Dim Ratio_Fh_Top As Single
            Dim Result_Stot_Top As Single
            Dim Result_Stot1_Top As Single
            Dim Result_Shp_Top As Single

            Dim Criteria_1_Top As String
            Dim Criteria_2_Top As String
            Dim Criteria_3_Top As String
            Dim Flag_Ring_Req_Large As String

            Dim Fys As Single
            Dim Fys_Run As Single
            Dim Fys_Top As Single

            Dim E As Single
            Dim E_Run As Single
            Dim E_Top As Single

            Dim Sa As Single
            Dim Sa_Run As Single
            Dim Sa_Top As Single

            Dim Allow_Total As Single
            Dim Allow_Total_Run As Single
            Dim Allow_Total_Top As Single

            Dim Thick_Bot As Single
            Dim Thick_Run As Single
            Dim Thick_Top As Single

            Dim OD_Bot As Single
            Dim OD_Top As Single
            Dim Ht_Bot As Single

            Dim Angle_Degs As Single

            Dim C7 As Single     'SECTION MODULUS
            Dim C7_Run As Single
            Dim C7_Top As Single

            Dim C6 As Single     'CROSS SECTIONAL AREA
            Dim C6_Run As Single
            Dim C6_Top As Single

            Dim FA1 As Single
            Dim FA2 As Single
            Dim FA3 As Single

            Dim FB1 As Single
            Dim FB2 As Single
            Dim FB3 As Single

            Dim Fbp As Single
            Dim Fbp_Run As Single
            Dim Fbp_Top As Single

            Dim Fh As Single
            Dim Fh_Run As Single
            Dim Fh_Top As Single

            Dim Fhe As Single
            Dim Fhe_end As Single
            Dim Fhe_Top As Single

            Dim Fhc As Single
            Dim Fhc_Run As Single
            Dim Fhc_Top As Single

            Dim Fxe As Single
            Dim Fxe_Run As Single
            Dim Fxe_Top As Single

            Dim Fxc As Single
            Dim Fxc_Run As Single
            Dim Fxc_Top As Single

            Dim Stot As Single
            Dim Stot_Run As Single
            Dim Stot_Top As Single

            Dim Stot1 As Single
            Dim Stot1_Run As Single
            Dim Stot1_Top As Single

            Dim Fb_Allow As Single
            Dim Fb_Allow_Run As Single
            Dim Fb_Allow_Top As Single

            Dim Fh_Allow As Single
            Dim Fh_Allow_Run As Single
            Dim Fh_Allow_Top As Single

            Dim Required_Area_Small As Single
            Dim Required_Area_Large As Single
            Dim I_Req_Small As Single
            Dim I_Req_Large As Single

            Dim Area_Ring_Bot As Single
            Dim I_Ring_Bot As Single
            Dim S_Ring_Bot As Single
            Dim Area_Ring_Top As Single
            Dim I_Ring_Top As Single
            Dim S_Ring_Top As Single

            Dim D_est As Single
            Dim D_est_Top As Single

            Dim Ratio_Max_Bot As Single
            Dim Ratio_Max As Single

            Dim Result_Ring_Bot As String
            Dim Result_Ring_Top As String
            Dim Output_Result As String

            Dim Riser_Elem_Bot As Riser_Elements.clsRisElem
            Dim Riser_Elem_Top As Riser_Elements.clsRisElem
            Dim Riser_Elem_TestTop As Riser_Elements.clsRisElem
            Dim StifRing_Bot As Stiffening_Rings.clsRiserStiffeningRing
            Dim StifRing_Top As Stiffening_Rings.clsRiserStiffeningRing
            ' Set to False when the top end is narrower and becomes the small end, and to True
            ' when the bottom end is taken as the small end (which includes equal diameters).
            Dim ReversedLoads As Boolean
            Dim Loads_Bot_Run As Valretro_FEA.clsMembEndForce
            Dim Loads_Top_Run As Valretro_FEA.clsMembEndForce

            Dim M As Single
            Dim V As Single
            Dim M_Top As Single
            Dim V_Top As Single

            Dim Ring_Fail As Integer
            Dim Boolvar As Boolean
            Dim Ring_Result As String
            Dim Ratio_Ring_Bot As Double
            Dim Ratio_Ring_Top As Double

            Try

                ' Output and every per-call working value are created here, and the method assigns
                ' nothing to the cone's own fields, so the same cone can be analysed again for
                ' another load case.
                Output = New ValretroOutput.clsOutput_Collection
                Hot = FEA.Config.Hot
                Corroded = FEA.Config.Corroded
                StifRing = FEA.RisStiffRings
                RisElems = FEA.RisElems

                ' Holds the running verdict: each failed check sets FAIL, but some later blocks
                ' set it back to PASS, so its value at any point reflects only the logic run so
                ' far.
                Output_Result = "PASS"

                ' These fresh instances are placeholders; the branch below replaces each of them
                ' through the element, load and ring lookups, and a ring lookup may leave its
                ' variable as Nothing.
                Riser_Elem_Bot = New Riser_Elements.clsRisElem
                Riser_Elem_Top = New Riser_Elements.clsRisElem
                Riser_Elem_TestTop = New Riser_Elements.clsRisElem
                StifRing_Bot = New Stiffening_Rings.clsRiserStiffeningRing
                StifRing_Top = New Stiffening_Rings.clsRiserStiffeningRing
                Loads_Bot_Run = New Valretro_FEA.clsMembEndForce
                Loads_Top_Run = New Valretro_FEA.clsMembEndForce

                Dim Flag_Cone_Size_Adequate As Boolean
                Dim Columns() As String
                Dim TOC_Table As ValretroTables.clsTableData

                ' Sorts the ends. When the top is narrower, the top elevation, Loads_Top and the
                ' ring near Elev_Top feed every small-end quantity, and the bottom feeds the large
                ' end. For example, Dia_Top 3 and Dia_Bot 4 give Dia_Bot_Run 3 and Dia_Top_Run 4.
                ' Equal diameters take the Else branch.
                If Dia_Top < Dia_Bot Then
                    Dia_Bot_Run = CSng(Dia_Top)
                    Dia_Top_Run = CSng(Dia_Bot)

                    ' The small-end element is found by its bottom elevation at Elev_Top and the
                    ' large-end element at Elev_Bot; the taper always uses the element at
                    ' Elev_Top, in both branches.
                    Riser_Elem_Bot = RisElems.FindElem_ElBot(Elev_Top)
                    Riser_Elem_Top = RisElems.FindElem(Elev_Bot)
                    Riser_Elem_TestTop = RisElems.FindElem(Elev_Top)

                    ' If no element is found by bottom elevation at the small end, the element
                    ' found at Elev_Top stands in, and its OD is set to the small-end diameter so
                    ' that it describes the narrow end.
                    If Riser_Elem_Bot Is Nothing Then
                        Riser_Elem_Bot = Riser_Elem_TestTop
                        With Riser_Elem_Bot
                            .OD = Dia_Bot_Run
                        End With
                    End If

                    ReversedLoads = False

                    Loads_Bot_Run = Loads_Top

                    Loads_Top_Run = Loads_Bot

                    ' Elev_Top is always searched with the pair 0.5, 0.25 and Elev_Bot with 0.25,
                    ' 0.5, in both branches, so the ring found at a physical end does not depend
                    ' on which end is small. A Nothing result means no ring, which the ring checks
                    ' below handle.
                    StifRing_Bot = StifRing.Does_Stiff_Ring_Exist(Elev_Top, 0.5, 0.25)
                    StifRing_Top = StifRing.Does_Stiff_Ring_Exist(Elev_Bot, 0.25, 0.5)
                Else
                    Dia_Bot_Run = CSng(Dia_Bot)
                    Dia_Top_Run = CSng(Dia_Top)

                    ' The bottom is the small end here, so the element at Elev_Bot serves the
                    ' small end and the element found by its bottom elevation at Elev_Top serves
                    ' the large end.
                    Riser_Elem_Bot = RisElems.FindElem(Elev_Bot)
                    Riser_Elem_Top = RisElems.FindElem_ElBot(Elev_Top)
                    Riser_Elem_TestTop = RisElems.FindElem(Elev_Top)

                    ReversedLoads = True

                    Loads_Bot_Run = Loads_Bot

                    Loads_Top_Run = Loads_Top

                    StifRing_Bot = StifRing.Does_Stiff_Ring_Exist(Elev_Bot, 0.25, 0.5)
                    StifRing_Top = StifRing.Does_Stiff_Ring_Exist(Elev_Top, 0.5, 0.25)
                End If


                ' Ft, the limit for check 2, is 3.5 times the element's allowable stress, raised
                ' by a further 1.5 under LRFD. For example, an allowable of 20,000 gives 70,000
                ' under ASD and 105,000 under LRFD.
                If ASD = True Then
                    Allow_Total = CSng(Riser_Elem_Bot.Allow(Hot) * 3.5)
                    Allow_Total_Run = CSng(Riser_Elem_TestTop.Allow(Hot) * 3.5)
                    Allow_Total_Top = CSng(Riser_Elem_Top.Allow(Hot) * 3.5)
                Else
                    Allow_Total = CSng(Riser_Elem_Bot.Allow(Hot) * 3.5 * 1.5)
                    Allow_Total_Run = CSng(Riser_Elem_TestTop.Allow(Hot) * 3.5 * 1.5)
                    Allow_Total_Top = CSng(Riser_Elem_Top.Allow(Hot) * 3.5 * 1.5)
                End If


                ' Each station's yield stress, modulus and allowable stress are taken from its own
                ' element, with Hot choosing the hot or cold values.
                Fys = CSng(Riser_Elem_Bot.Fy(Hot))
                Fys_Run = CSng(Riser_Elem_TestTop.Fy(Hot))
                Fys_Top = CSng(Riser_Elem_Top.Fy(Hot))

                E = CSng(Riser_Elem_Bot.E(Hot))
                E_Run = CSng(Riser_Elem_TestTop.E(Hot))
                E_Top = CSng(Riser_Elem_Top.E(Hot))

                Sa = CSng(Riser_Elem_Bot.Allow(Hot))
                Sa_Run = CSng(Riser_Elem_TestTop.Allow(Hot))
                Sa_Top = CSng(Riser_Elem_Top.Allow(Hot))

                ' The factor 12 puts all geometry below in inches; ends 5 apart in elevation give
                ' Ht_Bot 60. The OD rows scale the sorted diameters the same way.
                Ht_Bot = CSng((Elev_Top - Elev_Bot) * 12)   'TOP ELEV - BOT ELEV OF CONE
                OD_Bot = Dia_Bot_Run * 12
                OD_Top = Dia_Top_Run * 12

                ' Corroded selects either the corroded or the full wall thickness of each
                ' station's element.
                Thick_Bot = CSng(Riser_Elem_Bot.Thick(Corroded))
                Thick_Run = CSng(Riser_Elem_TestTop.Thick(Corroded))
                Thick_Top = CSng(Riser_Elem_Top.Thick(Corroded))

                ' Returns before anything is divided by the height or a diameter. The caller then
                ' receives Nothing, and MaxRatio keeps whatever value it had on entry.
                If Val(CStr(Ht_Bot)) = "0" Or Val(CStr(OD_Bot)) = "0" Or Val(CStr(OD_Top)) = "0" Then Return Nothing

                ' Computes the half-apex angle of the cone in degrees as the arctangent of the
                ' radius change over the height. For example, OD_Top 48, OD_Bot 36 and Ht_Bot 60
                ' give atan(6/60), about 5.71 degrees. Equal diameters give 0, which sets every
                ' localized bending, hoop and ring-demand term below to zero.
                Angle_Degs = CSng(Math.Atan(0.5 * (OD_Top - OD_Bot) / Ht_Bot) * 180 / Math.PI)

                ' Uses the tube section modulus π(D⁴ − (D − 2t)⁴)/(32D). For example, D 36 and t
                ' 0.5 give π × 178,991 / 1,152, about 488. The taper value uses the small-end
                ' diameter with the taper element's thickness.
                C7 = CSng(Math.PI * (OD_Bot ^ 4 - (OD_Bot - 2 * Thick_Bot) ^ 4) / (32 * OD_Bot))
                C7_Run = CSng(Math.PI * (OD_Bot ^ 4 - (OD_Bot - 2 * Thick_Run) ^ 4) / (32 * OD_Bot))
                C7_Top = CSng(Math.PI * (OD_Top ^ 4 - (OD_Top - 2 * Thick_Top) ^ 4) / (32 * OD_Top))

                ' Uses the tube area π(Dt − t²). For example, D 36 and t 0.5 give π × 17.75, about
                ' 55.8. As with the section modulus, the taper pairs the small-end diameter with
                ' its own thickness.
                C6 = CSng(Math.PI * (OD_Bot * Thick_Bot - Thick_Bot ^ 2))
                C6_Run = CSng(Math.PI * (OD_Bot * Thick_Run - Thick_Run ^ 2))
                C6_Top = CSng(Math.PI * (OD_Top * Thick_Top - Thick_Top ^ 2))

                'MOMENTS AND AXIAL LOADS FROM MEMBER END FORCES
                M = CSng((Loads_Bot_Run.My ^ 2 + Loads_Bot_Run.Mz ^ 2) ^ 0.5)
                ' Both axial loads are absolute values of Fx, so tension and compression are
                ' checked alike.
                V = CSng(Math.Abs(Loads_Bot_Run.Fx))
                ' Each moment is the vector resultant √(My² + Mz²) of its two transverse
                ' components, so the check does not depend on the moment's direction. For example,
                ' My 3,000 and Mz 4,000 give 5,000.
                M_Top = CSng((Loads_Top_Run.My ^ 2 + Loads_Top_Run.Mz ^ 2) ^ 0.5)
                V_Top = CSng(Math.Abs(Loads_Top_Run.Fx))

                ' Vert and C8 carry the small-end axial load and moment into the stress formulas;
                ' the taper station uses these small-end values, not the large-end ones.
                Vert = V
                Vert_Top = V_Top
                C8 = M
                C8_Top = M_Top

                Vert = V
                Vert_Top = V_Top

                'AXIAL STRESS DUE TO VERTICAL LOADS
                FA1 = Vert / C6
                ' The taper stress divides by cos α, spreading the load over the sloped wall. At
                ' 5.71 degrees the cosine is about 0.995, so with equal thickness FA2 is about
                ' 0.5% above FA1.
                FA2 = CSng(Vert / (C6_Run * Math.Cos(Angle_Degs * Math.PI / 180)))
                FA3 = Vert_Top / C6_Top

                C8 = M
                C8_Top = M_Top

                'BENDING STRESS DUE TO MOMENT
                FB1 = C8 / C7
                ' Taper bending also uses the small-end moment, with the same cos α correction as
                ' the axial term.
                FB2 = CSng(C8 / (C7_Run * Math.Cos(Angle_Degs * Math.PI / 180)))
                FB3 = C8_Top / C7_Top

                'LOCALIZED BENDING STRESS ALONG THE TAPER
                Fbp = CSng(0.6 * Thick_Bot * Math.Sqrt(OD_Bot * (Thick_Bot + Thick_Run)) * (FA1 + FB1) * Math.Tan(Angle_Degs * Math.PI / 180) / (Thick_Bot ^ 2))
                ' Localized bending at each junction grows with (fa + fb) and with tan α. The
                ' taper value reuses the small-end expression but divides by the taper thickness
                ' squared; the large end uses its own diameter, thickness and stresses. All three
                ' are zero when the angle is zero.
                Fbp_Run = CSng(0.6 * Thick_Bot * Math.Sqrt(OD_Bot * (Thick_Bot + Thick_Run)) * (FA1 + FB1) * Math.Tan(Angle_Degs * Math.PI / 180) / (Thick_Run ^ 2))
                Fbp_Top = CSng(0.6 * Thick_Top * Math.Sqrt(OD_Top * (Thick_Top + Thick_Run)) * (FA3 + FB3) * Math.Tan(Angle_Degs * Math.PI / 180) / (Thick_Top ^ 2))

                'HOOP STRESS
                Fh = CSng(0.45 * (OD_Bot / Thick_Bot) ^ 0.5 * (FA1 + FB1) * Math.Tan(Angle_Degs * Math.PI / 180))
                ' Computes hoop stress at a junction as 0.45 √(D/t)(fa + fb) tan α. Like fb', it
                ' is zero for a straight cone.
                Fh_Run = CSng(0.45 * (OD_Bot / Thick_Run) ^ 0.5 * (FA1 + FB1) * Math.Tan(Angle_Degs * Math.PI / 180))
                Fh_Top = CSng(0.45 * (OD_Top / Thick_Top) ^ 0.5 * (FA3 + FB3) * Math.Tan(Angle_Degs * Math.PI / 180))

                ' Computes elastic hoop buckling stress as 0.4 E t / D. For example, E 29,000,000,
                ' t 0.5 and D 36 give about 161,100. Fhe_end copies the small-end value only so
                ' that the report's middle column has a number.
                Fhe = CSng(0.4 * E * Thick_Bot / OD_Bot)
                Fhe_end = Fhe
                Fhe_Top = CSng(0.4 * E_Top * Thick_Top / OD_Top)

                ' Picks the inelastic hoop buckling stress by the ratio Fhe/Fys: up to 0.55 the
                ' elastic value is used, then two transition formulas, and above 6.2 yield itself.
                ' For example, Fhe 161,100 and Fys 36,000 give a ratio of about 4.47, so the third
                ' formula gives 1.31 × 36,000 / (1.15 + 0.2235), about 34,340.
                If Fhe <= 0.55 * Fys Then
                    Fhc = Fhe
                ElseIf Fhe > 0.55 * Fhe And Fhe <= 1.6 * Fys Then
                    Fhc = CSng(0.45 * Fys + 0.18 * Fhe)
                ElseIf Fhe > 1.6 * Fys And Fhe <= 6.2 * Fys Then
                    Fhc = CSng(1.31 * Fys / (1.15 + Fys / Fhe))
                Else
                    Fhc = Fys
                End If

                ' The LRFD factor of 1.5 is applied after the branch is chosen, so the branch
                ' boundaries always compare unfactored values.
                If ASD = False Then Fhc = CSng(Fhc * 1.5)

                ' The taper station shares the small-end hoop limit rather than computing its own.
                Fhc_Run = Fhc

                If Fhe_Top <= 0.55 * Fys_Top Then
                    Fhc_Top = Fhe_Top
                ElseIf Fhe_Top > 0.55 * Fhe_Top And Fhe_Top <= 1.6 * Fys_Top Then
                    Fhc_Top = CSng(0.45 * Fys_Top + 0.18 * Fhe_Top)
                ElseIf Fhe_Top > 1.6 * Fys_Top And Fhe_Top <= 6.2 * Fys_Top Then
                    Fhc_Top = CSng(1.31 * Fys_Top / (1.15 + Fys_Top / Fhe_Top))
                Else
                    Fhc_Top = Fys_Top
                End If

                ' The large-end hoop limit takes the same LRFD factor, applied after its own
                ' branch choice.
                If ASD = False Then Fhc_Top = CSng(Fhc_Top * 1.5)

                'CRITICAL ELASTIC AND LOCAL BUCKLING STRESSES
                Fxe = CSng(2 * 0.3 * E * Thick_Bot / OD_Bot)
                ' Computes elastic local buckling stress as 2 × 0.3 × E t / D. The taper uses the
                ' small-end diameter with its own modulus and thickness. For example, E
                ' 29,000,000, t 0.5 and D 36 give about 241,700.
                Fxe_Run = CSng(2 * 0.3 * E_Run * Thick_Run / OD_Bot)
                Fxe_Top = CSng(2 * 0.3 * E_Top * Thick_Top / OD_Top)

                ' Sets the local buckling limit. Walls with D/t up to 60 reach yield; otherwise
                ' the limit is the smaller of Fxe and Fys(1.64 − 0.23(D/t)^0.25). For example, D/t
                ' 72 gives 72^0.25 of about 2.913, so the formula gives 36,000 × 0.970, about
                ' 34,920. That is below Fxe of 241,700, so Fxc is about 34,920.
                If OD_Bot / Thick_Bot <= 60 Then
                    Fxc = Fys
                ElseIf Fys * (1.64 - 0.23 * (OD_Bot / Thick_Bot) ^ 0.25) >= Fxe Then
                    Fxc = Fxe
                Else
                    Fxc = CSng(Fys * (1.64 - 0.23 * (OD_Bot / Thick_Bot) ^ 0.25))
                End If

                ' For the taper, D/t is multiplied by cos α before the same three-way test, which
                ' makes the sloped wall slightly less slender than the small end with the same
                ' thickness.
                If OD_Bot / Thick_Run * Math.Cos(Angle_Degs * Math.PI / 180) <= 60 Then
                    Fxc_Run = Fys_Run
                ElseIf Fys_Run * (1.64 - 0.23 * (OD_Bot / Thick_Run * Math.Cos(Angle_Degs * Math.PI / 180)) ^ 0.25) >= Fxe_Run Then
                    Fxc_Run = Fxe_Run
                Else
                    Fxc_Run = CSng(Fys_Run * (1.64 - 0.23 * (OD_Bot / Thick_Run * Math.Cos(Angle_Degs * Math.PI / 180)) ^ 0.25))
                End If

                If OD_Top / Thick_Top <= 60 Then
                    Fxc_Top = Fys_Top
                ElseIf Fys_Top * (1.64 - 0.23 * (OD_Top / Thick_Top) ^ 0.25) >= Fxe_Top Then
                    Fxc_Top = Fxe_Top
                Else
                    Fxc_Top = CSng(Fys_Top * (1.64 - 0.23 * (OD_Top / Thick_Top) ^ 0.25))
                End If

                ' The bending allowable is 0.6 Fxc under ASD or 0.9 Fxc under LRFD; with Fxc
                ' 34,920 that is 20,952 or 31,428.
                If ASD = True Then
                    Fb_Allow = CSng(0.6 * Fxc)
                    Fb_Allow_Run = CSng(0.6 * Fxc_Run)
                    Fb_Allow_Top = CSng(0.6 * Fxc_Top)
                Else
                    Fb_Allow = CSng(0.9 * Fxc)
                    Fb_Allow_Run = CSng(0.9 * Fxc_Run)
                    Fb_Allow_Top = CSng(0.9 * Fxc_Top)
                End If

                'CHECK 1: Stot / Fb
                Stot = FA1 + FB1
                ' Check 1 compares fa + fb with Fb at each station. When the allowable is
                ' positive, a Result_ ratio above 1 matches a FAIL for that criterion, and these
                ' ratios are the unity values shown in the table.
                Stot_Run = FA2 + FB2
                Stot_Top = FA3 + FB3

                Result_Stot = Stot / Fb_Allow
                Result_Stot_Run = Stot_Run / Fb_Allow_Run
                Result_Stot_Top = Stot_Top / Fb_Allow_Top

                If Stot <= Fb_Allow Then
                    Criteria_1 = "PASS"
                Else
                    Criteria_1 = "FAIL"
                    Output_Result = "FAIL"
                End If

                If Stot_Run <= Fb_Allow_Run Then
                    Criteria_1_Run = "PASS"
                Else
                    Criteria_1_Run = "FAIL"
                    Output_Result = "FAIL"
                End If

                If Stot_Top <= Fb_Allow_Top Then
                    Criteria_1_Top = "PASS"
                Else
                    Criteria_1_Top = "FAIL"
                    Output_Result = "FAIL"
                End If

                'CHECK 2: Stot1 / Ft
                Stot1 = FA1 + FB1 + Fbp
                ' Check 2 adds the localized bending fb' to fa + fb and compares the total with Ft
                ' from Allow_Total.
                Stot1_Run = FA2 + FB2 + Fbp_Run
                Stot1_Top = FA3 + FB3 + Fbp_Top

                Result_Stot1 = Stot1 / Allow_Total
                Result_Stot1_Run = Stot1_Run / Allow_Total_Run
                Result_Stot1_Top = Stot1_Top / Allow_Total_Top

                If Stot1 <= Allow_Total Then
                    Criteria_2 = "PASS"
                Else
                    Criteria_2 = "FAIL"
                    Output_Result = "FAIL"
                End If

                If Stot1_Run <= Allow_Total_Run Then
                    Criteria_2_Run = "PASS"
                Else
                    Criteria_2_Run = "FAIL"
                    Output_Result = "FAIL"
                End If

                If Stot1_Top <= Allow_Total_Top Then
                    Criteria_2_Top = "PASS"
                Else
                    Criteria_2_Top = "FAIL"
                    Output_Result = "FAIL"
                End If

                'CHECK 3: fh' < Fh
                Fh_Allow = CSng(Math.Min(Fb_Allow, 0.5 * Fhc))
                ' Check 3 limits hoop stress to the smaller of Fb and half of Fhc. The taper's
                ' hoop stress and ratio are set to zero here, so the taper column of this check
                ' reports 0 and PASS.
                Result_Shp = Fh / Fh_Allow
                Fh_Allow_Run = CSng(Math.Min(Fb_Allow_Run, 0.5 * Fhc_Run))
                Result_Shp_Run = 0
                Fh_Run = 0
                Fh_Allow_Top = CSng(Math.Min(Fb_Allow_Top, 0.5 * Fhc_Top))
                Result_Shp_Top = Fh_Top / Fh_Allow_Top

                If Fh <= Fh_Allow Then
                    Criteria_3 = "PASS"
                Else
                    Criteria_3 = "FAIL"
                    Output_Result = "FAIL"
                End If

                If Fh_Run <= Fh_Allow_Run Then
                    Criteria_3_Run = "PASS"
                Else
                    Criteria_3_Run = "FAIL"
                    Output_Result = "FAIL"
                End If

                If Fh_Top <= Fh_Allow_Top Then
                    Criteria_3_Top = "PASS"
                Else
                    Criteria_3_Top = "FAIL"
                    Output_Result = "FAIL"
                End If

                ' This recomputes the same minimum as check 3, so Ratio_Fh_Bot and Ratio_Fh_Top
                ' equal Result_Shp and Result_Shp_Top.
                If Fb_Allow < 0.5 * Fhc Then
                    Fh_Allow = Fb_Allow
                Else
                    Fh_Allow = CSng(0.5 * Fhc)
                End If

                Ratio_Fh_Bot = Fh / Fh_Allow

                If Fb_Allow_Run < 0.5 * Fhc_Run Then
                    Fh_Allow_Run = Fb_Allow_Run
                Else
                    Fh_Allow_Run = CSng(0.5 * Fhc_Run)
                End If

                Ratio_Fh_Run = Fh_Run / Fh_Allow_Run

                If Fb_Allow_Top < 0.5 * Fhc_Top Then
                    Fh_Allow_Top = Fb_Allow_Top
                Else
                    Fh_Allow_Top = CSng(0.5 * Fhc_Top)
                End If

                Ratio_Fh_Top = Fh_Top / Fh_Allow_Top

                ' The first call takes the largest of the nine check ratios across the three
                ' stations; the second folds in the hoop ratios, padded with zeros.
                Ratio_Max_Bot = CSng(ValretroFunctions.Maxvalue(Result_Stot, Result_Stot_Run, Result_Stot_Top, Result_Stot1, Result_Stot1_Run, Result_Stot1_Top, Result_Shp, Result_Shp_Run, Result_Shp_Top))
                Ratio_Max_Bot = CSng(ValretroFunctions.Maxvalue(Ratio_Max_Bot, Ratio_Fh_Bot, Ratio_Fh_Run, Ratio_Fh_Top, 0, 0, 0, 0, 0))
                If Ratio_Max_Bot >= Ratio_Max Then Ratio_Max = Ratio_Max_Bot

                ' An end needs a ring when any of its three checks fails, and a needed ring that
                ' the lookup did not find marks the verdict FAIL at once.
                If Criteria_1 = "PASS" And Criteria_2 = "PASS" And Criteria_3 = "PASS" Then
                    Flag_Ring_Req_Small = Ring_Not_Reqd
                Else
                    Flag_Ring_Req_Small = Ring_Reqd
                    Ring_Fail = 1
                    If StifRing_Bot Is Nothing Then Output_Result = "FAIL"
                End If

                ' A ring cannot help the taper itself, so any failed taper check labels the cone
                ' too thin and fails the verdict.
                If Criteria_1_Run = "PASS" And Criteria_2_Run = "PASS" And Criteria_3_Run = "PASS" Then
                    Flag_Cone_Pass_Fail = Cone_Pass
                Else
                    Flag_Cone_Pass_Fail = Cone_Fail
                    Output_Result = "FAIL"
                End If

                If Criteria_1_Top = "PASS" And Criteria_2_Top = "PASS" And Criteria_3_Top = "PASS" Then
                    Flag_Ring_Req_Large = Ring_Not_Reqd
                Else
                    Flag_Ring_Req_Large = Ring_Reqd
                    If StifRing_Top Is Nothing Then Output_Result = "FAIL"
                End If

                If ReversedLoads > 0 Then
                    Temp_Top = Flag_Ring_Req_Small
                    Temp_Bot = Flag_Ring_Req_Large
                    Flag_Ring_Req_Small = Temp_Bot
                    Flag_Ring_Req_Large = Temp_Top
                Else
                End If

                Boolvar = True

                ' Reads the combined area, moment of inertia about y and section modulus of each
                ' ring found; an end with no ring gets zeros. The same True argument goes to every
                ' SectProp call.
                If StifRing_Bot Is Nothing = False Then
                    Area_Ring_Bot = CSng(StifRing_Bot.SectProp(Boolvar).Comb_Area)
                    I_Ring_Bot = CSng(StifRing_Bot.SectProp(Boolvar).Comb_Iy)
                    S_Ring_Bot = CSng(StifRing_Bot.SectProp(Boolvar).Comb_Sy)
                Else
                    Area_Ring_Bot = 0
                    I_Ring_Bot = 0
                    S_Ring_Bot = 0
                End If

                If StifRing_Top Is Nothing = False Then
                    Area_Ring_Top = CSng(StifRing_Top.SectProp(Boolvar).Comb_Area)
                    I_Ring_Top = CSng(StifRing_Top.SectProp(Boolvar).Comb_Iy)
                    S_Ring_Top = CSng(StifRing_Top.SectProp(Boolvar).Comb_Sy)
                Else
                    Area_Ring_Top = 0
                    I_Ring_Top = 0
                    S_Ring_Top = 0
                End If

                Ring_Result = "PASS"

                'REQUIRED AREA AND MOMENT OF INERTIA OF THE STIFFENING RINGS
                If Flag_Ring_Req_Small <> Ring_Not_Reqd Then
                    ' Computes the required ring area as t D (fa + fb) tan α / Fy, only for an end
                    ' flagged as needing a ring. For example, t 0.5, D 36, fa + fb 10,000, tan α
                    ' 0.1 and Fy 36,000 give 0.5.
                    Required_Area_Small = CSng(Thick_Bot * OD_Bot * (FA1 + FB1) * Math.Tan(Angle_Degs * Math.PI / 180) / Fys)
                Else
                    Required_Area_Small = 0
                End If

                If Flag_Ring_Req_Large <> Ring_Not_Reqd Then
                    Required_Area_Large = CSng(Thick_Top * OD_Top * (FA3 + FB3) * Math.Tan(Angle_Degs * Math.PI / 180) / Fys_Top)
                Else
                    Required_Area_Large = 0
                End If

                If Flag_Ring_Req_Small <> Ring_Not_Reqd Then
                    ' Computes the required moment of inertia as t D (D + D_est)² (fa + fb) tan α
                    ' / (8E), using the small-end stresses and modulus here and the large-end ones
                    ' below.
                    I_Req_Small = CSng(Thick_Bot * OD_Bot * (OD_Bot + D_est) ^ 2 * (FA1 + FB1) * Math.Tan(Angle_Degs * Math.PI / 180) / 8 / E)
                Else
                    I_Req_Small = 0
                End If

                If Flag_Ring_Req_Large <> Ring_Not_Reqd Then
                    I_Req_Large = CSng(Thick_Top * OD_Top * (OD_Top + D_est_Top) ^ 2 * (FA3 + FB3) * Math.Tan(Angle_Degs * Math.PI / 180) / 8 / E_Top)
                Else
                    I_Req_Large = 0
                End If

                ' A ring passes only when both the area ratio and the inertia ratio are at most 1,
                ' and Maxvalue picks the governing one. For example, a required area of 0.5
                ' against an actual area of 2.0 gives 0.25 for area. When no ring was found, the
                ' actual properties are zero, so a positive demand divides to infinity and fails.
                If Flag_Ring_Req_Small <> Ring_Not_Reqd Then
                    Ratio_Ring_Bot = ValretroFunctions.Maxvalue(Required_Area_Small / Area_Ring_Bot, I_Req_Small / I_Ring_Bot)
                    If Ratio_Ring_Bot <= 1 Then
                        Result_Ring_Bot = "PASS"
                        Ring_Fail = 0
                    Else
                        Result_Ring_Bot = "FAIL"
                        Ring_Fail = 1
                        Ring_Result = "FAIL"
                        Output_Result = "FAIL"
                    End If
                Else
                    Result_Ring_Bot = "PASS"
                End If

                ' A taper ratio above 1 for check 1 fails the verdict whatever the rings show.
                If Result_Stot_Run > 1 Then Output_Result = "FAIL"

                If Flag_Ring_Req_Large <> Ring_Not_Reqd Then
                    Ratio_Ring_Top = ValretroFunctions.Maxvalue(Required_Area_Large / Area_Ring_Top, I_Req_Large / I_Ring_Top)
                    If Ratio_Ring_Top <= 1 Then
                        Result_Ring_Top = "PASS"
                        Ring_Fail = 0
                    Else
                        Result_Ring_Top = "FAIL"
                        Ring_Fail = 1
                        Ring_Result = "FAIL"
                        Output_Result = "FAIL"
                    End If
                Else
                    Result_Ring_Top = "PASS"
                End If

                ' When the taper failed but every required ring passed its adequacy check, the
                ' verdict is set back to PASS; any failed required ring keeps it FAIL.
                Flag_Cone_Size_Adequate = True

                If Flag_Cone_Pass_Fail = Cone_Fail Then
                    If Flag_Ring_Req_Small = Ring_Reqd Then
                        If Result_Ring_Bot = "FAIL" Then Flag_Cone_Size_Adequate = False
                    End If

                    If Flag_Ring_Req_Large = Ring_Reqd Then
                        If Result_Ring_Top = "FAIL" Then Flag_Cone_Size_Adequate = False
                    End If

                    If Flag_Cone_Size_Adequate Then Output_Result = "PASS"
                End If


                ' Writes the report body: a three-column block (small end, taper, large end) of
                ' geometry, material and loads, then stresses and allowables, then the check table
                ' and a summary line.
                Output.AddBlank()

                ' Only indexes 1 to 4 are used. Index 4 right-justifies Small in 61 characters and
                ' Cone and Large in 12 characters each, forming the column heading line.
                Columns = New String(20) {}

                Columns(1) = "Small"
                Columns(2) = "Cone"
                Columns(3) = "Large"

                Columns(4) = Columns(1).PadLeft(61) + Columns(2).PadLeft(12) + Columns(3).PadLeft(12)

                Output.AddLine(Columns(4), ColorNorm, HorizontalAlignment.Left, 1, FontStyle.Regular)

                ' Height exists only along the taper, so the end columns get 0; the OD row
                ' likewise leaves the taper column at 0.
                Output.Add1Desc3Cols("Ht:    Height of Cone", 0, Ht_Bot, 0,
                                     Unit_Len, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("OD:    Outer Diameter", OD_Bot, 0, OD_Top,
                                     Unit_Len, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("T:     Thickness", Thick_Bot, Thick_Run, Thick_Top,
                                     Unit_Len, "ENGLISH", Nothing)

                ' Stresses and moduli are divided by 1000 before display in the large stress unit;
                ' every stress row below follows the same scaling.
                Output.Add1Desc3Cols("Fys:   Yield Stress", Fys / 1000, Fys_Run / 1000, Fys_Top / 1000,
                                     Unit_Stress_Big, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("E:     Modulus of Elasticity", E / 1000, E_Run / 1000, E_Top / 1000,
                                     Unit_Stress_Big, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("Sa:    Allowable Axial Stress", Sa / 1000, Sa_Run / 1000, Sa_Top / 1000,
                                     Unit_Stress_Big, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("Ft:    Tensile Stress", Allow_Total / 1000, Allow_Total_Run / 1000, Allow_Total_Top / 1000,
                                     Unit_Stress_Big, "ENGLISH", Nothing)

                Output.AddBlank()

                ' The moment is divided by 12000 and the axial force by 1000 for the large moment
                ' and force units. The taper column shows 0 because the taper reuses the small-end
                ' loads.
                Output.Add1Desc3Cols("M:     Overturning Moment", M / 12000, 0, M_Top / 12000,
                                     Unit_Moment_Big, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("V:     Vertical Axial Loading", V / 1000, 0, V_Top / 1000,
                                     Unit_Force_Big, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("Sx:    Section Modulus", C7, C7_Run, C7_Top,
                                     Unit_Len_3, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("Ax:    Cross Sectional Area", C6, C6_Run, C6_Top,
                                     Unit_Len_2, "ENGLISH", Nothing)

                Output.AddBlank()

                Output.AddLine("CALCULATE STRESSES:", Nothing, HorizontalAlignment.Left, 12, FontStyle.Regular)

                Output.Add1Desc3Cols("fa:    Axial Stress - V/Ax", FA1 / 1000, FA2 / 1000, FA3 / 1000, Unit_Stress_Big, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("fb:    Bending Strss - M/Sx", FB1 / 1000, FB2 / 1000, FB3 / 1000, Unit_Stress_Big, "ENGLISH", Nothing)
                Output.Add1Desc3Cols("fb':   Localized Bending Stress", Fbp / 1000, Fbp_Run / 1000, Fbp_Top / 1000, Unit_Stress_Big, "ENGLISH", Nothing)
                Output.Add1Desc3Cols("fh':   Hoop Stress", Fh / 1000, Fh_Run / 1000, Fh_Top / 1000, Unit_Stress_Big, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("Fhe:   Elas Hoop - 0.4*E*T/OD", Fhe / 1000, Fhe_end / 1000, Fhe_Top / 1000, Unit_Stress_Big, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("Fhc:   Hoop Comp - Fys", Fhc / 1000, Fhc_Run / 1000, Fhc_Top / 1000, Unit_Stress_Big, "ENGLISH", Nothing)
                Output.Add1Desc3Cols("FhcA:  Allow Hoop Comp-Fhc*.5", (Fhc * 0.5) / 1000, (Fhc_Run * 0.5) / 1000, (Fhc_Top * 0.5) / 1000, Unit_Stress_Big, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("Fxe:   Crit Elas-2*0.3*E*T/OD", Fxe / 1000, Fxe_Run / 1000, Fxe_Top / 1000, Unit_Stress_Big, "ENGLISH", Nothing)
                Output.Add1Desc3Cols("Fxc:   Crit Lcl Bklng - Fy", Fxc / 1000, Fxc_Run / 1000, Fxc_Top / 1000, Unit_Stress_Big, "ENGLISH", Nothing)

                Output.Add1Desc3Cols("Stot:  Total Stress Check 1: fa + fb", Stot / 1000, Stot_Run / 1000, Stot_Top / 1000, Unit_Stress_Big, "ENGLISH", Nothing)
                Output.Add1Desc3Cols("Stot1: Total Stress Check 2: fa + fb + fbp", Stot1 / 1000, Stot1_Run / 1000, Stot1_Top / 1000, Unit_Stress_Big, "ENGLISH", Nothing)

                If ASD Then
                    Output.Add1Desc3Cols("Fb:    Allow Bend (ASD): .6*Fxc", Fb_Allow / 1000, Fb_Allow_Run / 1000, Fb_Allow_Top / 1000, Unit_Stress_Big, "ENGLISH", Nothing)
                Else : Output.Add1Desc3Cols("Fb:    Allow Bend (LRFD): .9*Fxc", Fb_Allow / 1000, Fb_Allow_Run / 1000, Fb_Allow_Top / 1000, Unit_Stress_Big, "ENGLISH", Nothing)
                End If

                Output.Add1Desc3Cols("Fh:    Min(Fb, 0.5*Fhc)", Math.Min(Fb_Allow, 0.5 * Fhc) / 1000, Math.Min(Fb_Allow_Run, 0.5 * Fhc_Run) / 1000, Math.Min(Fb_Allow_Top, 0.5 * Fhc_Top) / 1000, Unit_Stress_Big, "ENGLISH", Nothing)
                Output.AddBlank()

                'Define Columns
                Dim col1Width As Integer = 20
                Dim col2Width As Integer = 9
                Dim col3Width As Integer = 9
                Dim col4Width As Integer = 9
                Dim col5Width As Integer = 9
                Dim col6Width As Integer = 9
                Dim col7Width As Integer = 9

                ' Each ArrayList is one table column. Rows are appended to them in step, one entry
                ' per check, so the nth entry of each list describes the same check as the nth
                ' name in CheckList.
                Dim RatioList As New ArrayList
                Dim SmallRatioList As New ArrayList
                Dim LargeRatioList As New ArrayList
                Dim CheckList As New ArrayList
                Dim SmallResultList As New ArrayList
                Dim LargeResultList As New ArrayList
                Dim ConeRatioList As New ArrayList
                Dim ConeResultList As New ArrayList

                'fill array lists
                Dim Ratio_Small(20) As Double
                Dim Ratio_Cone(20) As Double
                Dim Ratio_Large(20) As Double

                CheckList.Add("Check 1: Stot / Fb")
                SmallRatioList.Add(Result_Stot)
                SmallResultList.Add(Criteria_1)
                ConeRatioList.Add(Result_Stot_Run)
                ConeResultList.Add(Criteria_1_Run)
                LargeRatioList.Add(Result_Stot_Top)
                LargeResultList.Add(Criteria_1_Top)

                CheckList.Add("Check 2: Stot1 / Ft")
                SmallRatioList.Add(Result_Stot1)
                SmallResultList.Add(Criteria_2)
                ConeRatioList.Add(Result_Stot1_Run)
                ConeResultList.Add(Criteria_2_Run)
                LargeRatioList.Add(Result_Stot1_Top)
                LargeResultList.Add(Criteria_2_Top)

                CheckList.Add("Check 3: fh' < Fh")
                SmallRatioList.Add(Result_Shp)
                SmallResultList.Add(Criteria_3)
                ConeRatioList.Add(Result_Shp_Run)
                ConeResultList.Add(Criteria_3_Run)
                LargeRatioList.Add(Result_Shp_Top)
                LargeResultList.Add(Criteria_3_Top)

                ' These per-station maxima of the three check ratios fill the "Stiff Ring Req'd?"
                ' row, and they set MaxRatio when no ring row exists.
                Dim Ratio_Small_Max As Double = ValretroFunctions.Maxvalue(Result_Stot, Result_Stot1, Result_Shp)
                Dim Ratio_Cone_Max As Double = ValretroFunctions.Maxvalue(Result_Stot_Run, Result_Stot1_Run, Result_Shp_Run)
                Dim Ratio_Large_Max As Double = ValretroFunctions.Maxvalue(Result_Stot_Top, Result_Stot1_Top, Result_Shp_Top)

                CheckList.Add("Stiff Ring Req'd?")
                SmallRatioList.Add(Ratio_Small_Max)
                SmallResultList.Add(Flag_Ring_Req_Small)
                ConeRatioList.Add(Ratio_Cone_Max)
                ConeResultList.Add(Flag_Cone_Pass_Fail)
                LargeRatioList.Add(Ratio_Large_Max)
                LargeResultList.Add(Flag_Ring_Req_Large)

                Dim Ring_Cols As Boolean

                ' A fifth table row, for ring adequacy, appears only when at least one end needs a
                ' ring.
                If Flag_Ring_Req_Small = Ring_Reqd Or Flag_Ring_Req_Large = Ring_Reqd Then
                    Ring_Cols = True
                    CheckList.Add("Stiff Ring Adequate?")
                Else
                    Ring_Cols = False
                End If

                ' Resets the verdict, so the ring blocks and the closing summary below decide it
                ' afresh; earlier assignments do not carry past this line.
                Output_Result = "PASS"

                Dim Stiff_Ring_Output As ValretroOutput.clsOutput_Collection
                Dim Ratio_Small_Area, Ratio_Small_I, Ratio_Small_Ring As Double

                ' Builds a detail block for the small-end ring. The Fy and E shown are those of
                ' the small-end riser element, not values read from the ring.
                If Flag_Ring_Req_Small = Ring_Reqd Then

                    Stiff_Ring_Output = New ValretroOutput.clsOutput_Collection

                    If StifRing_Bot IsNot Nothing Then
                        ' Recomputes for the report the same area and inertia ratios as
                        ' Ratio_Ring_Bot above.
                        Ratio_Small_Area = Required_Area_Small / Area_Ring_Bot
                        Ratio_Small_I = I_Req_Small / I_Ring_Bot
                        Ratio_Small_Ring = ValretroFunctions.Maxvalue(Ratio_Small_Area, Ratio_Small_I)

                        Stiff_Ring_Output.AddLine("Stiffening Ring at Small End:", Nothing,
                               HorizontalAlignment.Left, 12, FontStyle.Regular)

                        Stiff_Ring_Output.Add("Type", "Stiffening Ring Type",
                               StifRing_Bot.Stiff_Ring_ID, Units, Unit_String, Nothing)

                        Stiff_Ring_Output.Add("Fy", "Yield Stress of Stiffening Ring",
                               (Riser_Elem_Bot.Fy(Hot)) / 1000, "ENGLISH",
                               Unit_Stress_Big, Nothing)

                        Stiff_Ring_Output.Add("E", "Modulus of Elasticity of Stiffening Ring",
                               (Riser_Elem_Bot.E(Hot)) / 1000, "ENGLISH", Unit_Stress_Big, Nothing)

                        Stiff_Ring_Output.Add("Ar", "Required Area of Stiffening Ring",
                               Required_Area_Small, "ENGLISH", Unit_Len_2, Nothing)

                        Stiff_Ring_Output.Add("A", "Actual Area of Stiffening RIng",
                               Area_Ring_Bot, "ENGLISH",
                               Unit_Len_2, Nothing)

                        Stiff_Ring_Output.Add("Aratio", "Unity Ratio for Area:  Ar / A",
                               Ratio_Small_Area, "ENGLISH",
                               Unit_Unity, Nothing)

                        Stiff_Ring_Output.Add("Ir", "Required Moment of Inertia of Stiffening Ring",
                               I_Req_Small, "ENGLISH", Unit_Len_4, Nothing)

                        Stiff_Ring_Output.Add("I", "Actual Moment of Inertia of Stiffening Ring",
                               I_Ring_Bot, "ENGLISH",
                               Unit_Len_4, Nothing)

                        Stiff_Ring_Output.Add("Iratio", "Unity Ratio for Mom of I:  Ir / I",
                               Ratio_Small_I, "ENGLISH", Unit_Unity, Nothing)

                        Stiff_Ring_Output.AddBlank()
                        If Ratio_Small_Ring > 1 Then
                            Output_Result = "FAIL"
                            SmallResultList.Add("FAIL")
                        Else : SmallResultList.Add("PASS")
                        End If

                        SmallRatioList.Add(Ratio_Small_Ring)
                    Else
                        ' With no ring present, this end's adequacy row shows 99 as its ratio and
                        ' FAIL, followed by a red explanation in the detail block.
                        SmallRatioList.Add(99)
                        SmallResultList.Add("FAIL")

                        Stiff_Ring_Output.AddLine("A Small end stiffening ring is required, but none has been provided.", Color.Red, HorizontalAlignment.Left, 12, FontStyle.Regular)
                        Stiff_Ring_Output.AddLine("Therefore the design of the cone is Failing.", Color.Red, HorizontalAlignment.Left, 12, FontStyle.Regular)
                        Output_Result = "FAIL"
                    End If

                    Output.Add(Stiff_Ring_Output)
                Else

                End If

                If Flag_Cone_Pass_Fail = "FAIL" Then Output_Result = "FAIL"

                ' Adds a placeholder 0 and N/A so the taper columns have an entry on the
                ' ring-adequacy row.
                If Ring_Cols Then
                    ConeRatioList.Add(0)
                    ConeResultList.Add("N/A")
                End If

                Dim Stiff_Ring_Output_Top As ValretroOutput.clsOutput_Collection
                Dim Ratio_Large_Area, Ratio_Large_I, Ratio_Large_Ring As Double

                If Flag_Ring_Req_Large = Ring_Reqd Then

                    Stiff_Ring_Output_Top = New ValretroOutput.clsOutput_Collection

                    If StifRing_Top IsNot Nothing Then
                        Ratio_Large_Area = Required_Area_Large / Area_Ring_Top
                        Ratio_Large_I = I_Req_Large / I_Ring_Top
                        Ratio_Large_Ring = ValretroFunctions.Maxvalue(Ratio_Large_Area, Ratio_Large_I)

                        Stiff_Ring_Output_Top.AddLine("Stiffening Ring at Large End:", Nothing,
                               HorizontalAlignment.Left, 12, FontStyle.Regular)

                        Stiff_Ring_Output_Top.Add("Type", "Stiffening Ring Type",
                               StifRing_Top.Stiff_Ring_ID, Units, Unit_String, Nothing)

                        Stiff_Ring_Output_Top.Add("Fy", "Yield Stress of Stiffening Ring",
                               (Riser_Elem_Top.Fy(Hot)) / 1000, "ENGLISH",
                               Unit_Stress_Big, Nothing)

                        Stiff_Ring_Output_Top.Add("E", "Modulus of Elasticity of Stiffening Ring",
                               (Riser_Elem_Top.E(Hot)) / 1000, "ENGLISH", Unit_Stress_Big, Nothing)

                        Stiff_Ring_Output_Top.Add("Ar", "Required Area of Stiffening Ring",
                               Required_Area_Large, "ENGLISH", Unit_Len_2, Nothing)

                        Stiff_Ring_Output_Top.Add("A", "Actual Area of Stiffening RIng",
                                   Area_Ring_Top, "ENGLISH",
                                   Unit_Len_2, Nothing)

                        Stiff_Ring_Output_Top.Add("Aratio", "Unity Ratio for Area:  Ar / A",
                                   Ratio_Large_Area, "ENGLISH",
                                   Unit_Unity, Nothing)

                        Stiff_Ring_Output_Top.Add("Ir", "Required Moment of Inertia of Stiffening Ring",
                                   I_Req_Large, "ENGLISH", Unit_Len_4, Nothing)

                        Stiff_Ring_Output_Top.Add("I", "Actual Moment of Inertia of Stiffening Ring",
                                   I_Ring_Top, "ENGLISH",
                                   Unit_Len_4, Nothing)

                        Stiff_Ring_Output_Top.Add("Iratio", "Unity Ratio for Mom of I:  Ir / I",
                                   Ratio_Large_I, "ENGLISH", Unit_Unity, Nothing)

                        Stiff_Ring_Output_Top.AddBlank()
                        If Ratio_Large_Ring > 1 Then
                            Output_Result = "FAIL"
                            LargeResultList.Add("FAIL")
                        Else : LargeResultList.Add("PASS")
                        End If

                        LargeRatioList.Add(Ratio_Large_Ring)

                    Else
                        LargeRatioList.Add(99)
                        LargeResultList.Add("FAIL")
                        Output_Result = "FAIL"

                        Stiff_Ring_Output_Top.AddLine("A Large end stiffening ring is required, but none has been provided.", Color.Red, HorizontalAlignment.Left, 12, FontStyle.Regular)
                        Stiff_Ring_Output_Top.AddLine("Therefore the design of the cone is Failing.", Color.Red, HorizontalAlignment.Left, 12, FontStyle.Regular)
                    End If

                    Output.Add(Stiff_Ring_Output_Top)

                Else
                    ' The large-end columns get the same placeholder when only the small end
                    ' required a ring, keeping them as long as the check-name column.
                    If Ring_Cols Then
                        LargeRatioList.Add(0)
                        LargeResultList.Add("N/A")
                    End If
                End If

                ' Builds the table with seven columns: the check names, then a ratio and a result
                ' for each of the small end, taper and large end, with the heading pairs grouping
                ' the columns by station.
                TOC_Table = New ValretroTables.clsTableData

                With TOC_Table
                    .Cols.AddCol("Check", "", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, CheckList, "ENGLISH", Units)
                    .Cols.AddCol("Small", "Ratio", Unit_Unity, HorizontalAlignment.Right, HorizontalAlignment.Center, SmallRatioList, "ENGLISH", Units)
                    .Cols.AddCol("Small", "Result", Unit_String, HorizontalAlignment.Center, HorizontalAlignment.Center, SmallResultList, "ENGLISH", Units)
                    .Cols.AddCol("Cone", "Ratio", Unit_Unity, HorizontalAlignment.Right, HorizontalAlignment.Center, ConeRatioList, "ENGLISH", Units)
                    .Cols.AddCol("Cone", "Result", Unit_String, HorizontalAlignment.Center, HorizontalAlignment.Center, ConeResultList, "ENGLISH", Units)
                    .Cols.AddCol("Large", "Ratio", Unit_Unity, HorizontalAlignment.Right, HorizontalAlignment.Center, LargeRatioList, "ENGLISH", Units)
                    .Cols.AddCol("Large", "Result", Unit_String, HorizontalAlignment.Center, HorizontalAlignment.Center, LargeResultList, "ENGLISH", Units)
                    .SetAll("", "", "", 4, 85, Font_Normal, Font_Normal, True, False, True, True, False, HorizontalAlignment.Center, False)
                End With

                Output.AddTable(TOC_Table, Nothing)
                Output.AddBlank()

                ' Writes the closing summary and sets MaxRatio. When ring rows exist and a ring
                ' was found, MaxRatio is the largest of the two ring ratios and the taper maximum,
                ' so an end whose ring passes no longer carries its failing stress ratios. When a
                ' ring is required but none exists at either end, the 99 entries force a failing
                ' ratio. Without ring rows, MaxRatio is the worst of the three station maxima.
                If Ring_Cols Then
                    If StifRing_Bot IsNot Nothing Or StifRing_Top IsNot Nothing Then
                        ' If any ring ratio exceeds 1 the cone fails. Otherwise the rings cover
                        ' both ends, and the outcome rests on whether the taper's own maximum
                        ' ratio exceeds 1.
                        If Ratio_Ring_Bot > 1 Or Ratio_Ring_Top > 1 Then
                            Output.AddLine("The cone requires one or more stiffening rings but the rings provided are", Color.Red, HorizontalAlignment.Left, 12, FontStyle.Regular)
                            Output.AddLine("not adequate to satisfy the requirements; therefore, the cone design has FAILED", Color.Red, HorizontalAlignment.Left, 12, FontStyle.Regular)
                            Output_Result = "FAIL"
                            MaxRatio = ValretroFunctions.Maxvalue(Ratio_Ring_Bot, Ratio_Ring_Top, Ratio_Cone_Max)
                        Else
                            If Ratio_Cone_Max > 1 Then
                                Output.AddLine("The cone thickness Is Not adequate and so the cone analysis has FAILED", Color.Red, HorizontalAlignment.Center, 12, FontStyle.Regular)
                                Output_Result = "FAIL"
                            Else
                                Output.AddLine("Although there are some indications Of FAIL above subsequent checks have verified", Color.Green, HorizontalAlignment.Center, 12, FontStyle.Regular)
                                Output.AddLine("that the stiffening rings address all problems And the cone design Is acceptable.", Color.Green, HorizontalAlignment.Center, 12, FontStyle.Regular)
                                Output_Result = "PASS"
                            End If
                            MaxRatio = ValretroFunctions.Maxvalue(Ratio_Ring_Bot, Ratio_Ring_Top, Ratio_Cone_Max)
                        End If
                    Else
                        MaxRatio = ValretroFunctions.Maxvalue(99, 99, Ratio_Cone_Max)
                    End If
                Else
                    If Ratio_Cone_Max > 1 Then
                        Output.AddLine("The cone thickness Is Not adequate And so the cone analysis has failed", Color.Red, HorizontalAlignment.Center, 12, FontStyle.Regular)
                        Output_Result = "FAIL"
                    Else
                        Output.AddLine("All cone analysis checks Passed And the cone design Is Acceptable", Color.Green, HorizontalAlignment.Center, 12, FontStyle.Regular)
                        Output_Result = "PASS"
                    End If

                    MaxRatio = ValretroFunctions.Maxvalue(Ratio_Small_Max, Ratio_Large_Max, Ratio_Cone_Max)
                End If

                Output.AddBlank()

                Return Output

            Catch ex As Exception
                Throw ex
            End Try

        End Function

    End Class

    ''' <summary>
    ''' A typed collection of cones built on CollectionBase, with two settings that Clone carries
    ''' over to the copy.
    ''' </summary>
    Public Class clsCone_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' Clone is the only method here that reads these two fields; Arraylist_Elev takes its
        ''' element count from the diameter collection passed to it.
        ''' </summary>
        Public Elev_Adj As Double
        Public Cone_Num_Elem As Integer

        ''' <summary>
        ''' Builds a cone from the eight values through SetAll and appends it to the end of the
        ''' list.
        ''' </summary>
        Public Sub Add(ByVal Elev_Top As Double, ByVal Elev_Bot As Double, ByVal Dia_Top As Double, ByVal Dia_Bot As Double, ByVal Dia_Type As String _
                    , ByVal Thk As Double, ByVal Stiff_Top As Double, ByVal Stiff_Bot As Double)

            'Create a new object instance
            Dim NewClsCone As New clsCone
            NewClsCone.SetAll(Elev_Top, Elev_Bot, Dia_Top, Dia_Bot, Dia_Type, Thk, Stiff_Top, Stiff_Bot)

            'Add the object to the collection
            List.Add(NewClsCone)

        End Sub

        ''' <summary>
        ''' Appends the instance itself, so later changes made through the caller's reference show
        ''' up in the collection.
        ''' </summary>
        Public Sub Add(ByVal Inst As clsCone)

            List.Add(Inst)

        End Sub

        ''' <summary>
        ''' An out-of-range index shows a message box and leaves the list unchanged instead of
        ''' throwing, so a caller sees no error apart from the dialog.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)

            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not Valid!")
            Else
                List.RemoveAt(index)
            End If

        End Sub

        ''' <summary>
        ''' Casts the stored object back to clsCone; an out-of-range index throws from the
        ''' underlying list.
        ''' </summary>
        Public Default ReadOnly Property Item(ByVal Index As Integer) As clsCone

            Get
                Return CType(List(Index), clsCone)
            End Get

        End Property

        ''' <summary>
        ''' Copies each cone through clsCone.Clone, so the new collection does not share cone
        ''' objects with this one. The two settings are copied inside the loop, so the copy of an
        ''' empty collection keeps them at 0.
        ''' </summary>
        Public Function Clone() As clsCone_Collection

            Dim NewColl As New clsCone_Collection

            'Use a "for each" to create each new object in the new collection
            Dim Cone_Item As clsCone
            For Each Cone_Item In List
                NewColl.Add(Cone_Item.Clone)
                NewColl.Elev_Adj = Elev_Adj
                NewColl.Cone_Num_Elem = Cone_Num_Elem
            Next Cone_Item

            Return NewColl

        End Function

        ''' <summary>
        ''' Returns interior node elevations for meshing. Each cone with positive height is split
        ''' into Cone_Num_Elem equal pieces, and the elevations between the pieces are listed,
        ''' without the two end elevations. For example, Elev_Bot 10, Elev_Top 16 and three pieces
        ''' give 12 and 14. The list grows cone by cone in collection order.
        ''' </summary>
        Public Function Arraylist_Elev(ByVal Diameters As Riser_Diameters.clsDiameter_Collection) As ArrayList

            Dim Elev_Arraylist As New ArrayList

            Try

                'Create number of elements for each cone description
                'distribute the elements evenly along the cone

                If Diameters.Cone_Num_Elem = 0 Then
                    ' A count of zero on the diameter collection is replaced by 3 and written back
                    ' to that collection, so the caller's object is changed.
                    Diameters.Cone_Num_Elem = 3
                End If

                Dim ConeNumElem As Double = Diameters.Cone_Num_Elem

                For Index As Integer = 0 To List.Count - 1
                    Dim Cone = CType(List(Index), clsCone)
                    With Cone

                        Dim ElevDel As Double = (.Elev_Top - .Elev_Bot) / ConeNumElem
                        Dim DiaDel As Double = (.Dia_Bot - .Dia_Top) / ConeNumElem

                        ' A cone whose top is not above its bottom adds no elevations.
                        If ElevDel > 0 Then
                            Dim DiaBot As Double = .Dia_Bot

                            For i As Integer = 1 To CInt(ConeNumElem - 1)
                                Dim Elev As Double = .Elev_Bot + ElevDel * i
                                DiaBot += DiaDel * i
                                Elev_Arraylist.Add(Elev)
                            Next i

                        End If
                    End With
                Next

                Return Elev_Arraylist

            Catch Ex As Exception
                Throw Ex
            End Try

        End Function

        ''' <summary>
        ''' Returns the interpolated diameter at Elev from the first cone whose span contains it.
        ''' Each span excludes its bottom elevation and includes its top, so an elevation exactly at
        ''' a cone's bottom, or outside every cone, returns 0.
        ''' </summary>
        Public Function Find_Dia(ByVal Elev As Double) As Double    'CALC LOCAL DIA IN THE GIVEN CONE

            Dim Dia As Double = 0

            Try
                'There should only be one cone at any given elevation

                For Index As Integer = 0 To List.Count - 1
                    Dim Cone = CType(List(Index), clsCone)
                    With Cone
                        ' The bottom-exclusive test keeps a shared elevation between two stacked
                        ' cones from matching the upper one.
                        If Elev <= .Elev_Top And Elev > .Elev_Bot Then
                            Dia = ValretroFunctions.Interpolate(CSng(.Dia_Bot), _
                                        CSng(.Dia_Top), CSng(.Elev_Bot), CSng(Elev), CSng(.Elev_Top))
                            Exit For
                        End If
                    End With
                Next

                Return Dia

            Catch Ex As Exception
                Throw Ex
            End Try

        End Function

        ''' <summary>
        ''' Runs each cone against every entry of FEA.LoadInfo that is not primary and whose
        ''' combination in LoadCombos is marked as a stress check. For each cone it keeps only the
        ''' output with the highest returned ratio, and TOC gains one entry per reported cone.
        ''' </summary>
        Public Function Cone_analysis(ByVal FEA As Valretro_RisFEA.clsRisFEA, ByVal LoadCombos As Valretro_Loading.clsLoadCombo_Collection, ByRef TOC As ValretroOutput.clsTOC_Collection, ByVal Units As String, ByVal LiftAnal As Boolean) As ValretroOutput.clsOutput_Collection

            'ANALYZES EACH CONE FOR EVERY NON PRIMARY LOAD COMBINATION THAT IS A STRESS CHECK
            'ONLY THE LOAD COMBINATION WITH THE HIGHEST RATIO OF EACH CONE IS REPORTED

            Try

                ' Output collects one selected report per cone. Outs, Ratios and TOCs are created
                ' here, but only the per-cone lists below are filled.
                Dim Output As New ValretroOutput.clsOutput_Collection
                Dim Outs As New List(Of ValretroOutput.clsOutput_Collection)
                Dim Ratios As New ArrayList
                Dim TOCs As New List(Of ValretroOutput.clsTOC_Collection)

                For Index As Integer = 0 To List.Count - 1

                    Dim Cone = CType(List(Index), clsCone)

                    Dim Outs_Cone As New List(Of ValretroOutput.clsOutput_Collection)
                    Dim Ratios_Cone As New ArrayList
                    Dim TOCS_Cone As New List(Of ValretroOutput.clsTOC_Collection)

                    For LoadComboIndex As Integer = 0 To FEA.LoadInfo.Count - 1

                        Dim LoadItem = FEA.LoadInfo(LoadComboIndex)

                        ' A load number with no matching combination is skipped, as is a
                        ' combination whose Stress flag is False.
                        Dim Loadid = LoadCombos.FindCombo(LoadItem.LoadNum) 'LOADCOMBO
                        Dim LoadNum = LoadItem.LoadNum 'LOADINFO

                        Dim LoadNumCheck As Boolean

                        If Loadid Is Nothing Then
                            LoadNumCheck = False
                        Else
                            If Loadid.Stress Then
                                LoadNumCheck = True
                            Else
                                LoadNumCheck = False
                            End If
                        End If

                        'Primary loads are not included in the loadcombos list
                        If Not LoadItem.PrimaryLoad And LoadNumCheck Then

                            ' The members along the Y axis at x = 0 and z = 0 that meet the cone's
                            ' top and bottom elevations supply the end forces for this load
                            ' number.
                            Dim Joint_Top As Integer = FEA.Joints.FindJointNum(0, Cone.Elev_Top, 0)
                            Dim Joint_Bot As Integer = FEA.Joints.FindJointNum(0, Cone.Elev_Bot, 0)
                            Dim Memb_Top As Integer = FEA.Members.FindMembNum(FEA, Member_Axis.Y, 0, Cone.Elev_Top, 0)
                            Dim Memb_Bot As Integer = FEA.Members.FindMembNum(FEA, Member_Axis.Y, 0, Cone.Elev_Bot, 0)

                            ' Force_Top and Force_Bot go to Cone_Analysis in that order, and
                            ' Cone_Analysis itself decides which one acts at the small end.
                            Dim Force_Top = FEA.MemberEndForces.GetForces(Memb_Top, ResultsStorage.EndForce, LoadNum, 0)
                            Dim Force_Bot = FEA.MemberEndForces.GetForces(Memb_Bot, ResultsStorage.EndForce, LoadNum, 0)

                            Dim OutCone1 As New ValretroOutput.clsOutput_Collection
                            Dim TOCCone As New ValretroOutput.clsTOC_Collection

                            Dim RatioTop As Double

                            ' RatioTop receives the ByRef MaxRatio, which decides both the
                            ' header's PASS or FAIL and the later choice of which combination to
                            ' report.
                            Dim OutCone As ValretroOutput.clsOutput_Collection = Cone.Cone_Analysis(FEA, LoadCombos.ASD, _
                                                                             Force_Top, Force_Bot, RatioTop, _
                                                                             Units, TOC)

                            Dim Result As String

                            ' A governing ratio of exactly 1 still counts as PASS in the header.
                            If RatioTop > 1 Then
                                Result = "FAIL"
                            Else
                                Result = "PASS"
                            End If

                            Dim LineString As String = ""
                            Dim Heading1 As String = ""
                            Dim Heading2 As String = ""

                            ' Lift analyses put the riser angle in the line and the heading;
                            ' otherwise the line shows the load number. Both headings show the
                            ' cone's top and bottom elevations in the chosen units.
                            If LiftAnal Then
                                LineString = "Cone # " & StrInt(Index + 1) & ", Lift Angle = " & FEA.Config.RiserAngle.ToString & " Deg"
                                Heading1 = "Cone Analysis per API RP 2A-WSD: Elev " & Unit_Elev2.SendStrToForm(Cone.Elev_Top, Units, True, True) _
                                            & " to " & Unit_Elev2.SendStrToForm(Cone.Elev_Bot, Units, True, True) & ", Lift Angle = " & FEA.Config.RiserAngle.ToString & " Deg"

                                Heading2 = "Load Combination # " & StrInt(LoadItem.LoadNum) _
                                            & ", " & LoadItem.LoadDesc_Long
                            Else
                                LineString = "Cone # " & StrInt(Index + 1) & ", Load # " & StrInt(LoadNum)
                                Heading1 = "Cone Analysis per API RP 2A-WSD: Elev " & Unit_Elev2.SendStrToForm(Cone.Elev_Top, Units, True, True) _
                                            & " to " & Unit_Elev2.SendStrToForm(Cone.Elev_Bot, Units, True, True)

                                Heading2 = "Load Combination # " & StrInt(LoadItem.LoadNum) _
                                            & ", " & LoadItem.LoadDesc_Long
                            End If

                            OutCone1.AddBlank()

                            OutCone1.AddHdr(LineString, Heading1, Heading2, _
                                            Result, HorizontalAlignment.Center, Nothing, _
                                             12, FontStyle.Bold)

                            OutCone1.Add(OutCone)

                            ' The three per-cone lists grow together, so an index found in
                            ' Ratios_Cone selects the matching output and TOC entry.
                            Outs_Cone.Add(OutCone1)
                            Ratios_Cone.Add(RatioTop)
                            TOCS_Cone.Add(TOCCone)

                        End If

                    Next

                    ' Reports only the first combination whose ratio equals the maximum. A cone
                    ' with no qualifying combination adds nothing to Output or TOC.
                    Dim Max_Cone_Ratio As Double = ValretroFunctions.Arraylist_Max(Ratios_Cone, False)

                    For CountOuts As Integer = 0 To Outs_Cone.Count - 1
                        If Ratios_Cone(CountOuts) = Max_Cone_Ratio Then
                            Output.Add(Outs_Cone(CountOuts))
                            ' The entry added to TOC is the TOCCone created for that combination,
                            ' which nothing in this loop fills.
                            TOC.Add(TOCS_Cone(CountOuts))
                            Exit For
                        End If
                    Next

                Next

                Return Output

            Catch ex As Exception
                Throw ex
            End Try

        End Function

    End Class

End Module
