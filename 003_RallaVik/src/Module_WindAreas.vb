' Stores projected wind areas for each elevation (riser, piping, ladder, platform, attachments,
' external load) and reports them. clsWindArea holds one row, and its Total adds the six area
' components. clsWindArea_Collection keeps the rows in list order. It can sum them with an
' optional scale factor, or turn them into a report table. RTBOutput takes a depth for each row
' from the gap to the next row's elevation, multiplies it by that row's uniform area, appends a
' summed "Total" row, and has clsTableData render the table into a RichTextBox, which also
' registers it in the TOC.
Option Explicit On

Imports RallaVik.ValretroTables
Imports RallaVik.ValretroUnits
Imports RallaVik.ValretroFunctions
Imports RallaVik.ValretroOutput
Imports RallaVik.ValretroGeneral

Imports System.Reflection
Imports System.Windows.Forms

Public Module Module_WindAreas

    ''' <summary>
    ''' One elevation's wind data; Cf_Riser, Cf_LandP and WindPress are stored alongside the areas
    ''' but take no part in Total.
    ''' </summary>
    Public Class clsWindArea
        Public Property Elev As Double
        Public Property Riser As Double
        Public Property Piping As Double
        Public Property Ladder As Double
        Public Property Platform As Double
        Public Property Attach As Double
        Public Property ExtLoad As Double
        Public Property Cf_Riser As Double
        Public Property Cf_LandP As Double
        Public Property WindPress As Double
        Public Sub SetAll(ByVal _Elev As Double, ByVal _Riser As Double, ByVal _Piping As Double, ByVal _Ladder As Double, ByVal _Platform As Double, _
                       ByVal _Attach As Double, ByVal _ExtLoad As Double, ByVal _Cf_Riser As Double, ByVal _Cf_LandP As Double)
            Elev = _Elev
            Riser = _Riser
            Piping = _Piping
            Ladder = _Ladder
            Platform = _Platform
            Attach = _Attach
            ExtLoad = _ExtLoad
            Cf_Riser = _Cf_Riser
            Cf_LandP = _Cf_LandP
        End Sub
        ''' <summary>
        ''' The function's return variable starts at 0, so += yields the sum of the six area
        ''' components; for example Riser 2, Piping 0.5, Ladder 0.3, Platform 1, Attach 0.2 and
        ''' ExtLoad 0 give 4.0.
        ''' </summary>
        Public Function Total() As Double
            With Me
                Total += .Riser + .Piping + .Ladder + .Platform + .Attach + .ExtLoad
            End With
        End Function
    End Class
    Public Class clsWindArea_Collection
        Inherits CollectionBase
        Public Property Cf_Override As Boolean
        ''' <summary>
        ''' An index past the last row returns Nothing instead of throwing; a negative index still
        ''' reaches List.Item, which throws ArgumentOutOfRangeException.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsWindArea
            Get
                If Index <= List.Count - 1 Then
                    Return CType(List.Item(Index), clsWindArea)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        ''' <summary>
        ''' Appends a new row at the end of the list; only the arguments forwarded to SetAll are
        ''' stored on the row.
        ''' </summary>
        Public Sub Add(ByVal Elev As Double, ByVal Riser As Double, ByVal Piping As Double, ByVal Ladder As Double, ByVal Platform As Double, ByVal Attach As Double, ByVal ExtLoad As Double, ByVal Cf_Riser As Double, ByVal Cf_Pipe_Small As Double, ByVal Cf_Pipe_Large As Double, _
                       ByVal Cf_Pipe_MaxSmallDia As Double, ByVal Cf_LandP As Double)
            Dim W As New clsWindArea
            With W
                .SetAll(Elev, Riser, Piping, Ladder, Platform, Attach, ExtLoad, Cf_Riser, Cf_LandP)
            End With
            List.Add(W)
        End Sub
        ''' <summary>
        ''' Replaces the contents with NumItems rows whose values are all zero; NumItems of 0 or
        ''' less leaves the collection empty.
        ''' </summary>
        Public Sub Setup(ByVal NumItems As Integer)
            List.Clear()
            For i As Integer = 0 To NumItems - 1
                Dim w As New clsWindArea
                List.Add(w)
            Next
        End Sub
        ''' <summary>
        ''' Scales each row's Total by Fac before adding it; for example rows totalling 4.0 and 3.0
        ''' with Fac 1.5 give 10.5.
        ''' </summary>
        Public Function Total(Optional ByVal Fac As Double = 1.0) As Double
            Total = 0.0
            Try
                For j As Integer = 0 To List.Count - 1
                    Dim CurWind As clsWindArea = CType(List.Item(j), clsWindArea)
                    With CurWind
                        Total += .Total() * Fac
                    End With
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Builds one parallel ArrayList per report column, so every list must receive exactly one
        ''' entry per row plus one for the Total row to keep the columns aligned.
        ''' </summary>
        Public Function RTBOutput(ByVal WindCode As String, ByVal Units As String, ByRef TOC As clsTOC_Collection) As RichTextBox
            RTBOutput = New RichTextBox

            Try
                Dim vElev As New ArrayList
                Dim vRiser As New ArrayList
                Dim vLadder As New ArrayList
                Dim vPlatform As New ArrayList
                Dim vPiping As New ArrayList
                Dim vAttach As New ArrayList
                Dim vExtLoad As New ArrayList
                Dim vTotal As New ArrayList
                Dim vTotalArea As New ArrayList

                ' The depth for row i is measured down to row i+1, so depths come out positive
                ' only when elevations decrease through the list.
                For i As Integer = 0 To List.Count - 1
                    Dim cur As clsWindArea = CType(List.Item(i), clsWindArea)
                    Dim Elev As Double = cur.Elev
                    Dim prevElev As Double = 0.0
                    Dim depth As Double = 0.0
                    ' The last row has no next row, so prevElev stays 0 and its depth equals its
                    ' own elevation.
                    If i < List.Count - 1 Then
                        Dim prev As clsWindArea = CType(List.Item(i + 1), clsWindArea)
                        prevElev = prev.Elev
                    End If
                    ' For example, rows at elevations 100 and 60 get depths 40 and 60, and with
                    ' uniform totals of 4 and 3 their Tot Area entries are 160 and 180.
                    depth = Elev - prevElev
                    With cur
                        vElev.Add(.Elev)
                        vRiser.Add(.Riser)
                        vLadder.Add(.Ladder)
                        vPlatform.Add(.Platform)
                        vPiping.Add(.Piping)
                        vAttach.Add(.Attach)
                        vExtLoad.Add(.ExtLoad)
                        vTotal.Add(.Total)
                        vTotalArea.Add(.Total * depth)
                    End With
                Next
                ' The Elevation column gets a text label for the summary row, while the numeric
                ' columns get their sums below.
                vElev.Add("Total")
                ' Each sum is taken before it is appended, so it covers only the data rows and not
                ' the summary row itself.
                vRiser.Add(Arraylist_Summation(vRiser))
                vLadder.Add(Arraylist_Summation(vLadder))
                vPlatform.Add(Arraylist_Summation(vPlatform))
                vPiping.Add(Arraylist_Summation(vPiping))
                vAttach.Add(Arraylist_Summation(vAttach))
                vExtLoad.Add(Arraylist_Summation(vExtLoad))
                vTotal.Add(Arraylist_Summation(vTotal))
                vTotalArea.Add(Arraylist_Summation(vTotalArea))

                With New clsTableData
                    .Cols.AddCol("Elevation", "", Unit_Elev, HorizontalAlignment.Left, HorizontalAlignment.Center, vElev, "ENGLISH", Units)
                    .Cols.AddCol("Riser", "", Unit_WindArea, HorizontalAlignment.Right, HorizontalAlignment.Center, vRiser, "ENGLISH", Units)
                    .Cols.AddCol("Piping", "", Unit_WindArea, HorizontalAlignment.Right, HorizontalAlignment.Center, vPiping, "ENGLISH", Units)
                    .Cols.AddCol("Ladder", "", Unit_WindArea, HorizontalAlignment.Right, HorizontalAlignment.Center, vLadder, "ENGLISH", Units)
                    .Cols.AddCol("Platform", "", Unit_WindArea, HorizontalAlignment.Right, HorizontalAlignment.Center, vPlatform, "ENGLISH", Units)
                    .Cols.AddCol("Attach", "", Unit_WindArea, HorizontalAlignment.Right, HorizontalAlignment.Center, vAttach, "ENGLISH", Units)
                    .Cols.AddCol("Ext Load", "", Unit_WindArea, HorizontalAlignment.Right, HorizontalAlignment.Center, vExtLoad, "ENGLISH", Units)
                    .Cols.AddCol("Tot Uniform", "", Unit_WindArea, HorizontalAlignment.Right, HorizontalAlignment.Center, vTotal, "ENGLISH", Units)
                    ' Tot Area is uniform area times a length, so it uses a different unit
                    ' (Unit_Len_Big_2) from the other area columns.
                    .Cols.AddCol("Tot Area", "", Unit_Len_Big_2, HorizontalAlignment.Right, HorizontalAlignment.Center, vTotalArea, "ENGLISH", Units)
                    .SetAll("    ", "", "", 4, 85, Font_Normal, Font_Normal, True, True, False, True, True, HorizontalAlignment.Left, False)
                    .AddNote("All areas include appropriate shape factors")
                    .AddNote("Any wind area due to external insulation/refractory included in Riser")
                    .AddNote("Area for Helical Strakes is included in Riser column")
                    ' Table_Create returns the finished RichTextBox, which replaces the empty one
                    ' created at the start; TOC is passed on so the table can be listed in it.
                    RTBOutput = .Table_Create(TOC)
                End With


            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class

End Module
