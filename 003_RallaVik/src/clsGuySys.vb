Option Explicit On
Imports devDept.Geometry
Imports devDept.Eyeshot

Partial Public Module Module_Guys
#Region "Classes"
    Partial Public Class clsGuySys
#Region "Member Variables"
        Public Symmetrical As Boolean
#End Region
        Public Sub GuyPTandThermal(ByVal Diameters As Riser_Diameters.clsDiameter_Collection,
                                   ByVal Thickness As Riser_Thickness.clsThickness_Collection,
                                   ByVal RisElems As Riser_Elements.clsRisElem_Collection)


#Region "Guy Pretension Force and Direction Cosines"
            'What is this needed for?
            'To write the pretension forces in the fixed nodes of the guys.
            'Also to calculate the tension in the guy due to thermal expansion.
            'Write pretension forces    Needs riser diameter and pretension force
            'Components of Axial Force, solving for unknown forces in 3, 4, and 5 guy systems

            'Calculates Pretension force components for Symmetric locations
            Me.GuySets.Clear_Arraylist()
            For i As Integer = 0 To Me.GuySets.Count - 1
                'For each guy set, determine the ideal angle and length
                Dim gset As clsGuySet = Me.GuySets(i)
                Dim dmset As clsDMSet = Me.DMSets.Item(gset.DM_Num)
                Dim Xriser As Single
                Dim Ri_x As Single
                Dim Ri_y As Single
                Dim D_bot As Single
                Dim H As Single
                ' AngIdeal and LenIdeal are filled with Add and later read by index o, so each set
                ' must start empty.
                gset.ClearCalcVals()
                For o As Integer = 0 To Me.GuysPerSet - 1
                    'determine elevation and offset of the attachment point
                    Ri_x = dmset.Radius(o)
                    Ri_y = dmset.Elev(o)
                    'Calculate the offset factor of the riser based on the average guy offset in the location
                    D_bot = Diameters.FindDia(gset.Elev, Thickness, False)
                    Xriser = gset.Stack_Offset_Rad(Diameters, Thickness) / 12
                    H = gset.Elev

                    'Calculate the attachment points for the guys
                    gset.AngIdeal.Add(Math.Atan((H - Ri_y) / (Ri_x - Xriser)))
                    gset.LenIdeal.Add((((Ri_y - H) ^ 2 + (Ri_x - Xriser) ^ 2) ^ 0.5))
                Next
            Next

            'Calculate the initial guy pretension forces and thermal forces
            For iguys As Integer = 0 To Me.GuySets.Count - 1
                Dim GSET As clsGuySet = Me.GuySets(iguys)
                Dim DMSet As clsDMSet = Me.DMSets.Item(GSET.DM_Num)
                For o As Integer = 0 To Me.GuysPerSet - 1
                    'Calculate the cosine of the angle to calculate the direction cosine of the vector
                    'in the X,Y (vertical) and Z Direction.

                    GSET.Xvector.Add(Math.Cos(GSET.AngIdeal(o)) * Math.Cos(DegToRad(DMSet.Orien(o))))
                    GSET.Yvector.Add(Math.Sin(GSET.AngIdeal(o)))
                    GSET.Zvector.Add(Math.Cos(GSET.AngIdeal(o)) * Math.Sin(DegToRad(DMSet.Orien(o))))

                Next
                For o As Integer = 0 To Me.GuysPerSet - 1
                    GSET.PT.Add(GSET.Pretension)
                Next
                ' Symmetrical sets keep equal pretension in every guy, because equal forces
                ' already balance there.
                If Symmetrical = False Then
                    Dim A As Double = GSET.pt(0)
                    Dim B As Double = GSET.pt(1)
                    Dim C As Double = GSET.pt(2)
                    Dim D As Double = GSET.Xvector(0)
                    Dim E As Double = GSET.Xvector(1)
                    Dim F As Double = GSET.Xvector(2)
                    Dim G As Double = GSET.Zvector(0)
                    Dim H As Double = GSET.Zvector(1)
                    Dim I As Double = GSET.Zvector(2)
                    Dim J As Double
                    Dim K As Double
                    Dim L As Double

                    ' A 3-guy set has no fourth guy, so zeroing J, K and L drops its terms from
                    ' both balance equations.
                    If GuysPerSet = 3 Then
                        J = 0
                        K = 0
                        L = 0
                    Else
                        J = GSET.pt(3)
                        K = GSET.Xvector(3)
                        L = GSET.Zvector(3)
                    End If

                    If GuysPerSet = 3 Or GuysPerSet = 4 Then
                        ' Solves the horizontal force balance, where the sum of PT*Xvector and the
                        ' sum of PT*Zvector must both be zero. Guy 0 (and guy 3 in 4-guy sets)
                        ' keep the set pretension, and guys 1 and 2 are solved to balance them.
                        C = (-(A * G + J * L) + ((H / E) * (A * D + J * K))) * (1 / (I - ((F * H) / E)))
                        ' When guy 1 has almost no X component, B is taken from the Z balance so
                        ' it is not divided by a near-zero E.
                        If Math.Abs(E) < 0.01 Then
                            B = -(A * G + J * L + C * I) / H
                        Else
                            B = -(A * D + J * K + C * F) / E
                        End If
                        GSET.PT(1) = B
                        GSET.PT(2) = C
                        If (GuysPerSet = 4) Then
                            GSET.PT(3) = J
                        End If
                    End If
                End If
            Next

