' Collects named groups of warning or error messages without duplicates and turns them into
' coloured output lines. Every Add overload feeds the ArrayList version. That version skips the
' new group when its name matches an existing one or when Arraylist_Equal reports the same
' messages. Generate_Output writes each group's lines in red for errors or goldenrod for warnings,
' with a blank line after each group. IsError reports whether any stored group is flagged as an
' error.
Option Explicit On

Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports RallaVik.ValretroFunctions
Public Module Valretro_Warnings

    Public Class clsWarning
        Private _Name As String
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property
        Private _Warnings As ArrayList
        Public Property Warnings As ArrayList
            Get
                Return _Warnings
            End Get
            Set(ByVal value As ArrayList)
                _Warnings = value
            End Set
        End Property
        Private _IsError As Boolean
        Public Property IsError As Boolean
            Get
                Return _IsError
            End Get
            Set(ByVal value As Boolean)
                _IsError = value
            End Set
        End Property
        Public Sub SetAll(ByVal _Name As String, ByVal _Warnings As ArrayList, ByVal _IsError As Boolean)
            Name = _Name
            Warnings = _Warnings
            IsError = _IsError
        End Sub
    End Class
    Public Class clsWarning_Collection
        Inherits CollectionBase
        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsWarning
            Get
                ' And evaluates both tests, so the Count check does not shield a negative index,
                ' and List.Item then throws; an index past the end returns Nothing.
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return CType(List.Item(Index), clsWarning)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Public Sub Add(ByVal Name As String, ByVal Warnings As ArrayList, ByVal IsError As Boolean)
            If List.Count > 0 Then
                For Each itm As clsWarning In List
                    ' The first group added wins: re-adding the same name with IsError True after
                    ' it was stored as False leaves it a warning, because the later call exits
                    ' here.
                    If itm.Name = Name Or Arraylist_Equal(itm.Warnings, Warnings) Then Exit Sub
                Next
            End If
            Dim W As New clsWarning
            With W
                .SetAll(Name, Warnings, IsError)
            End With
            List.Add(W)
        End Sub
        ''' <summary>
        ''' Wraps a single message in a one-element list so it passes through the same duplicate
        ''' check.
        ''' </summary>
        Public Sub Add(ByVal Name As String, ByVal Warnings As String, ByVal IsError As Boolean)
            Dim C As New ArrayList
            C.Add(Warnings)
            Add(Name, C, IsError)
        End Sub
        Public Sub Add(ByVal Warning As clsWarning)
            Add(Warning.Name, Warning.Warnings, Warning.IsError)
        End Sub
        ''' <summary>
        ''' Merges another collection one group at a time, so groups already present here are
        ''' skipped.
        ''' </summary>
        Public Sub Add(ByVal Warnings As clsWarning_Collection)
            If Warnings.Count > 0 Then
                For Each itm As clsWarning In Warnings
                    Add(itm)
                Next
            End If
        End Sub
        Public Function Generate_Output(ByVal Align As HorizontalAlignment) As clsOutput_Collection
            Dim Output As New clsOutput_Collection
            Dim fc As Color = Nothing
            For Each itm As clsWarning In List
                If itm.IsError Then fc = Color.Red Else fc = Color.Goldenrod
                For i As Integer = 0 To itm.Warnings.Count - 1
                    Output.AddLine(itm.Warnings(i), fc, Align, 12, FontStyle.Regular)
                Next
                Output.AddBlank()
            Next
            Return Output
        End Function
        Public Function IsError() As Boolean
            For Each itm As clsWarning In List
                If itm.IsError Then Return True
            Next
            Return False
        End Function
    End Class

End Module
