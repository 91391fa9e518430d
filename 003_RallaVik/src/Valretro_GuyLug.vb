' Holds the geometry of one guy lug in either a single or a double style, saves and loads it as
' keyed lines, and runs the stress and clearance checks that become report sections.
' clsGuyLugDetail stores two parallel sets of dimensions, one per lug style. Some of its short
' alias properties route their reads and writes to one set or the other by GuyLugType, so the type
' has to be set before those aliases are written. The two analysis functions take loads from a guy
' set and material and shell data from the FEA model. They compute allowables, section stresses,
' ring bending and hardware clearances, and gather each stress and its limit in a worst-case
' collection that decides PASS or FAIL. clsGuyLugDetail_Collection keeps the lugs in a list,
' writes them as numbered key groups, and can restrict saving to an elevation band.
Imports System
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports RallaVik.ValretroUnits
Imports RallaVik.Module_Rectangle
Imports RallaVik.Module_Guys
Imports RallaVik.Module_Eyeshot

Public Module Valretro_GuyLug

    ''' <summary>
    ''' Both dimension sets are kept at the same time, and GuyLugType picks which one the analyses,
    ''' IsEmpty, FileIO and the routed aliases use. The other set is left as it was, so switching
    ''' the type back brings the earlier values back into play. No constructor is declared, so every
    ''' field starts at its default apart from the three initialised below.
    ''' </summary>
    Public Class clsGuyLugDetail

#Region " Private Variables "

        ''' <summary>
        ''' A bare New instance starts with True here, while the collection's Add and Insert pass
        ''' False unless the caller says otherwise, so the starting flag depends on how the object
        ''' was created.
        ''' </summary>
        Private _IsValidData As Boolean = True                    'Flag used to check data validity
        Private _IsWireRope As Boolean                                  'Flag to denote whether the Guy Wire is wire rope or solid.
        Private _GuySetNumber As Integer
        Private _GuyLugType As String
        Private _DistFromODOfRepadToHole As Double
        Private _RadiusOfLug As Double
        Private _DistFromTopOfLugToHole As Double
        Private _SingleLugThickness As Double
        Private _SingleHoleDiameter As Double
        Private _StiffeningRingThickness As Double
        Private _RepadBandThickness As Double
        Private _RepadBandExtensionAboveOrBelowLug As Double
        Private _SingleCheekPlateThk As Double
        Private _SingleCheekPlateOD As Double
        Private _SingleFilletWeldLegSize As Double
        Private _LugHeight As Double
        Private _DistFromEdgeOfStiffenerToHole As Double
        Private _LugRadius As Double
        Private _LugThickness As Double
        Private _HoleDiameter As Double
        Private _DoubleCheekPlateThk As Double
        Private _DoubleCheekPlateOD As Double
        Private _DepthOfStiffeners As Double
        Private _ThicknessOfStiffeners As Double
        Private _FilletWeldLegSize As Double
        Private _Elevation As Double                        'Elevation where guys are attached
        Private _GuyWireDia As Double                       'Diameter of Guy Wire
        Private _GuyLugDescription As String
        ''' <summary>
        ''' This field is set only through the Sd property and copied by Clone. SetAll and both
        ''' FileIO routines leave it alone, and the analyses declare their own local Sd taken from
        ''' the guy set hardware, so this stored value plays no part in the pin checks.
        ''' </summary>
        Private _Sd As Double
        ''' <summary>
        ''' Both change collections start as new, empty instances, so FileIO and Clone can call into
        ''' them directly unless a caller has assigned Nothing through the property.
        ''' </summary>
        Private _Chg_Viewport As clsEntityChange_Collection = New clsEntityChange_Collection
        Private _Chg_Viewport_DrawPart As clsEntityChange_Collection = New clsEntityChange_Collection
        Private _Material As String

#End Region

