' Tracks the governing lateral deflection result for each slot of a list and turns those results
' into a report table. Each clsWorstDefl holds one result, and CheckWorst compares a candidate
' against it and copies the candidate in when the candidate governs. clsWorstDefl_Collection is
' filled either by Initialize, which creates blank entries with LoadNum 0 so that the first
' candidate offered to each one wins, or by Add. Report reads every entry in list order into
' parallel columns and returns the table framed by blank lines in an output collection.
Option Strict On
Option Explicit On
Option Infer Off
Public Module Valretro_WorstDefl
    Public Class clsWorstDefl
        Public Property Elev As Double = 0.0
        Public Property LoadNum As Integer = 0
        Public Property LoadCase As String = ""
        Public Property Max As Double = 0.0
        Public Property Limit As Double = 0.0
        Public Property Ratio As Double = 0.0
        Public Property Result As String = ""
        '
        Public Sub SetAll(_Elev As Double,
                          _LoadNum As Integer,
                          _LoadCase As String,
                          _DeflMax As Double,
                          _DeflLimit As Double,
                          _DeflRatio As Double,
                          _DeflResult As String)
            '
            Me.Elev = _Elev
            Me.LoadNum = _LoadNum
            Me.LoadCase = _LoadCase
            Me.Max = _DeflMax
            Me.Limit = _DeflLimit
            Me.Ratio = _DeflRatio
            Me.Result = _DeflResult
        End Sub

        ''' <summary>
        ''' Returns True and overwrites this entry when the candidate governs. If the candidate's
        ''' Limit is zero, no ratio applies, so raw Max deflections are compared; otherwise Ratio is
        ''' compared. The test uses the candidate's Limit, not the stored one. For example, with a
        ''' stored Ratio of 0.8, a candidate with Limit 2.0 and Ratio 0.9 replaces it, while a
        ''' candidate with Ratio 0.8 does not.
        ''' </summary>
        Public Function CheckWorst(Defl As clsWorstDefl) As Boolean
            Dim sngTest As Boolean = False
            Try
                If Defl.Limit = 0 Then
                    ' The comparison is strict greater-than, so on a tie the earlier result is
                    ' kept. LoadNum = 0 marks a blank entry, which any candidate replaces.
                    If Defl.Max > Max Or LoadNum = 0 Then sngTest = True
                Else
                    If Defl.Ratio > Ratio Or LoadNum = 0 Then sngTest = True
                End If
                '
                If sngTest = True Then
                    ' The values are copied into this existing object rather than swapping in the
                    ' candidate, so the instance held in the collection keeps its identity.
                    With Defl
                        Elev = .Elev
                        LoadNum = .LoadNum
                        LoadCase = .LoadCase
                        Max = .Max
                        Limit = .Limit
                        Ratio = .Ratio
                        Result = .Result
                    End With
                    '
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception : Throw ex
            End Try
        End Function
    End Class
    Public Class clsWorstDefl_Collection
        Inherits System.Collections.CollectionBase
        Default Public ReadOnly Property Items(ByVal Index As Integer) As clsWorstDefl
            Get
                ' For an index past the end, or for an empty list, this returns Nothing instead of
                ' throwing, so callers must check the result for Nothing.
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return CType(List.Item(Index), clsWorstDefl)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        '
        Public Sub Add(Elev As Double, LoadNum As Integer, LoadCase As String, DeflMax As Double, DeflLimit As Double, DeflRatio As Double, DeflResult As String)
            ' Appends unconditionally. No check is made for a duplicate Elev or LoadNum.
            Dim newItem As New clsWorstDefl
            With newItem
                .SetAll(Elev, LoadNum, LoadCase, DeflMax, DeflLimit, DeflRatio, DeflResult)
            End With
            List.Add(newItem)
        End Sub
        ''' <summary>
        ''' Replaces any existing contents with NumElems blank entries. A NumElems of zero or less
        ''' leaves the list empty.
        ''' </summary>
        Public Sub Initialize(NumElems As Integer)
            List.Clear()
            '
            For i As Integer = 0 To NumElems - 1
                Dim NewItem As New clsWorstDefl
                List.Add(NewItem)
            Next
        End Sub
        Public Function Report(Units As String,
                               ByRef TOC As ValretroOutput.clsTOC_Collection) As ValretroOutput.clsOutput_Collection
            '
            Dim Out As New ValretroOutput.clsOutput_Collection

            Try
                ' One ArrayList per report column is filled in the same loop, so row i of every
                ' column describes list entry i.
                Dim Elev As New ArrayList
                Dim LoadNum As New ArrayList
                Dim LoadCase As New ArrayList
                Dim Max As New ArrayList
                Dim Limit As New ArrayList
                Dim Ratio As New ArrayList
                Dim Result As New ArrayList
                For i As Integer = 0 To List.Count - 1
                    Dim Defl As clsWorstDefl = CType(List.Item(i), clsWorstDefl)
                    With Defl
                        Elev.Add(.Elev)
                        LoadNum.Add(.LoadNum)
                        LoadCase.Add(.LoadCase)
                        Max.Add(.Max)
                        Limit.Add(.Limit)
                        Ratio.Add(.Ratio)
                        Result.Add(.Result)
                    End With
                Next
                '
                '   Add Table
                '
                Dim Table As New ValretroTables.clsTableData
                With Table
                    ' The stored values go in unchanged. The unit kind, the "ENGLISH" label and
                    ' the caller's Units are passed to AddCol alongside each column.
                    .Cols.AddCol("Elev", "", ValretroUnits.Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Elev, "ENGLISH", Units)
                    .Cols.AddCol("Load #", "", ValretroUnits.Unit_Integer, HorizontalAlignment.Right, HorizontalAlignment.Center, LoadNum, "ENGLISH", Units)
                    .Cols.AddCol("Load Case", "", ValretroUnits.Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, LoadCase, "ENGLISH", Units)
                    .Cols.AddCol("Defl Max", "", ValretroUnits.Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Max, "ENGLISH", Units)
                    .Cols.AddCol("Defl Limit", "", ValretroUnits.Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Limit, "ENGLISH", Units)
                    .Cols.AddCol("Unity", "", ValretroUnits.Unit_Unity, HorizontalAlignment.Right, HorizontalAlignment.Center, Ratio, "ENGLISH", Units)
                    .Cols.AddCol("Result", "", ValretroUnits.Unit_String, HorizontalAlignment.Center, HorizontalAlignment.Center, Result, "ENGLISH", Units)
                    .SetAll("Deflection Max Summary", _
                            "Summary of Maximum Stack Deflection", _
                            "A summary of the worst lateral deflections for the stack and the load case the produced them.", _
                            4, _
                            85, _
                            ValretroGeneral.Font_Normal, _
                            ValretroGeneral.Font_Normal, _
                            True, _
                            False, _
                            True, _
                            True, _
                            False, _
                            HorizontalAlignment.Center, False)
                    ' This method does not compute the ratio. The Unity column shows whatever
                    ' Ratio was stored through SetAll or CheckWorst.
                    .AddNote("Ratio = Defl Max / Defl Limit")
                End With
                '
                Out.AddBlank()
                ' The table is wrapped between blank output lines, and the collection is returned
                ' to the caller to place in the report.
                Out.AddTable(Table, Nothing)
                Out.AddBlank()
                '
                Return Out
                '
            Catch ex As Exception : Throw ex
            End Try
        End Function
    End Class

End Module
