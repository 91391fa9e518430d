Imports System.ComponentModel.Design
Imports System.Security.Permissions
Imports System.Math
Imports RallaVik.ValretroUnits
Imports RallaVik.ValretroOutput
Imports System.Windows.Forms

Public Module Valretro_Ring

	Public Class clsRoark_Ed7_Table9_2_Case15

		Private _Load As Double
		Private _Radius As Double
		Private _Thk As Double
		Private _Rectangles As New Module_Rectangle.clsRectangle_Collection

		Public Property Load() As Double
			Get
				Return _Load
			End Get
			Set(ByVal Value As Double)
				_Load = Value
			End Set
		End Property

		Public Property Radius() As Double
			Get
				Return _Radius
			End Get
			Set(ByVal Value As Double)
				_Radius = Value
			End Set
		End Property

		Public Property Thk() As Double
			Get
				Return _Thk
			End Get
			Set(ByVal Value As Double)
				_Thk = Value
			End Set
		End Property

		Public Property Rectangles() As Module_Rectangle.clsRectangle_Collection
			Get
				Return _Rectangles
			End Get
			Set(ByVal value As Module_Rectangle.clsRectangle_Collection)
				_Rectangles = value
			End Set
		End Property

		'====================================================================================
		'Setall Property for Class
		Public Sub SetAll(ByVal _Reaction As Double, ByVal _Radius As Double, ByVal _Thk As Double, ByVal _Rectangles As Module_Rectangle.clsRectangle_Collection)
			Me.Load = _Reaction
			Me.Radius = _Radius
			Me.Thk = _Thk
			Me.Rectangles = _Rectangles
		End Sub


		'============================================================================================================================================
		Public Function Calc(ByVal _Radius As Double, ByVal _Thk As Double, ByVal _Force As Double, ByVal _Rectangles As Module_Rectangle.clsRectangle_Collection,
							 ByVal E As Double, ByVal Fyld As Double, ByVal Nd As Double,
							 ByRef Stress_Actual As Double, ByRef Stress_Allow As Double,
							 ByVal Units As String, ByVal LoadNum As Integer,
							 Optional ByVal Output_Title As clsOutput_Collection = Nothing,
							 Optional ByVal Output_ForceCalc As clsOutput_Collection = Nothing) As clsOutput_Collection

			Dim Output As New clsOutput_Collection
			Dim Temp As New clsOutput_Collection
			Me.Radius = _Radius
			Me.Thk = _Thk
			Me.Load = _Force
			Me.Rectangles = _Rectangles
			Dim Stress_Str As String
			' LoadNum starts at 0, so the first load prints as 1.
			Dim LoadStr As String = "(Load # " & Trim((LoadNum + 1).ToString) & ")"
			Temp.AddLine("Design per 'Roark's Formulas for Stress and Strain' [7th Ed., Table 9.2 Case 15]", Nothing, HorizontalAlignment.Left, 12, FontStyle.Regular)
			Temp.Add("R", "Radius to Outside of Cylinder", Radius, Units, Unit_Len)
			Temp.Add("t", "Thickness of Cylinder", Thk, Units, Unit_Len)
			' A supplied force calculation replaces the single F line with its own lines.
			If Output_ForceCalc Is Nothing Then
				Temp.Add("F", "Radial Force acting on one Lifting Point", Load, Units, Unit_Force)
			Else
				Temp.Add(Output_ForceCalc)
			End If

			'Compute section properties
			Rectangles.Analyze()  'Because rectangle may have been modified since construction
			Temp.Add(Rectangles.Sect_Prop_Table(Units, Nothing, False, True))

			'Get data from the rectangles
			Dim Dc As Double = Rectangles.Comb_Xc
			Dim I As Double = Rectangles.Comb_Iy
			Dim S As Double = Rectangles.Comb_Sy
			Dim A As Double = Rectangles.Comb_Area
			Dim Dfo As Double = Rectangles.OuterFiber_X
			Dim Dfy As Double = Rectangles.OuterFiber_Y
			' Dc is measured from the cylinder OD, so Radius must be the outside radius for Rm
			' to reach the centroid.
			Dim Rm As Double = Radius + Dc
			Temp.Add("Dc", "Dist from Cylinder OD to Centroid", Dc, "ENGLISH", Unit_Len)
			Temp.Add("Rm", "Radius to Ring Centroid:  R + Dc", Rm, "ENGLISH", Unit_Len)
			Temp.Add("Df", "Max Distance from Centroid to Outer Fiber", Dfo, "ENGLISH", Unit_Len)
			Temp.Add("I", "Moment of Inertia of Ring", I, Units, Unit_Len_3)
			Temp.Add("S", "Section Modulus of Ring", S, Units, Unit_Len_3)

			'Uniform load
			Dim w As Double
			' Load per unit length spread over the cylinder circumference at radius R, not Rm.
			' Example: F = 10000, R = 50 gives w = 10000 / 314.16 = 31.83.
			w = Me.Load / (2 * PI * Radius)
			Temp.Add("w", "Uniform Load:  F / (2 * PI * R) ", w, "ENGLISH", Unit_UniForce_lb_in)

			'Compute hoop stress factor
			Dim Alpha As Double
			' Example: I = 2, A = 4, Rm = 52 gives Alpha = 2 / 10816 = 0.000185, so K2 is
			' about 1 for a thin ring.
			Alpha = I / (A * Rm ^ 2)
			Temp.Add("Alpha", "Hoop stress deformation factor:  I / (A*Rm^2)", Alpha, "ENGLISH", Unit_None5)

			'K2 factor
			Dim K2 As Double
			K2 = 1 - Alpha
			Temp.Add("K2", "Parameter:  1 - Alpha", K2, "ENGLISH", Unit_None5)

			'Compute maximum pos moment
			Dim Mpos As Double
			Mpos = 1.5 * w * Rm ^ 2
			Temp.Add("Mpos", "Max Pos Moment:  (3/2)*w*Rm^2", Mpos, "ENGLISH", Unit_Moment_lb_in)

			'Compute maximum neg moment
			Dim Mneg As Double
			' With K2 near 1 this is about -0.6508*w*Rm^2, smaller in magnitude than Mpos.
			' Mneg only governs when K2 < 0.1508, that is Alpha > 0.8492.
			Mneg = -w * Rm ^ 2 * (1.6508 - K2)
			Temp.Add("Mneg", "Max Neg moment: -w*Rm^2*(1.6508-K2)", Mneg, "ENGLISH", Unit_Moment_lb_in)

			'Compute maximum moment
			Dim AbsMmax As Double = Math.Max(Math.Abs(Mpos), Math.Abs(Mneg))
			Temp.Add("Mmax", "Maximum moment magnitude:  Max(Abs(Mpos), Abs(Mneg)", AbsMmax, "ENGLISH", Unit_Moment_lb_in)

			'Compute maximum bending stress magnitude
			Dim fb As Double
			' If S is zero, fb is infinite and the check below reports FAIL.
			fb = AbsMmax / S
			Temp.Add("fb", "Bending Stress: Mmax / S", fb, Units, Unit_Stress)

			'Compute Allowable bending stress
			Dim Fb_Allow As Double = (1.1 * Fyld) / Nd
			Temp.Add("Fb", "Allowable bending stress:  1.1*Fyld / Nd [Eqn 3-6]", Fb_Allow, Units, Unit_Stress)

			Dim unity As Double
			unity = fb / Fb_Allow
			Temp.Add("UR", "Unity Ratio:  fb / Fb", unity, "ENGLISH", Unit_Unity)

			Temp.AddBlank()
			' A unity ratio of exactly 1 passes.
			If unity > 1 Then
				Stress_Str = "FAIL"
			Else
				Stress_Str = "PASS"
			End If
			' When a title is supplied, it replaces the default header, and the PASS/FAIL
			' string is not written to the output.
			If Output_Title Is Nothing Then
				Output.AddHdr("    Ring Bending Stress " & LoadStr, "Check Ring Bending Stress " & LoadStr, "Per 'Formulas for stress and strain' by Roark, 4th Edition, Table 8, Case 19", Stress_Str, HorizontalAlignment.Center, Nothing, 12, FontStyle.Bold)
			Else
				Output.Add(Output_Title)
			End If
			' Output keeps the clone, so releasing Temp afterwards does not empty it.
			Output.Add(Temp.Clone)
			Stress_Actual = fb
			Stress_Allow = Fb_Allow
			Temp = Nothing

			Return Output
		End Function


	End Class

	Public Class clsRoark_Ed4_Table8_Case19

		Private _Angle_Load As Double
		Private _Load As Double
		Private _Radius As Double
		Private _Thk As Double

		Public Property Angle_Load() As Double
			Get
				Return _Angle_Load
			End Get
			Set(ByVal Value As Double)
				_Angle_Load = Value
			End Set
		End Property

		Public Property Load() As Double
			Get
				Return _Load
			End Get
			Set(ByVal Value As Double)
				_Load = Value
			End Set
		End Property

		Public Property Radius() As Double
			Get
				Return _Radius
			End Get
			Set(ByVal Value As Double)
				_Radius = Value
			End Set
		End Property

		Public Property Thk() As Double
			Get
				Return _Thk
			End Get
			Set(ByVal Value As Double)
				_Thk = Value
			End Set
		End Property

		'========================================================================================
		'Setall Property for Class
		Public Sub SetAll(ByVal _Angle_Loc As Double, ByVal _Reaction As Double, ByVal _Radius As Double, ByVal _Thk As Double)
			Me.Angle_Load = _Angle_Loc
			Me.Load = _Reaction
			Me.Radius = _Radius
			Me.Thk = _Thk
		End Sub

		Private Function Calc_w(Optional ByVal Units As String = "ENGLISH", Optional ByRef Output As clsOutput_Collection = Nothing) As Double
			Dim w As Double
			w = Me.Load / (2 * PI * Radius)
			If Output IsNot Nothing Then
				Output.Add("w", "Uniform Load:  F / (2 * PI * R) ", w, "ENGLISH", Unit_UniForce_lb_in)
			End If
			Return w
		End Function

		'======================================================================================
		'Moment at Angle Theta
		Private Function Moment(ByVal Angle_Deg As Double, Optional ByRef Units As String = "ENGLISH", Optional ByRef Output As clsOutput_Collection = Nothing) As Double
			'======================================================================================
			'Roark's Formulas for stress and strain, 4th Ed, Table 8, Case 19
			'Return moment at given angle Theta for given load point
			'This function is not always designed to be called by the user.  There are other functions higher up that simplifiy calling this function
			'======================================================================================
			Dim Mout As Double
			Dim w As Double
			Dim AngleL, Angle_Deg_Rad, Theta_Rad As Double
			Dim CosL, SinL, SinTheta, CosTheta As Double
			Dim t1, t2, t3 As Double
			Dim Term1, Term2, Term3 As Double

			'First calculate uniform load
			w = Calc_w()

			'Local variables
			AngleL = Angle_Load * PI / 180
			' Angle_Load is stored in degrees and converted to radians here.
			CosL = Math.Cos(AngleL)
			SinL = Math.Sin(AngleL)
			Angle_Deg_Rad = Angle_Deg * PI / 180
			SinTheta = Math.Sin(Angle_Deg_Rad)
			CosTheta = Math.Cos(Angle_Deg_Rad)

			'Moment MB                 +  VB                                      *    R                    *  (1-Cos(Theta))
			t1 = w * Radius ^ 2 * (0.5 + CosL + AngleL * SinL - PI * SinL + SinL ^ 2)                     'Old Roark called this term MB  (MB Bar in new Roark)
			t2 = (w * Radius * (SinL ^ 2 - 0.5)) * Radius * (1 - CosTheta)        'These are equations for MC Bar here, and vC in eq 19e
			t3 = w * Radius ^ 2
			Term1 = t1
			Term2 = -t2
			' At Angle_Deg = Angle_Load the else branch is used. Both forms give the same
			' value there because SinTheta = SinL, so the moment has no jump at the load
			' point.
			If Angle_Deg < Angle_Load Then
				Theta_Rad = Angle_Deg_Rad
				Term3 = t3 * (Theta_Rad * SinTheta + CosTheta - 1)
			Else
				Theta_Rad = Angle_Deg_Rad
				Term3 = t3 * (Theta_Rad * SinTheta + CosTheta - 1 - PI * SinTheta + PI * SinL)
			End If

			'return moment
			Mout = Math.Abs(Term1 + Term2 + Term3)

			'Output
			If Output IsNot Nothing Then  'Output Requested ====================================
			End If
			' The absolute value is taken, so this is always non-negative and the sign of the
			' moment is lost.
			Return Mout
		End Function
		Private Function MaxMoment(ByRef MaxAngle As Double, Optional ByVal Units As String = "ENGLISH", Optional ByRef Output As clsOutput_Collection = Nothing) As Double
			'Returns the maximum moment in the ring.  Because the load is applied at a discrete angle, we need to find the max moment by
			'Sweeping through the max angles.  We don't have to go all the way to 360 due to symetry.
			Dim MaxFndMoment As Double = 0.0
			Dim TestMoment As Double
			Dim TestAngle As Double = 0.0
			' Sweeps Theta from 0 to 180 degrees in 1 degree steps, 181 evaluations, so the
			' peak is found only to the nearest whole degree. If every moment is zero,
			' MaxAngle keeps the caller's value.
			Do
				TestMoment = Moment(TestAngle)
				' Strict comparison keeps the first angle reached when two angles give the
				' same moment.
				If Math.Abs(TestMoment) > MaxFndMoment Then
					MaxFndMoment = TestMoment
					MaxAngle = TestAngle   'Set the angle at which max moment occurs
				End If
				TestAngle += 1.0
			Loop Until TestAngle > 180
			If Output IsNot Nothing Then
				Output.Add("Angle", "Angle at which max moment occurs (Meas from bottom)", MaxAngle, "ENGLISH", Unit_Deg)
				' The printed value is divided by 12, but the returned value is not. Calc
				' divides the undivided value by S.
				Output.Add("Mmax", "Maxiumum moment in ring (Roark's 4th ed, Table 8 Case 19", MaxFndMoment / 12, "ENGLISH", Unit_Moment)
			End If
			Return MaxFndMoment
		End Function

		Public Function Calc(ByVal _Radius As Double, ByVal _Thk As Double, ByVal _Force As Double, ByVal _Angle_Load As Double, ByVal SecMod As Double, ByVal Fyld As Double, ByRef Stress_Actual As Double, ByRef Stress_Allow As Double, ByVal Units As String, ByVal LoadNum As Integer, Optional ByVal Prefix_Short As String = "", Optional ByVal Prefix_Long As String = "") As clsOutput_Collection
			Dim Output As New clsOutput_Collection
			Dim Temp As New clsOutput_Collection
			Me.Radius = _Radius
			Me.Thk = _Thk
			Me.Load = _Force
			Me.Angle_Load = _Angle_Load
			Dim Stress_Str As String
			Dim LoadStr As String = "(Load # " & Trim((LoadNum + 1).ToString) & ")" 'LoadNum+1 because the loadnums start at 0 but we want this to print 1,2,3,4...

			'Find the maximum moment in the cylinder, Using Table 8.2 Case 19
			'This equation gives an equation in terms of engle Theta (Where theta is bwetween 0 and 180 deg.)
			'The max moment is then found by sweeping the angle through the max valid range and finding the max.  Because the load logation is a constant, it might not
			'be exactly at the location of max moment in the ring
			'the equation for deflections is the equation at Theta and 360-Theta.  Therefore, due to symetry, we only need to sweep theta from 0 to 180, 
			Temp.Add("R", "Radius of cylinder", Radius, Units, Unit_Len)
			Temp.Add("t", "Thickness of cylinder", Thk, Units, Unit_Len)
			Temp.Add("F", "Force acting on one Lifting Point", Load, Units, Unit_Force)
			Temp.Add("S", "Section Modulus of Ring", SecMod, Units, Unit_Len_3)

			'Compute uniform load
			Calc_w(Units, Temp)

			Dim Angle_Max As Double
			Dim Mmax As Double
			' MaxMoment also writes the angle and the maximum moment lines into Temp.
			Mmax = MaxMoment(Angle_Max, Units, Temp)

			'Calculate Stress
			Dim fb As Double
			' The section modulus is taken as given; Thk is only reported, not used in the
			' stress.
			fb = Mmax / SecMod
			Temp.Add("fb", "Ring bending stress:  Mmax / S", fb, Units, Unit_Stress)
			'Allowable Stress
			Dim Fb_Allow As Double
			' Example: Fyld = 36000 gives 24001.2.
			Fb_Allow = Fyld * 0.6667
			Temp.Add("Fb", "Allowable bending stress:  2*Fyld /3", Fb_Allow, Units, Unit_Stress)

			'Unity Ratio
			Dim unity As Double
			unity = fb / Fb_Allow
			Temp.Add("UR", "Unity Ration:  fb / Fb", unity, "ENGLISH", Unit_Unity)

			'Determine Pass / Fail
			Temp.AddBlank()
			If unity > 1 Then
				Stress_Str = "FAIL"
			Else
				Stress_Str = "PASS"
			End If
			' When prefixes are given, LoadStr is left out of the header.
			If Prefix_Long = "" Then
				Output.AddHdr("    Ring Bending Stress " & LoadStr, "Check Ring Bending Stress " & LoadStr, "Per 'Formulas for stress and strain' by Roark, 4th Edition, Table 8, Case 19", Stress_Str, HorizontalAlignment.Left, Nothing, 12, FontStyle.Bold)
			Else
				Output.AddHdr("    " & Prefix_Short & "Ring Bending Stress ", _
					Prefix_Long & "Check Ring Bending Stress ", _
					"Per 'Formulas for stress and strain' by Roark, 4th Edition, Table 8, Case 19", _
					Stress_Str, HorizontalAlignment.Left, Nothing, 12, FontStyle.Bold)
			End If

			Output.Add(Temp.Clone)
			Stress_Actual = fb
			Stress_Allow = Fb_Allow
			Temp = Nothing
			Return Output
		End Function

	End Class

End Module