#Region " Properties "

        Public Property IsValidData() As Boolean
            Get
                Return _IsValidData
            End Get
            Set(ByVal value As Boolean)
                _IsValidData = value
            End Set
        End Property

        Public Property IsWireRope() As Boolean
            Get
                Return _IsWireRope
            End Get
            Set(ByVal value As Boolean)
                _IsWireRope = value
            End Set
        End Property

        Public Property GuySetNumber() As Integer
            Get
                Return _GuySetNumber
            End Get
            Set(ByVal value As Integer)
                _GuySetNumber = value
            End Set
        End Property

        Public Property GuyLugType() As String
            Get
                ' Reading the type on a fresh object stores "Single" in the field, so an unset
                ' type behaves as a single lug everywhere: in the routed aliases, in IsEmpty, in
                ' FileIO writes and in Clone. A Nothing passed to SetAll is turned into "Single"
                ' the same way on the next read.
                If _GuyLugType Is Nothing Then
                    _GuyLugType = "Single"
                End If
                Return _GuyLugType
            End Get
            Set(ByVal value As String)
                _GuyLugType = value
            End Set
        End Property

        Public Property DistFromODOfRepadToHole() As Double
            Get
                Return _DistFromODOfRepadToHole
            End Get
            Set(ByVal value As Double)
                _DistFromODOfRepadToHole = value
            End Set
        End Property

        Public Property RadiusOfLug() As Double
            Get
                Return _RadiusOfLug
            End Get
            Set(ByVal value As Double)
                _RadiusOfLug = value
            End Set
        End Property

        Public Property DistFromTopOfLugToHole() As Double
            Get
                Return _DistFromTopOfLugToHole
            End Get
            Set(ByVal value As Double)
                _DistFromTopOfLugToHole = value
            End Set
        End Property

        Public Property SingleLugThickness() As Double
            Get
                Return _SingleLugThickness
            End Get
            Set(ByVal value As Double)
                _SingleLugThickness = value
            End Set
        End Property

        Public Property SingleHoleDiameter() As Double
            Get
                Return _SingleHoleDiameter
            End Get
            Set(ByVal value As Double)
                _SingleHoleDiameter = value
            End Set
        End Property

        Public Property StiffeningRingThickness() As Double
            Get
                Return _StiffeningRingThickness
            End Get
            Set(ByVal value As Double)
                _StiffeningRingThickness = value
            End Set
        End Property

        Public Property RepadBandThickness() As Double
            Get
                Return _RepadBandThickness
            End Get
            Set(ByVal value As Double)
                _RepadBandThickness = value
            End Set
        End Property

        Public Property RepadBandExtensionAboveOrBelowLug() As Double
            Get
                Return _RepadBandExtensionAboveOrBelowLug
            End Get
            Set(ByVal value As Double)
                _RepadBandExtensionAboveOrBelowLug = value
            End Set
        End Property

        Public Property CheekPlateThickness() As Double
            Get
                ' Despite the general name, this property reads and writes the single-lug cheek
                ' plate thickness. The double-lug value sits behind ThicknessOfCheekPlate and Tp,
                ' and Pt reaches one or the other by type.
                Return _SingleCheekPlateThk
            End Get
            Set(ByVal value As Double)
                _SingleCheekPlateThk = value
            End Set
        End Property

        Public Property CheekPlateOD() As Double
            Get
                ' This is the single-lug cheek plate OD, the same field as Dc and Single_Pd, and
                ' the one Pd uses for any type other than "Double".
                Return _SingleCheekPlateOD
            End Get
            Set(ByVal value As Double)
                _SingleCheekPlateOD = value
            End Set
        End Property

        Public Property SingleFilletWeldLegSize() As Double
            Get
                Return _SingleFilletWeldLegSize
            End Get
            Set(ByVal value As Double)
                _SingleFilletWeldLegSize = value
            End Set
        End Property

        Public Property LugHeight() As Double
            Get
                Return _LugHeight
            End Get
            Set(ByVal value As Double)
                _LugHeight = value
            End Set
        End Property


        Public Property DistFromEdgeOfStiffenerToHole() As Double
            Get
                Return _DistFromEdgeOfStiffenerToHole
            End Get
            Set(ByVal value As Double)
                _DistFromEdgeOfStiffenerToHole = value
            End Set
        End Property


        Public Property LugRadius() As Double
            Get
                Return _LugRadius
            End Get
            Set(ByVal value As Double)
                _LugRadius = value
            End Set
        End Property


        Public Property LugThickness() As Double
            Get
                Return _LugThickness
            End Get
            Set(ByVal value As Double)
                _LugThickness = value
            End Set
        End Property

        Public Property HoleDiameter() As Double
            Get
                Return _HoleDiameter
            End Get
            Set(ByVal value As Double)
                _HoleDiameter = value
            End Set
        End Property


        Public Property ThicknessOfCheekPlate() As Double
            Get
                ' This is the double-lug cheek plate thickness, the same field Tp writes whatever
                ' the type, and the one Pt reaches when the type is not "Single".
                Return _DoubleCheekPlateThk
            End Get
            Set(ByVal value As Double)
                _DoubleCheekPlateThk = value
            End Set
        End Property

        Public Property ODOfCheckPlate() As Double
            Get
                ' This is the double-lug cheek plate OD, which Pd reads and writes only while
                ' GuyLugType is "Double".
                Return _DoubleCheekPlateOD
            End Get
            Set(ByVal value As Double)
                _DoubleCheekPlateOD = value
            End Set
        End Property


        Public Property DepthOfStiffeners() As Double
            Get
                Return _DepthOfStiffeners
            End Get
            Set(ByVal value As Double)
                _DepthOfStiffeners = value
            End Set
        End Property

        Public Property ThicknessOfStiffeners() As Double
            Get
                Return _ThicknessOfStiffeners
            End Get
            Set(ByVal value As Double)
                _ThicknessOfStiffeners = value
            End Set
        End Property

        Public Property FilletWeldLegSize() As Double
            Get
                Return _FilletWeldLegSize
            End Get
            Set(ByVal value As Double)
                _FilletWeldLegSize = value
            End Set
        End Property

        Public Property Elevation() As Double
            Get
                Return _Elevation
            End Get
            Set(ByVal value As Double)
                _Elevation = value
            End Set
        End Property

        Public Property GuyWireDia() As Double
            Get
                Return _GuyWireDia
            End Get
            Set(ByVal value As Double)
                _GuyWireDia = value
            End Set
        End Property

        Public Property GuyLugDescription() As String
            Get
                ' An unset description is turned into an empty string on first read, so callers
                ' and FileIO never receive Nothing from this getter.
                If _GuyLugDescription Is Nothing Then
                    _GuyLugDescription = ""
                End If
                Return _GuyLugDescription
            End Get
            Set(ByVal value As String)
                _GuyLugDescription = value
            End Set
        End Property


        ' The following properties are short forms of the variables above.
        ' These short forms are used to set the Double entity (above) and the Single entity (below) sincle Double and Single have variables with the same names.

        ' First Longer names for Double
        Public Property Bt() As Double
            Get
                ' With "Single" this reads _SingleLugThickness, otherwise _LugThickness. That is
                ' why GuyLugAnalDouble's guard on Bt = 0 tests the double-lug thickness, while
                ' GuyLugAnalSingle tests SingleLugThickness directly. Bt also feeds every section
                ' area and the jaw and bearing thickness Bt + 2 * Pt.
                If ValretroFunctions.MatchStr(GuyLugType, "Single") Then
                    Return _SingleLugThickness
                Else
                    Return _LugThickness
                End If
            End Get
            Set(ByVal value As Double)
                If ValretroFunctions.MatchStr(GuyLugType, "Single") Then
                    _SingleLugThickness = value
                Else
                    _LugThickness = value
                End If
            End Set
        End Property

        Public Property Tw() As Double
            Get
                ' For "Single" the weld leg comes from _SingleFilletWeldLegSize, and for any other
                ' type from _FilletWeldLegSize. Both analyses build their weld area and section
                ' modulus from Tw, so a size stored under one type is not seen once the type
                ' changes.
                If GuyLugType = "Single" Then
                    Return _SingleFilletWeldLegSize
                Else
                    Return _FilletWeldLegSize
                End If
            End Get
            Set(ByVal value As Double)
                If GuyLugType = "Single" Then
                    _SingleFilletWeldLegSize = value
                Else
                    _FilletWeldLegSize = value
                End If
            End Set
        End Property

        Public Property Sd() As Double
            Get
                ' This stored Sd is not the pin diameter the analyses use. They take that value
                ' from the guy set hardware in a local variable of the same name.
                Return _Sd
            End Get
            Set(ByVal value As Double)
                _Sd = value
            End Set
        End Property

        Public Property Chg_Viewport() As clsEntityChange_Collection
            Get
                ' Both FileIO routines pass this collection the same reader, writer and direction
                ' under the key prefix ending in ENTITYCHG_. Assigning a new collection here
                ' replaces the reference that those calls and Clone will use.
                Return _Chg_Viewport
            End Get
            Set(ByVal value As clsEntityChange_Collection)
                _Chg_Viewport = value
            End Set
        End Property

        Public Property Chg_Viewport_DrawPart() As clsEntityChange_Collection
            Get
                ' Only the lug-level FileIO saves this collection, under its own
                ' ENTITYCHG_DRAWPART_ prefix. The collection-level FileIO handles Chg_Viewport
                ' alone.
                Return _Chg_Viewport_DrawPart
            End Get
            Set(ByVal value As clsEntityChange_Collection)
                _Chg_Viewport_DrawPart = value
            End Set
        End Property

        Public Property Material() As String
            Get
                ' This may be Nothing until it is set. GuyLugAnalSingle replaces a Nothing, empty
                ' or "Specify"-containing value with the stack material at Elevation, and keeps
                ' that replacement on the object.
                Return _Material
            End Get
            Set(ByVal value As String)
                _Material = value
            End Set
        End Property

        ' Now longer names for Single
        Public Property H() As Double
            Get
                ' H and LugHeight share _LugHeight, so either name changes the same value. In the
                ' double analysis H spans the full lug, since the two stiffener plates of
                ' thickness Ts are placed at its top and bottom edges.
                Return _LugHeight
            End Get
            Set(ByVal Value As Double)
                _LugHeight = Value
            End Set
        End Property

        Public Property Hl() As Double
            Get
                ' Hl shares _DistFromEdgeOfStiffenerToHole. IsEmpty and Radius use it only in the
                ' sum Hl + Hs, so a zero Hl still passes the emptiness test when Hs is positive.
                Return _DistFromEdgeOfStiffenerToHole
            End Get
            Set(ByVal Value As Double)
                _DistFromEdgeOfStiffenerToHole = Value
            End Set
        End Property

        Public Property R() As Double
            Get
                ' R shares _LugRadius with LugRadius. The double analysis uses it for the crotch
                ' clearance and the tearout ligament, where the single analysis uses B.
                Return _LugRadius
            End Get
            Set(ByVal Value As Double)
                _LugRadius = Value
            End Set
        End Property

        Public Property Hd() As Double
            Get
                ' For "Single" the hole diameter is _SingleHoleDiameter, the same field as
                ' SingleHoleDiameter and Single_Hd, and otherwise it is _HoleDiameter. Plane a-a,
                ' the pin clearance and the tearout area all subtract Hd.
                If UCase(GuyLugType) = UCase("SINGLE") Then
                    Return _SingleHoleDiameter
                Else
                    Return _HoleDiameter
                End If
            End Get
            Set(ByVal Value As Double)
                If GuyLugType = "Single" Then
                    _SingleHoleDiameter = Value
                Else
                    _HoleDiameter = Value
                End If
            End Set
        End Property

        Public Property Tp() As Double
            Get
                ' Tp always writes the double-lug cheek plate thickness, whatever the type.
                ' SetDouble relies on this to store that value without the type check Pt makes.
                Return _DoubleCheekPlateThk
            End Get
            Set(ByVal Value As Double)
                _DoubleCheekPlateThk = Value
            End Set
        End Property

        Public Property Pd() As Double
            Get
                ' Unlike Bt, Tw, Hd and Pt, the test here is for "Double". With "Double" Pd reads
                ' _DoubleCheekPlateOD, and any other type, including "Single" and "NONE", reads
                ' the single-lug OD. Both analyses use Pd in the tearout ligament, and the double
                ' analysis also uses it in the strong-axis lever arm.
                If GuyLugType = "Double" Then
                    Return _DoubleCheekPlateOD
                Else
                    Return _SingleCheekPlateOD
                End If
            End Get
            Set(ByVal Value As Double)
                If GuyLugType = "Double" Then
                    _DoubleCheekPlateOD = Value
                Else
                    _SingleCheekPlateOD = Value
                End If
            End Set
        End Property

        Public Property Hs() As Double
            Get
                ' Hs shares _DepthOfStiffeners. It is the outward depth of both stiffener
                ' rectangles in the double ring section, and part of the projection Hl + Hs that
                ' Radius adds to the stack.
                Return _DepthOfStiffeners
            End Get
            Set(ByVal Value As Double)
                _DepthOfStiffeners = Value
            End Set
        End Property

        Public Property Ts() As Double
            Get
                ' Ts shares _ThicknessOfStiffeners. The double analysis subtracts it twice from H
                ' for the plate height, and the single analysis uses it as the depth of its third
                ' ring rectangle.
                Return _ThicknessOfStiffeners
            End Get
            Set(ByVal Value As Double)
                _ThicknessOfStiffeners = Value
            End Set
        End Property

        Public Function H1() As Double
            ' This is the plate height between the stiffeners: H less one Ts at the top and one at
            ' the bottom. Example: H = 10 and Ts = 0.5 give 9, the same value GuyLugAnalDouble
            ' computes inline as Hlug.
            Dim _H1 = H - 2 * Ts
            Return _H1
        End Function

        Public Property Rt() As Double
            Get
                ' Rt shares _StiffeningRingThickness. In the single analysis a positive Rt selects
                ' the composite ring section, and zero selects the solid rectangle.
                Return _StiffeningRingThickness
            End Get
            Set(ByVal Value As Double)
                _StiffeningRingThickness = Value
            End Set
        End Property

        Public Property Rt1() As Double
            Get
                ' Rt1 shares _RepadBandThickness. When positive it adds the band rectangle to
                ' plane b-b. It also enters the single-lug Radius and both ring radii.
                Return _RepadBandThickness
            End Get
            Set(ByVal Value As Double)
                _RepadBandThickness = Value
            End Set
        End Property

        Public Property A() As Double
            Get
                ' A shares _DistFromODOfRepadToHole. It is the lever arm of the vertical load in
                ' Mbb = HV * A and in the weld moment, and part of the single-lug Radius.
                Return _DistFromODOfRepadToHole
            End Get
            Set(ByVal Value As Double)
                _DistFromODOfRepadToHole = Value
            End Set
        End Property

        Public Property B() As Double
            Get
                ' B shares _RadiusOfLug. B + D gives the lug depth used by plane a-a, plane b-b
                ' and the weld length, and B alone is taken against the clevis crotch depth.
                Return _RadiusOfLug
            End Get
            Set(ByVal Value As Double)
                _RadiusOfLug = Value
            End Set
        End Property

        Public Property D() As Double
            Get
                ' D shares _DistFromTopOfLugToHole, and enters every single-lug section through
                ' the depth B + D.
                Return _DistFromTopOfLugToHole
            End Get
            Set(ByVal Value As Double)
                _DistFromTopOfLugToHole = Value
            End Set
        End Property

        Public Property Dc() As Double
            Get
                ' Dc reads the single-lug cheek plate OD whatever the type, the same field as
                ' CheekPlateOD and Single_Pd.
                Return _SingleCheekPlateOD
            End Get
            Set(ByVal Value As Double)
                _SingleCheekPlateOD = Value
            End Set
        End Property

        Public Property Rs() As Double
            Get
                ' Rs is added on both sides of the lug in the ring band width B + D + 2 * Rs.
                ' Example: B + D = 5 and Rs = 1 give a band 7 wide.
                Return _RepadBandExtensionAboveOrBelowLug
            End Get
            Set(ByVal Value As Double)
                _RepadBandExtensionAboveOrBelowLug = Value
            End Set
        End Property

        Public Property Single_Hd() As Double
            Get
                ' This always reaches the single-lug hole diameter, unlike Hd, which depends on
                ' GuyLugType.
                Return _SingleHoleDiameter
            End Get
            Set(ByVal Value As Double)
                _SingleHoleDiameter = Value
            End Set
        End Property

        Public Property Single_Pd() As Double
            Get
                ' This always reaches the single-lug cheek plate OD, unlike Pd, which switches to
                ' the double value when the type is "Double".
                Return _SingleCheekPlateOD
            End Get
            Set(ByVal Value As Double)
                _SingleCheekPlateOD = Value
            End Set
        End Property

        Public Property Pt() As Double
            Get
                ' For "Single" this is the single-lug cheek plate thickness, and otherwise the
                ' double one. Both analyses count it twice, in Ttot = Bt + 2 * Pt, in the bearing
                ' thickness and in the tearout ligament.
                If GuyLugType = "Single" Then
                    Return _SingleCheekPlateThk
                Else
                    Return _DoubleCheekPlateThk
                End If
            End Get
            Set(ByVal Value As Double)
                If GuyLugType = "Single" Then
                    _SingleCheekPlateThk = Value
                Else
                    _DoubleCheekPlateThk = Value
                End If
            End Set
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Every stored input is copied through the long-name properties, which do not route by
        ''' type. The order of assignments therefore does not matter, and both dimension sets are
        ''' filled whatever GuyLugType holds. Sd and the two change collections keep their current
        ''' values.
        ''' </summary>
        Public Sub SetAll(ByVal _GuySetNumber As Integer, ByVal _GuyLugType As String, _
                                    ByVal _Elevation As Double, ByVal _GuyWireDia As Double, _
                                    ByVal _IsWireRope As Boolean, ByVal _DistFromODOfRepadToHole As Double, _
                                    ByVal _RadiusOfLug As Double, ByVal _DistFromTopOfLugToHole As Double, _
                                    ByVal _SingleLugThickness As Double, ByVal _SingleHoleDiameter As Double, _
                                    ByVal _StiffeningRingThickness As Double, ByVal _RepadBandThickness As Double, _
                                    ByVal _CheekPlateThickness As Double, ByVal _RepadBandExtensionAboveOrBelowLug As Double, _
                                    ByVal _CheekPlateOD As Double, ByVal _SingleFilletWeldLegSize As Double, _
                                    ByVal _LugHeight As Double, ByVal _DistFromEdgeOfStiffenerToHole As Double, _
                                    ByVal _LugRadius As Double, ByVal _LugThickness As Double, ByVal _HoleDiameter As Double, _
                                    ByVal _ThicknessOfCheekPlate As Double, ByVal _ODOfCheckPlate As Double, _
                                    ByVal _DepthOfStiffeners As Double, ByVal _ThicknessOfStiffeners As Double, _
                                    ByVal _FilletWeldLegSize As Double, ByVal _GuyLugDescription As String, ByVal _Material As String, _
                                    ByVal _IsValidData As Boolean)
            IsValidData = _IsValidData
            GuySetNumber = _GuySetNumber
            GuyLugType = _GuyLugType
            Elevation = _Elevation
            GuyWireDia = _GuyWireDia
            IsWireRope = _IsWireRope
            DistFromODOfRepadToHole = _DistFromODOfRepadToHole
            RadiusOfLug = _RadiusOfLug
            DistFromTopOfLugToHole = _DistFromTopOfLugToHole
            SingleLugThickness = _SingleLugThickness
            SingleHoleDiameter = _SingleHoleDiameter
            StiffeningRingThickness = _StiffeningRingThickness
            RepadBandThickness = _RepadBandThickness
            CheekPlateThickness = _CheekPlateThickness
            RepadBandExtensionAboveOrBelowLug = _RepadBandExtensionAboveOrBelowLug
            CheekPlateOD = _CheekPlateOD
            SingleFilletWeldLegSize = _SingleFilletWeldLegSize
            LugHeight = _LugHeight
            DistFromEdgeOfStiffenerToHole = _DistFromEdgeOfStiffenerToHole
            LugRadius = _LugRadius
            LugThickness = _LugThickness
            HoleDiameter = _HoleDiameter
            ThicknessOfCheekPlate = _ThicknessOfCheekPlate
            ODOfCheckPlate = _ODOfCheckPlate
            DepthOfStiffeners = _DepthOfStiffeners
            ThicknessOfStiffeners = _ThicknessOfStiffeners
            FilletWeldLegSize = _FilletWeldLegSize
            GuyLugDescription = _GuyLugDescription
            Material = _Material
        End Sub

        Public Sub SetDouble(ByVal _H As Double, ByVal _Hl As Double, ByVal _R As Double, _
                                ByVal _Hd As Double, ByVal _Tp As Double, ByVal _Pd As Double, _
                                ByVal _Hs As Double, ByVal _Ts As Double, ByVal _Tw As Double, _
                                ByVal _Bt As Double)
            ' This has to stay ahead of the Hd and Pd assignments, because both route by
            ' GuyLugType. With "Double" set they land in _HoleDiameter and _DoubleCheekPlateOD. Bt
            ' and Tw go straight to LugThickness and FilletWeldLegSize, so no single-lug field is
            ' changed by this method.
            GuyLugType = "Double"
            H = _H
            Hl = _Hl
            R = _R
            Hd = _Hd
            Tp = _Tp
            Pd = _Pd
            Hs = _Hs
            Ts = _Ts
            LugThickness = _Bt
            FilletWeldLegSize = _Tw
        End Sub

        Public Sub SetSingle(ByVal _Rt As Double, ByVal _Rt1 As Double, ByVal _A As Double, _
                                    ByVal _B As Double, ByVal _D As Double, ByVal _Rs As Double, _
                                    ByVal _Hd As Double, ByVal _Pd As Double, ByVal _Pt As Double, _
                                    ByVal _Tw As Double, ByVal _Bt As Double)
            ' This has to stay ahead of Hd, Pd and Pt, which route by type. With "Single" set, Hd
            ' and Pt reach their single fields, and Pd does too because its test is for "Double".
            ' Bt and Tw go straight to the single-lug properties.
            GuyLugType = "Single"
            Rt = _Rt
            Rt1 = _Rt1
            A = _A
            B = _B
            D = _D
            Rs = _Rs
            Hd = _Hd
            Pd = _Pd
            Pt = _Pt
            SingleLugThickness = _Bt
            SingleFilletWeldLegSize = _Tw
        End Sub

        Public Sub FileIO(ByVal Variable As String, ByVal objSR As StreamReader, _
                               ByVal objSW As StreamWriter, ByVal ReadOrWrite As String, _
                               Optional ByVal Extract As Boolean = False, Optional ByVal TopEl As Double = 0, Optional ByVal BotEl As Double = 0)

            ' One sequence of ValretroFileIO.LineIO calls serves both directions, chosen by
            ' ReadOrWrite, under keys prefixed Variable & "_GUYLUG_". The two change collections
            ' are then passed the same reader, writer and direction. With Extract set, only a lug
            ' whose Elevation lies in the band (BotEl, TopEl] is handled, and its elevation is
            ' saved relative to BotEl. Any exception is rethrown to the caller.
            Try

                Dim str As String
                str = Variable & "_GUYLUG_"
                Dim ColAl As New ArrayList

                ' The band is open at the bottom and closed at the top. With BotEl = 20 and TopEl
                ' = 90, a lug at 90 is handled and one at 20 is skipped, the same test the
                ' collection's FileIO applies.
                If Extract And (Elevation > TopEl Or Elevation <= BotEl) Then
                    Exit Sub
                End If

                ' The type is handled before the branch below, which picks the dimension group to
                ' process from GuyLugType.
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "Type", GuyLugType, "")
                If Extract Then
                    ' The saved elevation is shifted down by BotEl. Example: a lug at 150 with
                    ' BotEl = 100 is saved as 50.
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "Elevation", Elevation - BotEl, 100)
                Else
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "Elevation", Elevation, 100)
                End If
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "GuyWireDia", GuyWireDia, 0.875)
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "GuyLugDescription", GuyLugDescription, "")
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "IsWireRope", IsWireRope, True)

                ' Only the group for the current type is processed. The comparison ignores case,
                ' and a type that is neither single nor double processes no dimension keys, so the
                ' other style's stored values are not saved.
                If GuyLugType.ToLower.Equals("Single".ToLower) Then
                    'Single Lug Variables
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "DistFromODOfRepadToHole", DistFromODOfRepadToHole, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "RadiusOfLug", RadiusOfLug, 0)

                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "DistFromTopOfLugToHole", DistFromTopOfLugToHole, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "SingleLugThickness", SingleLugThickness, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "SingleHoleDiameter", SingleHoleDiameter, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "StiffeningRingThickness", StiffeningRingThickness, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "RepadBandThickness", RepadBandThickness, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "CheekPlateThickness", CheekPlateThickness, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "RepadBandExtensionAboveOrBelowLug", RepadBandExtensionAboveOrBelowLug, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "CheekPlateOD", CheekPlateOD, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "SingleFilletWeldLegSize", SingleFilletWeldLegSize, 0)
                ElseIf GuyLugType.ToLower.Equals("Double".ToLower) Then
                    'Double Lug Variables
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "LugHeight", LugHeight, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "DistFromEdgeOfStiffenerToHole", DistFromEdgeOfStiffenerToHole, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "LugRadius", LugRadius, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "LugThickness", LugThickness, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "HoleDiameter", HoleDiameter, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "ThicknessOfCheekPlate", ThicknessOfCheekPlate, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "ODOfCheckPlate", ODOfCheckPlate, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "DepthOfStiffeners", DepthOfStiffeners, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "ThicknessOfStiffeners", ThicknessOfStiffeners, 0)
                    ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "FilletWeldLegSize", FilletWeldLegSize, 0)
                End If

                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "GuyLugMaterial", Material, 0)

                ' Viewport
                Chg_Viewport.FileIO(str & "ENTITYCHG_", objSR, objSW, ReadOrWrite)
                ' The draw-part changes use their own prefix, so their keys stay apart from those
                ' of Chg_Viewport under the same lug prefix.
                Chg_Viewport_DrawPart.FileIO(str & "ENTITYCHG_DRAWPART_", objSR, objSW, ReadOrWrite)

            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' The lug counts as empty when any dimension its style needs is zero or negative. For
        ''' "Double" these are H, R, Hd, Bt and the sum Hl + Hs, and for "Single" they are A, B, D
        ''' and Bt. Any other type falls through the Select with False. Hd and Bt are read through
        ''' the routed aliases, so they test the active style's fields.
        ''' </summary>
        Public Function IsEmpty() As Boolean
            'Check if any variable is not defined for the Particular GuyLugType.  If not defined, then assume that the GuyLug is .IsEmpty
            IsEmpty = False

            Select Case GuyLugType
                Case "Double"
                    If H <= 0 Then IsEmpty = True
                    If Hl + Hs <= 0 Then IsEmpty = True
                    If R <= 0 Then IsEmpty = True
                    If Hd <= 0 Then IsEmpty = True
                    If Bt <= 0 Then IsEmpty = True

                Case "Single"
                    If A <= 0 Then IsEmpty = True
                    If B <= 0 Then IsEmpty = True
                    If D <= 0 Then IsEmpty = True

                    If Bt <= 0 Then IsEmpty = True
            End Select
        End Function

        ''' <summary>
        ''' The type is collapsed to "Double", "Single" or "NONE". A style is kept only when IsEmpty
        ''' is False, and any other text maps to "NONE". Radius depends on this, so an incomplete
        ''' double lug is placed with the single-lug formula.
        ''' </summary>
        Public Function EffGuyLugType() As String

            Select Case GuyLugType
                Case "Double"
                    If IsEmpty() Then
                        Return "NONE"
                    Else
                        Return "Double"
                    End If

                Case "Single"
                    If IsEmpty() Then
                        Return "NONE"
                    Else
                        Return "Single"
                    End If

                Case "NONE"
                    Return "NONE"

                Case Else
                    Return "NONE"
            End Select
        End Function

        ''' <summary>
        ''' The lug's outward projection is added to half of StackOD. The lug dimensions are divided
        ''' by 12, the same factor the analyses use when they multiply Elem.OD() by 12. Example:
        ''' StackOD = 3 with a complete double lug, Hs = 6 and Hl = 4, gives 1.5 + 10/12 = 2.333.
        ''' Every other case uses Rt1 + A, so with both at zero the result is StackOD / 2.
        ''' </summary>
        Public Function Radius(ByVal StackOD As Double) As Double
            'Finds Radius of GuyLug from centerline of Stack
            '(used for initial generation as well as eyeshot)
            Try
                If EffGuyLugType() = "Double" Then
                    Radius = StackOD / 2 + (Hs + Hl) / 12
                Else
                    Radius = StackOD / 2 + (Rt1 + A) / 12
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Function

#End Region

        ''' <summary>
        ''' A new instance is built and every stored value is copied, including Sd, which SetAll
        ''' skips. The two change collections are copied through their own Clone methods. Reading
        ''' GuyLugType on the source may first set it to "Single", so the copy never holds a Nothing
        ''' type.
        ''' </summary>
        Public Function Clone() As clsGuyLugDetail
            Clone = New clsGuyLugDetail
            With Clone
                .IsValidData = IsValidData
                .GuySetNumber = GuySetNumber
                .GuyLugType = GuyLugType
                .Elevation = Elevation
                .GuyWireDia = GuyWireDia
                .IsWireRope = IsWireRope
                .DistFromODOfRepadToHole = DistFromODOfRepadToHole
                .RadiusOfLug = RadiusOfLug
                .DistFromTopOfLugToHole = DistFromTopOfLugToHole
                .SingleLugThickness = SingleLugThickness
                .SingleHoleDiameter = SingleHoleDiameter
                .StiffeningRingThickness = StiffeningRingThickness
                .RepadBandThickness = RepadBandThickness
                .CheekPlateThickness = CheekPlateThickness
                .RepadBandExtensionAboveOrBelowLug = RepadBandExtensionAboveOrBelowLug
                .CheekPlateOD = CheekPlateOD
                .SingleFilletWeldLegSize = SingleFilletWeldLegSize
                .LugHeight = LugHeight
                .DistFromEdgeOfStiffenerToHole = DistFromEdgeOfStiffenerToHole
                .LugRadius = LugRadius
                .LugThickness = LugThickness
                .HoleDiameter = HoleDiameter
                .ThicknessOfCheekPlate = ThicknessOfCheekPlate
                .ODOfCheckPlate = ODOfCheckPlate
                .DepthOfStiffeners = DepthOfStiffeners
                .ThicknessOfStiffeners = ThicknessOfStiffeners
                .FilletWeldLegSize = FilletWeldLegSize
                .Sd = Sd
                .GuyLugDescription = GuyLugDescription
                .Material = Material
                .Chg_Viewport = Chg_Viewport.Clone
                .Chg_Viewport_DrawPart = Chg_Viewport_DrawPart.Clone
            End With
        End Function

        ''' <summary>
        ''' A single lug is checked once per guy in the set, and each guy gets its own report
        ''' section headed PASS or FAIL. For each guy the largest cable tension is split into
        ''' horizontal and vertical parts by the guy angle, and allowables come from the material
        ''' yield at the hot temperature. Tension and shear are checked on the net section at the
        ''' hole, then combined stress where the lug meets the stack, the fillet weld and ring
        ''' bending. When hardware is named, hole, crotch and jaw clearances, pin bearing, tearout
        ''' and turnbuckle capacity follow. TOC is not read here.
        ''' </summary>
        Public Function GuyLugAnalSingle(ByVal GuySet As clsGuySet, ByVal FEA As Valretro_RisFEA.clsRisFEA, _
                                ByVal ASD As Boolean, ByVal Units As String, ByVal TOC As ValretroOutput.clsTOC_Collection) As ValretroOutput.clsOutput_Collection

            Try
                Dim Out As New ValretroOutput.clsOutput_Collection
                Dim OutST As New ValretroOutput.clsOutput_Collection

                ' An empty collection is returned when no single-lug thickness is set. The test
                ' reads the field directly, not Bt, so it does not depend on the current type.
                If SingleLugThickness = 0 Then Return OutST

                Dim MaxRatio_bb As New Valretro_WorstCase.clsWorstCase_Collection
                Dim MaxActualViolation As New Valretro_WorstCase.clsWorstCase_Collection

                Dim Status As String = "PASS"

                ' With a symmetrical guy system the upper bound is 1 - 1 = 0, so only the first
                ' guy, i = 0, is reported. Otherwise i runs over all GuysPerSet guys, each with
                ' its own angle and, in the header, its own orientation.
                For i = 0 To If(FEA.GuySys.Symmetrical = True, 1, GuySet.GuysPerSet) - 1                           'Cycle thru each Guy

                    Out.Add(GuyLugSingleInputParams(Units))
                    Out.AddBlank()

                    ' AngIdeal holds radians. Converting to degrees for the report and back again
                    ' for Cos and Sin leaves the trig values those of the original angle. Example:
                    ' 0.5236 rad gives 30 degrees, Cos 0.866 and Sin 0.5.
                    Dim Angle As Double = GuySet.AngIdeal(i) * 180 / Math.PI         'Convert to degrees

                    Dim CosAlpha As Double = Math.Cos(Angle * Math.PI / 180)
                    Dim SinAlpha As Double = Math.Sin(Angle * Math.PI / 180)

                    ' Pmax is the largest value in MaxTension for the whole set, so every guy is
                    ' checked under the same load and only the angle changes. Example: Pmax = 20
                    ' at 30 degrees gives HL = 17.32 and HV = 10.
                    Dim Pmax As Double = ValretroFunctions.Arraylist_Max(GuySet.MaxTension, False)      'Max Guy Wire Load
                    Dim HL As Double = Pmax * CosAlpha                                              'Horizontal Component
                    Dim HV As Double = Pmax * SinAlpha                                              'Vertical Component

                    Out.Add("Load", "Maximum Cable Tensile Load", Pmax, "ENGLISH", UNIT_FORCE_BIG)
                    Out.Add("Angle", "Cable Angle to Horizontal", Angle, "ENGLISH", UNIT_DEG)
                    Out.Add("CA", "Cos (Angle)", CosAlpha, "ENGLISH", UNIT_NONE3)
                    Out.Add("SA", "Sin (Angle)", SinAlpha, "ENGLISH", UNIT_NONE3)
                    Out.Add("HL", "Horizontal Load Component (Pmax * CA)", HL, "ENGLISH", UNIT_FORCE_BIG)
                    Out.Add("HV", "Vertical Load Component (Pmax * SA)", HV, "ENGLISH", UNIT_FORCE_BIG)
                    Out.AddBlank()

                    ' Temperature and material are looked up at this lug's own Elevation, while
                    ' the shell element further down is found at GuySet.Elev.
                    Dim TempGuyLug As Double = FEA.RisElems.GetTemperatureHot(Elevation)
                    ' In Visual Basic a string compared with = Nothing is also equal when it is
                    ' empty, so a blank material is replaced too. The replacement is written back
                    ' to the Material property, so later runs and saves keep the stack material,
                    ' and the differing-material note below is then not printed.
                    If Material = Nothing OrElse Material.Contains("Specify") Then
                        Material = FEA.RisElems.GetMaterial(Elevation)
                    End If
                    Dim MatlProps As New Valretro_Material.RetrieveMaterialProperties(Material, TempGuyLug, Convert.ToDouble("1"))

                    Dim Fy As Double = UNIT_STRESS.SendStrToForm(MatlProps.YieldStress, "ENGLISH")
                    Dim Elem As Riser_Elements.clsRisElem = FEA.RisElems.FindElem(GuySet.Elev)

                    Dim Ft As Double, Fv As Double, Fb As Double, FbrLug As Double, Fw As Double, FbrMain As Double

                    ' ASD uses fractions of Fy, and the other branch multiplies each by 1.5: 0.6
                    ' to 0.9, 0.4 to 0.6, 0.66 to 0.99, and bearing Fy to 1.5 * Fy. Example with
                    ' Fy = 36: ASD gives Ft 21.6, Fv 14.4, Fb 23.76 and FbrMain 36, and the other
                    ' branch gives 32.4, 21.6, 35.64 and 54. The weld allowable is fixed at 21 or
                    ' 31.5 and does not depend on Fy.
                    If ASD Then
                        Ft = 0.6 * Fy
                        Fv = 0.4 * Fy
                        Fb = 0.66 * Fy
                        Fw = 21                                         '21 ksi ASD value
                        FbrMain = Fy
                        FbrLug = 0.4 * Fy
                    Else
                        Ft = 0.9 * Fy
                        Fv = 0.6 * Fy
                        Fb = 0.99 * Fy
                        Fw = 31.5                                       '31.5 ksi (1.5 * 21 ksi ASD Value)
                        FbrMain = Fy * 1.5
                        FbrLug = 0.4 * Fy * 1.5
                    End If

                    Out.Add("Matl", "Material for Guy Lug and Ring (if applicable)", Material, "ENGLISH", UNIT_STRING)
                    Out.Add("Temp", "Temperature used for Material Properties", TempGuyLug, "ENGLISH", UNIT_TEMPERATURE)
                    Out.Add("Fy", "Yield Stress of Material at Temp", Fy, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("Ft", "Allowable Tensile Stress: " & ValretroRTB.FmtStr(Ft / Fy, , 3) & "* Fy", Ft, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("Fv", "Allowable Shear Stress: " & ValretroRTB.FmtStr(Fv / Fy, , 3) & "* Fy", Fv, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("Fb", "Allowable Bending Stress: " & ValretroRTB.FmtStr(Fb / Fy, , 3) & "* Fy", Fb, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("Fbr", "Allowable Bearing Stress: " & ValretroRTB.FmtStr(FbrMain / Fy, , 3) & "* Fy", FbrMain, "ENGLISH", UNIT_STRESS_BIG)
                    ' The label shows Fw as a fraction of 70. With ASD, 21 / 70 gives 0.3.
                    Out.Add("Fw", "Allowable Weld stress: " & ValretroRTB.FmtStr(Fw / 70, , 3) & " * 70 ksi [482 MPa]", Fw, "ENGLISH", UNIT_STRESS_BIG)

                    'If Material of Stack at Elev is different than Material of GuyLug, print the note below.
                    If FEA.RisElems.GetMaterial(Elevation) <> Material Then
                        Out.AddLine("* Stresses due to differential thermal expansion between Guy Lug & Stack are not considered", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                    End If
                    Out.AddBlank()

                    ' Check Stresses on Plane a-a
                    Dim Aaa As Double = (B + D - Hd) * Bt
                    ' Plane a-a is the section through the hole: the depth B + D less the hole Hd,
                    ' times the lug thickness. Example: B = 2, D = 3, Hd = 1.25 and Bt = 1 give
                    ' Aaa = 3.75. With HL = 17.32 that makes ft = 4.62, and HV = 10 on the same
                    ' area gives fv = 2.67.
                    Dim ft_aa As Double = HL / Aaa

                    Out.AddLine("Stresses on Plane a-a:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                    Out.Add("Aaa", "Area of Section (B + D - Hd) * Bt", Aaa, "ENGLISH", UNIT_LEN_2)
                    Out.Add("ft", "Tensile Stress (HL / Aaa)", ft_aa, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("SR_ft", "Unity Ratio: ft / Ft", ft_aa / Ft, "ENGLISH", UNIT_UNITY)
                    Out.AddBlank()

                    ' Each check adds its stress and limit to MaxActualViolation. FindMaxRatio
                    ' over these entries later sets the header's PASS or FAIL, so a value that is
                    ' only printed with Out.Add, and not added here, cannot fail the lug.
                    MaxActualViolation.AddMaxStress("Tensile on Plane a-a", ft_aa, Ft, UNIT_STRESS_BIG, 1)
                    Dim fv_aa As Double = HV / Aaa
                    Out.Add("fv", "Shear Stress (HV / Aaa)", fv_aa, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("SR_fv", "Unity Ratio: fv / Fv", fv_aa / Fv, "ENGLISH", UNIT_UNITY)
                    Out.AddBlank()

                    MaxActualViolation.AddMaxStress("Shear Plane a-a", fv_aa, Fv, UNIT_STRESS_BIG, 1)

                    'Check Stresses on Plane b-b  
                    Out.AddLine("Stresses on Plane b-b (Where lug intersects Stack):", , HorizontalAlignment.Left, 12, FontStyle.Regular)

                    Dim RectColl As New clsRectangle_Collection()
                    ' The b-b section is a lug rectangle Bt thick and B + D deep. A band 8 * Rt1
                    ' wide and Rt1 thick is stacked on top of it only when Rt1 is positive. The
                    ' rectangle collection returns the combined section modulus and area, so with
                    ' Rt1 = 0 both come from the lug alone.
                    RectColl.AddRect("Lug", Bt, B + D, 0, (B + D) / 2, 0, True)

                    If Rt1 > 0 Then
                        RectColl.AddRect("Ring (Width = 8*Rt1)", 8 * Rt1, Rt1, 0, B + D + Rt1 / 2, 0, True)
                    End If

                    Out.Add(RectColl.Sect_Prop_Table(Units))

                    Dim Sbb As Double = RectColl.Comb_Sx
                    Dim Abb As Double = RectColl.Comb_Area

                    ' The vertical load acts at distance A and bends the section, and the
                    ' horizontal load adds direct stress over the combined area. Example: HV = 10
                    ' and A = 4 give Mbb = 40, and with HL = 17.32 the axial part is 17.32 / Abb.
                    Dim Mbb As Double = HV * A
                    Dim fb_bb As Double = Mbb / Sbb + HL / Abb
                    Dim fv_bb As Double = HV / Abb


                    Out.Add("Sbb", "Sec Modulus", Sbb, "ENGLISH", UNIT_LEN_3)
                    Out.Add("Abb", "Area of Section (B + D) * Bt", Abb, "ENGLISH", UNIT_LEN_2)
                    Out.Add("Mbb", "Bending Moment HV * A", Mbb, "ENGLISH", UNIT_MOMENT_SMALL)
                    Out.Add("ft", "Combined Bending + Axial Stress: (Mbb / Sbb + HL / Abb)", fb_bb, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("SR_ft", "Unity Ratio: ft / Ft ", fb_bb / Ft, "ENGLISH", UNIT_UNITY)
                    Out.AddBlank()

                    MaxActualViolation.AddMaxStress("Combined Stress on b-b", fb_bb, Ft, UNIT_STRESS_BIG, 1)

                    Out.Add("fv", "Shear Stress (HV / Abb)", fv_bb, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("SR_fv_bb", "Unity Ratio: fv / Fv ", fv_bb / Fv, "ENGLISH", UNIT_STRESS_BIG)
                    Out.AddBlank()

                    MaxActualViolation.AddMaxStress("Shear Plane b-b", fv_bb, Fv, UNIT_STRESS_BIG, 1)

                    'Check Welding of Lug
                    Dim Aw As Double = (B + D) * 2 * Tw * 0.707
                    ' Two fillet lines of length B + D, each with a throat of 0.707 * Tw, make up
                    ' the weld area. The modulus is the two-line value (B + D)^2 / 3 times that
                    ' throat. Example: B + D = 5 and Tw = 0.25 give Aw = 1.768 and Sw = 1.473.
                    ' With HL = 17.32, HV = 10 and A = 4, fw = 9.80 + 27.16 = 36.96.
                    Dim Sw As Double = 0.707 * Tw * (B + D) ^ 2 / 3
                    Dim fw_weld As Double = HL / Aw + HV * A / Sw

                    Out.AddLine("Check Welding of Lug:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                    Out.Add("Aw", "Weld Area:  (B+D)*2*Tw*0.707", Aw, "ENGLISH", UNIT_LEN_2)
                    Out.Add("Sw", "Section modulus of weld: 0.707*Tw*(B+D)^2 / 3", Sw, "ENGLISH", UNIT_LEN_3)
                    Out.Add("fw", "Weld stress: Hl/Aw + Hv*A/Sw", fw_weld, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("SR_fw", "Unity Ratio: fw / Fw", fw_weld / Fw, "ENGLISH", UNIT_UNITY)
                    Out.AddBlank()

                    MaxActualViolation.AddMaxStress("Weld Stress", fw_weld, Fw, UNIT_STRESS_BIG, 1)

                    'Check stiffening ring for Case 15 of 'Roark's Formula for Stress & Strain'.  Base design is from page 789 of 'Roark's Stress & Strain 6th Ed'
                    'Note: All guy angles assume to be 90 (worst case) and the F factors from pg 789 are assumed to be 1.  
                    '      Thus reducing the "a" portion of the equation to F*cos(a)^2=1.
                    'Note: M02 Method of combining 2 or more Shapes:
                    '      Ay + SIGMA(Aiyi) / [(A1 + A2 + ... + An)

                    'Properties for combined Rectangles (Section Properties):
                    '  Height = (A2 + A3)
                    '  Base = (B2 + B3)
                    '  (x1,y1) = (b/2,h/2) for rect from x=0,y=0 to x=b,y=h
                    '  Centroid (x,y) relative to x=0,y=0:
                    '    Xc = SIGMA(Aixy) / SIGMA(Ai)

                    Dim Ar1 As Double = (B + D + 2 * Rs) * Rt1         'Area of Rectangle 1 (Ring Stiffener of Width (Rt1+Rs)*Rt1)
                    ' All three centroid offsets share one origin, set by the third rectangle's
                    ' centre at -Ts / 2. The band sits at Rt1 / 2 and the pipe strip at Rt1 + (A +
                    ' B) / 2 above that origin.
                    Dim yr1 As Double = Rt1 / 2
                    Dim Ar2 As Double = (A + B) * Rt                    'Area of Rectangle 2 (Area of Pipe)
                    Dim yr2 As Double = Rt1 + (A + B) / 2
                    Dim Ar3 As Double = (B + D) * Ts                     'Area of Rectangle 3 (Area of Lug + Ring)
                    Dim yr3 As Double = -Ts / 2
                    Dim ArTot As Double = Ar1 + Ar2 + Ar3             'Total Area

                    'Moment about Axis set at bottom of Lug (centroid of Rectangle 3)
                    Dim Ycombined As Double = Fix((Ar1 * yr1 + Ar2 * yr2 + Ar3 * yr3) / ArTot * 100) * 0.01

                    ' Ycombined is truncated toward zero to two decimals by Fix(x * 100) * 0.01,
                    ' so 1.237 becomes 1.23 and -0.456 becomes -0.45. These distances, and the
                    ' modulus Iring / Ycombined, all use the truncated value.
                    Dim dr1 As Double = yr1 - Ycombined                   'distance between rect centroid and combined centroid
                    Dim dr2 As Double = yr2 - Ycombined
                    Dim dr3 As Double = yr3 - Ycombined

                    ' These are the parallel-axis transfer terms, area times the squared offset
                    ' from the combined centroid. The own-axis inertias are summed separately
                    ' below, and in the ring branch the two sums together give the section's
                    ' inertia about Ycombined.
                    Dim Ir1 As Double = Ar1 * dr1 ^ 2              'Moment of Inertia about Axis at Ycombined of each rectangle
                    Dim Ir2 As Double = Ar2 * dr2 ^ 2
                    Dim Ir3 As Double = Ar3 * dr3 ^ 2

                    Dim Iyr1 As Double = (B + D + 2 * Rs) * Rt1 ^ 3 / 12     'Moment of Inertia about own Axis of each Rectangle (Confirmed)
                    Dim Iyr2 As Double = Rt * (A + B) ^ 3 / 12
                    Dim Iyr3 As Double = (B + D) * Ts ^ 3 / 12

                    'Get Inertias for combined Shape
                    Dim Iy As Double = Ir1 + Ir2 + Ir3
                    Dim Iown As Double = Iyr1 + Iyr2 + Iyr3

                    'Get Radius of Stiffening ring of combined shape
                    Dim StackOD As Double = Elem.OD() * 12

                    ' StackOD above is Elem.OD() times 12, putting it in the same unit as the lug
                    ' dimensions. Avg_R and Avg_w are declared Single, so the radius and load per
                    ' unit length are held at single precision before they enter the Double moment
                    ' terms.
                    Dim Iring As Double, Sy As Double, Avg_R As Single, Avg_w As Single
                    Dim AvgR_DspStr As String, Mmax_DspStr As String, V_DspStr As String

                    ' A positive Rt selects the composite section, with inertia Iy + Iown over the
                    ' centroid height and the radius OD/2 + (A + B)/2 + Rt1. Otherwise the section
                    ' is a solid rectangle B + D wide and Ts + Rt1 deep at the radius OD/2 +
                    ' Rt1/2. Example for the solid case: wr1 = 5 and hr1 = 1 give Iring = 0.417
                    ' and Sy = 0.833.
                    If Rt > 0 Then               'Ring is a Stiffening Ring
                        Iring = Iy + Iown            'Ring is an equal cross-section around stack (Uses Stiffening per Roark Table 9.2 Case 4 instead of Table 9.2 Case)
                        Sy = Iring / Ycombined
                        Avg_R = StackOD / 2 + (A + B) / 2 + Rt1     'Average Radius of stacked Ring based on centroid locations
                        ' The horizontal load is spread around the ring circumference. Example: HL
                        ' = 17.32 and Avg_R = 20 give w = 17.32 / 125.66 = 0.1378 per unit length.
                        Avg_w = HL / (2 * Math.PI * Avg_R)
                        AvgR_DspStr = "(OD / 2) + (A + B) / 2 + Rt1"
                        Mmax_DspStr = "1.5 * w * r^2"
                        V_DspStr = "w * r / 2"
                    Else
                        Dim wr1 As Single = B + D
                        Dim hr1 As Single = Ts + Rt1
                        Iring = wr1 * hr1 ^ 3 / 12
                        Sy = wr1 * hr1 ^ 2 / 6
                        Avg_R = StackOD / 2 + Rt1 / 2               'Average Radius of ring based on centroid locations
                        Avg_w = HL / (2 * Math.PI * Avg_R)
                        AvgR_DspStr = "(OD / 2) + Rt1 / 2"
                        Mmax_DspStr = "1.5 * w * r^2"
                        V_DspStr = "w * r / 2"
                    End If

                    ' The same moment and force expressions serve both branches, and only the
                    ' section values and the radius differ. Example: w = 0.1378 and r = 20 give Mr
                    ' = 82.7 and Fr = 1.378. fb_ring adds Mr / Sy to the absolute value of Fr over
                    ' the total area ArTot.
                    Dim Mr As Double = 1.5 * Avg_w * Avg_R ^ 2
                    Dim Fr As Double = Avg_w * Avg_R / 2
                    Dim S_Resist As Double = ArTot
                    Dim fb_ring As Double = Mr / Sy + Math.Abs(Fr / S_Resist)

                    Out.AddLine("Ring Bending Stress per Roark 7th Edition - Table 9.2 Case 15:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                    Out.Add("w", "HL / (2 * PI * r)", Avg_w, "ENGLISH", UNIT_UniForce_kip_in)
                    Out.Add("r", AvgR_DspStr, Avg_R, "ENGLISH", UNIT_LEN)
                    Out.Add("Mmax", Mmax_DspStr, Mr, "ENGLISH", UNIT_MOMENT)
                    Out.Add("Fmax", V_DspStr, Fr, "ENGLISH", UNIT_FORCE_BIG)
                    Out.Add("Zg", "Center of Gravity", Ycombined, "ENGLISH", UNIT_LEN)
                    Out.Add("I", "Moment of Inertia", Iring, "ENGLISH", UNIT_LEN_4)
                    Out.Add("S", "Section Modulus", Sy, "ENGLISH", UNIT_LEN_3)
                    Out.Add("A", "Area", S_Resist, "ENGLISH", UNIT_LEN_2)
                    Out.Add("fring", "Ring Bending Stess (Mmax / S + Fmax / A)", fb_ring, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("SR_fring", "Unity Ratio: fring / Fb ", fb_ring / Fb, "ENGLISH", UNIT_UNITY)
                    Out.AddBlank()

                    MaxActualViolation.AddMaxStress("Ring Stress", fb_ring, Fb, UNIT_STRESS_BIG, 1)

                    'Check Clearances
                    Dim Settings As clsSettings_Guy = FEA.GuySys.Settings

                    ' The hardware checks run only when a guy termination is named. With an empty
                    ' GuyTerm the section has no clearance, bearing, tearout or turnbuckle
                    ' results, and none of those ratios reach the worst-case table.
                    If Not GuySet.Hardware.GuyTerm = "" Then
                        ' This local Sd hides the class's Sd property inside the block, so the pin
                        ' diameter comes from the guy set hardware.
                        Dim Sd As Double = GuySet.Hardware.GuyLug_PinDia
                        Dim Hole_Clear As Double = Hd - Sd

                        Out.AddLine("Check Clearance between " & GuySet.Hardware.GuyTerm & " Pin and Hole:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        Out.Add("Sd", "Pin Diameter attached to Guy Lug", Sd, "ENGLISH", UNIT_LEN)
                        Out.Add("Hd", "Hole Diameter in Guy Lug", Hd, "ENGLISH", UNIT_LEN)
                        Out.Add("Hole_Clear", "Hole Clearance:  Hd - Sd", Hole_Clear, "ENGLISH", UNIT_LEN)
                        Out.Add("Hole_Min", "Minimum Required Hole Clearance", Settings.Hole_Min, "ENGLISH", UNIT_LEN)
                        Out.Add("Hole_Max", "Maximum Allowed Hole Clearance", Settings.Hole_Max, "ENGLISH", UNIT_LEN)
                        'prevent divide by 0
                        If Hole_Clear <= 0 Then Hole_Clear = 0.001
                        ' The rows above print the true clearance. The ratios below and both
                        ' worst-case entries use 0.001 whenever Hd does not exceed Sd. Example: Hd
                        ' = Sd = 1.25 prints a clearance of 0, but with Hole_Min = 0.0625 it
                        ' reports a minimum ratio of 62.5.
                        Out.Add("SR_min", "Check Minimum Clearance:  Hole_Min/Hole_Clear", Settings.Hole_Min / Hole_Clear, "ENGLISH", UNIT_UNITY)
                        Out.Add("SR_max", "Check Maximum Clearance:  Hole_Clear/Hole_Max", Hole_Clear / Settings.Hole_Max, "ENGLISH", UNIT_UNITY)
                        Out.AddBlank()

                        MaxActualViolation.AddMinDim("Pin Min Clearance", Hole_Clear, Settings.Hole_Min, UNIT_LEN, 1)
                        MaxActualViolation.AddMaxDim("Pin Max Clearance", Hole_Clear, Settings.Hole_Max, UNIT_LEN, 1)

                        Dim Crotch As Double = GuySet.Hardware.GuyLug_JawDepth
                        ' For a single lug the lug radius is B. Example: a crotch depth of 3 with
                        ' B = 2 leaves 1, and the minimum ratio is Inside_Clearance / 1.
                        Dim Inside_Clear As Double = Crotch - B

                        Out.AddLine("Check Inside Clearance betwen " & GuySet.Hardware.GuyTerm & " Clevis Jaw Crotch and Lug Radius:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        Out.Add("B", "Radius of Lug", B, "ENGLISH", UNIT_LEN)
                        Out.Add("Crotch", "Inside Clevis depth from center of pin to Clevis Jaw Crotch", Crotch, "ENGLISH", UNIT_LEN)
                        Out.Add("Ins_Clear", "Inside Clearance between Crotch and Lug Radius: Crotch - B", Inside_Clear, "ENGLISH", UNIT_LEN)
                        Out.Add("Min_Clear", "Minimum inside Clearance required", Settings.Inside_Clearance, "ENGLISH", UNIT_LEN)
                        Out.Add("SR_min", "Check Minimum Clearance:  Min_Clear / Ins_Clear", Settings.Inside_Clearance / Inside_Clear, "ENGLISH", UNIT_UNITY)
                        Out.AddBlank()

                        MaxActualViolation.AddMinDim("Crotch Clearance", Inside_Clear, Settings.Inside_Clearance, UNIT_LEN, 1)

                        Out.AddLine("Check " & GuySet.Hardware.GuyTerm & " Clevis Jaw Width for Clearance:", , HorizontalAlignment.Left, 12, FontStyle.Regular)

                        ' Ttot is the lug thickness plus Pt counted twice. Example: Bt = 1 and Pt
                        ' = 0.25 give 1.5, so a jaw 1.75 wide leaves a clearance of 0.25, which is
                        ' checked against both Jaw_Min and Jaw_Max.
                        Dim Ttot As Double = Bt + 2 * Pt
                        Dim Jaw_Width As Double = GuySet.Hardware.GuyLug_JawWidth
                        Dim Jaw_Clear As Double = Jaw_Width - Ttot

                        Out.Add("Ttot", "Total Thickness of Lug:  (Bt + 2 * Pt)", Ttot, "ENGLISH", UNIT_LEN)
                        Out.Add("Jaw_Width", "Inside Width of Clevis Jaw", Jaw_Width, "ENGLISH", UNIT_LEN)
                        Out.Add("Jaw_Clear", "Jaw Clearance: Jaw_Width - Ttot", Jaw_Clear, "ENGLISH", UNIT_LEN)
                        Out.Add("Jaw_Min", "Minimum required clearance for Jaw", Settings.Jaw_Min, "ENGLISH", UNIT_LEN)
                        Out.Add("Jaw_Max", "Maximum allowed clearance for Jaw", Settings.Jaw_Max, "ENGLISH", UNIT_LEN)
                        Out.Add("SR_min", "Check Minimum Clearance:  Jaw_Min / Jaw_Clear", Settings.Jaw_Min / Jaw_Clear, "ENGLISH", UNIT_UNITY)
                        Out.Add("SR_max", "Check Maximum Clearance:  Jaw_Clear / Jaw_Max", Jaw_Clear / Settings.Jaw_Max, "ENGLISH", UNIT_UNITY)
                        MaxActualViolation.AddMinDim("Jaw Min Clearance", Jaw_Width - Ttot, Settings.Jaw_Min, UNIT_LEN, 1)
                        MaxActualViolation.AddMaxDim("Jaw Max Clearance", Jaw_Width - Ttot, Settings.Jaw_Max, UNIT_LEN, 1)
                        Out.AddBlank()

                        'Check Bearing Stress in Pin 
                        Out.AddLine("Bearing Stress:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        ' The full cable load bears on the pin across the total thickness Bt + 2 *
                        ' Pt. Example: Pmax = 20, Sd = 1, Bt = 1 and Pt = 0.25 give 20 / 1.5 =
                        ' 13.33, compared with FbrMain.
                        Dim fbr_pin As Double = Pmax / (Sd * (Bt + 2 * Pt))
                        Out.Add("fbr", "Bearing Stress (Pmax / (D * (Bt + 2 * Pt)))", fbr_pin, "ENGLISH", UNIT_STRESS_BIG)
                        Out.Add("SR_fbr", "Unity Ratio:  fbr / AllowBear ", fbr_pin / FbrMain, "ENGLISH", UNIT_UNITY)
                        Out.AddBlank()

                        MaxActualViolation.AddMaxStress("Bearing Stress", fbr_pin, FbrMain, UNIT_STRESS_BIG, 1)
                        'Check Shear Tearout
                        Dim As_ As Double = (B - Hd / 2) * Bt + (Pd / 2 - Hd / 2) * Pt * 2
                        ' The tearout area is the lug ligament beyond the hole, B - Hd/2 through
                        ' Bt, plus the cheek-plate ligament Pd/2 - Hd/2 through both plates, and
                        ' fs divides Pmax by twice that area. Example: B = 2, Hd = 1.25, Bt = 1,
                        ' Pd = 3 and Pt = 0.25 give As = 1.8125, so with Pmax = 20, fs = 5.52.
                        Dim fs As Double = Pmax / (2 * As_)
                        Out.AddLine("Shear Tearout:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        Out.Add("As", "(B - Hd / 2)* Bt + (Pd / 2 -Hd / 2) * Pt", As_, "ENGLISH", UNIT_LEN_2)
                        Out.Add("fs", "Shear Tearout (Pmax / (2 * As)", fs, "ENGLISH", UNIT_STRESS_BIG)
                        Out.Add("SR_fs", "Unity Ratio:  fs / Fv ", fs / Fv, "ENGLISH", UNIT_UNITY)
                        Out.AddBlank()

                        MaxActualViolation.AddMaxStress("Shear at Pin", fs, Fv, UNIT_STRESS_BIG, 1)

                        'Check Turnbuckle Capacity
                        If GuySet.Hardware.Adj = "Turnbuckle" Then
                            ' Only an adjuster named exactly "Turnbuckle" is checked. The ratio is
                            ' Pmax / TCp, so 20 against a capacity of 25 gives 0.8.
                            Dim TCp As Double = GuySet.Hardware.Adj_Capacity
                            Out.AddLine("Turnbuckle Capacity:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                            Out.Add("Pmax", "Maximum Tensile Load in Cable", Pmax, "ENGLISH", UNIT_FORCE_BIG)
                            Out.Add("TCp", "Turnbuckle Capacity", TCp, "ENGLISH", UNIT_FORCE_BIG)
                            Out.Add("SR_cap", "Check Turnbuckle Capacity", Pmax / TCp, "ENGLISH", UNIT_UNITY)
                            MaxActualViolation.AddMinCap(GuySet.Hardware.Adj & " Min Capacity", Pmax, TCp, UNIT_FORCE_BIG, 1)
                            Out.AddBlank()
                        End If
                    End If

                    Dim ElevStr As String = UNIT_ELEV2.SendStrToForm(GuySet.Elev, Units, True, True)

                    ' The largest ratio among the entries gathered for this guy decides the header
                    ' status. Anything above 1 fails, and exactly 1 still passes.
                    Dim MaxRatio As Double = MaxActualViolation.FindMaxRatio()

                    Dim GuyStatus As String
                    If MaxRatio > 1 Then
                        GuyStatus = "FAIL"
                    Else
                        GuyStatus = "PASS"
                    End If

                    Dim Desc_String As String
                    ' For an unsymmetrical system the header adds the orientation of guy i, taken
                    ' from the DM set at index DM_Num, so that set's Orien list must have an entry
                    ' for each guy index the loop reaches.
                    If FEA.GuySys.Symmetrical = False Then
                        Dim Set_Num As Integer = GuySet.DM_Num
                        Dim CurSet As Module_Guys.clsDMSet = FEA.GuySys.DMSets(Set_Num)
                        Dim Rot As Double = CurSet.Orien(i)

                        Desc_String = "Guy Single Lug @ Elev " & ElevStr & " Orientation " & UNIT_DEG0.SendStrToForm(Rot, "ENGLISH", True)
                    Else
                        Desc_String = "Guy Single Lug @ Elev " & ElevStr
                    End If

                    ' The header carries the PASS or FAIL status, followed by the detail rows
                    ' collected in Out and the worst-case table built from MaxActualViolation.
                    OutST.AddHdr(Desc_String, Desc_String, "Guy Single Lug Analysis", _
                                    GuyStatus, HorizontalAlignment.Center, , 12, FontStyle.Bold)
                    OutST.AddBlank()
                    OutST.Add(Out)

                    OutST.AddTable(MaxActualViolation.Create_Table("", "", "", Units, False))
                    OutST.AddBlank()

                Next

                Return OutST

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' A double lug is checked per guy with the same load split, allowables, header and
        ''' hardware checks as the single-lug routine, but with different sections. The lug plate
        ''' between the stiffeners takes axial load and strong-axis bending. The weld runs along the
        ''' full height. The ring section is built from the two stiffener plates and a strip of
        ''' shell wall, and the crotch and tearout checks use R. The material is used as stored,
        ''' with no replacement by the stack material.
        ''' </summary>
        Public Function GuyLugAnalDouble(ByVal GuySet As clsGuySet, ByVal FEA As Valretro_RisFEA.clsRisFEA, _
                                                    ByVal ASD As Boolean, ByVal Units As String, _
                                                    ByVal TOC As ValretroOutput.clsTOC_Collection) As ValretroOutput.clsOutput_Collection

            Try
                Dim Out As New ValretroOutput.clsOutput_Collection
                Dim OutST As New ValretroOutput.clsOutput_Collection

                Dim MaxRatio_bb As New Valretro_WorstCase.clsWorstCase_Collection
                Dim MaxActualViolation As New Valretro_WorstCase.clsWorstCase_Collection

                ' Bt follows the type, so while GuyLugType is "Double" this tests LugThickness.
                ' When it is zero the routine returns an empty section before any guy is
                ' processed.
                If Bt = 0 Then Return OutST


                For i = 0 To If(FEA.GuySys.Symmetrical = True, 1, GuySet.GuysPerSet) - 1                           'Cycle thru each Guy

                    Out.Add(GuyLugDoubleInputParams(Units))
                    Out.AddBlank()

                    'Get Angle of Cable and Sine / Cos of Cable
                    Dim Angle As Double = GuySet.AngIdeal(i) * 180 / Math.PI
                    ' As in the single-lug check, degrees are used only for the report. Cos and
                    ' Sin end up as those of the radian angle from AngIdeal.
                    Dim CosAlpha As Double = Math.Cos(Angle * Math.PI / 180)
                    Dim SinAlpha As Double = Math.Sin(Angle * Math.PI / 180)

                    'Get Horizontal and Vertial Loads for Guy Set
                    Dim Pmax As Double = ValretroFunctions.Arraylist_Max(GuySet.MaxTension, False)      'Max Guy Wire Load, largest load for tower in kips
                    Dim HL As Double = Pmax * CosAlpha                                              'Horizontal Component
                    Dim HV As Double = Pmax * SinAlpha                                              'Vertical Component

                    Out.Add("Pmax", "Maximum Cable Tensile Load", Pmax, "ENGLISH", UNIT_FORCE_BIG)
                    Out.Add("Angle", "Cable Angle to Horizontal", Angle, "ENGLISH", UNIT_DEG)
                    Out.Add("CA", "Cos (Angle)", CosAlpha, "ENGLISH", UNIT_NONE3)
                    Out.Add("SA", "Sin (Angle)", SinAlpha, "ENGLISH", UNIT_NONE3)
                    Out.Add("HL", "Horizontal Load Component (Pmax * CA)", HL, "ENGLISH", UNIT_FORCE_BIG)
                    Out.Add("HV", "Vertical Load Component (Pmax * SA)", HV, "ENGLISH", UNIT_FORCE_BIG)
                    Out.AddBlank()

                    ' Check Allowables
                    ' Retrieve Material Properites of Guy Pipe
                    Dim TempGuyLug As Double = FEA.RisElems.GetTemperatureHot(Elevation)
                    'Calculate Yield Stress
                    Dim MatlProps As New Valretro_Material.RetrieveMaterialProperties(Material, TempGuyLug, Convert.ToDouble("1"))
                    ' Material is passed as stored, without the fallback to the stack material
                    ' that the single-lug check applies. The yield then comes from whatever
                    ' RetrieveMaterialProperties returns for that value at the hot temperature.
                    Dim Fy As Double = UNIT_STRESS.SendStrToForm(MatlProps.YieldStress, "ENGLISH")
                    Dim Elem As Riser_Elements.clsRisElem = FEA.RisElems.FindElem(GuySet.Elev)

                    'Create new Allowables
                    Dim Ft As Double, Fv As Double, Fb As Double, Fbr As Double, Fw As Double, FbrMain As Double
                    If ASD Then
                        Ft = 0.6 * Fy
                        Fv = 0.4 * Fy
                        Fb = 0.66 * Fy
                        Fw = 21                                         '21 ksi ASD value
                        FbrMain = Fy
                        Fbr = 0.4 * Fy
                    Else
                        Ft = 0.9 * Fy
                        Fv = 0.6 * Fy
                        Fb = 0.99 * Fy
                        Fw = 31.5                                       '31.5 ksi (1.5 * 21 ksi ASD Value)
                        FbrMain = Fy * 1.5
                        Fbr = 0.4 * Fy * 1.5
                    End If

                    'Output for 'Load' section
                    Out.Add("Matl", "Material for Guy Lug and Ring (if applicable)", Material, "ENGLISH", UNIT_STRING)
                    Out.Add("Temp", "Temperature used for Material Properties", TempGuyLug, "ENGLISH", UNIT_TEMPERATURE)
                    Out.Add("Fy", "Yield Stress of Material at Temp ", Fy, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("Ft", "Allowable Tensile Stress: " & ValretroRTB.FmtStr(Ft / Fy, , 3) & "* Fy", Ft, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("Fv", "Allowable Shear Stress: " & ValretroRTB.FmtStr(Fv / Fy, , 3) & "* Fy", Fv, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("Fb", "Allowable Bending Stress: " & ValretroRTB.FmtStr(Fb / Fy, , 3) & "* Fy", Fb, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("Fbr", "Allowable Bearing Stress: " & ValretroRTB.FmtStr(FbrMain / Fy, , 3) & "* Fy", FbrMain, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("Fw", "Allowable Weld stress: " & ValretroRTB.FmtStr(Fw / 70, , 3) & " * 70 ksi [482 MPa]", Fw, "ENGLISH", UNIT_STRESS_BIG)

                    ' The note is printed whenever the stored lug material differs from the stack
                    ' material at Elevation. Because there is no replacement here, an unset lug
                    ' material also triggers it whenever the stack reports a material.
                    If FEA.RisElems.GetMaterial(Elevation) <> Material Then
                        Out.AddLine("* Stresses due to differential thermal expansion between Guy Lug & Stack are not considered", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                    End If
                    Out.AddBlank()

                    'Get Moment of Inertia and Section Modulus of Lug 
                    Dim Hlug As Double = H - 2 * Ts
                    ' The plate height excludes both stiffener thicknesses. Example: H = 10, Ts =
                    ' 0.5 and Bt = 1 give Hlug = 9, Ax = 9, Sz = 13.5 and Sy = 1.5.
                    Dim Ax As Double = Hlug * Bt
                    Dim Sz As Double = Bt * Hlug ^ 2 / 6 'Sy/c = Area box/2 * 2/3 * c or Sy/c = Bw * Bl * Bl / 6
                    Dim Sy As Double = Hlug * Bt ^ 2 / 6


                    Dim Mz As Double
                    'If niether Stiffeners nor Pipe Sleeves are used then only Cheek Plate is use.
                    If Ts > 0 And Hs > 0 Then
                        ' The lever arm is Pd / 2 + Hs only when both stiffener thickness and
                        ' depth are positive; otherwise the full Pd is added to Hs. Example: Pd =
                        ' 4, Hs = 6, HV = 10 gives 80 with stiffeners and 100 without.
                        Mz = HV * (Pd / 2 + Hs)
                    Else
                        Mz = HV * (Pd + Hs)         'Moment Horizontal
                    End If
                    Dim My As Double = 0        'Moment Vertical

                    Dim My1 As Double = HL * Math.Sin(My) * Dc + HV * Math.Sin(My) * Dc       'Excludes Hd (Hole adjustment)

                    'Get the stress for each component
                    Dim fa As Double = HL / Ax
                    ' Example: HL = 17.32 over Ax = 9 gives fa = 1.92, and Mz = 80 over Sz = 13.5
                    ' gives fbz = 5.93. The stress ratio is the sum of the three stresses over Fb.
                    Dim fbz As Double = Mz / Sz
                    Dim fby As Double = My1 / Sy

                    'Get Combind Bending stress and compare to Allowable
                    Dim fb_combined = (fa + fby + fbz) / Fb

                    Out.AddLine("Lug Axial + Bending:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                    Out.Add("Hlug", "Height of Lug", Hlug, "ENGLISH", UNIT_LEN)
                    Out.Add("Ax", "Min area of Lug: Hlug*Bt", Ax, "ENGLISH", UNIT_LEN_2)
                    Out.Add("Sz", "Strong Section Modulus: Bt*(Hlug)^2/6", Sz, "ENGLISH", UNIT_LEN_3)
                    Out.Add("Sy", "Weak Section Modulus: (HLug)*Bt^2/6", Sy, "ENGLISH", UNIT_LEN_3)
                    Out.Add("Mz", "Strong Moment: Fy*(hl+hs/2)", Mz, "ENGLISH", UNIT_MOMENT_SMALL)
                    Out.Add("My", "Weak Moment", My1, "ENGLISH", UNIT_MOMENT_SMALL)
                    Out.Add("fa", "Axial Stress: Fx/Ax", fa, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("fbz", "Strong Bending Stress: Mz/Sz", fbz, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("fby", "Weak Bending Stress: My/Sy", fby, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("SR_fb", "Stress Ratio: (fa+fby+fbz)/Fb", fb_combined, "ENGLISH", UNIT_UNITY)
                    Out.AddBlank()

                    ' The summed stress fa + fby + fbz is recorded here with Fb as its limit, not
                    ' the ratio computed above.
                    MaxActualViolation.AddMaxDim("Lug Axial + Bending", fa + fby + fbz, Fb, UNIT_STRESS_BIG, 1)

                    'Check Welding of Lug
                    Out.AddLine("Welding:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                    ' Two welds along the full height H, each with a throat of 0.707 * Tw, make up
                    ' the area. The moment term uses H^2 / 6, and the normal and shear parts are
                    ' combined as a vector. Example: H = 10, Tw = 0.25, Mz = 80, HL = 17.32 and HV
                    ' = 10 give Aw = 3.535, Sw = 16.67, a normal part of 9.70, a shear part of
                    ' 2.83 and fw = 10.10.
                    Dim Aw As Double = H * 0.707 * Tw * 2
                    Dim Sw As Double = H ^ 2 / 6


                    Dim fw_weld As Double = ((Mz / Sw + HL / Aw) ^ 2 + (HV / Aw) ^ 2) ^ 0.5

                    Out.Add("Aw", "h*0.707*tw*2", Aw, "ENGLISH", UNIT_LEN_2)
                    Out.Add("Sw", "h^2/6", Sw, "ENGLISH", UNIT_LEN_3)
                    Out.Add("fw", "((Mz / Sw + Fx / Aw)^2 + Fy / Aw^2)^0.5", fw_weld, "ENGLISH", UNIT_STRESS)
                    Out.Add("SR", "Unity Ratio:  fw/Fw", fw_weld / Fw, "ENGLISH", UNIT_UNITY)
                    Out.AddBlank()

                    MaxActualViolation.AddMaxStress("Weld Stress", fw_weld, Fw, UNIT_STRESS_BIG, 1)

                    'Check stiffening ring for Case 15 of 'Roark's Formula for Stress & Strain'.  Base design is from page 789 of 'Roark's Stress & Strain 6th Ed'
                    'Stiffening ring is part of the cylindrical shell.
                    'All guy angles assume to be 90 (worst case) and the F factors from pg 789 of Roark's 6th edition are assumed to be 1.

                    'Get Radius of Stiffening ring of combined shape
                    Dim StackOD As Double = Elem.OD()                               'Diameter of Stack at Elev
                    ' The moment Mz enters as a couple over H - Ts, the distance between the
                    ' centres of the top and bottom stiffeners, and it is added to half the
                    ' horizontal load. Example: HL = 17.32, Mz = 80, H = 10 and Ts = 0.5 give OP =
                    ' 8.66 + 8.42 = 17.08. StackOD here is Elem.OD() unscaled, and the factor 12
                    ' is applied in the uniform-load denominator instead.
                    Dim OP As Double = (HL / 2) + (Mz) / (H - Ts)
                    Out.AddLine("Check Stiffening Ring:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                    Out.AddLine("     Design per 'Roark's Formulas for Stress and Strain' by Young & Budynas", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                    Out.AddLine("     [7th ed, Table 9.2 Case 4]", , HorizontalAlignment.Left, 12, FontStyle.Regular)

                    'Calculate Centeroid
                    Dim Rect_Coll As New clsRectangle_Collection

                    'Properties 
                    Rect_Coll.AddRect("Top Ring", Hs, Ts, Hs / 2, H / 2 - Ts / 2, 0.0, True)

                    ' The two stiffeners sit symmetrically at plus and minus (H/2 - Ts/2), with
                    ' their centres Hs / 2 out from the reference line. The shell strip lies on
                    ' the other side of it, Elem.Thick(True) thick and H tall, so the combined
                    ' centroid Comb_Xc is measured from that reference line.
                    Rect_Coll.AddRect("Bottom Ring", Hs, Ts, Hs / 2, -H / 2 + Ts / 2, 0.0, True)

                    Rect_Coll.AddRect("Shell", Elem.Thick(True), H, -Elem.Thick(True) / 2, 0.0, 0.0, True)

                    'Determine R Ring as average of Outside Radius of Ring and Inside of Cylinder
                    Dim R_Ring As Double = 0.5 * (Elem.OD) * 12 + Rect_Coll.Comb_Xc

                    'Determine I, A, Y for combined shape 
                    Dim Iy As Double = Rect_Coll.Comb_Iy
                    ' The ring radius is half of OD times 12 plus Comb_Xc, which places it at the
                    ' centroid of the stiffener and shell section. Iy, Area and Sy1 all come from
                    ' the same rectangle collection.
                    Dim Area As Double = Rect_Coll.Comb_Area
                    Dim Sy1 As Double = Rect_Coll.Comb_Sy

                    'Set D1 = Inside of Shell to center of Cross Section   =   Y
                    Dim D1 As Double = Rect_Coll.Comb_Xc + Elem.Thick(True)
                    ' D1 and D2 are shown for reference only. The ring stress below uses Comb_Sy
                    ' from the rectangle collection.
                    Dim D2 As Double = Hs - Rect_Coll.Comb_Xc

                    Out.Add(Rect_Coll.Sect_Prop_Table(Units, TOC, False))

                    'Solve for uniform load
                    Dim w As Double = OP / (Math.PI * 12 * StackOD)

                    'Get bending term
                    Dim K As Double = Iy / (Area * R_Ring ^ 2)
                    ' w spreads OP over the circumference pi * 12 * StackOD. Example: OP = 17.08
                    ' and StackOD = 3 give w = 0.151. K compares the section inertia with area
                    ' times the radius squared: Iy = 50, Area = 5 and R_Ring = 20 give K = 0.025
                    ' and K2 = 0.975.
                    Dim K2 As Double = 1 - K

                    'Moment Term Largest Steel
                    Dim Mr As Double = 1.5 * w * R_Ring ^ 2
                    ' Example: w = 0.1 and R_Ring = 20 with K2 = 0.975 give Mr = 60 and Mr2 = -40
                    ' * 0.6758 = -27.03.
                    Dim Mr2 As Double = -w * R_Ring ^ 2 * (1.6508 - K2)

                    'Check critical section - find max
                    Dim Mr3 As Double
                    ' The larger magnitude of the two moments is kept as a positive value, so in
                    ' the example Mmax = 60, and the ring stress is Mmax / Sy1.
                    If Math.Abs(Mr) > Math.Abs(Mr2) Then
                        Mr3 = Math.Abs(Mr)
                    Else
                        Mr3 = Math.Abs(Mr2)
                    End If

                    'Check ring strength based on Max Moment 

                    Dim fb3 As Double = Mr3 / Sy1

                    Out.Add("F", "Max Radial Load on Stiffener", OP, "ENGLISH", UNIT_FORCE_BIG)
                    Out.Add("R", "Ring Radius: OD/2 + Xc", R_Ring, "ENGLISH", UNIT_LEN)
                    Out.Add("Tcyl", "Thickness of Shell", Elem.Thick(True), "ENGLISH", UNIT_LEN)
                    Out.Add("D1", "Dist from centroid to Inner radius of Cylinder: Xc+Tcyl", D1, "ENGLISH", UNIT_LEN)
                    Out.Add("D2", "Dist from centroid to Outer Radius of Ring:  hs-Xc", D2, "ENGLISH", UNIT_LEN)
                    Out.Add("I", "Moment of Inertia of Ring and Shell", Iy, "ENGLISH", UNIT_LEN_4)
                    Out.Add("S", "Section Modulus of Ring: I/Max(D1,D2)", Sy1, "ENGLISH", UNIT_LEN_3)
                    Out.Add("A", "Area of Ring", Area, "ENGLISH", UNIT_LEN_2)
                    Out.Add("W", "Equivalent uniform load: F/(PI*OD)", w, "ENGLISH", UNIT_UniForce_kip_in)
                    Out.Add("Alpha", "Hoop Stress deformation factor: I/A*R^2", K, "ENGLISH", UNIT_NONE3)
                    Out.Add("K2", "1-Alpha", K2, "ENGLISH", UNIT_NONE3)
                    Out.Add("M+", "Max Positive Moment: (3/2)*W*R^2", Mr, "ENGLISH", UNIT_MOMENT_SMALL)
                    Out.Add("M-", "Max Negative Moment: -W*R^2*(1.6508-K2)", Mr2, "ENGLISH", UNIT_MOMENT_SMALL)
                    Out.Add("Mmax", "Max of M+ or M-", Mr3, "ENGLISH", UNIT_MOMENT_SMALL)
                    Out.Add("fb", "Bending Stress in Ring: Mmax / S", fb3, "ENGLISH", UNIT_STRESS_BIG)
                    Out.Add("SR_ring", "Unity Ratio: fb / Fb ", fb3 / Fb, "ENGLISH", UNIT_UNITY)

                    MaxActualViolation.AddMaxStress("Ring Stress", fb3, Fb, UNIT_STRESS_BIG, 1)
                    Out.AddBlank()

                    'CHECK CLEARANCES
                    Dim Settings As clsSettings_Guy = FEA.GuySys.Settings

                    'Check if GuyTerm is anchor or flat.  If n option is made, then do not perform any checks.
                    If Not GuySet.Hardware.GuyTerm = "" Then

                        ' The pin diameter comes from the hardware through this local Sd, which
                        ' hides the class property of the same name.
                        Dim Sd As Double = GuySet.Hardware.GuyLug_PinDia        'Average Diameter of Pin connected to Guy Lug
                        Dim Hole_Clear As Double = Hd - Sd                      'Clearance btwn Pin and Hole
                        ' A negative clearance is replaced before the rows are printed, so here
                        ' the report and the ratios both show the replaced value. Example: Hd =
                        ' 1.2 with Sd = 1.25 prints a clearance of 0.01.
                        If Hole_Clear < 0 Then Hole_Clear = 0.01                'Set Inside clear to 0.01 to avoid DIVBY0 error

                        Out.AddLine("Check Clearance between " & GuySet.Hardware.GuyTerm & " Pin and Hole:", , HorizontalAlignment.Left, 12, FontStyle.Regular)

                        Out.Add("Sd", "Pin Diameter attached to Guy Lug", Sd, "ENGLISH", UNIT_LEN)
                        Out.Add("Hd", "Hole Diameter in Guy Lug", Hd, "ENGLISH", UNIT_LEN)
                        Out.Add("Hole_Clear", "Hole Clearance:  Hd - Sd", Hole_Clear, "ENGLISH", UNIT_LEN)
                        Out.Add("Hole_Min", "Minimum Required Hole Clearance", Settings.Hole_Min, "ENGLISH", UNIT_LEN)
                        Out.Add("Hole_Max", "Maximum Allowed Hole Clearance", Settings.Hole_Max, "ENGLISH", UNIT_LEN)

                        Out.Add("SR_min", "Check Minimum Clearance:  Hole_Min/Hole_Clear", Settings.Hole_Min / Hole_Clear, "ENGLISH", UNIT_UNITY)
                        Out.Add("SR_max", "Check Maximum Clearance:  Hole_Clear/Hole_Max", Hole_Clear / Settings.Hole_Max, "ENGLISH", UNIT_UNITY)
                        Out.AddBlank()

                        MaxActualViolation.AddMinDim("Pin Min Clearance", Hole_Clear, Settings.Hole_Min, UNIT_LEN, 1)
                        MaxActualViolation.AddMaxDim("Pin Max Clearance", Hole_Clear, Settings.Hole_Max, UNIT_LEN, 1)

                        'Determine Inside Clearance between Clevis Jaw and Edge of Radius
                        Dim Crotch As Double = GuySet.Hardware.GuyLug_JawDepth      'Clevis Depth from center of Pin to Crotch 
                        ' The double lug measures the crotch against R rather than B. Example: a
                        ' crotch depth of 3 with R = 2.5 leaves 0.5.
                        Dim Inside_Clear As Double = Crotch - R                     'Inside Clearance betwen Crotch and Radius of Lug

                        Out.AddLine("Check Inside Clearance betwen " & GuySet.Hardware.GuyTerm & " Clevis Jaw Crotch and Lug Radius:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        Out.Add("R", "Radius of Lug", R, "ENGLISH", UNIT_LEN)
                        Out.Add("Crotch", "Insice Clevis depth from center of pin to Clevis Jaw Crotch", Crotch, "ENGLISH", UNIT_LEN)
                        Out.Add("Ins_Clear", "Inside Clearance between Crotch and Lug Radius: Crotch - R", Inside_Clear, "ENGLISH", UNIT_LEN)
                        Out.Add("Min_Clear", "Minimum inside Clearance required", Settings.Inside_Clearance, "ENGLISH", UNIT_LEN)
                        Out.Add("SR_min", "Check Minimum Clearance:  Min_Clear / Ins_Clear", Settings.Inside_Clearance / Inside_Clear, "ENGLISH", UNIT_UNITY)
                        Out.AddBlank()

                        MaxActualViolation.AddMinDim("Crotch Clearance", Inside_Clear, Settings.Inside_Clearance, UNIT_LEN, 1)

                        'Check Outside Clearance of Lug.  Outside Length between outside or Jaw and Lug
                        Out.AddLine("Check " & GuySet.Hardware.GuyTerm & " Clevis Jaw Width for Clearance:", , HorizontalAlignment.Left, 12, FontStyle.Regular)

                        ' This is the same jaw check as the single lug, with Pt here reaching the
                        ' double-lug cheek plate thickness because the type is not "Single".
                        Dim Ttot As Double = Bt + 2 * Pt                        'Thickness of Lug + Cheek Plate
                        Dim Jaw_Width As Double = GuySet.Hardware.GuyLug_JawWidth   'Width within Jaw of Clevis
                        Dim Jaw_Clear As Double = Jaw_Width - Ttot              'Outside Lug Clear between Lug and Jaw


                        Out.Add("Ttot", "Total Thickness of Lug:  (Bt + 2 * Pt)", Ttot, "ENGLISH", UNIT_LEN)
                        Out.Add("Jaw_Width", "Inside Width of Clevis Jaw", Jaw_Width, "ENGLISH", UNIT_LEN)
                        Out.Add("Jaw_Clear", "Jaw Clearance: Jaw_Width - Ttot", Jaw_Clear, "ENGLISH", UNIT_LEN)
                        Out.Add("Jaw_Min", "Minimum required clearance for Jaw", Settings.Jaw_Min, "ENGLISH", UNIT_LEN)
                        Out.Add("Jaw_Max", "Maximum allowed clearance for Jaw", Settings.Jaw_Max, "ENGLISH", UNIT_LEN)
                        Out.Add("SR_min", "Check Minimum Clearance:  Jaw_Min / Jaw_Clear", Settings.Jaw_Min / Jaw_Clear, "ENGLISH", UNIT_UNITY)
                        Out.Add("SR_max", "Check Maximum Clearance:  Jaw_Clear / Jaw_Max", Jaw_Clear / Settings.Jaw_Max, "ENGLISH", UNIT_UNITY)
                        MaxActualViolation.AddMinDim("Jaw Min Clearance", Jaw_Width - Ttot, Settings.Jaw_Min, UNIT_LEN, 1)
                        MaxActualViolation.AddMaxDim("Jaw Max Clearance", Jaw_Width - Ttot, Settings.Jaw_Max, UNIT_LEN, 1)
                        Out.AddBlank()

                        'Check Bearing Stress in Pin.
                        Out.AddLine("Bearing Stress:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        'Check Bearing Stress between Pin and Lug.
                        Dim fbr_pin As Double = Pmax / (Sd * (Bt + 2 * Pt))
                        Out.Add("fbr", "Bearing Stress (Pmax / (D * (Bt + 2 * Pt)))", fbr_pin, "ENGLISH", UNIT_STRESS_BIG)
                        Out.Add("SR_fbr", "Unity Ratio:  fbr / AllowBear ", fbr_pin / FbrMain, "ENGLISH", UNIT_UNITY)
                        Out.AddBlank()

                        MaxActualViolation.AddMaxStress("Bearing Stress", fbr_pin, FbrMain, UNIT_STRESS_BIG, 1)

                        ' Check Shear Tearout
                        Dim As_ As Double = (R - Hd / 2) * Bt + (Pd / 2 - Hd / 2) * Pt * 2
                        ' The tearout ligament uses R in place of B. Example: R = 2.5, Hd = 1.25,
                        ' Bt = 1, Pd = 3 and Pt = 0.25 give As = 1.25 + 0.4375 = 1.6875, so with
                        ' Pmax = 20, fs = 5.93.
                        Dim fs As Double = Pmax / (2 * As_)
                        Out.AddLine("Shear Tearout:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                        Out.Add("As", "(R - Hd / 2)* Bt + (Pd / 2 -Hd / 2) * Pt", As_, "ENGLISH", UNIT_LEN_2)
                        Out.Add("fs", "Shear Tearout (Pmax / (2 * As)", fs, "ENGLISH", UNIT_STRESS_BIG)
                        Out.Add("SR_fs", "Unity Ratio:  fs / Fv ", fs / Fv, "ENGLISH", UNIT_UNITY)
                        Out.AddBlank()

                        MaxActualViolation.AddMaxStress("Shear at Pin", fs, Fv, UNIT_STRESS_BIG, 1)

                        'Turnbuckle Capacity Check
                        If GuySet.Hardware.Adj = "Turnbuckle" Then
                            Dim TCp As Double = GuySet.Hardware.Adj_Capacity
                            Out.AddLine("Turnbuckle Capacity:", , HorizontalAlignment.Left, 12, FontStyle.Regular)
                            Out.Add("Pmax", "Maximum Tensile Load in Cable", Pmax, "ENGLISH", UNIT_FORCE_BIG)
                            Out.Add("TCp", "Turnbuckle Capacity", TCp, "ENGLISH", UNIT_FORCE_BIG)
                            Out.Add("SR_cap", "Check Turnbuckle Capacity", Pmax / TCp, "ENGLISH", UNIT_UNITY)
                            MaxActualViolation.AddMinCap(GuySet.Hardware.Adj & " Min Capacity", Pmax, TCp, UNIT_FORCE_BIG, 1)
                            Out.AddBlank()
                        End If
                    End If

                    Dim ElevStr As String = UNIT_ELEV2.SendStrToForm(GuySet.Elev, Units, True, True)

                    ' Anything above 1 fails and exactly 1 passes. The ratios of every check added
                    ' to MaxActualViolation so far take part.
                    Dim MaxRatio As Double = MaxActualViolation.FindMaxRatio()

                    Dim GuyStatus As String
                    If MaxRatio > 1 Then
                        GuyStatus = "FAIL"
                    Else
                        GuyStatus = "PASS"
                    End If

                    Dim Desc_String As String
                    If FEA.GuySys.Symmetrical = False Then
                        Dim Set_Num As Integer = GuySet.DM_Num
                        Dim CurSet As Module_Guys.clsDMSet = FEA.GuySys.DMSets(Set_Num)
                        Dim Rot As Double = CurSet.Orien(i)

                        Desc_String = "Guy Double Lug @ Elev " & ElevStr & " Orientation " & UNIT_DEG0.SendStrToForm(Rot, "ENGLISH", True)
                    Else
                        Desc_String = "Guy Double Lug @ Elev " & ElevStr
                    End If

                    OutST.AddHdr(Desc_String, Desc_String, "Guy Double Lug Analysis", _
                                    GuyStatus, HorizontalAlignment.Center, , 12, FontStyle.Bold)
                    OutST.AddBlank()
                    OutST.Add(Out)

                    OutST.AddTable(MaxActualViolation.Create_Table("", "", "", Units, False))
                    OutST.AddBlank()
                Next

                Return OutST

            Catch ex As Exception
                Throw ex
            End Try

        End Function


        ''' <summary>
        ''' The single-lug inputs are listed at the head of each guy's report. Bt, Hd, Pt and Tw
        ''' route by GuyLugType, and Pd reads the single OD unless the type is "Double", so the rows
        ''' show the single-lug values while the type is "Single". Every row is tagged "ENGLISH",
        ''' and Units is not read.
        ''' </summary>
        Public Function GuyLugSingleInputParams(ByVal Units As String) As ValretroOutput.clsOutput_Collection

            GuyLugSingleInputParams = New ValretroOutput.clsOutput_Collection
            Try
                With GuyLugSingleInputParams
                    .Add("A", "Distance from OD of Repad to Hole", A, "ENGLISH", UNIT_LEN)
                    .Add("B", "Radius of Lug", B, "ENGLISH", UNIT_LEN)
                    .Add("D", "Dist from Top of Lug to Hole", D, "ENGLISH", UNIT_LEN)
                    .Add("Bt", "Lug Thickness", Bt, "ENGLISH", UNIT_LEN)
                    .Add("Hd", "Hole Diameter", Hd, "ENGLISH", UNIT_LEN)
                    .Add("Rt", "Stiffening Ring Thickness", Rt, "ENGLISH", UNIT_LEN)
                    .Add("Rt1", "Reinforcement Band Thickness", Rt1, "ENGLISH", UNIT_LEN)
                    .Add("Rs", "Reinforcement Band Extension above & below Lug", Rs, "ENGLISH", UNIT_LEN)
                    .Add("Pt", "Thickness of Cheek Plates", Pt, "ENGLISH", UNIT_LEN)
                    .Add("Pd", "OD of Cheek Plates", Pd, "ENGLISH", UNIT_LEN)
                    .Add("Tw", "Fillet Weld Leg Size", Tw, "ENGLISH", UNIT_LEN)
                End With
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' The double-lug inputs are listed the same way. Bt, Hd, Tw and Pd show the double values
        ''' only while the type is "Double", and Tp always shows the double cheek plate thickness.
        ''' </summary>
        Public Function GuyLugDoubleInputParams(ByVal Units As String) As ValretroOutput.clsOutput_Collection

            GuyLugDoubleInputParams = New ValretroOutput.clsOutput_Collection
            Try
                With GuyLugDoubleInputParams
                    .Add("H", "Overall Lug Height", H, "ENGLISH", UNIT_LEN)
                    .Add("HL", "Dist from Edge of Stiffener to Hole Ctr", Hl, "ENGLISH", UNIT_LEN)
                    .Add("R", "Radius of Lug", R, "ENGLISH", UNIT_LEN)
                    .Add("Bt", "Lug Thickness", Bt, "ENGLISH", UNIT_LEN)
                    .Add("Hd", "Hole Diameter", Hd, "ENGLISH", UNIT_LEN)
                    .Add("Tp", "Thickness of Cheek Plates", Tp, "ENGLISH", UNIT_LEN)
                    .Add("Pd", "OD of Cheek Plates", Pd, "ENGLISH", UNIT_LEN)
                    .Add("Hs", "Depth of Stiffeners", Hs, "ENGLISH", UNIT_LEN)
                    .Add("Ts", "Thickenss of Stiffeners", Ts, "ENGLISH", UNIT_LEN)
                    .Add("Tw", "Fillet Weld Leg Size", Tw, "ENGLISH", UNIT_LEN)
                End With
            Catch ex As Exception
                Throw ex
            End Try

        End Function


    End Class

    ''' <summary>
    ''' The lugs are held in CollectionBase's inner list. Elev_Adj is copied by Clone but is not
    ''' otherwise read or written in this class.
    ''' </summary>
    Public Class clsGuyLugDetail_Collection
        Inherits CollectionBase

        Public Elev_Adj As Double

        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsGuyLugDetail
            Get
                ' An index past the end, or any index on an empty list, returns Nothing instead of
                ' throwing, so callers must check the result.
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return CType(List.Item(Index), clsGuyLugDetail)
                Else
                    Return Nothing
                End If
            End Get
        End Property


        ''' <summary>
        ''' The entry is built through SetAll, so both dimension sets are stored as given whatever
        ''' the type. IsValidData defaults to False here, unlike a bare New instance.
        ''' </summary>
        Sub Add(ByVal GuySetNumber As Integer, ByVal GuyLugType As String,
                                  ByVal Elevation As Double, ByVal GuyWireDia As Double, ByVal IsWireRope As Boolean,
                                  ByVal DistFromODOfRepadToHole As Double, ByVal RadiusOfLug As Double,
                                  ByVal DistFromTopOfLugToHole As Double, ByVal SingleLugThickness As Double,
                                  ByVal SingleHoleDiameter As Double, ByVal StiffeningRingThickness As Double,
                                  ByVal RepadBandThickness As Double, ByVal CheekPlateThickness As Double,
                                  ByVal RepadBandExtensionAboveOrBelowLug As Double, ByVal CheekPlateOD As Double,
                                  ByVal SingleFilletWeldLegSize As Double, ByVal LugHeight As Double,
                                  ByVal DistFromEdgeOfStiffenerToHole As Double, ByVal LugRadius As Double,
                                  ByVal LugThickness As Double, ByVal HoleDiameter As Double,
                                  ByVal ThicknessOfCheekPlate As Double, ByVal ODOfCheckPlate As Double,
                                  ByVal DepthOfStiffeners As Double, ByVal ThicknessOfStiffeners As Double,
                                  ByVal FilletWeldLegSize As Double, ByVal GuyLugDescription As String,
                                  ByVal Material As String, Optional ByVal IsValidData As Boolean = False)

            Dim NewEntry As New clsGuyLugDetail()

            NewEntry.SetAll(GuySetNumber, GuyLugType, _
                                  Elevation, GuyWireDia, _
                                  IsWireRope, DistFromODOfRepadToHole, _
                                  RadiusOfLug, DistFromTopOfLugToHole, _
                                  SingleLugThickness, SingleHoleDiameter, _
                                  StiffeningRingThickness, RepadBandThickness, _
                                  CheekPlateThickness, RepadBandExtensionAboveOrBelowLug, _
            CheekPlateOD, SingleFilletWeldLegSize, LugHeight, DistFromEdgeOfStiffenerToHole, _
            LugRadius, LugThickness, HoleDiameter, ThicknessOfCheekPlate, _
            ODOfCheckPlate, DepthOfStiffeners, ThicknessOfStiffeners, FilletWeldLegSize, _
            GuyLugDescription, Material, IsValidData)

            List.Add(NewEntry)

        End Sub

        ''' <summary>
        ''' The instance passed in is stored itself, not a copy, so later changes through either
        ''' reference affect the entry.
        ''' </summary>
        Sub Add(ByVal Inst As clsGuyLugDetail)
            List.Add(Inst)
        End Sub

        ''' <summary>
        ''' Elevation and GuyWireDia arrive as text and are converted with CDbl, which throws on
        ''' text that is not numeric and reads decimal separators by the current culture.
        ''' List.Insert throws when Index is negative or above Count.
        ''' </summary>
        Sub Insert(ByVal Index As Integer, ByVal GuySetNumber As Integer, ByVal GuyLugType As String,
                                 ByVal Elevation As String, ByVal GuyWireDia As String, ByVal IsWireRope As Boolean,
                                 ByVal DistFromODOfRepadToHole As Double, ByVal RadiusOfLug As Double,
                                 ByVal DistFromTopOfLugToHole As Double, ByVal SingleLugThickness As Double,
                                 ByVal SingleHoleDiameter As Double, ByVal StiffeningRingThickness As Double,
                                 ByVal RepadBandThickness As Double, ByVal CheekPlateThickness As Double,
                                 ByVal RepadBandExtensionAboveOrBelowLug As Double, ByVal CheekPlateOD As Double,
                                 ByVal SingleFilletWeldLegSize As Double, ByVal LugHeight As Double,
                                 ByVal DistFromEdgeOfStiffenerToHole As Double, ByVal LugRadius As Double,
                                 ByVal LugThickness As Double, ByVal HoleDiameter As Double,
                                 ByVal ThicknessOfCheekPlate As Double, ByVal ODOfCheckPlate As Double,
                                 ByVal DepthOfStiffeners As Double, ByVal ThicknessOfStiffeners As Double,
                                 ByVal FilletWeldLegSize As Double, ByVal GuyLugDescription As String,
                                 ByVal Material As String, Optional ByVal IsValidData As Boolean = False)

            Dim NewEntry As New clsGuyLugDetail

            NewEntry.SetAll(GuySetNumber, GuyLugType, CDbl(Elevation), CDbl(GuyWireDia), IsWireRope,
                            DistFromODOfRepadToHole, RadiusOfLug, DistFromTopOfLugToHole, SingleLugThickness,
                            SingleHoleDiameter, StiffeningRingThickness, RepadBandThickness, CheekPlateThickness,
                            RepadBandExtensionAboveOrBelowLug, CheekPlateOD, SingleFilletWeldLegSize, LugHeight,
                            DistFromEdgeOfStiffenerToHole, LugRadius, LugThickness, HoleDiameter,
                            ThicknessOfCheekPlate, ODOfCheckPlate, DepthOfStiffeners, ThicknessOfStiffeners,
                            FilletWeldLegSize, GuyLugDescription, Material, IsValidData)

            List.Insert(Index, NewEntry)

        End Sub

        ''' <summary>
        ''' The given instance is inserted itself. An Index equal to Count appends, and an Index
        ''' outside 0 to Count throws from CollectionBase.
        ''' </summary>
        Sub Insert(ByVal Index As Integer, ByVal Inst As clsGuyLugDetail)
            List.Insert(Index, Inst)
        End Sub

        Sub Remove(ByVal index As Integer)

            ' An index outside 0 to Count - 1 shows a message box and leaves the list unchanged,
            ' instead of throwing to the caller.
            If index > Count - 1 Or index < 0 Then
                MsgBox("Index Not Valid!")
            Else
                List.RemoveAt(index)
            End If

        End Sub

        ''' <summary>
        ''' The lugs are read or written as a count key followed by one key group per lug, named
        ''' Variable &amp; "_GuyLug_" plus a running index. Reading replaces the contents with new
        ''' instances. Writing with Extract saves only lugs whose Elevation lies in (BotEl, TopEl],
        ''' numbers them consecutively and shifts their elevations down by BotEl.
        ''' </summary>
        Public Sub FileIO(ByVal Variable As String, ByVal objSR As StreamReader, ByVal objSW As StreamWriter, _
                                ByVal ReadOrWrite As String, Optional ByVal Extract As Boolean = False, Optional ByVal TopEl As Double = 0, Optional ByVal BotEl As Double = 0)

            Try
                ' The list is emptied before a read so that the loaded entries replace the current
                ' ones rather than being appended to them.
                If ReadOrWrite = "READ" Then
                    Me.Clear()
                End If

                Dim str As String
                Dim Num_of_Entries As Integer = List.Count
                Dim ColAl As New ArrayList
                Dim cnt As Integer

                ' When extracting, one flag is recorded per existing entry and the flags set to
                ' True are counted, so the count key holds only the lugs inside the band. After a
                ' read has cleared the list, this loop finds nothing and the count stays 0 until
                ' the count key is read.
                If Extract Then
                    Num_of_Entries = 0
                    For Index = 0 To List.Count - 1
                        Dim Inst As clsGuyLugDetail = CType(List.Item(Index), clsGuyLugDetail)
                        With Inst
                            If .Elevation <= TopEl And .Elevation > BotEl Then
                                ColAl.Add(True)
                            Else
                                ColAl.Add(False)
                            End If

                            If ColAl.Item(ColAl.Count - 1) = True Then
                                Num_of_Entries = Num_of_Entries + 1
                            End If
                        End With
                    Next
                End If

                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Variable & "_GuyLug_Num", Num_of_Entries, 0)
                ' A read or a plain write handles every entry, so one True flag is added per
                ' entry. In an extracting write the per-entry flags from above are used instead.
                If ReadOrWrite = "READ" Or (ReadOrWrite = "WRITE" And Not Extract) Then
                    For i = 0 To Num_of_Entries - 1
                        ColAl.Add(True)
                    Next
                End If

                cnt = -1
                If ReadOrWrite = "WRITE" And Extract Then
                    ' Example: lugs at 10, 50 and 90 with BotEl = 20 and TopEl = 90 give the flags
                    ' False, True, True and a saved count of 2. The loop then runs over all three
                    ' entries, writing the lugs at 50 and 90 as index 0 and index 1 with
                    ' elevations 30 and 70.
                    Num_of_Entries = List.Count                     'Change Num_of_Entries to List.Count to save selected Collection
                End If

                For i = 0 To Num_of_Entries - 1
                    ' A read fills a new instance and adds it after its keys are read. A write
                    ' replaces it with the stored entry at the same position, so the flags must
                    ' line up with the list order.
                    Dim Inst As New clsGuyLugDetail
                    If ReadOrWrite = "WRITE" Then
                        Inst = CType(List.Item(i), clsGuyLugDetail)
                    End If

                    With Inst
                        If ColAl.Item(i) = True Then
                            ' cnt only moves on for flagged entries, so the saved key groups are
                            ' numbered 0, 1, 2 and so on with no gaps, even when extracting skips
                            ' entries in between.
                            cnt = cnt + 1
                            str = Variable & "_GuyLug_" & ValretroGeneral.StrInt(cnt) & "_"
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "GuyLugType", .GuyLugType, "")
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "GuySetNumber", .GuySetNumber, "")
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "IsWireRope", .IsWireRope, "")
                            ' As in the lug-level FileIO, only the dimension group of the entry's
                            ' own type is processed, compared without regard to case. Any other
                            ' type skips both groups and goes on to the shared keys below.
                            If Inst.GuyLugType.ToLower.Equals("Single".ToLower) Then
                                'Single Lug Variables
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "DistFromODOfRepadToHole", .DistFromODOfRepadToHole, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "RadiusOfLug", .RadiusOfLug, 0)

                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "DistFromTopOfLugToHole", .DistFromTopOfLugToHole, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "SingleLugThickness", .SingleLugThickness, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "SingleHoleDiameter", .SingleHoleDiameter, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "StiffeningRingThickness", .StiffeningRingThickness, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "RepadBandThickness", .RepadBandThickness, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "CheekPlateThickness", .CheekPlateThickness, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "RepadBandExtensionAboveOrBelowLug", .RepadBandExtensionAboveOrBelowLug, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "CheekPlateOD", .CheekPlateOD, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "SingleFilletWeldLegSize", .SingleFilletWeldLegSize, 0)
                            ElseIf Inst.GuyLugType.ToLower.Equals("Double".ToLower) Then
                                'Double Lug Variables
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "LugHeight", .LugHeight, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "DistFromEdgeOfStiffenerToHole", .DistFromEdgeOfStiffenerToHole, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "LugRadius", .LugRadius, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "LugThickness", .LugThickness, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "HoleDiameter", .HoleDiameter, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "ThicknessOfCheekPlate", .ThicknessOfCheekPlate, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "ODOfCheckPlate", .ODOfCheckPlate, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "DepthOfStiffeners", .DepthOfStiffeners, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "ThicknessOfStiffeners", .ThicknessOfStiffeners, 0)
                                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "FilletWeldLegSize", .FilletWeldLegSize, 0)
                            End If

                            ' With Extract the elevation is written relative to BotEl, as
                            ' clsGuyLugDetail.FileIO does.
                            If Extract Then ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "Elevation", .Elevation - BotEl, 0) Else ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "Elevation", .Elevation, 0)
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "GuyWireDia", .GuyWireDia, 0)
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "GuyLugDescription", .GuyLugDescription, 0)
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, str & "GuyLugMaterial", .Material, 0)

                            ' Viewport
                            .Chg_Viewport.FileIO(str & "ENTITYCHG_", objSR, objSW, ReadOrWrite)

                        End If
                    End With

                    ' Only a read adds to the list. A write leaves the list as it was, including
                    ' entries skipped by Extract.
                    If ReadOrWrite = "READ" Then
                        Me.Add(Inst)
                    End If
                Next

            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Elev_Adj is copied and each entry is added as its own Clone, so the new collection holds
        ''' new lug objects rather than the same references.
        ''' </summary>
        Public Function Clone() As clsGuyLugDetail_Collection
            Clone = New clsGuyLugDetail_Collection
            Clone.Elev_Adj = Elev_Adj
            Dim Enumerator As IEnumerator

            Try
                Enumerator = List.GetEnumerator
                While Enumerator.MoveNext
                    Dim Inst As clsGuyLugDetail = CType(Enumerator.Current, clsGuyLugDetail)
                    With Inst
                        Clone.Add(.Clone)
                    End With
                End While
            Finally
                ' The enumerator is disposed only when it implements IDisposable. The Finally
                ' block runs even when cloning an entry throws.
                If (TypeOf Enumerator Is IDisposable) Then
                    TryCast(Enumerator, IDisposable).Dispose()
                End If
            End Try
        End Function

        Public Function Arraylist_Elev() As ArrayList
            Arraylist_Elev = New ArrayList
        End Function

        Public Function WindArea(ByRef RisElems As Riser_Elements.clsRisElem_Collection, ByVal Units As String) As RichTextBox

            WindArea = New RichTextBox

        End Function

    End Class

End Module
