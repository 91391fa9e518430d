' Describes a wind speed basis (velocity, gust averaging time in seconds, recurrence in years, ASD
' flag) and converts speeds between bases. A conversion runs in two steps. First the speed is
' scaled by the ratio of Vt_V3600 gust factors for the target and source gust times. Then it is
' scaled by the ratio of Vt_V50 recurrence factors for the target and source recurrences.
' Convert_Wind_Speed starts from the instance's own basis. Vortex_Convert_Wind_Speed converts
' between two given bases and writes an explanatory header and table unless the two bases already
' match. clsWindConversion_Collection holds a list of bases.
Option Explicit On

Imports RallaVik.ValretroTables
Imports RallaVik.ValretroUnits
Imports RallaVik.ValretroFunctions
Imports RallaVik.ValretroOutput
Imports RallaVik.ValretroGeneral

Imports System.Reflection
Imports System.Windows.Forms

Public Module Valretro_WindConversion

    Public Class clsWindConversion
        Public Property Description As String
        Public Property Velocity As Double
        Public Property Gust_Sec As Double
        Public Property Recurrence As Double
        Public Property ASD As Boolean
        Public Sub SetAll(ByVal _Description As String, ByVal _Velocity As Double, ByVal _Gust_Sec As Double, ByVal _Recurrence As Double, _
                          ByVal _ASD As Boolean)
            Description = _Description
            Velocity = _Velocity
            Gust_Sec = _Gust_Sec
            Recurrence = _Recurrence
            ASD = _ASD
        End Sub
        ''' <summary>
        ''' Copies velocity, gust, recurrence and ASD into a new instance; Description is not
        ''' copied, so the copy's Description is Nothing.
        ''' </summary>
        Public Function Clone() As clsWindConversion
            Dim Basis As New clsWindConversion
            With Basis
                .Velocity = Velocity
                .Gust_Sec = Gust_Sec
                .Recurrence = Recurrence
                .ASD = ASD
            End With
            Return Basis
        End Function
        ''' <summary>
        ''' Converts this basis to the goal gust and recurrence; for example 100 at 3 s gives 100 /
        ''' 1.525 * 1.43 ≈ 93.8 at 10 s, and an unchanged recurrence leaves the recurrence ratio at
        ''' 1.
        ''' </summary>
        Public Function Convert_Wind_Speed(ByVal Goal_Gust_Sec As Double, ByVal Goal_Recurrence As Double, _
                                           Optional ByVal Unit_Selection As String = "ENGLISH", Optional ByRef Output_Col As clsOutput_Collection = Nothing) As Double
            Try
                'convert the wind to the orig period
                Dim Vt3600 As Double = Me.Vt_V3600(Gust_Sec)
                Dim Vt3600_New As Double = Vt_V3600(Goal_Gust_Sec)
                Dim V_Fac As Double = Me.Velocity / Vt3600
                Dim V_rec_speed As Double = Vt3600_New * V_Fac

                'convert the wind to the converted recurrence period
                Dim Vrec_50 As Double = Vt_V50(Me.Recurrence)
                ' For example, going from 50 to 100 years multiplies the speed by about 1.069 /
                ' 1.000 ≈ 1.069.
                Dim Vrec_50_New As Double = Vt_V50(Goal_Recurrence)
                Dim V_Rec_Fac As Double = V_rec_speed / Vrec_50
                Dim Vunit As Double = Vrec_50_New * V_Rec_Fac

                ' Output is optional; when no collection is passed, the method only returns the
                ' converted speed.
                If Output_Col IsNot Nothing Then
                    Output_Col.AddLine("Convert Wind Speed Basis per ASCE 7-10 Figure 26.5-1:", Nothing, HorizontalAlignment.Left, 12)
                    Output_Col.AddLine("    Original: " & Vstr(Unit_Selection, Velocity, Recurrence, Gust_Sec), Nothing, HorizontalAlignment.Left, 12)
                    Output_Col.AddLine("    New     : " & Vstr(Unit_Selection, Vunit, Goal_Recurrence, Goal_Gust_Sec), Nothing, HorizontalAlignment.Left, 12)
                End If

                Return Vunit
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Does the same two-step conversion as Convert_Wind_Speed, but between two explicit bases;
        ''' Basis_New.Velocity is ignored in the computation and used only to decide whether to skip
        ''' the header.
        ''' </summary>
        Public Function Vortex_Convert_Wind_Speed(ByVal Basis_Orig As clsWindConversion, ByVal Basis_New As clsWindConversion, ByVal Units_Input As String, ByVal Units_Output As String, Optional ByRef Output As clsOutput_Collection = Nothing) As Double
            Try
                'convert the wind to the orig period
                Dim Vt3600 As Double = Vt_V3600(Basis_Orig.Gust_Sec)
                Dim Vt3600_New As Double = Vt_V3600(Basis_New.Gust_Sec)
                Dim V_Fac As Double = Basis_Orig.Velocity / Vt3600
                Dim V_rec_speed As Double = Vt3600_New * V_Fac

                'convert the wind to the converted recurrence period
                Dim Vrec_50 As Double = Vt_V50(Basis_Orig.Recurrence)
                Dim Vrec_50_New As Double = Vt_V50(Basis_New.Recurrence)
                Dim V_Rec_Fac As Double = V_rec_speed / Vrec_50
                Dim Vunit As Double = Vrec_50_New * V_Rec_Fac

                Dim SkipHeader As Boolean = False
                ' The header and table are skipped only when description, gust and recurrence are
                ' equal and ElevMatch accepts the two velocities as matching, so an identity
                ' conversion produces no output.
                If Basis_Orig.Description = Basis_New.Description And Basis_Orig.Gust_Sec = Basis_New.Gust_Sec And Basis_Orig.Recurrence = Basis_New.Recurrence And ElevMatch(CSng(Basis_Orig.Velocity), CSng(Basis_New.Velocity)) Then SkipHeader = True
                If Output IsNot Nothing And Not SkipHeader Then
                    Output.AddHdr("Vortex Wind Conversion", "Vortex Shedding Wind Conversion", "", "NEUTRAL", HorizontalAlignment.Center)
                    Output.AddLine("Vortex shedding analysis has a different wind basis than the wind criteria selected", Nothing, HorizontalAlignment.Center, 12)
                    Output.AddLine("so convert the wind into a basis which is consistent with the Vortex Shedding Criteria", Nothing, HorizontalAlignment.Center, 12)
                    Output.AddLine("Convert Wind Speed Basis per ASCE 7-10 Figure 26.5-1", Nothing, HorizontalAlignment.Center, 12)
                    Dim vDesc As New ArrayList
                    Dim vCode As New ArrayList
                    Dim vVelocity As New ArrayList
                    Dim vGust As New ArrayList
                    Dim vRecurrence As New ArrayList
                    vDesc.Add("Original Wind")
                    With Basis_Orig
                        vCode.Add(.Description)
                        vVelocity.Add(.Velocity)
                        vGust.Add(.Gust_Sec)
                        vRecurrence.Add(.Recurrence)
                    End With
                    vDesc.Add("Converted Wind")
                    With Basis_New
                        vCode.Add(.Description)
                        ' The converted row shows the computed Vunit rather than
                        ' Basis_New.Velocity.
                        vVelocity.Add(Vunit)
                        vGust.Add(.Gust_Sec)
                        vRecurrence.Add(.Recurrence)
                    End With

                    Dim Tbl As New clsTableData
                    With Tbl
                        .Cols.AddCol("Description", "", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, vDesc, Units_Input, Units_Output)
                        .Cols.AddCol("Code", "", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, vCode, Units_Input, Units_Output)
                        .Cols.AddCol("Velocity", "", Unit_Velocity, HorizontalAlignment.Right, HorizontalAlignment.Center, vVelocity, Units_Input, Units_Output)
                        .Cols.AddCol("Gust", "", Unit_Sec, HorizontalAlignment.Right, HorizontalAlignment.Center, vGust, Units_Input, Units_Output)
                        .Cols.AddCol("Recurrence", "", Unit_Years, HorizontalAlignment.Right, HorizontalAlignment.Center, vRecurrence, Units_Input, Units_Output)
                        .SetAll("", "", "", 9, 80, Font_Normal, Font_Normal, True, False, True, True, False, HorizontalAlignment.Center, False)
                    End With
                    Output.AddTable(Tbl, Nothing)
                    Output.AddBlank()

                End If
                Return Vunit
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Formats velocity, recurrence and gust as text, each converted through its unit object
        ''' for the Units system given.
        ''' </summary>
        Public Function Vstr(ByVal Units As String, ByVal Velocity As Double, ByVal Recurance As Double, ByVal Gust As Double) As String
            Try
                Dim S As String = "V = " & Unit_Velocity.SendStrToForm(Velocity, Units, True, False)
                S = S & ", Recurrence = " & Unit_Years.SendStrToForm(Recurance, Units, True, False)
                S = S & ", Gust = " & Unit_Period.SendStrToForm(Gust, Units, True, False)
                Return S
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Same as Vstr, but the text is prefixed with the description.
        ''' </summary>
        Public Function Vstr1(ByVal Description As String, ByVal Units As String, ByVal Velocity As Double, ByVal Recurance As Double, ByVal Gust As Double) As String
            Try
                Dim S As String = Description & ", "
                S = S & "V = " & Unit_Velocity.SendStrToForm(Velocity, Units, True, False)
                S = S & ", Recurrence = " & Unit_Years.SendStrToForm(Recurance, Units, True, False)
                S = S & ", Gust = " & Unit_Period.SendStrToForm(Gust, Units, True, False)
                Return S
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Returns the gust factor for an averaging time by linear interpolation in a table that
        ''' falls from 1.57 at 1 s to 1.0 at 10000 s; the factor is used only as a ratio between two
        ''' averaging times.
        ''' </summary>
        Public Function Vt_V3600(ByVal Gust_Seconds As Double) As Double
            Try
                Dim X As New ArrayList
                Dim Y As New ArrayList
                X.Add(1)
                Y.Add(1.57)
                X.Add(3)
                Y.Add(1.525)
                X.Add(5)
                Y.Add(1.485)
                X.Add(10)
                Y.Add(1.43)
                X.Add(30)
                Y.Add(1.325)
                X.Add(50)
                Y.Add(1.27)
                X.Add(100)
                Y.Add(1.18)
                X.Add(200)
                Y.Add(1.13)
                X.Add(300)
                Y.Add(1.1)
                X.Add(400)
                Y.Add(1.08)
                X.Add(700)
                Y.Add(1.06)
                X.Add(1000)
                Y.Add(1.04)
                X.Add(2000)
                Y.Add(1.02)
                X.Add(3000)
                Y.Add(1.01)
                X.Add(10000)
                Y.Add(1)
                ' Times at or below 1 s and at or above 10000 s are clamped to the end values, so
                ' the loop only sees times strictly between two table nodes.
                If Gust_Seconds <= 1.0 Then Return 1.57
                If Gust_Seconds >= 10000.0 Then Return 1.0
                For i As Integer = 0 To X.Count - 1
                    ' Finds the interval (X(i), X(i+1)] that holds the time; for example 20 s
                    ' falls between 10 s (1.43) and 30 s (1.325) and interpolates to 1.3775.
                    If Gust_Seconds > X.Item(i) And Gust_Seconds <= X.Item(i + 1) Then
                        Return Interpolate(Y.Item(i), Y.Item(i + 1), X.Item(i), Gust_Seconds, X.Item(i + 1))
                    End If
                Next
                Return 0.0
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function Vt_V50(ByVal T As Double) As Double
            Try
                ' Recurrence factor 0.36 + 0.1·ln(12T): T = 50 gives about 1.000 and T = 100 about
                ' 1.069; Math.Log returns -Infinity for T = 0 and NaN for negative T instead of
                ' throwing.
                Return 0.36 + 0.1 * Math.Log(12.0 * T)
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Linear interpolation: returns the value at X5 on the line through (X4, X1) and (X6, X3),
        ''' computed as X3 - (X6 - X5)(X3 - X1)/(X6 - X4); the arguments are Single, so table values
        ''' are narrowed to single precision.
        ''' </summary>
        Public Shared Function Interpolate(ByRef X1 As Single, ByRef X3 As Single, ByRef X4 As Single, ByRef X5 As Single, ByRef X6 As Single)
            Try
                ' When both points coincide, the result is simply that value; equal X4 and X6 with
                ' different X1 and X3 divide by zero, which in floating point gives Infinity or
                ' NaN rather than an exception.
                If X4 = X6 And X1 = X3 Then
                    Interpolate = X3
                Else
                    Interpolate = -((X6 - X5) * (X3 - X1) / (X6 - X4) - X3)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class
    Public Class clsWindConversion_Collection
        Inherits CollectionBase
        Public Sub Add(ByVal WindConversion As clsWindConversion)
            List.Add(WindConversion)
        End Sub
        ''' <summary>
        ''' Builds a basis from individual values; passedstandard is stored as the ASD flag.
        ''' </summary>
        Public Sub Add(ByVal passedDescription As String, ByVal passedVelocity As Double, ByVal passedGust_Sec As Double, ByVal passedRecurrence As Double, ByVal passedstandard As Boolean)
            Dim S As New clsWindConversion
            With S
                .Description = passedDescription
                .Velocity = passedVelocity
                .Gust_Sec = passedGust_Sec
                .Recurrence = passedRecurrence
                .ASD = passedstandard
            End With
            Add(S)
        End Sub
        Public Sub Remove(ByVal index As Integer)
            Try
                ' Check to see if there is a windconversion at the supplied index.
                If (index > Count - 1 Or index < 0) Then
                    MessageBox.Show("Index Not valid!")
                Else
                    List.RemoveAt(index)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' This indexer does no bounds check of its own, so an invalid index makes List.Item throw
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Default ReadOnly Property Item(ByVal index As Integer) As clsWindConversion
            Get
                ' The appropriate item is retrieved from the List object and
                ' explicitly cast to the clsWindConversion type, then returned to the 
                ' caller.
                Return CType(List.Item(index), clsWindConversion)
            End Get
        End Property
    End Class

End Module
