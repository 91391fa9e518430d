' Models the bolted structural flanges that join riser shell sections and checks them against the
' member end forces from the finite element analysis. clsStrucFlange holds one flange's geometry
' and material inputs. Its Calculations method turns the forces at the flange elevation into
' checks on bolt load, prying, preload, bolt tension and shear, weld stress, flange thickness,
' local shell stress and gusset stress; it writes a report collection and pushes each ratio into a
' worst-case collection. clsStrucFlange_Collection reads and writes flanges through keyed text
' lines or the legacy reader, builds the input summary and weight/COG table, and adds flange
' weights as dead joint loads. Its StrucFlg_Analysis runs Calculations for each eligible load,
' then prints only the loads that the worst-case collection lists. Option Strict Off allows
' implicit narrowing and string-to-number conversions, such as a String bolt diameter passing into
' a Double property.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

Public Module StrucFlanges
    Public IsCancelFlage As Boolean = False
    ''' <summary>
    ''' Calculations, Generate_Output and Wt_COG test Type against these strings by equality, so a
    ''' Type holding any other text falls into whichever Else branch each test has.
    ''' </summary>
    Public Const SFType_No_Gusset = "No Gussets"
    Public Const SFType_W_Gussets = "With Gussets"

    ''' <summary>
    ''' Default Flangetype used by FileIO, and the value given to every flange built by the legacy
    ''' reader.
    ''' </summary>
    Public Const Plate_Flange As String = "Plate Flange"


    Structure SFWorstStructure
        Dim Treqd As Single
        Dim LoadTreqd As Integer
        Dim TreqdLo As Single
        Dim LoadTreqdLo As Single
        Dim Fba As Single
        Dim LoadFba As Integer
        Dim Tgcg As Single
        Dim LoadTgcg As Integer
        Dim RatioBt As Single
        Dim LoadRatioBt As Integer

        Dim mn As Single
        Dim Fb As Single
        Dim Sh As Single
        Dim LoadSh As Single
        Dim Fmin As Single
        Dim Fact As Single
        Dim RatioBP As Single
        Dim LoadRatioBP As Integer

        Dim RatioWeld As Single
    End Structure

    ''' <summary>
    ''' VB array bounds are upper indices, so each dimension here holds 31 entries, indexed 0 to 30.
    ''' </summary>
    Friend SFWorst(30) As SFWorstStructure
    Friend SFWorstLoads(30, 30) As Integer
    Friend SFWorstLoadsDesc(30, 30) As String


    ''' <summary>
    ''' One flange at one elevation. Calculations reads the properties below directly and may
    ''' overwrite Tw, Sg and Hg when they are zero, so those defaults persist on the instance after
    ''' a check.
    ''' </summary>
    Public Class clsStrucFlange
        Dim _Type As String   'No Gussets or Gussets
        Dim _Elev As Double
        Dim _Nbolt As Integer
        Dim _Matl As String
        Dim _Dbolt As Double
        Dim _Fu As Double
        Dim _Dod As Double
        Dim _Dbc As Double
        Dim _Tg As Double
        Dim _Sg As Double
        Dim _Fw As Double
        Dim _Fys As Double
        Dim _Bolt_Matl As String
        Dim _Ef As Double    'Modulus of elasticity of flange
        Dim _Eb As Double    'modulus of elasticity of bolt
        ''' <summary>
        ''' Percentage, not a fraction: Calculations divides it by 100, so 70 means the bolt is
        ''' preloaded to 70 percent of the derated allowable.
        ''' </summary>
        Dim _Fp As Double    'prestress on bolt (as percent of allowable)
        Dim _Hg As Double    'height of gusset
        ''' <summary>
        ''' Calculations treats the bolt grip as 2*Tf, so this thickness drives both stiffnesses as
        ''' well as the thickness ratios.
        ''' </summary>
        Dim _Tf As Double    'thickness of flange
        ''' <summary>
        ''' Zero is replaced by 0.125 inside Calculations, and that replacement is written back
        ''' through this property.
        ''' </summary>
        Dim _Tw As Double    'Size of fillet weld
        Public Property Flangetype As String
        Public Property NonimalPipeSize As Double
        ''' <summary>
        ''' Each new flange gets its own collection. FileIO saves and restores it with the flange's
        ''' key prefix.
        ''' </summary>
        Dim _Chg_Viewport As New Module_Eyeshot.clsEntityChange_Collection

        Property Type() As String
            Get
                Return _Type
            End Get
            Set(ByVal Value As String)
                _Type = Value
            End Set
        End Property
        Property Elev() As Double
            Get
                Return _Elev
            End Get
            Set(ByVal Value As Double)
                _Elev = Value
            End Set
        End Property
        ''' <summary>
        ''' Used as a divisor throughout Calculations. The arithmetic is Double, so zero yields
        ''' infinite or NaN results rather than an exception.
        ''' </summary>
        Property Nbolt() As Integer
            Get
                Return _Nbolt
            End Get
            Set(ByVal Value As Integer)
                _Nbolt = Value
            End Set
        End Property

        Property Matl() As String
            Get
                Return _Matl
            End Get
            Set(ByVal Value As String)
                _Matl = Value
            End Set
        End Property
        Property Dbolt() As Double
            Get
                Return _Dbolt
            End Get
            Set(ByVal Value As Double)
                _Dbolt = Value
            End Set
        End Property
        Property Fu() As Double
            Get
                Return _Fu
            End Get
            Set(ByVal Value As Double)
                _Fu = Value
            End Set
        End Property
        Property Dod() As Double
            Get
                Return _Dod
            End Get
            Set(ByVal Value As Double)
                _Dod = Value
            End Set
        End Property
        Property Dbc() As Double
            Get
                Return _Dbc
            End Get
            Set(ByVal Value As Double)
                _Dbc = Value
            End Set
        End Property
        Property Tg() As Double
            Get
                Return _Tg
            End Get
            Set(ByVal Value As Double)
                _Tg = Value
            End Set
        End Property
        Property Sg() As Double
            Get
                Return _Sg
            End Get
            Set(ByVal Value As Double)
                _Sg = Value
            End Set
        End Property
        Property Fw() As Double
            Get
                Return _Fw
            End Get
            Set(ByVal Value As Double)
                _Fw = Value
            End Set
        End Property
        Property Fys() As Double
            Get
                Return _Fys
            End Get
            Set(ByVal Value As Double)
                _Fys = Value
            End Set
        End Property

        Property Bolt_Matl() As String
            Get
                Return _Bolt_Matl
            End Get
            Set(ByVal Value As String)
                _Bolt_Matl = Value
            End Set
        End Property
        Property Ef() As Double
            Get
                Return _Ef
            End Get
            Set(ByVal Value As Double)
                _Ef = Value
            End Set
        End Property
        Property Eb() As Double
            Get
                Return _Eb
            End Get
            Set(ByVal Value As Double)
                _Eb = Value
            End Set
        End Property
        Property Fp() As Double
            Get
                Return _Fp
            End Get
            Set(ByVal Value As Double)
                _Fp = Value
            End Set
        End Property
        Property Hg() As Double
            Get
                Return _Hg
            End Get
            Set(ByVal Value As Double)
                _Hg = Value
            End Set
        End Property
        Property Tf() As Double
            Get
                Return _Tf
            End Get
            Set(ByVal Value As Double)
                _Tf = Value
            End Set
        End Property
        Property Tw() As Double
            Get
                Return _Tw
            End Get
            Set(ByVal Value As Double)
                _Tw = Value
            End Set
        End Property

        Public Property Chg_Viewport As Module_Eyeshot.clsEntityChange_Collection
            Get
                Return _Chg_Viewport
            End Get
            Set(value As Module_Eyeshot.clsEntityChange_Collection)
                _Chg_Viewport = value
            End Set
        End Property

        ''' <summary>
        ''' The parameters share names with the private backing fields and shadow them inside this
        ''' method. That is why each assignment goes through the property (Type = _Type) instead of
        ''' touching the field.
        ''' </summary>
        Public Sub SetAll(ByVal _Type As String, _
                        ByVal _Elev As Double, _
                        ByVal _Nbolt As Integer, _
                        ByVal _Matl As String, _
                        ByVal _Dbolt As String, _
                        ByVal _Fu As Double, _
                        ByVal _Dod As Double, _
                        ByVal _Ds As Double, _
                        ByVal _Dbc As Double, _
                        ByVal _Fys As Double, _
                        ByVal _Bolt_Matl As String, _
                        ByVal _Ef As Double, _
                        ByVal _Eb As Double, _
                        ByVal _Hg As Double, _
                        ByVal _Tg As Double, _
                        ByVal _Sg As Double, _
                        ByVal _Fw As Double, _
                        ByVal _Tf As Double, _
                        ByVal _Tw As Double, _
                        ByVal _Fp As Double, ByVal _FType As String, ByVal _NPS As Double)

            Type = _Type
            Elev = _Elev
            Nbolt = _Nbolt
            Matl = _Matl
            ' Dbolt arrives as a String and is converted implicitly to Double here under Option
            ' Strict Off. A non-numeric string throws InvalidCastException at this line.
            Dbolt = _Dbolt
            Fu = _Fu
            Dod = _Dod
            Dbc = _Dbc
            Fys = _Fys
            Bolt_Matl = _Bolt_Matl
            Ef = _Ef
            Eb = _Eb
            Hg = _Hg
            Tg = _Tg
            Sg = _Sg
            Fw = _Fw
            Tf = _Tf
            Tw = _Tw
            Fp = _Fp
            Flangetype = _FType
            NonimalPipeSize = _NPS

        End Sub
        ''' <summary>
        ''' Copies through the backing fields rather than the properties. The two auto-properties
        ''' are copied by name because they have no visible backing field.
        ''' </summary>
        Public Function Clone() As StrucFlanges.clsStrucFlange
            Clone = New StrucFlanges.clsStrucFlange()
            With Clone
                ._Type = _Type
                ._Elev = _Elev
                ._Nbolt = _Nbolt
                ._Matl = _Matl
                ._Dbolt = _Dbolt
                ._Fu = _Fu
                ._Dod = _Dod
                ._Dbc = _Dbc
                ._Tg = _Tg
                ._Sg = _Sg
                ._Fw = _Fw
                ._Fys = _Fys
                ._Bolt_Matl = _Bolt_Matl
                ._Ef = _Ef
                ._Eb = _Eb
                ._Fp = _Fp
                ._Hg = _Hg
                ._Tf = _Tf
                ._Tw = _Tw
                ' The viewport change collection is assigned from the source, not cloned, so both
                ' flanges refer to whatever object this field holds.
                ._Chg_Viewport = _Chg_Viewport
                .Flangetype = Flangetype
                .NonimalPipeSize = NonimalPipeSize
            End With
        End Function
        ''' <summary>
        ''' Runs every check for one load case. It derives bolt load P from the resultant moment and
        ''' axial force, then computes prying quantities, preload, combined bolt capacity, weld
        ''' stress and the type-specific thickness and gusset results. Each result is listed in a
        ''' fresh collection, and each unity ratio is passed to SFWorstCase tagged with LoadNum and
        ''' the Hot and Corroded flags of Config. Zero Tw, Sg or Hg on this flange are overwritten
        ''' with defaults as a side effect.
        ''' </summary>
        Function Calculations(ByVal RisElem_Above As clsRisElem, _
                       ByVal RisElem_Below As clsRisElem, ByVal Config As clsConfig, _
                       ByVal ASD As Boolean, ByVal LoadNum As Integer, _
                       ByVal Forces As clsMembEndForce, ByRef SFWorstCase As clsWorstCase_Collection, _
                       ByRef StressCode As String, ByVal Units As String, ByRef TOC As clsTOC_Collection) As clsOutput_Collection
            Calculations = New clsOutput_Collection

            Dim Instf As clsOutput_Collection     'instance of structural flange output

            ' Takes the thinner of the two adjoining riser elements, measured in the corroded
            ' state when Config.Corroded is set, so the shell check uses the weaker side.
            Dim Ts As Double = Math.Min(RisElem_Above.Thick(Config.Corroded), RisElem_Below.Thick(Config.Corroded))   'corroded shell thickness
            ' π/4·d². For example, a 0.75 bolt gives Ab = 0.4418.
            Dim Ab As Double = 0.7853981633974483 * (Dbolt ^ 2)    'nominal area of bolt

            Dim Ft As Double    'allowable bolt tensile stress
            Dim Fs As Double    'allowable bolt shear stress
            ' ASD and LRFD use different fractions of the ultimate strength. For Fu = 58000, ASD
            ' gives Ft = 22040 and Fs = 11600, while LRFD gives Ft = 32480 and Fs = 17400.
            If ASD Then
                Ft = Fu * 0.38
                Fs = Fu * 0.2
            Else
                Ft = Fu * 0.56
                Fs = Fu * 0.3
            End If

            ' Preload is 85 percent of the allowable tension times the Fp share. With Ft = 22040,
            ' Fp = 70 and Ab = 0.4418: 22040·0.85·0.70·0.4418 ≈ 5794.
            Dim Fi As Double = Ft * 0.85 * (Fp / 100) * Ab    'bolt preload
            ' Uses a 0.2 nut factor and scales by 1/12. With Fi ≈ 5794 and a 0.75 bolt:
            ' 0.2·5794·0.75/12 ≈ 72.4.
            Dim Tb As Double = 0.2 * Fi * Dbolt * (1 / 12)     'torque to produce bolt pretension

            ' Takes the shell diameter from the element above only, scaled by 12 so it matches Dbc
            ' and Dod. Dia carries the same value into all later geometry.
            Dim Dshell As Double = RisElem_Above.OD * 12   'outer diameter of shell
            Dim Dia As Double = Dshell

            ' Fixed at zero and never reassigned, so the torsion term in Sh contributes nothing.
            Dim Mt As Double = 0      'torsion on the flange
            Dim Shear As Double       'shear load on the flange
            Dim Moment As Double      'bend moment on the flange
            Dim Vert As Double        'vertical load on the flange
            ' Shear is the resultant of the two transverse forces and Moment is the resultant of
            ' the two bending moments divided by 12. Vert is the axial force, and its sign carries
            ' through to P and Fba.
            With Forces
                Shear = (.Fy ^ 2 + .Fz ^ 2) ^ 0.5
                Moment = (.My ^ 2 + .Mz ^ 2) ^ 0.5 / 12
                Vert = .Fx
            End With

            ' Moment is multiplied back by 12, so the first term is 4·√(My²+Mz²)/(Nbolt·Dbc). With
            ' a resultant of 1,200,000, 8 bolts, Dbc = 30 and Fx = −10000: 20000 − 1250 = 18750.
            Dim P As Double = 4 * Moment * 12 / (Nbolt * Dbc) + Vert / Nbolt   'bolt load
            ' Net compression puts no tension on the bolts. P = 0 then forces Beta, Alpha and Q to
            ' zero, and gives a zero no-gusset Treqd.
            If P < 0 Then P = 0

            ' Bolt pitch minus the hole, taken as bolt diameter plus 0.125. Dbc = 30 and 8 bolts
            ' of 0.75 give 11.781 − 0.875 = 10.906.
            Dim Ln As Double = Math.PI * Dbc / Nbolt - (Dbolt + 0.125)    'net flange width at bolt line
            ' Clamped-member stiffness from a logarithmic frustum-style expression over a grip of
            ' 2·Tf. It grows with Ef and Dbolt and shrinks only slowly with thickness.
            Dim Km As Double = Math.PI * Ef * Dbolt / (2 * Math.Log(5 * (2 * Tf + 0.5 * Dbolt) / (2 * Tf + 2.5 * Dbolt)))   'stiffness of material
            ' Axial stiffness of a bolt with nominal area over the same 2·Tf grip.
            Dim Kb As Double = Math.PI * Dbolt ^ 2 * Eb / (4 * (2 * Tf))   'stiffness of bolt
            ' Share of external load taken by the bolt. Fmin scales by 1 − CC and FbResult adds CC
            ' times the applied load, so a stiffer flange lowers both.
            Dim CC As Double = Kb / (Kb + Km)
            Dim Lg As Double = Math.PI * Dbc / Nbolt      'gross flange width at bolt line
            ' Net-to-gross width ratio at the bolt line. With the numbers above, 10.906/11.781 ≈
            ' 0.926.
            Dim Delta As Double = Ln / Lg
            ' Edge distance from flange OD to the hole edge, with the hole radius taken as Dbolt/2
            ' + 0.0625.
            Dim Aprime As Double = (Dod - Dbc) * 0.5 - (Dbolt / 2 + 0.0625)   'distance from flange outer to edge of bolt hole
            Dim B As Double = (Dbc - Dia) * 0.5         'distance from bolt cl to pipe od
            Dim A As Double
            ' The outer edge distance is capped at 1.25·B. With Dod = 36, Dbc = 30 and Dia = 24,
            ' the edge distance is 3 and B = 3, so the cap of 3.75 is not reached and A = 3.
            If (Dod - Dbc) * 0.5 > 1.25 * B Then
                A = 1.25 * B
            Else
                A = (Dod - Dbc) * 0.5
            End If
            Dim Bprime As Double = B - Dbolt / 2         'distance from pipe od to edge of bolt hole
            ' Inner-to-outer lever ratio. A zero Aprime (bolt hole reaching the flange edge) makes
            ' it infinite.
            Dim Rho As Double = Bprime / Aprime

            Dim Beta As Double
            ' Measures spare bolt capacity relative to P. Ft·Ab equal to P gives Beta = 0, and
            ' Ft·Ab below P gives a negative Beta.
            If P > 0 Then
                Beta = 1 / Rho * (Ft * Ab / P - 1)
            Else
                Beta = 0
            End If

            Dim AlphaPrime As Double
            ' Only an upper limit of 1 is applied. Beta ≥ 1 or a large quotient gives 1, while a
            ' negative Beta carries through as a negative AlphaPrime and so enlarges the no-gusset
            ' Treqd.
            If Beta >= 1 Then
                AlphaPrime = 1
            Else
                If 1 / Delta * (Beta / (1 - Beta)) > 1 Then
                    AlphaPrime = 1
                Else
                    AlphaPrime = 1 / Delta * (Beta / (1 - Beta))
                End If
            End If

            ' Thickness at which the plate carries P with no prying. Alpha and Q use it squared in
            ' the (Tf/Tc) ratio.
            Dim Tc As Double = (8 * P * Bprime / (Lg * Fys)) ^ 0.5

            Dim Alpha As Double
            If P > 0 Then
                ' Negative values are clamped to zero, so a flange thicker than needed produces no
                ' prying force.
                Alpha = 1 / Delta * (P / (Ft * Ab) / (Tf / Tc) ^ 2 - 1)
                If Alpha < 0 Then Alpha = 0
            Else
                Alpha = 0
            End If

            Dim Fbend As Double    'allowable weak bending of plate
            ' The LRFD allowable is 1.5 times the ASD allowable. Fys = 36000 gives 32400 (ASD) or
            ' 48600 (LRFD).
            If ASD Then
                Fbend = 0.9 * Fys
            Else
                Fbend = 1.35 * Fys
            End If

            Dim Treqd As Double    'required flange thickness
            ' Set only for the no-gusset type. The with-gussets branch further down computes its
            ' own Treqd, and any other Type leaves it at zero.
            If Type = SFType_No_Gusset Then Treqd = (8 * P * Bprime / (Lg * Fbend * (1 + Delta * AlphaPrime))) ^ 0.5

            Dim Q As Double        'prying force per bolt
            ' When P is 0 this block is skipped and Q keeps VB's default of zero.
            If P > 0 Then
                If Ft * Ab * Delta * Alpha * Rho * (Ft / Tc) ^ 2 > 0 Then
                    Q = Ft * Ab * Delta * Alpha * Rho * (Tf / Tc) ^ 2
                Else
                    Q = 0
                End If
            End If

            Dim Fmin As Double
            ' With gussets, prying is not included, so only the bolt load P is factored. Both
            ' branches apply a 1.1 margin to the joint's share of the load.
            If Type = SFType_W_Gussets Then
                Fmin = 1.1 * P * (1 - CC)
            Else
                Fmin = 1.1 * (P + Q) * (1 - CC)
            End If

            ' Same as Fi without the 0.85 factor, so Fi = 0.85·Fact always. If Fp is zero, the
            ' Fmin/Fact ratio reported later divides by zero.
            Dim Fact As Double = Fp / 100 * Ft * Ab

            Dim FbResult As Double    'resultant bolt tensile load
            ' Preload plus the bolt's stiffness share of the external load. Prying adds to that
            ' load only for types other than with-gussets.
            If Type = SFType_W_Gussets Then
                FbResult = Kb * P / (Kb + Km) + Fi
            Else
                FbResult = Kb * (P + Q) / (Kb + Km) + Fi
            End If

            Dim Fballow As Double = Ft * Ab
            ' Shear shared equally among the bolts. The torsion term is zero here because Mt is
            ' zero.
            Dim Sh As Double = Shear / Nbolt + 2 * Mt * 12 / (Dbc * Nbolt)   'shear on bolt
            Dim Sallow As Double = Fs * Ab

            Dim Fbcomb As Double    'allowable bolt tensile load with tension and shear
            ' The interaction formula is chosen by the tensile allowable in three bands, and shear
            ' is expressed per unit bolt area in thousands. Example: Ft = 22040 (middle band), Sh
            ' = 2000 and Ab = 0.4418 give 4.527 per unit area, √(1936 − 4.39·20.49) ≈ 42.97, and
            ' Fbcomb ≈ 18982. If the radicand is not positive, Fbcomb = 1, which makes Fb/Fbcomb
            ' equal to Fb and far above 1.
            If Ft <= 20000 Then
                Fbcomb = (26 - 1.8 * Sh / (1000 * Ab)) * 1000 * Ab
            ElseIf Ft > 20000 And Ft <= 44000 Then
                If 44 ^ 2 > 4.39 * (Sh / (1000 * Ab)) ^ 2 Then
                    Fbcomb = (44 ^ 2 - 4.39 * (Sh / (1000 * Ab)) ^ 2) ^ 0.5 * 1000 * Ab
                Else
                    Fbcomb = 1
                End If
            ElseIf Ft > 44000 Then
                If 54 ^ 2 > 3.75 * (Sh / (1000 * Ab)) ^ 2 Then
                    Fbcomb = (54 ^ 2 - 3.75 * (Sh / (1000 * Ab)) ^ 2) ^ 0.5 * 1000 * Ab
                Else
                    Fbcomb = 1
                End If
            End If

            ' Defaults the weld size so the weld properties below do not divide by zero. The
            ' default is stored on the flange.
            If Tw = 0 Then Tw = 0.125

            ' Thin-ring section properties of the fillet weld around the shell, using a 0.707
            ' throat factor. Jw is exactly twice Iw.
            Dim Iw As Double = 2 * Math.PI * (Dia / 2) ^ 3 * 0.707 * Tw       'moment of inertia of weld
            Dim Jw As Double = 2 * Math.PI * (Dia / 2) ^ 3 * 2 * 0.707 * Tw   'polar moment of inertia of weld
            Dim Aw As Double = Math.PI * 1.414 * Tw * Dia                     'area of weld
            ' Bending plus axial weld stress, added as absolute values so tension and compression
            ' are treated alike.
            Dim Fba As Double = Math.Abs(Moment * 12 * (Dia / 2) / Iw) + Math.Abs(Vert / Aw)

            Dim Sw As Double    'allowable weld stress
            ' LRFD again uses 1.5 times the ASD fraction of the weld strength.
            If ASD Then
                Sw = 0.3 * Fw
            Else
                Sw = 0.45 * Fw
            End If

            Dim Mmax As Double
            ' With gussets, the flange is treated as a strip spanning one bolt pitch. This Treqd
            ' replaces the no-gusset value and is based on the flange outstand Dod − Dia.
            If Type = SFType_W_Gussets Then
                Mmax = P * (Math.PI * Dbc / Nbolt) / 8 * (1 / 12)
                Treqd = (6 * Mmax * 12 / ((Dod - Dia) * Fbend)) ^ 0.5
            End If

            ' Default flat width and gusset height. These are written back to the flange and
            ' reported for gusset types.
            If Sg = 0 Then Sg = 1
            If Hg = 0 Then Hg = 12

            ' gusset calculations
            Dim Bg As Double = (Dod - Dia) / 2
            ' Gusset slope from height and outstand, each reduced by the flat width. Dod = 36, Dia
            ' = 24, Hg = 12 and Sg = 1 give Bg = 6 and θ = atan(11/5) ≈ 65.6°, so Force ≈ P/0.910.
            ' These values are computed for every type but reported only for the with-gussets
            ' type.
            Dim Theta As Double = Math.Atan((Hg - Sg) / (Bg - Sg))
            Dim Force As Double = P / Math.Sin(Theta)
            ' Wg is the width across the gusset normal to its sloped edge. With the numbers above,
            ' Diag ≈ 6.083, φ ≈ 9.46° and sin(θ+φ) ≈ 0.966, so Wg ≈ 5.88.
            Dim Phi As Double = Math.Atan(Sg / Bg)
            Dim ThetaPhi As Double = Theta + Phi
            Dim Diag As Double = (Bg ^ 2 + Sg ^ 2) ^ 0.5
            Dim Es As Double = (Dbc - Dia) / 2
            Dim Wg As Double = Diag * Math.Sin(ThetaPhi)
            Dim Ag As Double = Wg * Tg
            Dim SMg As Double = Tg * Wg ^ 2 / 6
            Dim Ig As Double = Wg * Tg ^ 3 / 12
            Dim rg As Double = (Ig / Ag) ^ 0.5
            ' Effective column length rises from the bolt line at slope θ. Es = 3 and tan θ ≈ 2.2
            ' give about 6.6.
            Dim LgEff As Double = Math.Tan(Theta) * Es
            ' Offset of the load line from the centre of the effective gusset width, used as the
            ' bending lever in fb_Gus.
            Dim Ecc As Double = Es * Math.Sin(Theta) - Wg / 2
            Dim fb_Gus As Double = Force * Ecc / SMg
            Dim fa_Gus As Double = Force / Ag
            ' The allowable axial stress comes from the shared AISC routine, given Fys, the flange
            ' modulus and the slenderness LgEff/rg.
            Dim FaAllow As Double = AISC.AISCAllowAxial(Fys, Ef, LgEff / rg)
            Dim FbAllow_Gus As Double = 0.6 * Fys
            ' Unity interaction of axial and bending stress, with both terms taken as absolute
            ' values.
            Dim Ratio_Gus As Double = Math.Abs(fa_Gus / FaAllow) + Math.Abs(fb_Gus / FbAllow_Gus)
            ' Scales the present thickness by the interaction ratio. A ratio of 1.2 on a 0.5
            ' gusset reports 0.6.
            Dim TgReqd As Double = Ratio_Gus * Tg

            ' Local shell thickness for the gusset reaction. It divides by Hg, which the default
            ' above keeps from being zero.
            Dim TreqdL As Double = (1.5 * P * (Dod - Dia) / 2 / (Math.PI * Fys * Hg)) ^ 0.5

            ' The report is built in a fixed order. Each Add passes a symbol, a caption, the
            ' value, the "ENGLISH" tag and a unit object, and stresses are divided by 1000 to
            ' match Unit_Stress_Big.
            Instf = New clsOutput_Collection
            Instf.Add("M", "Moment on Flange", Moment, "ENGLISH", Unit_Moment, Nothing)
            Instf.Add("V", "Vertical Load on Flange (- is compression, + is tension)", Vert, "ENGLISH", Unit_Force, Nothing)
            Instf.Add("S", "Shear Load on Flange", Shear, "ENGLISH", Unit_Force, Nothing)
            Instf.AddBlank()
            Instf.Add("Ds", "Outer Diameter of Shell", Dshell, "ENGLISH", Unit_Len, Nothing)
            Instf.Add("Dbc", "Bolt Circle Diameter", Dbc, "ENGLISH", Unit_Len, Nothing)
            Instf.Add("Do", "Outside Diameter of Flange", Dod, "ENGLISH", Unit_Len, Nothing)
            Instf.Add("Tf", "Thickness of Flange", Tf, "ENGLISH", Unit_Len, Nothing)
            Instf.Add("Tw", "Fillet Weld Size", Tw, "ENGLISH", Unit_Len, Nothing)
            Instf.AddBlank()
            Instf.Add("Db", "Nominal Bolt Diameter", Dbolt, "ENGLISH", Unit_Len, Nothing)
            Instf.Add("Nb", "Number of Bolts", Nbolt, "ENGLISH", Unit_Integer, Nothing)
            Instf.Add("Fu", "Ultimate Bolt Tensile Stress", Fu / 1000, "ENGLISH", Unit_Stress_Big, Nothing)
            If ASD Then
                Instf.Add("Ft", "Allowable Bolt Tensile Stress: (ASD) 0.38*Fu", Ft / 1000, "ENGLISH", Unit_Stress_Big, Nothing)
                Instf.Add("Fs", "Allowable Bolt Shear Stress: (ASD) 0.20*Fu", Fs / 1000, "ENGLISH", Unit_Stress_Big, Nothing)
            Else
                Instf.Add("Ft", "Allowable Bolt Tensile Stress: (LRFD) 0.56*Fu", Ft / 1000, "ENGLISH", Unit_Stress_Big, Nothing)
                Instf.Add("Fs", "Allowable Bolt Shear Stress: (LRFD) 0.30*Fu", Fs / 1000, "ENGLISH", Unit_Stress_Big, Nothing)
            End If
            Instf.Add("Fp", "Pre-Load % of Allowable Bolt", Fp, "ENGLISH", Unit_Percentage, Nothing)
            Instf.Add("Eb", "Modulus of Elasticity for Bolt", Eb / 1000, "ENGLISH", Unit_Stress_Big, Nothing)
            Instf.Add("Tb", "Torque to produce bolt pretension", Tb, "ENGLISH", Unit_Moment, Nothing)
            Instf.AddBlank()
            ' Both types list the shell yield stress, but only types other than no-gusset also
            ' list shell thickness.
            If Type = SFType_No_Gusset Then
                Instf.Add("Fys", "Yield Stress of Shell", Fys / 1000, "ENGLISH", Unit_Stress_Big, Nothing)
            Else
                Instf.Add("Fys", "Yield Stress of Shell", Fys / 1000, "ENGLISH", Unit_Stress_Big, Nothing)
                Instf.Add("Ts", "Thickness of Shell", Ts, "ENGLISH", Unit_Len, Nothing)
            End If
            Instf.Add("Fw", "Tensile Stress of Weld", Fw / 1000, "ENGLISH", Unit_Stress_Big, Nothing)
            Instf.Add("Fyc", "Yield Stress of Flange", Fys / 1000, "ENGLISH", Unit_Stress_Big, Nothing)
            If ASD Then
                Instf.Add("Fbend", "Allowable Weak Bending of Plate: 0.9*Fy", Fbend / 1000, "ENGLISH", Unit_Stress_Big, Nothing)
            Else
                Instf.Add("Fbend", "Allowable Weak Bending of Plate: 1.35*Fy", Fbend / 1000, "ENGLISH", Unit_Stress_Big, Nothing)
            End If
            Instf.Add("E", "Modulus of Elasticity of Flange", Ef / 1000, "ENGLISH", Unit_Stress_Big, Nothing)

            ' Runs only for this exact code string. With Dbc = 30 and 8 bolts, Sp ≈ 11.78 against
            ' 6 gives a ratio of about 1.96, which is recorded as a worst-case ratio.
            If StressCode = "Code_Stress_STS16" Then
                Calculations.AddBlank()
                Dim Sp As Double = Dbc * Math.PI / Nbolt
                Dim SpMax As Double = 6
                Instf.AddBlank()
                Instf.AddLine("Check Bolt Spacing per ASME STS-1:", Nothing, HorizontalAlignment.Left, 12, FontStyle.Regular)
                Instf.Add("Sp", "Center to Center Bolt Spacing:  Dbc*PI / Nbolt", Sp, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Spmax", "Maximum spacing recommended by ASME STS-1 (Para 4.6.2 (b))", SpMax, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Sp_UR", "Unity Ration for Spacing:  Sp / SpMax", Sp / SpMax, "ENGLISH", Unit_Unity, Nothing)
                SFWorstCase.AddRatio("Max Bolt Spacing", Sp / SpMax, 1, LoadNum, Config.Hot, Config.Corroded, 0)
            End If

            ' This is a string comparison. "No Gussets" sorts before "With Gussets", so gusset
            ' inputs are listed for the with-gussets type and for any string sorting after it.
            If Type >= SFType_W_Gussets Then
                Instf.Add("hg", "Height of Gusset", Hg, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("tg", "Thickness of Gusset", Tg, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Sg", "Width of Flats on Gusset", Sg, "ENGLISH", Unit_Len, Nothing)
                If Type = SFType_W_Gussets Then Instf.Add("wg", "Spacing of Gussets", Wg, "ENGLISH", Unit_Len, Nothing)
            End If
            Instf.AddBlank()

            Instf.AddLine("BOLT LOADING:", Nothing, HorizontalAlignment.Left, 12, FontStyle.Regular)
            Instf.Add("P", "Bolt Load due to Vertical and Moment: 4*M/(N*Dbc) + V/N", P, "ENGLISH", Unit_Force, Nothing)
            Instf.Add("Ab", "Nominal Area of Bolt", Ab, "ENGLISH", Unit_Len_2, Nothing)
            Instf.Add("Km", "Stiffness of Material", Km, "ENGLISH", Unit_UniForce_lb_in, Nothing)
            Instf.Add("Kb", "Stiffness of Bolt", Kb, "ENGLISH", Unit_UniForce_lb_in, Nothing)
            Instf.Add("CC", "Ratio of Bolt Stiffness to Total Stiffness", CC, "ENGLISH", Unit_None3, Nothing)
            Instf.Add("Fi", "Bolt Initial Load(PreLoad)", Fi, "ENGLISH", Unit_Force, Nothing)
            Instf.Add("Fmin", "Min. Force to keep Flange in Compression", Fmin, "ENGLISH", Unit_Force, Nothing)
            Instf.Add("Fact", "Actual force on bolt", Fact, "ENGLISH", Unit_Force, Nothing)
            ' A value above 1 means the preload is below the force needed to keep the joint
            ' closed.
            Instf.Add("Ratio", "Enough Preload to keep Joint in Compression:  Fmin / Fact ", Fmin / Fact, "ENGLISH", Unit_Unity, Nothing)
            Instf.AddBlank()
            Instf.Add("Fb", "Actual Resultant Bolt Tensile Load: Kb*P/(Kb+Km) +Fi", FbResult, "ENGLISH", Unit_Force, Nothing)
            Instf.Add("Fballow", "Allowable Bolt Tensile Load (Pure Tension)", Fballow, "ENGLISH", Unit_Force, Nothing)
            Instf.Add("Fbcomb", "Allowable Bolt Tensile Load (Tens & Shear)", Fbcomb, "ENGLISH", Unit_Force, Nothing)
            Instf.Add("Ratio", "Fb / Fbcomb", FbResult / Fbcomb, "ENGLISH", Unit_Unity, Nothing)
            Instf.AddBlank()
            ' Every load records bolt tension. The preload ratio is recorded only when
            ' FindWorst_LoadNum reports the current load as the worst bolt-tension load, so
            ' preload tracks that load rather than its own maximum.
            SFWorstCase.AddRatio("Bolt Tension", FbResult / Fbcomb, 1, LoadNum, Config.Hot, Config.Corroded, 0)
            If SFWorstCase.FindWorst_LoadNum("Bolt Tension") = LoadNum Then SFWorstCase.AddRatio("Bolt Preload", Fmin / Fact, 1, LoadNum, Config.Hot, Config.Corroded, 0)

            Instf.Add("Sh", "Shear on Bolt", Sh, "ENGLISH", Unit_Force, Nothing)
            Instf.Add("Sallow", "Allowable Shear on Bolt ", Sallow, "ENGLISH", Unit_Force, Nothing)
            Instf.Add("Ratio", "Sh / Sallow", Sh / Sallow, "ENGLISH", Unit_Unity, Nothing)
            Instf.AddBlank()
            ' Bolt shear is always recorded, alongside tension and weld stress.
            SFWorstCase.AddRatio("Bolt Shear", Sh / Sallow, 1, LoadNum, Config.Hot, Config.Corroded, 0)

            Instf.AddLine("Check Welding", Nothing, HorizontalAlignment.Left, 12, FontStyle.Regular)
            Instf.Add("Iw", "Bending Moment of Inertia for Weld", Iw, "ENGLISH", Unit_Len_4, Nothing)
            Instf.Add("Jw", "Polar Moment of Inertia for Weld", Jw, "ENGLISH", Unit_Len_4, Nothing)
            Instf.Add("Aw", "Area of Weld", Aw, "ENGLISH", Unit_Len_2, Nothing)
            Instf.Add("Fba", "Weld Stress due to Axial & Bending", Fba, "ENGLISH", Unit_Stress, Nothing)
            If ASD Then
                Instf.Add("Sw", "Allowable Weld Stress: 0.3*Fw", Sw, "ENGLISH", Unit_Stress, Nothing)
            Else
                Instf.Add("Sw", "Allowable Weld Stress: 0.45*Fw", Sw, "ENGLISH", Unit_Stress, Nothing)
            End If
            Instf.Add("Ratio", "Fba / Sw", Fba / Sw, "ENGLISH", Unit_Unity, Nothing)
            ' Weld stress is the last check recorded for every type. The checks after this are
            ' type-specific.
            SFWorstCase.AddRatio("Weld Stress", Fba / Sw, 1, LoadNum, Config.Hot, Config.Corroded, 0)
            Instf.AddBlank()

            If Type = SFType_No_Gusset Then
                Instf.AddLine("Design Flange: NO GUSSETS", Nothing, HorizontalAlignment.Left, 12, FontStyle.Regular)
            Else
                Instf.AddLine("Design Flange: WITH GUSSETS", Nothing, HorizontalAlignment.Left, 12, FontStyle.Regular)
            End If

            ' Only the with-gussets type reports and records flange, shell and gusset thickness
            ' ratios. The no-gusset type records only the flange ratio, in the block below.
            If Type = SFType_W_Gussets Then
                Instf.Add("Mmax", "Moment on Flange: P*(PI*Dbc / Nbolt) / 8", Mmax, "ENGLISH", Unit_Moment, Nothing)
                Instf.Add("T Req'd", "Required Flange Thickness", Treqd, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Ratio", "Treqd / Tf", Treqd / Tf, "ENGLISH", Unit_Unity, Nothing)
                ' Both types record under the same "Flange Thk" key, so the worst-case collection
                ' compares them as one check.
                SFWorstCase.AddRatio("Flange Thk", Treqd / Tf, 1, LoadNum, Config.Hot, Config.Corroded, 0)
                Instf.Add("b", "Width of Gusset:  (Do-Ds)/2", 0.5 * (Dod - Dshell), "ENGLISH", Unit_Len, Nothing)
                ' The caption names Fb, but the value shown is TreqdL, which is computed from P.
                Instf.Add("Treq'dL", "Shell Thk req'd for Local Stress: [(1.5*Fb*b/(PI*Fys*hg)]^0.5 ", TreqdL, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Ts", "Cylindrical Corroded Shell Thickness", Ts, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Ratio", "Treqd'dL / Ts", TreqdL / Ts, "ENGLISH", Unit_Unity, Nothing)
                SFWorstCase.AddRatio("Shell Thk", TreqdL / Ts, 1, LoadNum, Config.Hot, Config.Corroded, 0)
                Instf.AddBlank()
                Instf.AddLine("Gusset Calculations:", Nothing, HorizontalAlignment.Left, 12, FontStyle.Regular)
                Instf.Add("Wg", "Eff Buckling width of Gusset", Wg, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Ag", "Eff Area of Gusset", Ag, "ENGLISH", Unit_Len_2, Nothing)
                Instf.Add("SMg", "Sec Mod of Gusset", SMg, "ENGLISH", Unit_Len_3, Nothing)
                Instf.Add("Lg", "Eff Length of Gusset", LgEff, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("rg", "Radius of gyration", rg, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("es", "Dist to bolt hole", Es, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("ecc", "Eccentricity of load", Ecc, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Slend", "Slenderness Ratio Lg / rg", LgEff / rg, "ENGLISH", Unit_None3, Nothing)
                Instf.Add("Force", "Force acting along gusset ", Force, "ENGLISH", Unit_Force, Nothing)
                Instf.Add("fa", "Axial Stress: Force / Ag", fa_Gus, "ENGLISH", Unit_Stress, Nothing)
                Instf.Add("Fa", "Allow Axial Stress per AISC", FaAllow, "ENGLISH", Unit_Stress, Nothing)
                Instf.Add("fb", "Bending Stress: Force*Ecc / SMg", fb_Gus, "ENGLISH", Unit_Stress, Nothing)
                Instf.Add("Fb", "Allow Axial Stress per AISC", FbAllow_Gus, "ENGLISH", Unit_Stress, Nothing)
                Instf.Add("Tg", "Required Thickness of Gusset", TgReqd, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Ratio", "fa / Fa + fb / Fb", Ratio_Gus, "ENGLISH", Unit_Unity, Nothing)
                SFWorstCase.AddRatio("Gusset Thk", Ratio_Gus, 1, LoadNum, Config.Hot, Config.Corroded, 0)
                Instf.AddBlank()
            End If

            ' Lists the prying-model intermediates that produced Treqd for the no-gusset type.
            If Type = SFType_No_Gusset Then
                Instf.Add("Ln", "Net Flange area at each bolt", Ln, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Lg", "Gross Flange area for each bolt", Lg, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Delta", "Ratio of net area(@bolt line) & gross area", Delta, "ENGLISH", Unit_None, Nothing)
                Instf.Add("A'", "Distance from Flange OD to Bolt Hole Edge", Aprime, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("B", "Distance from Bolt CL to Pipe OD", B, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("A", "Distance from Bolt CL to Flange OD", A, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("B'", "Distance from Pipe OD to edge of Bolt Hole", Bprime, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Rho", "Calculated Parameter", Rho, "ENGLISH", Unit_None, Nothing)
                Instf.Add("Beta", "Calulcated Parameter", Beta, "ENGLISH", Unit_None, Nothing)
                Instf.Add("Alpha'", "Alpha where treq'd is minimum", AlphaPrime, "ENGLISH", Unit_None, Nothing)
                Instf.Add("Tc", "Required thickness to develop load w/no prying", Tc, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Alpha", "Ratio mom@ BL to Mom @ stem line", Alpha, "ENGLISH", Unit_None, Nothing)
                Instf.Add("Q", "Prying Force per bolt", Q, "ENGLISH", Unit_Force, Nothing)
                Instf.Add("Treq'd", "Required Flange Thickness", Treqd, "ENGLISH", Unit_Len, Nothing)
                Instf.Add("Ratio", "Treqd / Tf", Treqd / Tf, "ENGLISH", Unit_Unity, Nothing)
                SFWorstCase.AddRatio("Flange Thk", Treqd / Tf, 1, LoadNum, Config.Hot, Config.Corroded, 0)
            End If
            Instf.AddBlank()

            ' The caller receives this report collection. The worst-case ratios reach the caller
            ' only through SFWorstCase.
            Return Instf

        End Function
        ''' <summary>
        ''' Shell outer diameter at this flange's elevation, scaled by 12 to match Dbc and Dod.
        ''' Exceptions from FindDia are rethrown unchanged.
        ''' </summary>
        Function Ds(ByVal Diameters As clsDiameter_Collection, ByVal Thickness As clsThickness_Collection) As Double

            Try
                Ds = Diameters.FindDia(Elev, Thickness, False) * 12
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class

    '*************************************************************************************************
    '*
    '*  Structural Flange Collection
    '*
    '*************************************************************************************************
    Public Class clsStrucFlange_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' Copied by Clone. No other method here reads it.
        ''' </summary>
        Public Elev_Adj As Double

        ''' <summary>
        ''' Stores the instance itself, so later changes to it show through the collection.
        ''' </summary>
        Sub Add(ByVal Inst As clsStrucFlange)                             'Add Instance
            List.Add(Inst)
        End Sub
        ''' <summary>
        ''' Builds and adds a new flange. The arguments pass straight to SetAll in the same order,
        ''' so a Dbolt that is not numeric throws there.
        ''' </summary>
        Sub Add(ByVal _Type As String, _
               ByVal _Elev As Double, _
               ByVal _Nbolt As Integer, _
               ByVal _Matl As String, _
               ByVal _Dbolt As String, _
               ByVal _Fu As Double, _
               ByVal _Dod As Double, _
               ByVal _Ds As Double, _
               ByVal _Dbc As Double, _
               ByVal _Fys As Double, _
               ByVal _Bolt_Matl As String, _
               ByVal _Ef As Double, _
               ByVal _Eb As Double, _
               ByVal _Hg As Double, _
               ByVal _Tg As Double, _
               ByVal _Sg As Double, _
               ByVal _Fw As Double, _
               ByVal _Tf As Double, _
               ByVal _Tw As Double, _
                ByVal _Fp As Double, ByVal _flangeType As String, ByVal _NominalPipesize As Double)                           'Add "WithObject" procedures
            Dim Inst As New clsStrucFlange

            Inst.SetAll(_Type, _Elev, _Nbolt, _Matl, _Dbolt, _Fu, _Dod, _Ds, _Dbc, _Fys, _Bolt_Matl, _
                        _Ef, _Eb, _Hg, _Tg, _Sg, _Fw, _Tf, _Tw, _Fp, _flangeType, _NominalPipesize)
            List.Add(Inst)
        End Sub
        ''' <summary>
        ''' An out-of-range index shows a message box and returns without throwing.
        ''' </summary>
        Sub Remove(ByVal index As Integer)                                 'Remove Instance
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
                Exit Sub
            Else
                List.RemoveAt(index)
            End If
        End Sub
        ''' <summary>
        ''' Each flange is copied through its own Clone, so edits to the copy's flange fields do not
        ''' reach the original.
        ''' </summary>
        Function Clone() As clsStrucFlange_Collection                      ' Clone Collection   'Clone
            Clone = New clsStrucFlange_Collection
            For Each Coll As clsStrucFlange In Me.List
                Clone.Add(Coll.Clone)
                Clone.Elev_Adj = Elev_Adj
            Next
        End Function
        ''' <summary>
        ''' An index past the end returns Nothing. A negative index reaches List.Item, which throws
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Default ReadOnly Property Item(ByVal index As Integer) As clsStrucFlange    'Collection Item
            Get
                If index > List.Count - 1 Then Return Nothing
                Return DirectCast(List.Item(index), clsStrucFlange)
            End Get
        End Property

        ''' <summary>
        ''' Reads or writes the flange list as keyed lines. In Extract mode it writes only flanges
        ''' between BotEl and TopEl, with elevations rebased to BotEl. Keys are numbered by the
        ''' write counter n, so the saved flanges are numbered contiguously from zero even when some
        ''' are skipped.
        ''' </summary>
        Sub FileIO(ByVal Variable As String,
                       ByVal objSR As System.IO.StreamReader, _
                       ByVal objSW As System.IO.StreamWriter, _
                       ByVal ReadOrWrite As String, _
                       Optional ByVal Extract As Boolean = False, _
                       Optional ByVal TopEl As Double = 0, Optional ByVal BotEl As Double = 0)

            Try
                If ReadOrWrite = "READ" Then
                    ' Reading replaces the whole list, so flanges already present are discarded.
                    Clear()
                End If
                Dim KW As String = Variable & "_STRUCFLG_NUM"
                Dim SF_Num As Integer = List.Count
                Dim boolarr As New ArrayList
                Dim n As Integer
                ' Extract changes the elevations of the live flange objects before writing. The
                ' list is not restored afterwards.
                If Extract Then
                    SF_Num = List.Count
                    For i As Integer = 0 To List.Count - 1
                        Dim Strucflg As clsStrucFlange = List.Item(i)
                        With Strucflg
                            ' Elevations that ElevMatch judges equal to a boundary are snapped to
                            ' it first, so small round-off does not exclude a flange lying on the
                            ' boundary.
                            If ElevMatch(.Elev, TopEl) Then
                                .Elev = TopEl
                            End If
                            If ElevMatch(.Elev, BotEl) Then
                                .Elev = BotEl
                            End If
                            ' Flanges inside the range are stored relative to BotEl. With BotEl
                            ' 100 and TopEl 200, a flange at 120 is written as 20, while one at
                            ' 250 is flagged False and skipped.
                            If .Elev <= TopEl And .Elev >= BotEl Then
                                .Elev -= BotEl
                                boolarr.Add(True)
                            Else
                                boolarr.Add(False)
                            End If
                        End With
                    Next
                End If

                ' In Extract mode the stored count is the number of True flags, so a reader
                ' expects exactly as many entries as are written. After Clear, List.Count is zero,
                ' so in READ mode the loop bound depends on the value SF_Num holds after this
                ' call.
                If Extract Then LineIO(objSR, objSW, ReadOrWrite, KW, boolarr.Cast(Of Boolean).Count(Function(b) b), 0) Else LineIO(objSR, objSW, ReadOrWrite, KW, SF_Num, 0)

                ' For reading and full writes every entry is flagged True. In Extract mode the
                ' flags from the range test stay in place.
                If ReadOrWrite = "READ" Or (ReadOrWrite = "WRITE" And Extract = False) Then
                    For i As Integer = 0 To SF_Num - 1
                        boolarr.Add(True)
                    Next
                End If

                ' Starts at −1 so the first written or read flange uses index 0 in its keys.
                n = -1
                For i As Integer = 0 To SF_Num - 1
                    Dim _SF As New clsStrucFlange
                    ' When writing, the new instance is discarded in favour of the stored flange.
                    ' When reading, the new instance is filled by LineIO and added afterwards.
                    If ReadOrWrite = "WRITE" Then
                        _SF = List.Item(i)
                    End If

                    With _SF
                        If boolarr.Item(i) = True Then

                            n += 1
                            ' All keys of one flange share this prefix, so the key order below
                            ' must match between reading and writing.
                            KW = Variable & "_STRUCFLG_" & StrInt(n) & "_"
                            LineIO(objSR, objSW, ReadOrWrite, KW & "TYPE", .Type, SFType_No_Gusset)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "ELEV", .Elev, 0)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "NBOLT", .Nbolt, 8)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "MATL", .Matl, "A-36")

                            LineIO(objSR, objSW, ReadOrWrite, KW & "DBOLT", .Dbolt, 0.75)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "FU", .Fu, 58000)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "DOD", .Dod, 0)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "DBC", .Dbc, 0)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "TG", .Tg, 1)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "SG", .Sg, 1)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "FW", .Fw, 70000)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "FYS", .Fys, 36000)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "BOLTMATL", .Bolt_Matl, "Gr8 US")

                            LineIO(objSR, objSW, ReadOrWrite, KW & "EF", .Ef, 29300000)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "EB", .Eb, 29300000)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "FP", .Fp, 70)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "HG", .Hg, 6)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "TF", .Tf, 1)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "TW", .Tw, 0.25)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "Flange_Type", .Flangetype, Plate_Flange)

                            LineIO(objSR, objSW, ReadOrWrite, KW & "NominalPipeSize", .NonimalPipeSize, 0)

                            ' The viewport changes are stored under the same prefix, directly
                            ' after the flange fields.
                            .Chg_Viewport.FileIO(KW, objSR, objSW, ReadOrWrite)

                        End If

                    End With
                    ' Each flange read is appended in file order, which gives the index order used
                    ' elsewhere.
                    If ReadOrWrite = "READ" Then
                        Add(_SF)
                    End If

                Next


            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Input summary for every flange, numbered from 1 and headed with its elevation. The shell
        ''' diameter and thickness are looked up at each flange's elevation rather than taken from
        ''' stored fields.
        ''' </summary>
        Function Generate_Output(ByVal Units As String, ByVal Diameters As clsDiameter_Collection, ByVal Thickness As clsThickness_Collection) As clsOutput_Collection
            Try

                Generate_Output = New clsOutput_Collection

                For i As Integer = 0 To Me.List.Count - 1

                    Dim SF As clsStrucFlange = Me.Item(i)

                    Dim Flg_Num As String = i + 1
                    Generate_Output.AddLine("Structural Flange:  FLANGE #" & Flg_Num & " - " & Unit_Elev.SendStrToForm(SF.Elev, Units, True, True), Nothing, HorizontalAlignment.Left, 12, FontStyle.Regular)

                    With SF
                        ' Exceptions from the diameter lookup pass through Ds and on out through
                        ' the Catch below.
                        Dim Ds As Double = SF.Ds(Diameters, Thickness)
                        Generate_Output.Add("Ds", "Outer Diameter of Shell", Ds, "ENGLISH", Unit_Len, Nothing)

                        Generate_Output.Add("Dbc", "Bolt Circle Diameter", SF.Dbc, "ENGLISH", Unit_Len, Nothing)

                        Generate_Output.Add("Do", "Outside Diameter of Flange", SF.Dod, "ENGLISH", Unit_Len, Nothing)

                        Generate_Output.Add("Tf", "Thickness of Flange", SF.Tf, "ENGLISH", Unit_Len, Nothing)

                        Generate_Output.Add("Tw", "Fillet Weld Size", SF.Tw, "ENGLISH", Unit_Len, Nothing)

                        Generate_Output.Add("Db", "Nominal Bolt Diameter", SF.Dbolt, "ENGLISH", Unit_Len, Nothing)

                        Generate_Output.Add("Nb", "Number of Bolts", SF.Nbolt, "ENGLISH", Unit_Integer, Nothing)

                        Generate_Output.Add("Fu", "Ultimate Bolt Tensile Stress", SF.Fu / 1000, "ENGLISH", Unit_Stress_Big, Nothing)

                        Generate_Output.Add("Fp", "Pre-Load % of Allowable Bolt", SF.Fp, "ENGLISH", Unit_Percentage, Nothing)

                        Generate_Output.Add("Eb", "Modulus of Elasticity for Bolt", SF.Eb / 1000, "ENGLISH", Unit_Stress_Big, Nothing)

                        Dim Ts_SF As Double
                        ' Looked up for every flange but listed only for types other than
                        ' no-gusset.
                        Ts_SF = Thickness.FindThk(SF.Elev)

                        If SF.Type = SFType_No_Gusset Then     'no gussets

                            Generate_Output.Add("Fys", "Yield Stress of Shell", SF.Fys / 1000, "ENGLISH", Unit_Stress_Big, Nothing)

                        Else
                            Generate_Output.Add("Fys", "Yield Stress of Shell", SF.Fys / 1000, "ENGLISH", Unit_Stress_Big, Nothing)

                            Generate_Output.Add("Ts", "Thickness of Shell", Ts_SF, "ENGLISH", Unit_Len, Nothing)
                        End If

                        Generate_Output.Add("Fw", "Tensile Stress of Weld", SF.Fw / 1000, "ENGLISH", Unit_Stress_Big, Nothing)

                        Generate_Output.Add("E", "Modulus of Elasticity", SF.Ef / 1000, "ENGLISH", Unit_Stress_Big, Nothing)

                        Generate_Output.Add("Fyc", "Yield Stress of Flange", SF.Fys / 1000, "ENGLISH", Unit_Stress_Big, Nothing)

                        ' String comparison again. Gusset inputs appear for "With Gussets" and for
                        ' strings that sort after it.
                        If SF.Type >= SFType_W_Gussets Then

                            Generate_Output.Add("hg", "Height of Gusset", SF.Hg, "ENGLISH", Unit_Len, Nothing)

                            Generate_Output.Add("tg", "Thickness of Gusset", SF.Tg, "ENGLISH", Unit_Len, Nothing)

                            Generate_Output.Add("Sg", "Width of Flats on Gusset", SF.Sg, "ENGLISH", Unit_Len, Nothing)

                        End If
                        Generate_Output.AddBlank()
                    End With

                Next

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Sub OLD_Class_To_Variables()
            Try
                For i As Integer = 0 To List.Count - 1
                    Dim Flg As clsStrucFlange = List.Item(i)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Elevations in list order, one per flange, with no sorting or removal of duplicates.
        ''' </summary>
        Function Arraylist_Elev() As ArrayList
            Arraylist_Elev = New ArrayList
            Try
                For i As Integer = 0 To List.Count - 1
                    Dim Flg As clsStrucFlange = List.Item(i)
                    With Flg
                        Arraylist_Elev.Add(.Elev)
                    End With
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Computes each flange's weight from its ring and gusset volumes and adds it as a "Dead"
        ''' joint load at its elevation. It also returns the total weight and a weight-weighted
        ''' centre of gravity and appends a table with a totals row. Flanges with zero or negative
        ''' elevation or outside diameter are skipped entirely.
        ''' </summary>
        Sub Wt_COG(ByRef Output As ValretroOutput.clsOutput_Collection, ByRef Wt As Double, ByRef COG As Double, _
                   ByVal _Units As String, ByVal Diameters As clsDiameter_Collection, ByVal Thickness As clsThickness_Collection, _
                   ByVal RisMasses As MembJointLoads.clsRisMembJointLoad_Collection, _
                   ByRef TOC As clsTOC_Collection)

            Try
                If List.Count > 0 Then

                    Dim Data_Elev As New ArrayList
                    Dim Data_dod As New ArrayList
                    Dim Data_tf As New ArrayList
                    Dim Data_hg As New ArrayList
                    Dim Data_tg As New ArrayList
                    Dim Data_Wt_Gussets As New ArrayList
                    Dim Data_Wt_Flange As New ArrayList
                    Dim Data_Wt As New ArrayList
                    Dim Data_elev_cog As New ArrayList

                    COG = 0

                    For i As Integer = 0 To List.Count - 1

                        Dim SF As clsStrucFlange = List.Item(i)

                        With SF
                            ' Only flanges with a positive elevation and flange OD contribute
                            ' weight, COG or a joint load.
                            If .Elev > 0 And .Dod > 0 Then

                                Dim dist2 As Double
                                Dim dia As Double
                                ' Shell diameter at the flange elevation, scaled by 12 to match
                                ' Dod.
                                dia = Diameters.FindDia(.Elev, Thickness, False) * 12
                                ' Annular ring volume divided by 1728 and multiplied by 490. Dod =
                                ' 36, dia = 24 and Tf = 1 give 565.5/1728·490 ≈ 160.4.
                                dist2 = Math.PI / 4 * (.Dod ^ 2 - dia ^ 2) * .Tf * (1 / 1728) * 490

                                Dim Wt_gus As Double
                                If .Type = SFType_No_Gusset Then
                                    Wt_gus = 0
                                Else
                                    ' Triangle area ½·outstand·Hg times Tg, for one gusset. Dod =
                                    ' 36, dia = 24, Hg = 12 and Tg = 0.5 give 18 cubic units,
                                    ' which converts to about 5.10 per gusset.
                                    Wt_gus = 0.5 * (.Dod - dia) * 0.5 * .Hg * .Tg * (1 / 1728) * 490
                                End If
                                ' One gusset per bolt is assumed. Continuing the example with 8
                                ' bolts: 2·160.4 + 2·5.10·8 ≈ 402.4.
                                Dim Wt_Flange As Double = 2 * dist2 + 2 * Wt_gus * SF.Nbolt
                                ' this is  really two times the size of the flange and the gusset, but the  the lower flange is added when it gets to the gussets at the next elev

                                Data_Elev.Add(.Elev)
                                Data_elev_cog.Add(.Elev)
                                Data_dod.Add(.Dod)
                                Data_tf.Add(.Tf)
                                Data_hg.Add(.Hg)
                                Data_tg.Add(.Tg)
                                Data_Wt_Gussets.Add(Wt_gus * SF.Nbolt)
                                Data_Wt_Flange.Add(dist2)
                                Data_Wt.Add(Wt_Flange)

                                Wt += Data_Wt.Item(Data_Wt.Count - 1)
                                COG += Wt_Flange * .Elev
                                ' The joint load is tagged "Dead", labelled with the elevation,
                                ' and carries the doubled flange weight.
                                RisMasses.AddJointLd("StrucFlg Elev " & Unit_Elev.SendStrToForm(.Elev, _Units, True, False), .Elev, Wt_Flange, "Dead", Wt_Flange)


                            End If
                        End With
                    Next

                    ' Replaces the running sum built inside the loop, so the total does not depend
                    ' on Wt's incoming value. If no flange passed the filter, Wt is 0 and the
                    ' division below gives NaN.
                    Wt = Arraylist_Summation(Data_Wt)
                    COG /= Wt

                    ' Totals row: non-summable columns get blanks, and the COG column shows the
                    ' weighted elevation.
                    Data_Elev.Add("Total")
                    Data_dod.Add("")
                    Data_tf.Add("")
                    Data_hg.Add("")
                    Data_tg.Add("")
                    Data_Wt_Gussets.Add(Arraylist_Summation(Data_Wt_Gussets))
                    Data_Wt_Flange.Add(Arraylist_Summation(Data_Wt_Flange))
                    Data_Wt.Add(Arraylist_Summation(Data_Wt))
                    Data_elev_cog.Add(COG)

                    Output.AddWtCog("Structural Flanges", Wt, COG, TOC)

                    ' The columns must be added in this order because each ArrayList supplies one
                    ' column in row order, including the totals row.
                    Dim Table As New clsTableData
                    With Table
                        .Cols.AddCol("Elev", "", Unit_Elev, HorizontalAlignment.Left, HorizontalAlignment.Center, Data_Elev, "ENGLISH", _Units)

                        .Cols.AddCol("Flg", "OD", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Data_dod, "ENGLISH", _Units)
                        .Cols.AddCol("Flg", "Thk", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Data_tf, "ENGLISH", _Units)
                        .Cols.AddCol("Gus", "Ht", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Data_hg, "ENGLISH", _Units)
                        .Cols.AddCol("Gus", "Thk", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Data_tg, "ENGLISH", _Units)
                        .Cols.AddCol("Wt", "Gus", Unit_Wt, HorizontalAlignment.Right, HorizontalAlignment.Center, Data_Wt_Gussets, "ENGLISH", _Units)
                        .Cols.AddCol("Wt", "Flg", Unit_Wt, HorizontalAlignment.Right, HorizontalAlignment.Center, Data_Wt_Flange, "ENGLISH", _Units)
                        .Cols.AddCol("Elev", "COG", Unit_Elev, HorizontalAlignment.Right, HorizontalAlignment.Center, Data_elev_cog, "ENGLISH", _Units)
                        .Cols.AddCol("Weight", "", Unit_Wt, HorizontalAlignment.Right, HorizontalAlignment.Center, Data_Wt, "ENGLISH", _Units)
                        .SetAll("", "", "", 4, 85, Font_Normal, Font_Normal, True, True, False, True, True, HorizontalAlignment.Left, False)
                    End With
                    Output.AddTable(Table, Nothing)
                    Output.AddBlank()

                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' For each flange, runs Calculations for every eligible load and keeps each load's report
        ''' and pass/fail status. It then prints a header, the controlling check and the report for
        ''' each load that the flange's worst-case collection lists. Load eligibility depends on
        ''' LiftAnal, the primary-load flag and the combination's Stress setting.
        ''' </summary>
        Function StrucFlg_Analysis(ByVal FEA As Valretro_RisFEA.clsRisFEA, _
                                    ByVal LoadCombos As clsLoadCombo_Collection, _
                                   ByVal StressCode As String, _
                                    ByRef TOC As clsTOC_Collection, _
                                       ByVal Units As String, ByVal LiftAnal As Boolean) As clsOutput_Collection
            StrucFlg_Analysis = New clsOutput_Collection
            Try
                For i As Integer = 0 To List.Count - 1
                    Dim Flg As clsStrucFlange = List.Item(i)

                    'Below is to find the worst case loads for structural flanges - greatest tension, shear, stress, etc.
                    Dim Output_instances As New List(Of clsOutput_Collection)
                    Dim Output_Ratio As New ArrayList
                    Dim TOC_instances As New List(Of clsTOC_Collection)
                    Dim LoadNums As New ArrayList
                    Dim LoadDesc As New ArrayList
                    Dim LoadStatus As New ArrayList
                    ' A fresh worst-case collection per flange accumulates ratios across all of
                    ' that flange's loads.
                    Dim SF_Worst As New clsWorstCase_Collection

                    For l As Integer = 0 To FEA.LoadInfo.Count - 1
                        Dim LoadInfo As clsLoadInfo = FEA.LoadInfo(l)
                        Dim LoadNum As Integer = LoadInfo.LoadNum

                        ' A load with no matching combination is treated as non-stress.
                        Dim LoadCombo As clsLoadCombo = LoadCombos.FindCombo(LoadInfo.LoadNum)   'for stress analysis load case
                        Dim IsLoadCombo_Stress As Boolean
                        If LoadCombo Is Nothing Then
                            IsLoadCombo_Stress = False
                        Else
                            If LoadCombo.Stress Then
                                IsLoadCombo_Stress = True
                            Else
                                IsLoadCombo_Stress = False
                            End If
                        End If

                        ' And binds tighter than Or, so this reads (not lift, not primary and a
                        ' stress combo) Or lift. In a lift analysis every load is processed here.
                        If Not LiftAnal And Not LoadInfo.PrimaryLoad And IsLoadCombo_Stress Or LiftAnal Then

                            Dim Jnt As Integer = FEA.Joints.FindJointNum(0.0#, Flg.Elev, 0.0#)
                            ' The member is found on the Y axis at the flange elevation. The
                            ' returned number identifies the member for GetForces.
                            Dim MembNum As Integer = FEA.Members.FindMembNum(FEA, Member_Axis.Y, 0.0#, Flg.Elev, 0.0#) 'remember that MembNum is not a list index
                            Dim Mb As clsMembEndForce = FEA.MemberEndForces.GetForces(MembNum, ResultsStorage.EndForce, LoadNum, 0)

                            ' The element ending at the flange and the one starting there. Both
                            ' must be found for the check to run.
                            Dim RisElem_Above As clsRisElem = FEA.RisElems.FindElem_ElBot(Flg.Elev)
                            Dim RisElem_Below As clsRisElem = FEA.RisElems.FindElem(Flg.Elev)
                            Dim Flg_Output As New clsOutput_Collection
                            Dim Flg_TOC As New clsTOC_Collection
                            ' Fetched by position through ComboColIndex rather than by load
                            ' number, and its Stress flag gates the calculation a second time.
                            Dim StressCombo As clsLoadCombo = LoadCombos.Item(LoadInfo.ComboColIndex)
                            If StressCombo.Stress Then
                                If RisElem_Above IsNot Nothing And RisElem_Below IsNot Nothing Then
                                    Dim Instf As clsOutput_Collection = Flg.Calculations(RisElem_Above, RisElem_Below, FEA.Config, _
                                        LoadCombos.ASD, LoadNum, Mb, SF_Worst, _
                                        StressCode, Units, TOC)

                                    ' Taken after this load's ratios are added, so it is the
                                    ' maximum over every load processed so far for this flange,
                                    ' not only the current one.
                                    Dim MaxRatio As Double = SF_Worst.FindMaxRatio()
                                    Dim Pass_Fail As String
                                    If MaxRatio > 1 Then
                                        Pass_Fail = "FAIL"
                                    Else
                                        Pass_Fail = "PASS"
                                    End If

                                    ' The report, ratio, load number and status lists grow
                                    ' together, so a shared position links a load to its report.
                                    Flg_Output.Add(Instf)
                                    Output_instances.Add(Flg_Output)
                                    Output_Ratio.Add(MaxRatio)
                                    TOC_instances.Add(Flg_TOC)
                                    LoadNums.Add(LoadNum)
                                    LoadStatus.Add(Pass_Fail)


                                End If
                            End If
                        End If

                    Next

                    ' Only loads that the worst-case collection lists are printed, each found by
                    ' its position in LoadNums.
                    Dim LoadNum_List As ArrayList = SF_Worst.List_LoadNum()
                    For l As Integer = 0 To LoadNum_List.Count - 1
                        Dim LoadNum As Integer = LoadNum_List(l)

                        Dim _Index As Integer
                        For d As Integer = 0 To LoadNums.Count - 1
                            If LoadNums(d) = LoadNum Then _Index = d : Exit For
                        Next

                        ' Names the check that makes this load controlling, as reported by the
                        ' worst-case collection.
                        Dim Description_SF As String = "Controlling: " & SF_Worst.Controlling(LoadNum)

                        Dim LoadInfo As clsLoadInfo = FEA.LoadInfo.Find(LoadNum)

                        Dim head As String = ""
                        Dim head1 As String = ""
                        Dim head2 As String = ""

                        ' The headers differ only in the first two lines: normal runs name the
                        ' load, and lift runs name the lift angle.
                        If Not LiftAnal Then

                            head = "Structural Flange # " & StrInt(i + 1) & ", Load # " & StrInt(LoadNum)
                            head1 = "Structural Flange # " & StrInt(i + 1) & ": Elev " & Unit_Elev2.SendStrToForm(Flg.Elev, Units, True, True) & ", Load # " & StrInt(LoadInfo.LoadNum)
                            head2 = "Load Combination # " & StrInt(LoadInfo.LoadNum) & ", " & LoadInfo.LoadDesc_Long

                        Else
                            head = "Structural Flange # " & StrInt(i + 1) & ", Lift Angle = " & FEA.Config.RiserAngle.ToString & " Deg"
                            head1 = "Structural Flange # " & StrInt(i + 1) & ": Elev " & Unit_Elev2.SendStrToForm(Flg.Elev, Units, True, True) & ", Lift Angle = " & FEA.Config.RiserAngle.ToString & " Deg"
                            head2 = "Load Combination # " & StrInt(LoadInfo.LoadNum) & ", " & LoadInfo.LoadDesc_Long

                        End If

                        ' Passes the PASS or FAIL status stored for this load with the header.
                        StrucFlg_Analysis.AddHdr(head, head1, head2, LoadStatus(_Index), HorizontalAlignment.Center, Nothing, 12, FontStyle.Bold)
                        StrucFlg_Analysis.AddLine(Description_SF, Nothing, HorizontalAlignment.Center, 12, FontStyle.Regular)
                        StrucFlg_Analysis.AddBlank()


                        StrucFlg_Analysis.Add(Output_instances(_Index))

                    Next
                Next

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Function WindArea(ByRef RisElems As clsRisElem_Collection, RefElevs As Valretro_RefElevs.clsRefElevs, Units As String) As RichTextBox
            Dim datatext As New RichTextBox
            Return datatext
        End Function

#Region "OLD STRUCFLANGE_READ"

        ''' <summary>
        ''' Reads flanges from the older plain-text format. Each flange block is introduced by a
        ''' "=strucflangeN" keyword line and a count line, followed by a fixed sequence of
        ''' comma-separated values. The values are read into numbered temporaries and mapped onto
        ''' Add's parameters. Files with versionnum below 5160 carry one extra value and store an
        ''' allowable rather than ultimate bolt stress.
        ''' </summary>
        Sub FileIO_v5295(ByVal filename As String, ByVal versionnum As Integer)       ' this is for reading older version mecastack input files
            Dim File As Integer
            Try
                Dim Dummy As String
                Dim retval As Short
                Dim I As Integer

                File = FreeFile()
                FileOpen(File, filename, OpenMode.Input)
                ' Rewinds to the start so the keyword search scans the whole file.
                Seek(File, 1)

                I = 1

                findkeyword(CShort(File), "strucflange" & I, retval)

                ' 99 means the keyword was not found before end of file, in which case the list is
                ' left unchanged.
                If retval <> 99 Then
                    Dummy = LineInput(File)
                    Dim numberflanges As Integer
                    ' Reads the flange count. The list is cleared only after the first block has
                    ' been found.
                    Input(File, numberflanges)
                    Clear()

                    Dim I1 As Short
                    Dim I2 As Single
                    Dim I3 As Single
                    Dim I4 As Single
                    Dim I5 As Single
                    Dim I6 As Single
                    Dim I7 As Single
                    Dim I8 As Single
                    Dim I9 As Single
                    Dim I10 As Single
                    Dim I11 As Single
                    Dim I12 As Single
                    Dim I13 As Single
                    Dim I14 As Single
                    Dim I15 As Single
                    Dim I16 As Single
                    Dim I17 As Single
                    Dim I18 As Single
                    Dim I19 As Single
                    Dim I20 As Single
                    Dim I21 As Single
                    Dim I22 As Single
                    Dim I23 As Single
                    Dim I24 As Single
                    Dim I25 As Single
                    Dim I26 As Single
                    Dim I27 As Single
                    Dim I28 As Single
                    Dim I29 As Single
                    Dim I30 As Single
                    Dim I31 As Single
                    Dim Dummy1 As String = ""
                    Dim Dummy2 As String = ""
                    ' Each flange after the first searches for its own keyword block and re-reads
                    ' the count line that follows it.
                    For I = 1 To numberflanges
                        If I <> 1 Then
                            findkeyword(CShort(File), "strucflange" & I, retval)

                            If retval <> 99 Then
                                Dummy = LineInput(File)
                                Input(File, numberflanges)
                            End If
                        End If

                        ' The read order is fixed by the file format. Each Input fills the
                        ' temporary named for its role in the Add call below, not in numeric
                        ' order.
                        Input(File, I1)
                        Input(File, I2)
                        Input(File, I5)
                        Input(File, I11)
                        Input(File, I23)
                        Input(File, I24)
                        Input(File, I12)
                        Input(File, I6)
                        Input(File, I9)
                        Input(File, I3)
                        Input(File, I17)
                        ' Only older files have this extra value, and it is read only to keep
                        ' later values aligned.
                        If versionnum < 5160 Then Input(File, I14)
                        Input(File, I21)
                        Input(File, I10)
                        Input(File, I20)
                        Input(File, I19)
                        Input(File, I4)
                        Input(File, I7)
                        Input(File, I13)
                        Input(File, I15)
                        Input(File, I16)
                        Input(File, I25)
                        Input(File, I26)
                        Input(File, I28)
                        Input(File, I29)
                        Input(File, I22)
                        Input(File, I27)
                        Input(File, I8)
                        Input(File, I30)
                        Input(File, I18)
                        Input(File, I31)
                        Input(File, I)
                        Input(File, Dummy1)
                        Input(File, Dummy2)
                        'for new structural flange spec 11-2009
                        If versionnum < 5160 Then
                            If I5 > 0 Then
                                I17 = I17 / 0.33
                                If I = 1 Then
                                    MsgBox("structural flange - the user is now required to enter the bolting ultimate tensile stress (previously allowable tensile stress).  this value has been approximated by taking the value you originally entered and multiplying by 3; however, please go to the structural flange screen and verify the value is correct.")
                                End If
                            Else
                                numberflanges = 0
                                I31 = 0
                            End If
                        End If

                        ' Blocks with a zero or negative flange OD are read but not added.
                        If I5 > 0 Then
                            Dim flangetype As String
                            ' A code of 1 means no gussets, and any other code means gussets.
                            If I1 = 1 Then flangetype = SFType_No_Gusset Else flangetype = SFType_W_Gussets
                            ' Mapping in Add order: I31 elevation, I9 bolts, I12 bolt diameter,
                            ' I17 ultimate stress, I5 flange OD, I8 shell diameter, I11 bolt
                            ' circle, I18 yield, I22/I21 moduli, I20 height, I19 gusset thickness,
                            ' I10 flats, I27 weld strength, I23 flange thickness, I24 weld size
                            ' and I6 preload percent.
                            Me.Add(flangetype, I31, I9, Dummy1, I12, I17, I5, I8, I11, I18, Dummy2, _
                                   I22, I21, I20, I19, I10, I27, I23, I24, I6, StrucFlanges.Plate_Flange, 0)
                        End If
                    Next
                End If

                FileClose(File)

            Catch ex As Exception
                ' Closes the handle only if FreeFile had assigned one, then rethrows.
                If File > 0 Then FileClose(File)
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Reads lines until one whose first non-blank character, after outer quotes are stripped,
        ''' is "=" and whose remaining text equals the keyword ignoring case. On a match it returns
        ''' with the file positioned on the next line. Otherwise it returns 99 once end of file is
        ''' reached.
        ''' </summary>
        Sub findkeyword(ByRef index As Short, ByRef keyword As String, _
                        Optional ByRef retval As Short = 0)

            ' These Static locals keep their values between calls, but each is assigned before use
            ' in every pass, so no state carries over.
            Static line As String
            Static tempstr As String
            Static tempstr1 As String
            Static tempstr2 As String
            Static pos As Short

            Try
                retval = 0

                Do
                    '  INPUT A LINE FROM FILE
                    line = LineInput(index)
                    tempstr = StripQuotesEnds(line)
                    'TEMPSTR2 = first nonblank character
                    tempstr2 = Left(LTrim(tempstr), 1)
                    ' Drops the "=" and surrounding blanks. tempstr1 then equals the whole
                    ' remaining text.
                    If tempstr2 = "=" Then
                        tempstr = RTrim(LTrim(Mid(LTrim(tempstr), 2)))
                        pos = Len(tempstr)
                        tempstr1 = Right(tempstr, pos)
                        Dim a As String = UCase(Trim(New String(tempstr1.ToCharArray)))
                        Dim b As String = UCase(Trim(New String(keyword.ToCharArray)))
                        ' The match exits before the EOF test, so a match on the last line still
                        ' leaves retval at 0.
                        If a = b Then Exit Sub
                    End If
                Loop Until EOF(index)

                ' Reached only when the loop ends at end of file without a match.
                If EOF(index) Then retval = 99

            Catch ex As Exception
                Throw ex
            End Try

        End Sub
#End Region


        ''' <summary>
        ''' The per-user ApplicationData folder with the ValretroStack subfolder appended.
        ''' </summary>
        Private ReadOnly Property getAppDataPath As String
            Get
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ValretroStack"

            End Get
        End Property

    End Class

End Module
