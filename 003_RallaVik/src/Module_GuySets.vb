' Works out guy-cable behaviour for a guyed stack: stretch under tension, the tension rise caused
' by stack expansion, equivalent axial stiffness for the FEA model, pin-to-pin and purchased cable
' lengths, and a typed collection of guy sets. Each method reads the instance's parallel
' per-orientation lists (LenIdeal, PT, AngIdeal, Joints_DM, Joints_Dummy and others), so an
' orientation number must be a valid index in all of them before any call. DeltaGuy drives the
' secant loop in Guy_Tension_Thermal_Expansion, Cable_Stiffness feeds Set_Guy_Memb_Props, and
' Guy_Length feeds Len_PinToPin, which feeds Len_Purchased. Clear_Arraylists empties those lists
' so they can be rebuilt.
Imports Xt = System.Single
Imports Xtd = System.Double
Imports System.Windows.Forms
Partial Public Module Module_Guys
    Partial Public Class clsGuySet
        ''' <summary>
        ''' Returns the change in guy length when the tension moves from the pretension (PT scaled
        ''' by 1000) to Tth. The first term is elastic stretch and the second is the change in sag
        ''' from the cable weight. At Tth = PT*1000 both terms are zero. For example, with LenIdeal
        ''' 100, PT 5, Area 1, Modulus 26000, Wt 1 and Tth 5500, the terms are about 0.0231 and
        ''' 0.0035, for a total near 0.0266.
        ''' </summary>
        Public Function DeltaGuy(ByVal Orien As Integer, ByRef Tth As Xt) As Double
            'Calculate delta_Guy Using 
            'This function calculates the Stiffness of the Cable given:
            '       Force
            'SII.34-9-37 and P34-10-57
            'SII.34-6-57
            'SII.34-6-58
            '      E = 26*10^6lb/in^2
            'SII.34-6-60
            'SII.34-9-39
            Dim StiffGuy As Xtd


            ' The ratio Tth/(PT*1000) appears in both terms, so a zero PT divides by zero.
            StiffGuy = CDbl(LenIdeal(Orien) * 12 * PT(Orien) * 1000 / (Me.Area * Me.Modulus * 1000) * ((Tth / (PT(Orien) * 1000)) - 1)) + CDbl((Me.Wt * LenIdeal(Orien)) ^ 2 * LenIdeal(Orien) * 12 / (24 * (PT(Orien) * 1000) ^ 2) * (1 - 1 / (Tth / (PT(Orien) * 1000)) ^ 2))

            StiffGuy = StiffGuy

            Return StiffGuy
        End Function
        ''' <summary>
        ''' Finds the tension at which DeltaGuy equals the target expansion, then returns only the
        ''' rise above pretension, in PT's units.
        ''' </summary>
        Public Function Guy_Tension_Thermal_Expansion(ByVal Orien_Num As Integer, ByVal StackExpansion As Xtd) As Xt
            'This function calculates the Thermal Expansion in the guy Given the Orientation, Ideal Angle and Stack Expansion

            'This function calculates the tensions in the guy using Newton-Rhapson Iteration

            Static Guy_Expansion(0 To 1000) As Xt
            Static Guy_Tension(0 To 1000) As Xt

            ' With no stack expansion there is no tension change, so the iteration is skipped.
            If StackExpansion = 0 Then Return 0

            Static GuyExF_Tension As Xt

            ' The target is the stack expansion projected along the guy by the sine of its ideal
            ' angle.
            GuyExF_Tension = StackExpansion * Math.Sin(AngIdeal(Orien_Num)) '(in/h) Guy Expansion for 1 F

            '1st Iteration:  X_Guess = Pretension
            Guy_Tension(1) = PT(Orien_Num) * 1000
            Guy_Expansion(1) = DeltaGuy(Orien_Num, Guy_Tension(1))
            '2nd Iteration: X_Guess = Guess 1 * 1.1
            Guy_Tension(2) = Guy_Tension(1) * 1.1
            Guy_Expansion(2) = DeltaGuy(Orien_Num, Guy_Tension(2))

            Static Diff As Xt
            Static i As Int16
            i = 2
            ' Secant step based on the two previous points. Using the DeltaGuy example with a
            ' target of 0.05: the points are (5000, 0) and (5500, 0.0266), the slope is about
            ' 18797, and T3 is about 5000 + 18797*0.05, or 5940.
            Do
                i = i + 1
                ' When two expansions are equal the secant slope is undefined, so the previous
                ' tension is repeated instead of dividing by zero.
                If Guy_Expansion(i - 1) - Guy_Expansion(i - 2) = 0 Then
                    Guy_Tension(i) = Guy_Tension(i - 1)
                Else
                    Guy_Tension(i) = ((Guy_Tension(i - 1) - Guy_Tension(i - 2)) / (Guy_Expansion(i - 1) - Guy_Expansion(i - 2))) * (GuyExF_Tension - Guy_Expansion(i - 2)) + Guy_Tension(i - 2)
                End If


                Guy_Expansion(i) = DeltaGuy(Orien_Num, Guy_Tension(i))
                Diff = Math.Abs(Guy_Expansion(i) - GuyExF_Tension)
            Loop Until Diff <= 0.01 Or i = 1000

            Return (Guy_Tension(i) / 1000) - PT(Orien_Num)

        End Function
        ''' <summary>
        ''' Branches on GuyLug.EffGuyLugType and adds the two lug dimensions for that type. For any
        ''' other type nothing is assigned, so the result is 0.
        ''' </summary>
        Public Function Lug_Rad_To_Pin() As Xtd
            'This function calculates the distance from the pin to the center of the pole "Lug Rad"
            If Me.GuyLug.EffGuyLugType = GL_Type_Double Then
                With Me.GuyLug
                    Lug_Rad_To_Pin = .DistFromEdgeOfStiffenerToHole + .DepthOfStiffeners
                End With
            ElseIf Me.GuyLug.EffGuyLugType = GL_Type_Single Then
                With Me.GuyLug
                    Lug_Rad_To_Pin = .RepadBandThickness + .DistFromODOfRepadToHole
                End With
            End If
        End Function
        ''' <summary>
        ''' Empties every per-orientation list, after which LenIdeal.Count is 0 and the
        ''' member-property loops below do nothing.
        ''' </summary>
        Public Sub Clear_Arraylists()
            Me.AngIdeal.Clear()
            Me.LenIdeal.Clear()
            Me.Xvector.Clear()
            Me.Yvector.Clear()
            Me.Zvector.Clear()
            Me.PT.Clear()
            Me.GuyTh_Cold.Clear()
            Me.GuyTh_Hot.Clear()
            Me.Joints_DM.Clear()
            Me.Joints_Stack.Clear()
            Me.Joints_Dummy.Clear()
            Me.Membs_Guy.Clear()
            Me.Membs_Dummy.Clear()
        End Sub
        ''' <summary>
        ''' Picks the hot or cold guy tension list, indexed by DMNum.
        ''' </summary>
        Public Function GuyTh(ByVal DMNum As Integer, ByVal Hot As Boolean) As Xtd
            If Hot = True Then
                GuyTh = GuyTh_Hot(DMNum)
            Else
                GuyTh = GuyTh_Cold(DMNum)
            End If
        End Function
        ''' <summary>
        ''' Axial stiffness A*Eeq/L of a sagging cable. Eeq lowers the modulus by the sag term
        ''' (w*h)^2*A*E/(12*T^3), where h is the member's horizontal projection from xl and zl and
        ''' Wt/12 is the weight per unit length used in that term.
        ''' </summary>
        Public Function Cable_Stiffness(ByVal DM_Num As Integer, ByVal Memb As Valretro_FEA.clsMemb, ByVal Tension As Xtd, ByVal ActualLength As Xtd) As Xtd
            ' A negative tension is raised to 0.1 so the T^3 denominator stays positive and
            ' nonzero.
            If Tension < 0 Then Tension = 0.1
            Dim h As Xtd = Math.Pow(Math.Pow(Memb.xl, 2) + Math.Pow(Memb.zl, 2), 0.5)
            Dim AEOL As Xtd = (Me.Modulus * 1000) / (1 + (((Me.Wt / 12) * h) ^ 2 * Me.Area * Me.Modulus * 1000) / (12 * Tension ^ 3))
            ' A zero length falls back to the ideal length times 12.
            If ActualLength = 0 Then ActualLength = LenIdeal(DM_Num) * 12
            Cable_Stiffness = Me.Area * AEOL / ActualLength
        End Function
        ''' <summary>
        ''' Gives every dummy member the properties of a stiff tube (OD 2, thickness 1, E 3e8, G
        ''' 0.4E), so these links barely deform next to the guys. Each member is found by the
        ''' MembNum_Dummy number for its orientation.
        ''' </summary>
        Public Sub Set_Dummy_Memb_Props(ByRef Members As Valretro_FEA.clsMemb_Collection, ByVal LoadNum As Integer, ByRef Tensions As clsGuyTension_Collection, ByVal GuySetNum As Integer)
            Dim j As Integer
            For j = 0 To Me.LenIdeal.Count - 1
                Dim Num_Iter As Integer = Tensions.MaxIterations(GuySetNum, j, LoadNum)
                Dim Memb As Valretro_FEA.clsMemb = Members.FindInst(MembNum_Dummy(j))
                Dim Ele As Riser_Elements.clsRisElem = New Riser_Elements.clsRisElem
                Ele.OD = 2
                Ele.Thk = 1
                Dim Area As Double = Ele.Area(False)
                Dim E As Double = 3 * 10 ^ 8
                Dim G As Double = 0.4 * E
                Dim MomOfInertia As Double = Ele.MomOfInertia(False)
                Dim PolarMomofInertia As Double = Ele.PolarMomofInertia(False)
                Memb.AEOL = Area * E / Memb.Length : Memb.Ax = Area : Memb.J = PolarMomofInertia : Memb.Iy = MomOfInertia : Memb.Iz = MomOfInertia
                Memb.E = E : Memb.r = Ele.RadOfGyration(False) : Memb.GIOL = G * PolarMomofInertia / Memb.Length
            Next
        End Sub
        ''' <summary>
        ''' For each orientation, takes the last iteration's tension and length and sets the guy
        ''' member to carry axial load only: AEOL comes from Cable_Stiffness, and the bending and
        ''' torsion terms are zeroed.
        ''' </summary>
        Public Sub Set_Guy_Memb_Props(ByRef Members As Valretro_FEA.clsMemb_Collection, ByVal LoadNum As Integer, ByRef Tensions As clsGuyTension_Collection, ByVal GuySetNum As Integer)
            Dim j As Integer
            For j = 0 To Me.LenIdeal.Count - 1
                Dim Num_Iter As Integer = Tensions.MaxIterations(GuySetNum, j, LoadNum)
                Dim GuyTension As clsGuyTension = Tensions.LastIteration(GuySetNum, j, LoadNum)
                Dim Memb As Valretro_FEA.clsMemb = Members.FindInst(MembNum_Guy(j))
                ' A length of zero or less is replaced in the GuyTension object itself before the
                ' stiffness is computed.
                If GuyTension.ActualLength <= 0 Then GuyTension.ActualLength = LenIdeal(j) * 12
                Dim AEOL As Xtd = Cable_Stiffness(j, Memb, GuyTension.Tension, GuyTension.ActualLength)
                Memb.AEOL = AEOL : Memb.Ax = Me.Area : Memb.J = 0 : Memb.Iy = 0 : Memb.E = Me.Modulus * 1000 : Memb.r = 0 : Memb.GIOL = 0
            Next
        End Sub
        ''' <summary>
        ''' Distance from the deadman joint to the dummy joint for one orientation. The stack
        ''' deflections are added at the dummy end, and the weighted hot and cold expansion is added
        ''' to Y only. A missing deadman joint defaults to (1,1,1) and a missing dummy joint to
        ''' (0,0,0), so if both are missing the result is sqrt(3), about 1.732.
        ''' </summary>
        Public Function Guy_Length(ByVal Orien_Num As Integer, Optional ByVal Stack_Hot_Fac As Xtd = 0, Optional ByVal Stack_Cold_Fac As Xtd = 0, Optional ByVal Stack_X_Defl As Xtd = 0, Optional ByVal Stack_Y_Defl As Xtd = 0, Optional ByVal Stack_Z_Defl As Xtd = 0) As Xtd
            'This function returns the actual length of the guy given the FEA defl
            ' of a the joints as returned from the FEA model
            Dim DMJoint As Valretro_FEA.clsJoint = Me.Joints_DM(Orien_Num)
            Dim DMX As Xtd = If(DMJoint Is Nothing, 1, DMJoint.X)
            Dim DMY As Xtd = If(DMJoint Is Nothing, 1, DMJoint.Y)
            Dim DMZ As Xtd = If(DMJoint Is Nothing, 1, DMJoint.Z)
            Dim SkExp As Xtd = Me.Stack_Hot_Exp * Stack_Hot_Fac + Me.Stack_Cold_Exp * Stack_Cold_Fac
            Dim DumJoint As Valretro_FEA.clsJoint = Me.Joints_Dummy(Orien_Num)
            Dim XDum As Xtd = If(DumJoint Is Nothing, 0, DumJoint.X + Stack_X_Defl)
            Dim YDum As Xtd = If(DumJoint Is Nothing, 0, DumJoint.Y + Stack_Y_Defl + SkExp)
            Dim ZDum As Xtd = If(DumJoint Is Nothing, 0, DumJoint.Z + Stack_Z_Defl)

            Dim DeltaX As Xtd = XDum - DMX
            Dim DeltaY As Xtd = YDum - DMY
            Dim DeltaZ As Xtd = ZDum - DMZ

            Dim Gd_Len As Xtd = Math.Pow(DeltaX ^ 2 + DeltaY ^ 2 + DeltaZ ^ 2, 0.5)
            Return Gd_Len
        End Function
        ''' <summary>
        ''' Same distance, but using the coordinates of the joints with matching numbers in the
        ''' supplied collection, such as deflected FEA results, rather than the stored joints.
        ''' </summary>
        Public Function Guy_Length(ByVal Joints As Valretro_FEA.clsJoint_Collection, ByVal Orien_Num As Integer) As Xtd
            'This function returns the actual length of the guy given the FEA defl
            ' of a the joints as returned from the FEA model
            Dim tmp As Valretro_FEA.clsJoint
            tmp = Joints.FindInst(Me.Joints_DM(Orien_Num).Num)
            Dim DMX As Xtd = tmp.X
            Dim DMY As Xtd = tmp.Y
            Dim DMZ As Xtd = tmp.Z
            tmp = Joints.FindInst(Me.Joints_Dummy(Orien_Num).Num)
            Dim XDum As Xtd = tmp.X
            Dim YDum As Xtd = tmp.Y
            Dim ZDum As Xtd = tmp.Z

            Dim DeltaX As Xtd = XDum - DMX
            Dim DeltaY As Xtd = YDum - DMY
            Dim DeltaZ As Xtd = ZDum - DMZ

            Dim Gd_Len As Xtd = Math.Pow(DeltaX ^ 2 + DeltaY ^ 2 + DeltaZ ^ 2, 0.5)
            Return Gd_Len
        End Function
        ''' <summary>
        ''' The diameter at this set's elevation is multiplied by 12 and halved, then the lug
        ''' offsets chosen by Lug_Type are added. This branches on Lug_Type, whereas Lug_Rad_To_Pin
        ''' branches on GuyLug.EffGuyLugType.
        ''' </summary>
        Public Function Stack_Offset_Rad(ByVal Diameters As Riser_Diameters.clsDiameter_Collection, ByVal Thickness As Riser_Thickness.clsThickness_Collection)
            'This function returns the distance from the stack to the center line of the guy
            'It is derived from the guy hardware information and the associated riser diameter information
            Dim Rad As Xtd
            With Me.GuyLug
                Dim DiaInFt As Xtd
                DiaInFt = Diameters.FindDia(Me.Elev, Thickness, False) * 12
                If Me.Lug_Type = GL_Type_Double Then
                    Rad = DiaInFt / 2 + .Hs + .Hl
                ElseIf Me.Lug_Type = GL_Type_Single Then
                    Rad = DiaInFt / 2 + .B + .A
                Else
                    Rad = DiaInFt / 2
                End If
            End With
            Stack_Offset_Rad = Rad
        End Function
        ''' <summary>
        ''' Undeflected chord length plus a parabolic sag correction. A missing angle defaults to 0
        ''' and a missing pretension to 1.
        ''' </summary>
        Public Function Len_PinToPin(ByVal OrienNum As Integer) As Xtd

            Dim Gd_Len As Xtd = Me.Guy_Length(OrienNum, 0, 0, 0, 0, 0)
            Dim ThetaR As Xtd = If(Me.AngIdeal.Count > 0 AndAlso OrienNum < Me.AngIdeal.Count, Me.AngIdeal(OrienNum), 0)
            ' Sag in feet is w*L^2*cos(theta)/(8*T) with L in feet. For example, Wt 1, Gd_Len
            ' 1200, theta 0 and PT 5 give 10000/40000 = 0.25 ft, or 3 in.
            Dim Dc As Xtd = Me.Wt * ((Gd_Len / 12) ^ 2) * Math.Cos(ThetaR) / (8 * If(Me.PT.Count > 0 AndAlso OrienNum < Me.PT.Count, Me.PT(OrienNum), 1) * 1000)
            ' Parabolic arc length, chord + 8d²/(3L), d in inches. With the numbers above: 1200 + 8*15^2/3600
            ' = 1200.5.
            Dim Lp1 As Xtd = Gd_Len + 8 * (Dc * 12) ^ 2 / (3 * Gd_Len)

            Return Lp1
        End Function
        ''' <summary>
        ''' Stores _Settings on the instance as a side effect. The result is pin-to-pin length minus
        ''' half the adjuster length, in feet, plus turnback and extra cable when rope clips are
        ''' used. Output rows are added only when an Output collection is passed.
        ''' </summary>
        Public Function Len_Purchased(ByVal OrienNum As Integer, ByVal _Settings As clsSettings_Guy, Optional ByVal Units As String = "ENGLISH", Optional ByRef Output As ValretroOutput.clsOutput_Collection = Nothing) As Xtd
            'This function returns the purchased length of cable given the orientation number
            Me.Settings = _Settings
            '__________________________________________________________________________
            Dim PinToPin As Xtd = Me.Len_PinToPin(OrienNum) / 12 ' ft
            Dim Thimb = Me.Hardware.Adj_HalfLen() / 12 ' ft
            Dim LenPur As Xtd = PinToPin - Thimb
            If Not Output Is Nothing Then
                Output.Add("Lpin", "Length of cable from Pin at Guy Lug to Pin at deadman", PinToPin, "ENGLISH", ValretroUnits.Unit_Len_Big, Nothing)
                Output.Add("Lhalf", "Half Length of " & Me.Hardware.AdjType, Thimb, "ENGLISH", ValretroUnits.Unit_Len_Big, Nothing)
            End If
            '__________________________________________________________________________
            If Me.Hardware.EndTerm = GuyTerm_RopeClips Then
                Dim Extra_Turnback As Xtd = Me.Hardware.RopeClips.Rope_Turnback / 12 ' ft
                ' Me.Settings was just set from _Settings, so this is 0 only when _Settings was
                ' Nothing.
                Dim Clips_Extra As Xtd = If(Me.Settings Is Nothing, 0, Me.Settings.Clips_Extra)
                LenPur = LenPur + Extra_Turnback + Clips_Extra
                If Not Output Is Nothing Then
                    Output.Add("Turnback", "Turnback required for wire rope clips", Extra_Turnback, "ENGLISH", ValretroUnits.Unit_Len_Big, Nothing)
                    Output.Add("Extra", "Extra cable to be purchased when clips are specified", Clips_Extra, "ENGLISH", ValretroUnits.Unit_Len_Big, Nothing)
                End If
            End If
            '__________________________________________________________________________
            If Not Output Is Nothing Then Output.Add("Lpurch", "Length of Cable to be purchased", LenPur, "ENGLISH", ValretroUnits.Unit_Len_Big, Nothing)
            Return (LenPur)

        End Function
    End Class
    Partial Public Class clsGuySet_Collection
        Inherits CollectionBase
        ''' <summary>
        ''' Builds a new guy set from the given values and appends it.
        ''' </summary>
        Public Sub Add(ByVal Elev As Xtd, ByVal DM_Num As Integer, ByVal Orien_Num As Integer, ByVal Dia As Xtd, ByVal Type As String, ByVal Pretension As Xtd, ByVal BS As Xtd, ByVal Modulus As Xtd, ByVal Area As Xtd, ByVal Wt As Xtd, ByVal Stack_Offset_Elev As Xtd, ByVal Stack_Offset_Rad As Xtd, ByVal DM_Offset_Elev As Xtd, ByVal DM_Offset_Rad As Xtd, ByVal Eff As Xtd)
            Dim Inst As New clsGuySet
            Inst.SetAll(Elev, DM_Num, Orien_Num, Dia, Type, Pretension, BS, Modulus, Area, Wt, DM_Offset_Elev, DM_Offset_Rad, Eff)
            Me.List.Add(Inst)
        End Sub
        Public Sub Add(ByVal Inst As clsGuySet)
            Me.List.Add(Inst)
        End Sub
        ''' <summary>
        ''' An out-of-range index shows a message box instead of raising an exception, and nothing
        ''' is removed.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            If index > Me.Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not Valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub
        ''' <summary>
        ''' An out-of-range index returns Nothing rather than throwing, so callers must check the
        ''' result.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsGuySet

            Get
                If Me.List.Count - 1 >= Index And Index >= 0 Then
                    Return (Me.List(Index))
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Public Elev_Adj As Xtd

    End Class
End Module
