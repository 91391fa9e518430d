' Converts engineering quantities between an English storage system and metric or unitless
' display, and formats them as text. Values are kept in English units: GetValFromForm turns a
' typed entry into a stored Double, SendStrToForm turns a stored value back into a formatted
' string, and Conversion converts numbers for other outputs. Each clsUnit holds two labels, an
' English-per-metric factor and two format strings. The module builds one shared instance per
' quantity and precision, and units compare by reference, so callers must use these instances.
' When UseRefElevs is set, an offset from RefElevs is added on display and subtracted on entry, so
' both directions must pass the same flag.
Imports System.Windows.Forms
Imports RallaVik.Valretro_Enums
Imports RallaVik.ValretroFunctions
Imports bluebit.MatrixLibrary

Public Module ValretroUnits
    ''' <summary>
    ''' The methods below compare against these same strings as literals, case-sensitively
    ''' everywhere except UnitStr.
    ''' </summary>
    Public Const Units_English = "ENGLISH"
    Public Const Units_Metric = "METRIC"
    Public Const Units_None = "NONE"

    ''' <summary>
    ''' Aliases with the same string values as the Units_ constants.
    ''' </summary>
    Public Const Metric = Units_Metric
    Public Const English = Units_English
    Public Const None = Units_None

    ''' <summary>
    ''' Each x_per_y factor turns a y quantity into x by multiplication, e.g. 2 m * ft_per_m ≈
    ''' 6.5617 ft.
    ''' </summary>
    Public Const ft_per_m = 3.280829131138021
    Public Const lb_per_N = 0.22480851934364907

    Public Const in_per_mm = 0.03937007874015748
    Public Const in_per_cm = 0.39370078740157477
    Public Const in_per_m = 39.37007874015748

    Public Const lb_per_kg = 2.20462

    Public Const ft_per_in = 0.0833333

    Public Const m_per_ft = 0.304801
    Public Const mm_per_in = 25.4
    Public Const cm_per_in = 2.54
    Public Const m_per_in = 0.0254

    Public Const N_per_lb = 4.44823
    Public Const kg_per_lb = 0.45359290943563974

    Public Const PI = 3.141592653589793

    <Serializable()>
    Public Class clsUnit

        ''' <summary>
        ''' Display labels; EnglishUnit is also what SendStrToForm, GetValFromForm and Conversion
        ''' test to pick the temperature path.
        ''' </summary>
        Private EnglishUnit As String, MetricUnit As String
        Private EnglishPerMetric As Double    'English units = Metric unit * English_per_metric
        Public EnglishFormat As String
        Public MetricFormat As String
        Public NonDimensional As Boolean
        ''' <summary>
        ''' Each unit owns its own RefElevs object, which is read only when a caller passes
        ''' UseRefElevs.
        ''' </summary>
        Public RefElevs As New Valretro_RefElevs.clsRefElevs

        ''' <summary>
        ''' The format strings may contain grouping commas; SendStrToForm removes them through
        ''' StripCommas before formatting.
        ''' </summary>
        Public Sub New(English_Unit As String, Metric_Unit As String, English_Per_Metric As Double,
            English_Format As String,
            Metric_Format As String,
            Optional _NonDimensional As Boolean = False)
            EnglishUnit = English_Unit
            MetricUnit = Metric_Unit
            EnglishPerMetric = English_Per_Metric
            If English_Format.Equals("*") Then
                MessageBox.Show("check callstack")
            End If
            EnglishFormat = English_Format
            MetricFormat = Metric_Format
            NonDimensional = _NonDimensional
        End Sub

        Public Property English_Unit As String
            Get
                Return EnglishUnit
            End Get
            Set(value As String)
                EnglishUnit = value
            End Set
        End Property

        Public Property Metric_Unit As String
            Get
                Return MetricUnit
            End Get
            Set(value As String)
                MetricUnit = value
            End Set
        End Property

        Public Property English_Per_Metric As Double
            Get
                Return EnglishPerMetric
            End Get
            Set(value As Double)
                EnglishPerMetric = value
            End Set
        End Property

        ''' <summary>
        ''' Derived on each read rather than stored: for Unit_Len, 1 / (1 / 25.4) = 25.4 mm per
        ''' inch. A factor of zero yields infinity under Double division, and setting this property
        ''' replaces EnglishPerMetric with the reciprocal.
        ''' </summary>
        Public Property Metric_Per_English As Double
            Get
                Return 1.0 / EnglishPerMetric
            End Get
            Set(value As Double)
                EnglishPerMetric = 1.0 / value
            End Set
        End Property

        ''' <summary>
        ''' Takes a stored English value and returns display text for the requested system: ENGLISH
        ''' formats as stored, NONE formats with the English pattern and no offset, and METRIC
        ''' scales by Metric_Per_English and uses the metric pattern.
        ''' </summary>
        Public Function SendStrToForm(Val As Object, Current_Units As String, Optional DisplayUnits As Boolean = False, Optional UseRefElevs As Boolean = False) As String
            '  this does the conversion from stored value to displayed units and displayed format

            Try
                ' Nothing yields Nothing. A String argument is returned unchanged, without a unit
                ' suffix even when DisplayUnits is set.
                If Val Is Nothing Then
                    Return Nothing
                End If

                Dim Elev_Adj As Double
                If UseRefElevs Then
                    Elev_Adj = RefElevs.Elev_Adj()  '  if this value needs adjusting before display, the corresponding input function (GetValFromForm) must also adjust it
                Else
                    Elev_Adj = 0.0
                End If

                Dim Str As String
                If (Val.GetType Is GetType(System.String)) Then
                    Str = Val
                Else
                    ' This literal must match Unit_Temperature's English label, because
                    ' GetValFromForm and Conversion test that field rather than this string.
                    If EnglishUnit = "Deg F" Then    '  temperatures are treat differently
                        Dim value As Double = TemperatureConvert(Val, Current_Units)
                        If Current_Units = "ENGLISH" Then Str = Format(value, StripCommas(EnglishFormat)) _
                        Else Str = Format(value, StripCommas(MetricFormat))
                    Else
                        ' Example with Unit_Len, stored 2 in shown in METRIC: 2 * 25.4 = 50.8,
                        ' formatted with "##0.0" as "50.8". The offset is added before scaling, so
                        ' it is in English units.
                        If Current_Units = "ENGLISH" Then Str = Format(Val + Elev_Adj, StripCommas(EnglishFormat)) _
                        Else If Current_Units = "NONE" Then Str = Format(Val, StripCommas(EnglishFormat)) _
                        Else Str = Format((Val + Elev_Adj) * Metric_Per_English, StripCommas(MetricFormat))
                    End If

                    ' NONE has no label of its own, so it shows the English label; any other
                    ' system string shows the metric label through UnitStr.
                    If DisplayUnits Then Str += " " + UnitStr(If(Current_Units = "NONE", "ENGLISH", Current_Units))
                End If
                Return Str
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Each double quote becomes two single quotes, so 6" becomes 6''. Because VB treats
        ''' Nothing and "" as equal in a string comparison, an empty input also returns Nothing.
        ''' </summary>
        Public Function StripQuotes(Str As String) As String
            Dim NewStr As String = ""
            Try
                If Str = Nothing Then
                    NewStr = Nothing
                ElseIf Str.Contains("""") Then
                    NewStr = Str.Replace("""", "''")
                Else
                    NewStr = Str
                End If
                Return NewStr
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function
        ''' <summary>
        ''' The inverse of SendStrToForm: text that IsNumeric rejects becomes 0, is parsed with the
        ''' current culture, then converted to English storage units and has the reference offset
        ''' removed.
        ''' </summary>
        Public Function GetValFromForm(Str As String, Current_Units As String, Optional UseRefElevs As Boolean = False) As Double
            '  this does the conversion from entry to stored value
            Try
                Dim Elev_Adj As Double
                If UseRefElevs Then
                    Elev_Adj = RefElevs.Elev_Adj()  '  if this value needs adjusting before display (SendStrToForm), then the corresponding input function (GetValFromForm) must also adjust it.
                Else
                    Elev_Adj = 0.0
                End If

                ' ENGLISH and NONE are checked before the temperature test. An English temperature
                ' therefore takes this branch; as in SendStrToForm, NONE and temperatures do not
                ' apply Elev_Adj.
                If Current_Units = "ENGLISH" Or Current_Units = "NONE" Then
                    '  no conversion, input is in final system and output is stored
                    Return Convert.ToDouble(If(IsNumeric(Str), Str, 0), Globalization.CultureInfo.CurrentCulture) - If(Current_Units = "NONE" OrElse EnglishUnit = Unit_Temperature.EnglishUnit, 0.0, Elev_Adj)
                ElseIf EnglishUnit = Unit_Temperature.EnglishUnit Then
                    If Current_Units = "ENGLISH" Then
                        Return Convert.ToDouble(If(IsNumeric(Str), Str, 0), Globalization.CultureInfo.CurrentCulture)
                    Else
                        Return TemperatureConvert_CtoF(Convert.ToDouble(If(IsNumeric(Str), Str, 0), Globalization.CultureInfo.CurrentCulture))
                    End If
                Else
                    ' METRIC and any other system string, including wrongly cased ones, land here.
                    ' Example with Unit_Len: "50.8" * (1 / 25.4) = 2.0 in, less the offset.
                    Return Convert.ToDouble(If(IsNumeric(Str), Str, 0), Globalization.CultureInfo.CurrentCulture) * EnglishPerMetric - Elev_Adj
                End If
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Unlike the form methods, this works on Doubles only, never applies the reference offset,
        ''' and returns the input unchanged for any system string other than ENGLISH or METRIC.
        ''' </summary>
        Public Function Conversion(Val As Double, Units_From As String, Units_To As String) As Double
            '  this does the unit conversions (GetValFromForm and SendStrToForm already do this once.  next time it would be SendStrToForm that
            '  displays the value, then SendStrToForm would be asking to convert the Value from its storage format, eg. inches, to its input 
            '  format, eg. miles.  This function gets called by the Displays and Outputs to get things in the form they need for the output.  The Value of the Val variable does
            '  not change.  Originally the Conversion function converted the return value into the desired format.   The problem was, no one
            '  remembered to do this as they wrote code and it was not apparent unless the value needed the conversion.

            Try
                ' Unitless instances skip every branch, whatever the systems passed.
                If NonDimensional Then Return Val

                ' For temperature, any target other than the source system goes through a
                ' conversion function, so ENGLISH to NONE also passes through
                ' TemperatureConvert_FtoC.
                If EnglishUnit = Unit_Temperature.EnglishUnit Then
                    If Units_From = "ENGLISH" Then
                        If Units_To = "ENGLISH" Then Return Val Else Return TemperatureConvert_FtoC(Val)
                    ElseIf Units_From = "METRIC" Then
                        If Units_To = "METRIC" Then Return Val Else Return TemperatureConvert_CtoF(Val)
                    Else
                        Return Val
                    End If
                Else
                    ' Example with Unit_Len_Big, 10 ft to METRIC: 10 * 0.304801 = 3.04801 m.
                    If Units_From = "ENGLISH" Then
                        If Units_To = "ENGLISH" Then
                            Return Val
                        ElseIf Units_To = "METRIC" Then
                            Return Val * Metric_Per_English
                        Else
                            Return Val
                        End If
                    ElseIf Units_From = "METRIC" Then
                        If Units_To = "METRIC" Then
                            Return Val
                        ElseIf Units_To = "ENGLISH" Then
                            Return Val * English_Per_Metric
                        Else
                            Return Val
                        End If
                    Else
                        Return Val
                    End If

                End If
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function
        ''' <summary>
        ''' Only ENGLISH, in any letter case, selects the English label; METRIC, NONE or anything
        ''' else selects the metric label.
        ''' </summary>
        Public Function UnitStr(Current_Units As String) As String
            If UCase(Current_Units) = UCase("ENGLISH") Then Return EnglishUnit _
            Else Return MetricUnit
        End Function
        ''' <summary>
        ''' Wraps the label for headers, e.g. "(mm)" for Unit_Len outside ENGLISH.
        ''' </summary>
        Public Function UnitParenthesisStr(Current_Units As String) As String
            Dim str As String = "(" + UnitStr(Current_Units) + ")"
            Return str
        End Function
        ''' <summary>
        ''' Removes every comma, so the pattern "#,##0.0000" becomes "###0.0000" and formatted
        ''' numbers show no group separators.
        ''' </summary>
        Public Function StripCommas(str As String) As String
            Dim NewStr As String = ""
            Try
                Dim len As Integer = str.Length
                ' Mid is 1-based, so the loop runs 1 to Length; a Nothing argument fails on Length
                ' and the exception is rethrown.
                For i = 1 To len
                    Dim ch As String = Mid(str, i, 1)
                    If ch <> "," Then
                        NewStr += ch
                    End If
                Next
                Return NewStr

            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>Units are the shared Unit_* instances, so two are equal when they are the same one.</summary>
        Public Shared Operator =(ByVal A As clsUnit, ByVal B As clsUnit) As Boolean
            ' Unit_Len and Unit_Difference have identical labels, factors and formats yet compare
            ' unequal; two Nothing operands compare equal.
            Return A Is B
        End Operator

        Public Shared Operator <>(ByVal A As clsUnit, ByVal B As clsUnit) As Boolean
            Return A IsNot B
        End Operator

    End Class

    ''' <summary>
    ''' Each Unit_ field is a single module-wide instance; the first label is the storage unit and
    ''' the factor is English per metric.
    ''' </summary>
    Public Unit_Len As New clsUnit("in", "mm", 1.0 / mm_per_in, "#,##0.0000", "#,##0.0")
    Public Unit_Len1 As New clsUnit("in", "mm", 1.0 / mm_per_in, "#,##0.0", "#,##0")
    ''' <summary>
    ''' Area factor is 1 / 2.54^2 = 1 / 6.4516 ≈ 0.155 sq in per sq cm; the cubic and quartic lines
    ''' raise the same ratio to 3 and 4.
    ''' </summary>
    Public Unit_Len_2 As New clsUnit("sq in", "sq cm", 1.0 / cm_per_in ^ 2, "#,##0.00", "#,##0.00")
    Public Unit_Len_3 As New clsUnit("in^3", "cm^3", 1.0 / cm_per_in ^ 3, "#,##0.00", "#,##0.0")
    Public Unit_Len_4 As New clsUnit("in^4", "cm^4", 1.0 / cm_per_in ^ 4, "#,##0.00", "#,##0.0")

    Public Unit_Len_Big As New clsUnit("ft", "m", 1.0 / m_per_ft, "#,##0.000", "#,##0.0000")
    Public Unit_Len_Big0 As New clsUnit("ft", "m", 1.0 / m_per_ft, "#,##0", "#,##0")
    Public Unit_Len_Big1 As New clsUnit("ft", "m", 1.0 / m_per_ft, "#,##0.0", "#,##0.0")
    Public Unit_Len_Big2 As New clsUnit("ft", "m", 1.0 / m_per_ft, "#,##0.00", "#,##0.00")
    Public Unit_Len_Big3 As New clsUnit("ft", "m", 1.0 / m_per_ft, "#,##0.000", "#,##0.000")
    Public Unit_Len_Big_2 As New clsUnit("sq ft", "sq m", 1.0 / m_per_ft ^ 2, "#,##0.00", "#,##0.000")
    Public Unit_Len_Big_4 As New clsUnit("ft^4", "m^4", 1.0 / m_per_ft ^ 4, "0.00E00", "0.00E00")
    ''' <summary>
    ''' A mile is 0.304801 * 5280 / 1000 ≈ 1.6093 km, so the factor is about 0.6214 mile per km.
    ''' </summary>
    Public Unit_Len_Biggest As New clsUnit("mile", "Km", 1.0 / (m_per_ft * 5280 / 1000), "#,##0.000", "#,##0.0000")

    Public Unit_Elev As New clsUnit("ft", "m", 1.0 / m_per_ft, "#,##0.0##", "#,##0.0##")

    Public Unit_Elev1 As New clsUnit("ft", "m", 1.0 / m_per_ft, "#,##0.0", "#,##0.0")
    Public Unit_Elev2 As New clsUnit("ft", "m", 1.0 / m_per_ft, "#,##0.00", "#,##0.00")

    Public Unit_WindArea As New clsUnit("ft^2/ft", "m^2/m", 1.0 / m_per_ft, "#,##0.00", "#,##0.000")
    Public Unit_WindPress As New clsUnit("psf", "kPa", 20.885531908422006, "#,##0.00", "#,##0.000")

    Public Unit_Velocity As New clsUnit("mph", "m/s", 2.2369362920544025, "#,##0.0", "#,##0.00")
    Public Unit_Velocity_Basic As New clsUnit("ft/s", "m/s", 1.0 / m_per_ft, "#,##0.0", "#,##0.00")
    Public Unit_Accel As New clsUnit("ft/s^2", "m/s^2", 1.0 / m_per_ft, "#,##0.0", "#,##0.00")
    Public Unit_Accel_g As New clsUnit("g's", "g's", 1.0, "#,##0.00", "#,##0.00")

    Public Unit_Force As New clsUnit("lb", "N", lb_per_N, "#,###,##0", "#,###,##0")
    Public Unit_Force_Big1 As New clsUnit("Kip", "KN", lb_per_N, "#,##0.0", "#,##0.0")
    Public Unit_Force_Big As New clsUnit("Kip", "KN", lb_per_N, "#,##0.00", "#,##0.00")
    Public Unit_UniForce_lb_ft As New clsUnit("lb/ft", "N/m", 0.06852186150446359, "#,###,##0.0", "#,###,##0")

    Public Unit_UniForce_kip_in As New clsUnit("kip/in", "KN/mm", 5.710136391328686, "#,##0.000", "#,##0.000")
    Public Unit_UniForce_lb_in As New clsUnit("lb/in", "N/mm", 5.710136391328686, "#,##0.00", "#,##0.00")

    Public Unit_Moment As New clsUnit("lb-ft", "N-m", 0.7375583391906492, "#,##0.0", "#,##0.0")
    Public Unit_Moment_Big As New clsUnit("k-ft", "KN-m", 0.7375583391906492, "#,##0.00", "#,##0.00")
    Public Unit_Moment_Small As New clsUnit("K-in", "KN-cm", 0.08850729108017678, "#,##0.00", "#,##0.00")
    Public Unit_Moment_lb_in As New clsUnit("lb-in", "N-cm", 0.08850729108017678, "#,##0.00", "#,##0.00")
    Public Unit_Moment_Unit As New clsUnit("lb*in/in", "N*m/m", lb_per_N, "#,##0.00", "#,##0.00")

    ''' <summary>
    ''' 0.22481 lb/N / 1000 * 645.16 mm² per in² ≈ 0.14504 psi per KPa; the ksi and MPa lines below
    ''' reuse the same ratio.
    ''' </summary>
    Public Unit_Stress As New clsUnit("psi", "KPa", lb_per_N / 1000 * mm_per_in * mm_per_in, "#,##0.0", "#,##0.0")
    Public Unit_Stress_StaadPro As New clsUnit("psi", "MPa", 145.0378911490627, "#,##0.0", "#,##0.0")
    Public Unit_Stress_Big As New clsUnit("ksi", "MPa", lb_per_N / 1000 * mm_per_in * mm_per_in, "#,##0.00", "#,##0.00")
    Public Unit_Stress_Big0 As New clsUnit("ksi", "MPa", lb_per_N / 1000 * mm_per_in * mm_per_in, "#,##0", "#,##0")
    Public Unit_Stress_Big3 As New clsUnit("ksi", "MPa", lb_per_N / 1000 * mm_per_in * mm_per_in, "#,##0.000", "#,##0.000")

    Public Unit_Wt As New clsUnit("lb", "kg", lb_per_kg, "#,##0", "#,##0.0")
    Public Unit_Wt0 As New clsUnit("lb", "kg", lb_per_kg, "#,##0", "#,##0")
    Public Unit_WtUni As New clsUnit("lb/ft", "kg/m", lb_per_kg * m_per_ft, "#,##0.00", "#,##0.00")
    Public Unit_WtperArea As New clsUnit("lb/ft^2", "kg/m^2", lb_per_kg * m_per_ft ^ 2, "0.00", "0.00")

    Public Unit_Len_Small2 As New clsUnit("sq in", "sq mm", 1.0 / mm_per_in ^ 2, "#,##0.00", "#,##0.00")
    Public Unit_Len_Small3 As New clsUnit("in^3", "mm^3", 1.0 / mm_per_in ^ 3, "#,##0.00", "#,##0.0")
    Public Unit_Len_Small4 As New clsUnit("in^4", "mm^4", 1.0 / mm_per_in ^ 4, "#,##0.00", "#,##0.0")

    ''' <summary>
    ''' These have empty labels and NonDimensional set, so Conversion returns values unchanged and
    ''' only the format pattern differs between them.
    ''' </summary>
    Public Unit_None As New clsUnit("", "", 1.0, "0.####", "0.####", True)
    Public Unit_None0 As New clsUnit("", "", 1.0, "0", "0", True)
    Public Unit_None1 As New clsUnit("", "", 1.0, "0.0", "0.0", True)
    Public Unit_None2 As New clsUnit("", "", 1.0, "0.00", "0.00", True)
    Public Unit_None3 As New clsUnit("", "", 1.0, "0.000", "0.000", True)
    Public Unit_None4 As New clsUnit("", "", 1.0, "0.0000", "0.0000", True)
    Public Unit_None5 As New clsUnit("", "", 1.0, "0.00000", "0.00000", True)
    Public Unit_Unity As New clsUnit("", "", 1.0, "#0.000", "#0.000", True)
    Public Unit_Unity0 As New clsUnit("", "", 1.0, "#0", "#0", True)

    Public Unit_Difference As New clsUnit("in", "mm", 1.0 / mm_per_in, "#,##0.0000", "#,##0.0")
    ''' <summary>
    ''' Degrees and slope are not flagged NonDimensional, but their factor of 1.0 leaves values
    ''' unchanged in either direction.
    ''' </summary>
    Public Unit_Deg As New clsUnit("Deg", "Deg", 1.0, "0.0#", "0.0#")
    Public Unit_Deg0 As New clsUnit("Deg", "Deg", 1.0, "0", "0")
    Public Unit_Slope As New clsUnit(":12", ":12", 1.0, "0.0#", "0.0#")
    Public Unit_String As New clsUnit("", "", 1.0, "", "", True)
    Public Unit_Integer As New clsUnit("", "", 1.0, "0", "0", True)

    Public Unit_Sci1 As New clsUnit("", "", 1.0, "0.0E+0", "0.0E+0", True)
    Public Unit_Sci2 As New clsUnit("", "", 1.0, "0.00E+00", "0.00E+00", True)
    Public Unit_Sci3 As New clsUnit("", "", 1.0, "0.000E+00", "0.000E+00", True)
    Public Unit_UnitySci As New clsUnit("", "", 1.0, "0.00E+00", "0.00E+00", True)

    Public Unit_RadPerSec As New clsUnit("rad/sec", "rad/sec", 1.0, "0.000", "0.000", True)
    Public Unit_Hz As New clsUnit("Hz", "Hz", 1.0, "0.000", "0.000", True)
    Public Unit_Period As New clsUnit("s", "s", 1.0, "0.0##", "0.0##", True)
    Public Unit_Percentage As New clsUnit("%", "%", 1.0, "0.00", "0.00", True)
    Public Unit_Density As New clsUnit("lb/ft^3", "Kg/m^3", 0.06242859729184745, "#,##0.0", "#,##0")
    Public Unit_Density_Small As New clsUnit("lb/ft^3", "Kg/m^3", 0.06242859729184745, "#,##0.0000", "#,##0.000")
    Public Unit_Result As New clsUnit("", "", 1.0, "", "", True)

    ''' <summary>
    ''' A coefficient per degree Celsius equals 1 / 1.8 of itself per degree Fahrenheit, hence this
    ''' factor.
    ''' </summary>
    Public Unit_Exp As New clsUnit("in/in/F", "mm/mm/C", 1.0 / 1.8, "0.00E00", "0.00E00")
    ''' <summary>
    ''' The factor of 1.0 is not used for temperature; the three conversion methods branch on this
    ''' instance's English label and call temperature functions instead.
    ''' </summary>
    Public Unit_Temperature As New clsUnit("Deg F", "Deg C", 1.0, "0.00", "0.00")

    Public Unit_Years As New clsUnit("Years", "Years", 1.0, "0.0", "0.0", True)
    Public Unit_Sec As New clsUnit("Sec", "Sec", 1.0, "0.00", "0.00", True)

    Public Unit_Mode As New clsUnit("Normalized", "Normalized", 1.0, "0.000", "0.000", True)

    '  multiply a length by this to get it in inches: Len_In = Len * in_per_[English_Unit]
    '  multiply a length by this to get desired unit: Len_User = Len * in_per_[English_Unit] * [user_per_in]
    '  after unit conversion it gets element thickness which can be added. Len_total = Len_user + Elev_ref * [user_per_in]
    '  multiply length by this to go back to inches: Len_In = Len_User + Elev_ref) * [user_per_in] * [in_per_user]
    '  multiply a length by this to get it in feet:  Len_ft = Len * [in_per_user] * [ft_per_in] 
    '  units are defind from desired output unis to input units   2x C9 2.8

End Module