#End Region

#Region "Thermal Effects on Guy Lines"

            'Calculate the change in guy length due to cold and hot expansion
            For gsetnum As Integer = 0 To Me.GuySets.Count - 1
                Dim GuySet As clsGuySet = Me.GuySets(gsetnum)
                Dim Stack_Thermal_Expansion As Double
                For o As Integer = 0 To Me.GuysPerSet - 1
                    Dim GSetElev As Double = GuySet.Elev
                    ' Expansion is taken from the riser element found at the guy set elevation.
                    Dim RisElem As Integer = RisElems.FindIndex(GSetElev)
                    Dim OneJointBelow As Riser_Elements.clsRisElem = RisElems(RisElem)
                    Dim Temp_Index = "COLD"
                    Stack_Thermal_Expansion = OneJointBelow.Expansion_Cold

                    GuySet.GuyTh_Cold.Add(GuySet.Guy_Tension_Thermal_Expansion(o, Stack_Thermal_Expansion))

                    GuySet.Stack_Cold_Exp = Stack_Thermal_Expansion
                    Temp_Index = "HOT"
                    Stack_Thermal_Expansion = OneJointBelow.Expansion_Hot
                    GuySet.GuyTh_Hot.Add(GuySet.Guy_Tension_Thermal_Expansion(o, Stack_Thermal_Expansion))
                    GuySet.Stack_Hot_Exp = Stack_Thermal_Expansion
                Next
            Next

#End Region
        End Sub
        Public Function DMJointNum(ByVal DM_Num As Integer, ByVal Orien_Num As Integer, ByVal RisElems As Riser_Elements.clsRisElem_Collection) As Integer
            'Finds the Joint number of a dead man
            Dim x As Integer = RisElems.Count + 1 + Me.GuysPerSet * DM_Num + (Orien_Num + 1)
            Return x
        End Function
        Public Function MembNum_Guy(ByVal DM_Num As Integer, ByVal Orien_Num As Integer, ByVal RisElems As Riser_Elements.clsRisElem_Collection) As Integer
            'Finds the Member number of a guy, not the nodes
            Dim x As Integer = RisElems.Count + 1 + Me.GuysPerSet * DM_Num + Orien_Num
            Return x
        End Function
        Public Function MembNum_Dummy(ByVal DM_Num As Integer, ByVal Orien_Num As Integer, ByVal RisElems As Riser_Elements.clsRisElem_Collection) As Integer
            'Finds the Member number of a dummy guy
            Dim x As Integer = MembNum_Guy(Me.GuySets.Count - 1, Me.GuysPerSet, RisElems) + Me.GuysPerSet * DM_Num + Orien_Num
            Return x

        End Function
        Public Function DummyJointNum(ByVal DM_Num As Integer, ByVal Orien_Num As Integer, ByVal RisElems As Riser_Elements.clsRisElem_Collection) As Integer
            'Finds the Node number of a dummy guy
            Dim x As Integer = DMJointNum(Me.NumDM() - 1, Me.GuysPerSet, RisElems) + Me.GuysPerSet * DM_Num + Orien_Num
            Return x
        End Function
    End Class
#End Region
End Module
