''' <summary>
''' Computes buckling and limit-state stresses for each stack section and renders them as a report
''' table. Each clsAPI_Limit holds a riser element plus Hot and Corroded flags, and derives every
''' value on demand from that element: radius, thickness, R/t, yield, E, Ao, Ah and Scr. Only
''' RisElem is dereferenced, so it must be set, normally through SetAll, before any derived function
''' is called. The collection creates entries with Add. RTBOut_Allow then walks them in list order,
''' evaluates every derived value and shifts each element's elevation by the shared Elev_Adj. It
''' collects these into parallel column lists and builds a rich-text table with a header and
''' explanatory notes.
''' </summary>
Public Module Valretro_API

    Public Class clsAPI_Limit

        Private _RisElem As Riser_Elements.clsRisElem
        Public Property RisElem As Riser_Elements.clsRisElem
            Get
                Return _RisElem
            End Get
            Set(value As Riser_Elements.clsRisElem)
                _RisElem = value
            End Set
        End Property

        Private _Hot As Boolean
        Public Property Hot As Boolean
            Get
                Return _Hot
            End Get
            Set(value As Boolean)
                _Hot = value
            End Set
        End Property

        Private _Corroded As Boolean
        Public Property Corroded As Boolean
            Get
                Return _Corroded
            End Get
            Set(value As Boolean)
                _Corroded = value
            End Set
        End Property

        Private _MembEndForces As Valretro_FEA.clsMembEndForce_Collection
        ' the member end forces corresponding to this point

        Public Property MembEndForces As Valretro_FEA.clsMembEndForce_Collection
            Get
                Return _MembEndForces
            End Get
            Set(value As Valretro_FEA.clsMembEndForce_Collection)
                _MembEndForces = value
            End Set
        End Property

        Public Sub SetAll(_RisElem As Riser_Elements.clsRisElem, _Hot As Boolean, _Corroded As Boolean)

            RisElem = _RisElem ' the Riser Elemnt being designed
            Hot = _Hot ' Use Hot Yield Stress?
            Corroded = _Corroded ' Use Corroded Thickness

        End Sub

        Public Sub New()

        End Sub


        Public Function Radius() As Double

            ' Mean radius is OD scaled by 12, less one wall thickness, then halved, with thickness
            ' following the Corroded flag; e.g. OD 4 and thickness 0.5 give (48 - 0.5) / 2 =
            ' 23.75.
            Return (RisElem.OD * 12 - RisElem.Thick(Corroded)) / 2

        End Function

        Public Function Thickness() As Double

            ' The Corroded flag is passed straight to the element, so the same element can yield
            ' corroded or uncorroded wall thickness.
            Return RisElem.Thick(Corroded)

        End Function

        Public Function Fyld() As Double

            ' The Hot flag picks which yield stress the element reports; E below uses the same
            ' flag.
            Return RisElem.Fy(Hot)

        End Function

        Public Function E() As Double

            Return RisElem.E(Hot)

        End Function

        Public Function Rt() As Double

            ' With the radius example above, 23.75 / 0.5 gives R/t = 47.5. A zero thickness gives
            ' a Double infinity or NaN here rather than an exception.
            Return Radius() / Thickness()

        End Function

        Public Function Ao() As Double

            ' R/t of exactly 212 takes the 0.83 branch. The two branches meet at the boundary: R/t 212
            ' gives 0.83 / 1.766 = 0.470, just above it gives about 0.470. R/t 100 gives 0.83 /
            ' 1.414 = 0.587.
            If Rt() <= 212 Then

                Return 0.83 / (1 + 0.01 * Rt()) ^ 0.5

            Else

                ' Above 212 the denominator changes; R/t 300 gives 0.7 / sqrt(3.1) = 0.7 / 1.761 =
                ' 0.398.
                Return 0.7 / (0.1 + 0.01 * Rt()) ^ 0.5

            End If

        End Function

        Public Function Ah() As Double

            ' Ah is linear in Ao and equals 1 when Ao is 1; Ao 0.587 gives 0.1887 + 0.476 = 0.665.
            Return 0.1887 + 0.8113 * Ao()

        End Function

        Public Function Scr() As Double

            ' Scr uses the same R and t as the other columns; E 29000 with R/t 47.5 gives 0.605 *
            ' 29000 / 47.5 = 369.4.
            Return 0.605 * E() * Thickness() / Radius()

        End Function

    End Class

    Public Class clsAPI_Limit_Collection
        Inherits CollectionBase

        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As clsAPI_Limit

            Get
                ' Any index past the last entry returns Nothing instead of throwing.
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return DirectCast(List(Index), clsAPI_Limit)
                Else
                    Return Nothing
                End If
            End Get

        End Property

        ''' <summary>
        ''' This offset is added only to the Bot Elev column in RTBOut_Allow; the stored element
        ''' elevations are left unchanged.
        ''' </summary>
        Private _Elev_Adj As Double
        Public Property Elev_Adj As Double
            Get
                Return _Elev_Adj
            End Get
            Set(value As Double)
                _Elev_Adj = value
            End Set
        End Property

        ''' <summary>
        ''' Each call appends a new entry, even when the same element and flags were already added.
        ''' </summary>
        Public Sub Add(ByVal RisElem As Riser_Elements.clsRisElem, Hot As Boolean, Corroded As Boolean)

            Dim New_Item As New clsAPI_Limit
            With New_Item
                .SetAll(RisElem, Hot, Corroded)
            End With
            List.Add(New_Item)

        End Sub

        Public Function RTBOut_Allow(Units As String, TOC As ValretroOutput.clsTOC_Collection) As RichTextBox
            ' we are adjusting the output to these units

            ' Create a RichTextBox variable
            Dim Rich1 As New RichTextBox
            Dim RTBTmp As RichTextBox
            Dim TblData As ValretroTables.clsTableData

            ' These nine lists stay index-aligned, so row i of every column comes from the i-th
            ' entry in the list.
            Dim Bot_Elev As New ArrayList
            Dim Radius As New ArrayList
            Dim Thickness As New ArrayList
            Dim Rt As New ArrayList
            Dim Fyld As New ArrayList
            Dim E As New ArrayList
            Dim Ao As New ArrayList
            Dim Ah As New ArrayList
            Dim Scr As New ArrayList

            For Each API_Lim In List

                With DirectCast(API_Lim, clsAPI_Limit)
                    Bot_Elev.Add(DirectCast(API_Lim, clsAPI_Limit).RisElem.Elev + Elev_Adj)
                    Radius.Add(.Radius)
                    Thickness.Add(.Thickness)
                    Rt.Add(.Rt)
                    Fyld.Add(.Fyld)
                    E.Add(.E)
                    Ao.Add(.Ao)
                    Ah.Add(.Ah)
                    Scr.Add(.Scr)
                End With


            Next

            ' Append the Output to RichTextBox Rich1

            RTB_Hdr_Line2(Rich1, "API560 Limit States", "NEUTRAL", "API-560 ISO LIMIT STATES STRESSES FOR STACK PER ANNEX H.3", "Values for each section of stack needed for Stability and Carrying Capacity checks", 0, Nothing, 12)

            TblData = New ValretroTables.clsTableData

            With TblData
                ' Each column is declared with ENGLISH as its source system and the Units argument
                ' as the target, so unit conversion is left to the column setup.
                .Cols.AddCol("Bot Elev", "", Unit_Elev, HorizontalAlignment.Left,
                                         HorizontalAlignment.Center, Bot_Elev, "ENGLISH", Units)
                .Cols.AddCol("R", "", Unit_Len, HorizontalAlignment.Right,
                                         HorizontalAlignment.Center, Radius, "ENGLISH", Units)
                .Cols.AddCol("t", "", Unit_Len, HorizontalAlignment.Right,
                             HorizontalAlignment.Center, Thickness, "ENGLISH", Units)
                .Cols.AddCol("R/t", "", Unit_None2, HorizontalAlignment.Right,
                             HorizontalAlignment.Center, Rt, "ENGLISH", Units)
                .Cols.AddCol("Fyld", "", Unit_Stress, HorizontalAlignment.Right,
                             HorizontalAlignment.Center, Fyld, "ENGLISH", Units)
                .Cols.AddCol("E", "", Unit_Stress, HorizontalAlignment.Right,
                             HorizontalAlignment.Center, E, "ENGLISH", Units)
                .Cols.AddCol("Ao", "", Unit_None4, HorizontalAlignment.Right,
                             HorizontalAlignment.Center, Ao, "ENGLISH", Units)
                .Cols.AddCol("Ah", "", Unit_None4, HorizontalAlignment.Right,
                             HorizontalAlignment.Center, Ah, "ENGLISH", Units)
                .Cols.AddCol("Scr", "", Unit_Stress, HorizontalAlignment.Right,
                             HorizontalAlignment.Center, Scr, "ENGLISH", Units)

                .SetAll("    ", "", "", 4, 85, Font_Normal, Font_Normal, True, False, False, True, True, HorizontalAlignment.Left, False)

                .AddNote("R     = Mean Radius of Cylindrical Shell       t     = Corroded Thickness of Stack Shell")
                .AddNote("Fyld  = Yield Stress                           Scr   = Crit Elas Buckling: .605*E*t/r")
                .AddNote("Ao    = Eqn H.7 & H.8                          Ah    = Eqn H.9")

            End With

            RTB_Blank_Line(Rich1)

            ' The finished table is built against the TOC collection and then appended after the
            ' header and a blank line.
            RTBTmp = TblData.Table_Create(TOC, Nothing)
            RTBAppend(Rich1, RTBTmp, 0)

            RTB_Blank_Line(Rich1)

            Return Rich1

        End Function

    End Class


End Module
