Public Module AISC

    ''' <summary>
    ''' sm is the slenderness where the two curves meet, sqrt(2 * pi^2 * E / Fy); with E/Fy = 580 it
    ''' is 107.0. At Slend = sm the divisor is 5/3 + 3/8 - 1/8 = 23/12, the same as the fixed
    ''' divisor of the elastic branch.
    ''' </summary>
    Public Function AISCAllowAxial(ByVal Fy As Single, ByVal E As Single,
                                   ByVal Slend As Single) As Double
        Dim sm As Single
        ' Steel ParamBuilder Specification page 5-30, Equations E2-4, E2-3.
        sm = CSng((2! * Math.PI ^ 2 * E / Fy) ^ 0.5)
        If Slend <= sm Then
            ' E2-4
            AISCAllowAxial = (1! - Slend ^ 2 / (2 * sm ^ 2)) * Fy /
                             (5 / 3 + 3 * Slend / (8 * sm) - Slend ^ 3 / (8 * sm ^ 3))
        Else
            AISCAllowAxial = 12 * Math.PI ^ 2 * E /
                             (23 * Slend ^ 2)
        End If
    End Function

    ''' <summary>
    ''' Holds the results of one cylinder check. ASD defaults to False, which makes
    ''' Calc_AISC_Cylinder apply the LRFD factors.
    ''' </summary>
    Public Class clsAISCAllow

        Private _Dt As Double
        Public Property Dt As Double
            Get
                Return _Dt
            End Get
            Set(value As Double)
                _Dt = value
            End Set
        End Property

        Private _Classification As String
        Public Property Classification As String
            Get
                Return _Classification
            End Get
            Set(value As String)
                _Classification = value
            End Set
        End Property

        Private _Q As Double
        Public Property Q As Double
            Get
                Return _Q
            End Get
            Set(value As Double)
                _Q = value
            End Set
        End Property

        Private _Fe As Double
        Public Property Fe As Double
            Get
                Return _Fe
            End Get
            Set(value As Double)
                _Fe = value
            End Set
        End Property

        Private _Fcr As Double
        Public Property Fcr As Double
            Get
                Return _Fcr
            End Get
            Set(value As Double)
                _Fcr = value
            End Set
        End Property

        Private _FcrB As Double
        Public Property FcrB As Double
            Get
                Return _FcrB
            End Get
            Set(value As Double)
                _FcrB = value
            End Set
        End Property

        Private _Pn As Double
        Public Property Pn As Double
            Get
                Return _Pn
            End Get
            Set(value As Double)
                _Pn = value
            End Set
        End Property

        Private _Pc As Double
        Public Property Pc As Double
            Get
                Return _Pc
            End Get
            Set(value As Double)
                _Pc = value
            End Set
        End Property

        Private _Mn As Double
        Public Property Mn As Double
            Get
                Return _Mn
            End Get
            Set(value As Double)
                _Mn = value
            End Set
        End Property

        Private _Mc As Double
        Public Property Mc As Double
            Get
                Return _Mc
            End Get
            Set(value As Double)
                _Mc = value
            End Set
        End Property

        Private _FbAllow As Double
        Public Property FbAllow As Double
            Get
                Return _FbAllow
            End Get
            Set(value As Double)
                _FbAllow = value
            End Set
        End Property

        Private _FaAllow As Double
        Public Property FaAllow As Double
            Get
                Return _FaAllow
            End Get
            Set(value As Double)
                _FaAllow = value
            End Set
        End Property

        Private _Mn_Yield As Double
        Public Property Mn_Yield As Double
            Get
                Return _Mn_Yield
            End Get
            Set(value As Double)
                _Mn_Yield = value
            End Set
        End Property

        Private _Mn_Local As Double
        Public Property Mn_Local As Double
            Get
                Return _Mn_Local
            End Get
            Set(value As Double)
                _Mn_Local = value
            End Set
        End Property

        Private _Slend As Double
        Public Property Slend As Double
            Get
                Return _Slend
            End Get
            Set(value As Double)
                _Slend = value
            End Set
        End Property

        Private _ASD As Boolean
        Public Property ASD As Boolean
            Get
                Return _ASD
            End Get
            Set(value As Boolean)
                _ASD = value
            End Set
        End Property

        Sub New()

        End Sub

        ''' <summary>
        ''' The parameters shadow the backing fields of the same names, so each line sets the
        ''' property from its argument. ASD is not copied and keeps its value.
        ''' </summary>
        Public Sub SetAll(ByVal _Dt As Double, ByVal _Classification As String, ByVal _Q As Double, ByVal _Fe As Double, ByVal _Fcr As Double, ByVal _FcrB As Double, ByVal _Pn As Double, ByVal _Pc As Double, ByVal _Mn As Double, ByVal _Mc As Double, ByVal _FbAllow As Double, ByVal _FaAllow As Double, ByVal _Mn_Yield As Double, ByVal _Mn_Local As Double, ByVal _Slend As Double)
            Dt = _Dt
            Classification = _Classification
            Q = _Q
            Fe = _Fe
            Fcr = _Fcr
            FcrB = _FcrB
            Pn = _Pn
            Pc = _Pc
            Mn = _Mn
            Mc = _Mc
            FbAllow = _FbAllow
            FaAllow = _FaAllow
            Mn_Yield = _Mn_Yield
            Mn_Local = _Mn_Local
            Slend = _Slend
        End Sub


        ''' <summary>
        ''' Every result property is overwritten except FcrB, which changes only for slender
        ''' sections. ASD is read, not set, so set it before calling. Corroded selects section
        ''' properties with the corrosion allowance removed; Hot selects the hot E and Fy.
        ''' </summary>
        Public Sub Calc_AISC_Cylinder(ByVal RisElem As clsRisElem,
                                    ByVal RisElems As clsRisElem_Collection,
                                    ByVal Corroded As Boolean,
                                    ByVal Hot As Boolean)

            Dim Thk_a As Single ' Compact limit Width/Thickness interval, AISC 14th E, Table B5.1.
            Dim Thk_b As Single ' Ninconpact limit Width/Thickness interval, AISC 14th E, Table B5.1.
            Dim Width_in As Single ' Width of the section - Inches.
            Dim Thk_act As Double ' Corroded Thk.
            Dim Len_unbraced_moment As Double ' Unbraced length for moment.
            Dim Limit_For_Moment As Double ' Lower elev of next dia >= 1.5 * RisElem dia.

            Try
                With RisElem
                    ' OD is in feet, so a 2 ft OD gives 24 in; with Thk_act 0.5 in, Dt is 48.
                    Width_in = .OD * 12
                    Thk_act = .Thk - .Corrosion(Corroded)
                    Dt = Width_in / Thk_act
                    ' With E = 29000 and Fy = 50 the limits are 40.6 and 179.8, so Dt = 48 is
                    ' NONCOMPACT.
                    Thk_a = 0.07 * .E(Hot) / .Fy(Hot)
                    Thk_b = 0.31 * .E(Hot) / .Fy(Hot)

                    ' *** MOMENT ALLOWABLE CHECKS ***

                    ' Moment yield. AISC E 14th, Eq F9-1.
                    Mn_Yield = .Fy(Hot) * .Zplastic(Corroded)

                    ' Moment local buckling limit. AISC E 14th, page 6-74.
                    If Dt <= Thk_a Then
                        ' Compact section.
                        Classification = "COMPACT"
                        Mn_Local = Mn_Yield
                    ElseIf Dt > Thk_a And Dt <= Thk_b Then
                        ' Noncompact section. AISC E 14th, Eq F9-7.
                        Classification = "NONCOMPACT"
                        Mn_Local = (0.021 * .E(Hot) / Dt + .Fy(Hot)) *
                                   .SecMod(Corroded)
                    Else
                        ' Slender section. AISC E 14th, Eq F9-
                        Classification = "SLENDER"
                        ' F9-11.
                        FcrB = 0.33 * .E(Hot) / Dt
                        ' FcrB is set only in this branch. For compact and noncompact sections it
                        ' keeps whatever value it had before.
                        Mn_Local = FcrB * .SecMod(Corroded)
                    End If

                    ' F9-2.
                    If Mn_Yield < Mn_Local Then
                        Mn = Mn_Yield
                    Else
                        Mn = Mn_Local
                    End If

                    ' *** Assume Shear is not in interaction with Moment ***

                    ' AISC D1, F1-1
                    If Not ASD Then
                        ' Load and resistance factor design condition.
                        Mc = Mn * 0.9
                    Else
                        ' Allowable stress design condition.
                        Mc = Mn / 1.67
                    End If

                    ' Stress form of Mc. Compact Mn uses the plastic modulus but this divides by
                    ' the elastic one, so FbAllow can exceed 0.9 * Fy.
                    FbAllow = Mc / .SecMod(Corroded)

                    ' Lengths
                    ' Unbraced length for moment:
                    ' If there is a smaller diameter length < 1.5 * the main RisElem diameter,
                    ' then the lowermost elevation of that smaller diameter length is unbraced.

                    ' Find the lower elevation of adjacent smaller diameters.
                    Dim Dia_bot As Double ' Diamtere of existing length below RisElem.
                    Dim El_bot As Double ' Bottom/uppermost elevation of Dia_bot. This is unbraced.
                    Dim El_top_limit As Double ' Top/lowermost elev of smaller Dia_bot that can be unbraced.

                    Dia_bot = RisElem.Dia()
                    El_top_limit = 0 ' No smaller diameter above.
                    El_bot = 9.0E+99 ' Project to the very bottom of model.

                    ' Enumerate the risers looking for the lower elevation of adjacent smaller diameters.
                    For Each RisElem2 As clsRisElem In RisElems
                        ' This also matches RisElem itself, so El_top_limit ends as the highest
                        ' elevation of any element with exactly this Dia. Elevations at or below 0
                        ' never raise it from its start value.
                        If RisElem2.Dia = Dia_bot And RisElem2.Elev > El_top_limit Then
                            ' There is a pipe of RisElem.OD below the reference.
                            El_top_limit = RisElem2.Elev
                        End If
                        ' For a positive Dia, RisElem itself never matches, since 1.5 * Dia
                        ' exceeds Dia. El_bot ends as the lowest elevation among elements at least
                        ' 1.5 times this diameter.
                        If RisElem2.Dia >= 1.5 * Dia_bot And RisElem2.Elev < El_bot Then
                            ' A lower end is found of next size >= 1.5 * RisElem OD.
                            El_bot = RisElem2.Elev
                        End If
                    Next
                    ' When no larger diameter is found, measure down to elevation 0 instead of the
                    ' sentinel.
                    If El_bot = 9.0E+99 Then El_bot = 0

                    ' Twice the span from the top of this diameter's run down to the lowest
                    ' larger-diameter element. For example, El_top_limit 100 and El_bot 60 give
                    ' 80. A negative result means the larger pipe lies above; it is replaced below
                    ' so that RisElem.Leff governs the Min.
                    Len_unbraced_moment = (El_top_limit - El_bot) * 2
                    If Len_unbraced_moment < 0 Then Len_unbraced_moment = 9.0E+99 ' Don't prevent other un-braced lengths from governing.
                    Limit_For_Moment = Math.Min(RisElem.Leff, Len_unbraced_moment)

                    ' *** Allowable Compressive Stress Determination ***

                    ' Slenderness. AISC E 14th, F2, B7.
                    Slend = Limit_For_Moment * 12 / .RadOfGyration(Corroded)

                    ' Euler stress.
                    Fe = Math.PI ^ 2 * .E(Hot) / (Slend ^ 2)

                    ' Only sections above Thk_b, the SLENDER classification, get a reduced Q.
                    ' Compact and noncompact sections both take Q = 1.
                    If Dt <= Thk_b Then
                        ' AISC Eq E3-2
                        If Slend <= 4.71 * (.E(Hot) / .Fy(Hot)) ^ 0.5 Then
                            Fcr = (0.658 ^ (.Fy(Hot) / Fe)) * .Fy(Hot)
                        Else
                            Fcr = 0.877 * Fe
                        End If
                        Q = 1! ' AISC Table B4.1
                    Else ' A noncompact section.
                        ' AISC B4.1a, equation 7-18, p 6-46, p 1-24
                        Q = 0.038 * .E(Hot) / (.Fy(Hot) * Dt) +
                            (2.0 / 3.0)
                        ' formula 1-26
                        If Slend <= 4.71 * (.E(Hot) / (Q * .Fy(Hot))) ^ 0.5 Then
                            Fcr = Q *
                                    (0.658 ^ ((Q * .Fy(Hot) / Fe))) *
                                    .Fy(Hot)
                        Else
                            Fcr = 0.877 * Fe
                        End If
                    End If

                    Pn = Fcr * .Area(Corroded)

                    If ASD Then
                        ' Allowable Stress Design (ASD)
                        Pc = Pn / 1.67
                    Else
                        ' Load and Resistance Factor Design (LRFD)
                        Pc = Pn * 0.9
                    End If

                    ' This reduces to Fcr / 1.67 or 0.9 * Fcr, since Pn was Fcr times the same
                    ' area.
                    FaAllow = Pc / .Area(Corroded)
                End With
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

    End Class

    Public Class clsAISCAllow_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' Returns Nothing when the list is empty or Index is past the last item.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsAISCAllow
            Get
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return List(Index)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Arguments must follow SetAll's order. ASD is not taken, so new elements keep ASD False.
        ''' </summary>
        Public Sub Add(ByVal Dt As Double, ByVal Classification As String, ByVal Q As Double,
                ByVal Fe As Double, ByVal Fcr As Double, ByVal FcrB As Double,
                ByVal Pn As Double, ByVal Pc As Double, ByVal Mn As Double,
                ByVal Mc As Double, ByVal FbAllow As Double, ByVal FaAllow As Double,
                ByVal Mn_Yield As Double, ByVal Mn_Local As Double, ByVal Slend As Double)


            Dim clsAISCAllow As New clsAISCAllow ' New Element.

            With clsAISCAllow
                .SetAll(Dt, Classification, Q, Fe, Fcr, FcrB, Pn, Pc, Mn, Mc,
                    FbAllow, FaAllow, Mn_Yield, Mn_Local, Slend)
            End With

            List.Add(clsAISCAllow)

        End Sub

    End Class

End Module
