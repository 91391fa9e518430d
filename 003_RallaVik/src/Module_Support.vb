' Keeps an ordered list of support records, each with a description, an elevation, three forces,
' three moments and a joint number. The collection reads and writes the list through
' ValretroFileIO.LineIO as keyed lines: a count under "<Variable>_Support_Num", then one group of
' keys "<Variable>_Support_<n>_<field>" per record. In extract mode, writing keeps only supports
' inside an elevation band and shifts their elevations by the band's bottom. FileIO_v5295 parses
' two older text layouts with the legacy VB file functions, using findkeyword to move to a
' "=keyword" line first. A "stack base" support at elevation 0 is added when those layouts yield
' no supports. FindBaseplateEl reports the lowest elevation held.
Option Strict Off

Imports System.IO




Public Module Module_Support
    ''' <summary>
    ''' Plain record of one support: each property reads and writes its own private field, and there
    ''' is no validation or unit conversion.
    ''' </summary>
    Public Class clsSupport
        Private _Desc As String
        Private _Fx As Double
        Private _Fy As Double
        Private _Fz As Double
        Private _Mx As Double
        Private _Ny As Double
        Private _Mz As Double
        Private _Elev As Double
        Private _Joint As Integer

        Public Property Desc() As String
            Get
                Return _Desc
            End Get
            Set(ByVal value As String)
                _Desc = value
            End Set
        End Property
        Public Property Fx() As Double
            Get
                Return _Fx
            End Get
            Set(ByVal value As Double)
                _Fx = value
            End Set
        End Property
        Public Property Fy() As Double
            Get
                Return _Fy
            End Get
            Set(ByVal value As Double)
                _Fy = value
            End Set
        End Property
        Public Property Fz() As Double
            Get
                Return _Fz
            End Get
            Set(ByVal value As Double)
                _Fz = value
            End Set
        End Property
        Public Property Mx() As Double
            Get
                Return _Mx
            End Get
            Set(ByVal value As Double)
                _Mx = value
            End Set
        End Property
        ''' <summary>
        ''' My is backed by the field _Ny, not _My, so code that uses the field directly must use
        ''' _Ny.
        ''' </summary>
        Public Property My() As Double
            Get
                Return _Ny
            End Get
            Set(ByVal value As Double)
                _Ny = value
            End Set
        End Property
        Public Property Mz() As Double
            Get
                Return _Mz
            End Get
            Set(ByVal value As Double)
                _Mz = value
            End Set
        End Property
        Public Property Elev() As Double
            Get
                Return _Elev
            End Get
            Set(ByVal value As Double)
                _Elev = value
            End Set
        End Property
        Public Property Joint() As Integer
            Get
                Return _Joint
            End Get
            Set(ByVal value As Integer)
                _Joint = value
            End Set
        End Property
        ''' <summary>
        ''' The parameters shadow the private fields of the same name, so each assignment copies a
        ''' parameter into the matching property; Joint falls back to 0 when omitted.
        ''' </summary>
        Public Sub SetAll(ByVal _Desc As String, ByVal _Elev As Double, ByVal _Fx As Double, ByVal _Fy As Double, ByVal _Fz As Double,
                          ByVal _Mx As Double, ByVal _My As Double, ByVal _Mz As Double,
                          Optional ByVal _Joint As Integer = 0)
            Desc = _Desc
            Elev = _Elev

            Fx = _Fx
            Fy = _Fy
            Fz = _Fz

            Mx = _Mx
            My = _My
            Mz = _Mz

            Joint = _Joint

        End Sub

    End Class

    Public Class clsSupport_Collection
        Inherits CollectionBase

        Public Elev_Adj As Double 'Adjust from zero elevation to zero where supports are made.

        ''' <summary>
        ''' Builds a new support through SetAll and appends it, so records keep insertion order.
        ''' </summary>
        Public Sub Add(ByVal _Desc As String, ByVal _Elev As Double, ByVal _Fx As Double, ByVal _Fy As Double, ByVal _Fz As Double,
                      ByVal _Mx As Double, ByVal _My As Double, ByVal _Mz As Double,
                      Optional ByVal _Joint As Integer = 0)
            Dim Inst As New clsSupport
            Inst.SetAll(_Desc, _Elev, _Fx, _Fy, _Fz, _Mx, _My, _Mz, _Joint)
            List.Add(Inst)
        End Sub

        ''' <summary>
        ''' Appends the given instance itself, so later edits made through the caller's reference
        ''' also change the stored record.
        ''' </summary>
        Public Sub Add(ByVal Inst As clsSupport)
            List.Add(Inst)
        End Sub

        ''' <summary>
        ''' An out-of-range index shows a message box and leaves the list unchanged instead of
        ''' throwing.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        ''' <summary>
        ''' An index past the end returns Nothing; a negative index still reaches List.Item, which
        ''' throws.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsSupport
            Get
                If index > List.Count - 1 Then
                    Return Nothing
                Else
                    Return DirectCast(List.Item(index), clsSupport)
                End If
            End Get
        End Property

        ''' <summary>
        ''' ReadOrWrite is compared with "READ" and "WRITE" exactly. Both directions walk the same
        ''' key sequence, so the read order always mirrors the write order. Extract only matters
        ''' when writing: it limits output to supports with BotEl &lt; Elev &lt;= TopEl.
        ''' </summary>
        Public Sub FileIO(ByVal Variable As String, ByVal objSR As IO.StreamReader, ByVal objSW As IO.StreamWriter, ByVal ReadOrWrite As String, Optional ByVal Extract As Boolean = False, Optional ByVal TopEl As Double = 0, Optional ByVal BotEl As Double = 0)
            Try
                If ReadOrWrite = "READ" Then
                    ' Clearing first makes a read replace the current supports rather than add to
                    ' them.
                    Clear()
                End If

                Dim Index As String 'Index of keywords
                'We need to extract before writing to the keywords are correct!
                Index = Variable & "_Support_Num" 'Key for the record count
                Dim RecordCount As Integer
                RecordCount = List.Count

                ' Holds one Boolean per record and is indexed by the loop counter below. It must
                ' have an entry for every position the main loop visits.
                Dim ContentFlags As New ArrayList 'Store flags for array of content that's between elevation bounds
                If Extract Then
                    'Figure the RecordCount
                    RecordCount = 0
                    Dim i As Integer
                    For i = 0 To List.Count - 1
                        Dim Support As clsSupport = DirectCast(List.Item(i), clsSupport)
                        With Support
                            ' The band is open at the bottom and closed at the top. With TopEl 10
                            ' and BotEl 0, a support at 0 is left out and one at 10 is written.
                            If .Elev <= TopEl And .Elev > BotEl Then
                                ContentFlags.Add(True)
                            Else
                                ContentFlags.Add(False)
                            End If
                            If ContentFlags(ContentFlags.Count - 1) = True Then
                                RecordCount = RecordCount + 1
                            End If

                        End With
                    Next i
                End If

                ' The count line comes before the records; in extract mode the count written is
                ' the in-band count, not List.Count.
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Index, RecordCount, 0)
                ' Outside extract mode every record is written or read, so each position is
                ' flagged True; on READ the loop length is whatever RecordCount holds after the
                ' count line.
                If ReadOrWrite = "READ" Or (ReadOrWrite = "WRITE" And Extract = False) Then
                    For i As Integer = 0 To RecordCount - 1
                        ContentFlags.Add(True)
                    Next i

                End If

                ' Written records are numbered from 0 with no gaps. Elevations 5, 15, 8 with band
                ' (0,10] give flags True, False, True, so their keys are _0_ and _1_.
                Dim ContentIndex As Integer = -1
                ' For an extract write the loop has to visit every stored support so that
                ' out-of-band ones can be skipped by their flags.
                If ReadOrWrite = "WRITE" And Extract Then
                    RecordCount = List.Count()
                End If

                For Ctr As Integer = 0 To RecordCount - 1
                    ' On READ this fresh support receives the fields in turn and is appended after
                    ' the key group.
                    Dim PreSupport As New clsSupport
                    If ReadOrWrite = "WRITE" Then
                        PreSupport = DirectCast(List.Item(Ctr), clsSupport)
                    End If

                    With PreSupport

                        If ContentFlags(Ctr) = True Then
                            ContentIndex = ContentIndex + 1
                            Index = Variable & "_Support_" & ValretroGeneral.StrInt(ContentIndex) & "_"
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Index & "Desc", .Desc, "")
                            ' Extracted elevations are measured from BotEl: with BotEl 5, a
                            ' support at 8 is written as 3.
                            If Extract Then ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Index & "Elev", .Elev - BotEl, 0) Else ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Index & "Elev", .Elev, 0)

                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Index & "Fx", .Fx, 0)
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Index & "Fy", .Fy, 0)
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Index & "Fz", .Fz, 0)

                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Index & "Mx", .Mx, 0)
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Index & "My", .My, 0)
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Index & "Mz", .Mz, 0)

                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, Index & "Joint", .Joint, 0)
                        End If

                    End With
                    If ReadOrWrite = "READ" Then
                        Add(PreSupport)

                    End If
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' The copy is a new collection holding the same support instances, so editing an item
        ''' changes it in both; Elev_Adj is not carried over.
        ''' </summary>
        Public Function Clone() As clsSupport_Collection
            Clone = New clsSupport_Collection
            For Each Item As clsSupport In Me.List
                Clone.Add(Item)
            Next
        End Function

        ''' <summary>
        ''' Returns the elevations as boxed Doubles in list order.
        ''' </summary>
        Public Function Arraylist_Elev() As ArrayList
            Arraylist_Elev = New ArrayList
            For Each Item As clsSupport In Me.List
                Arraylist_Elev.Add(Item.Elev)
            Next
        End Function



        ''' <summary>
        ''' Reads a legacy file by file number. A versionnum of 5108 or lower uses the "guide"
        ''' section with twelve fixed groups; anything higher uses the "supports" section with an
        ''' explicit count. The file is closed on success and on error.
        ''' </summary>
        Sub FileIO_v5295(ByVal filename As String, ByVal versionnum As Integer)

            Dim fileref As Integer = FreeFile()
            Try
                Dim linex As String = ""

                FileOpen(fileref, filename, OpenMode.Input)

                ' Position 1 is the first byte for the VB file functions, so the keyword search
                ' starts from the top of the file.
                Seek(fileref, 1)
                Dim TypeVal As Short
                If versionnum <= 5108 Then
                    findkeyword(fileref, "guide", TypeVal)
                    Dim i As Integer
                    ' findkeyword sets 99 when "guide" is not found; the existing supports are
                    ' then left untouched because Clear is inside this branch.
                    If (TypeVal <> 99) Then
                        'number of support affecting soil basal pressures
                        Clear()
                        'Re-create single support (always taken as stack base)
                        Dim SP As New clsSupport
                        With SP
                            .Elev = 0.0
                            .Desc = "stack base"
                            .Fx = 1
                            .Fy = 1
                            .Fz = 1
                            .Mx = 1
                            .My = 1
                            .Mz = 1
                        End With
                        Add(SP)

                        ' One line after the keyword is read and discarded before the value
                        ' groups.
                        linex = LineInput(fileref)

                        'Don't forget to trap last value for support elevation = 0.0
                        Dim damyspelev(12) As Single
                        Dim fspdpth(12), fspwgt(12), fspmom(12) As Short
                        ' Arrays run from 0 to 12 and index 0 is unused, giving exactly twelve
                        ' groups of four values each.
                        For i = 1 To 12
                            Input(fileref, damyspelev(i))
                            Input(fileref, fspdpth(i)) 'Dpth of supports for soil "thumb" (in)
                            Input(fileref, fspwgt(i)) 'Weight of support "thumb" area (lbs)
                            Input(fileref, fspmom(i)) 'Moment of support "thumb" area (in-lbs)
                            ' Groups at zero or negative elevation are skipped; the stack base
                            ' added above already covers elevation 0.
                            If (damyspelev(i) > 0.0) Then
                                Dim newSp As New clsSupport
                                With newSp
                                    .Elev = damyspelev(i)
                                    .Fy = fspdpth(i) 'Dpth of supports for soil basal pressure
                                    .Fx = fspwgt(i)  'support "thumb" weight (lbs)
                                    .Fz = fspwgt(i)  'support "thumb" weight (lbs)
                                    .Mx = fspmom(i)  'support "thumb" moment about X
                                    .Mz = fspmom(i)  'support "thumb" moment about Z
                                    .My = 1
                                End With
                                Add(newSp)
                            End If
                        Next
                    End If
                Else
                    Dim Sp_Num As Integer = 0
                    Clear()
                    ' Here the keyword's return flag is not checked, and one field after the
                    ' keyword is read into linex and discarded before the count.
                    findkeyword(fileref, "supports", TypeVal)
                    Input(fileref, linex)

                    Input(fileref, Sp_Num)

                    For ctr As Integer = 0 To Sp_Num - 1
                        Dim Sp As New clsSupport
                        With Sp
                            ' The field order in the file is Elev, Fx, Fy, Fz, Mx, My, Mz, Desc;
                            ' Joint is not stored and stays 0.
                            Input(fileref, .Elev)
                            Input(fileref, .Fx)
                            Input(fileref, .Fy)
                            Input(fileref, .Fz)
                            Input(fileref, .Mx)
                            Input(fileref, .My)
                            Input(fileref, .Mz)
                            Input(fileref, .Desc)
                        End With
                        Add(Sp)
                    Next ctr

                    'Re-create single support (always taken as stack base)
                    'if this is not there, create it. Should be at elevation 0.0)
                    If Sp_Num = 0 Then
                        ' The stack base is added only when the count is exactly 0; a negative
                        ' count runs no loop and adds nothing.
                        Dim SP As New clsSupport
                        With SP
                            .Elev = 0.0
                            .Desc = "stack base"
                            .Fx = 1
                            .Fy = 1
                            .Fz = 1
                            .Mx = 1
                            .My = 1
                            .Mz = 1
                        End With
                        Add(SP)
                    End If
                End If

                'Close file 
                FileClose(fileref)
            Catch ex As Exception
                ' The file number is released before the exception is passed on, so a failed read
                ' does not keep the file open.
                FileClose(fileref)
                Throw ex
            End Try
        End Sub


        ''' <summary>
        ''' Scratch fields shared by every findkeyword call; each call overwrites them.
        ''' </summary>
        Private firstChar As String
        Private strippedLine As String
        Private keywordText As String
        Private rawLine As String
        Private keywordLen As Short
        ''' <summary>
        ''' Reads lines from file number index until it finds one that starts with "=" after quote
        ''' stripping and left trimming, and whose remaining text equals keyword without regard to
        ''' case. It returns with the file positioned just after that line and retval 0. If it
        ''' reaches EOF without a match, retval is 99.
        ''' </summary>
        Sub findkeyword(ByRef index As Short, ByRef keyword As String, Optional ByRef retval As Short = 0)
            Try

                retval = 0
                Do
                    rawLine = LineInput(index)
                    strippedLine = ValretroFileIO.StripQuotesEnds(rawLine)
                    firstChar = Left(LTrim(strippedLine), 1)
                    If firstChar = "=" Then
                        ' For example, a line "= Supports " becomes "Supports", which matches the
                        ' keyword "supports".
                        strippedLine = RTrim(LTrim(Mid(LTrim(strippedLine), 2)))
                        keywordLen = Len(strippedLine)
                        keywordText = Right(strippedLine, keywordLen)
                        ' With Option Strict Off the Char array is converted back to a String, so
                        ' this is a plain trim plus upper-case.
                        Dim test As String = UCase(Trim(keywordText.ToCharArray))
                        Dim test2 As String = UCase(Trim(keyword.ToCharArray))
                        If test = test2 Then Return
                    End If
                Loop Until EOF(index)
                If EOF(index) Then retval = 99
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        Private ReadOnly Property getAppDataPath() As String
            Get
                ' The per-user roaming application data folder with "\ValretroStack" appended.
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ValretroStack"
            End Get
        End Property

        ''' <summary>
        ''' Returns the smallest elevation: elevations 3, -2, 10 give -2. An empty collection
        ''' returns the 9.0E+99 starting value.
        ''' </summary>
        Public Function FindBaseplateEl() As Double
            Try
                Dim El As Double = 9.0E+99
                For i As Integer = 0 To List.Count - 1
                    ' Option Strict Off allows the implicit cast from the Object that List.Item
                    ' returns.
                    Dim S As clsSupport = List.Item(i)
                    With S
                        If .Elev < El Then El = .Elev
                    End With

                Next
                Return El
            Catch ex As Exception
                Throw ex
            End Try

        End Function

    End Class


End Module
