' Stores point loads and keeps a list of them. Each load is a force vector and a moment vector at
' a 3D point, tagged with a load case number and a description. clsPtLoad holds the six
' components, computes their resultant magnitudes and scales them in place. clsPtLoad_Collection
' keeps these loads in a CollectionBase list and adds, inserts or removes them by index. It turns
' the forces into a load case table, either rendered for a table of contents or wrapped in an
' output collection, and reads or writes the whole list through LineIO. Writing and reading walk
' the same count key and per-load keys in the same order.
Imports RallaVik.ValretroUnits
Imports RallaVik.ValretroGeneral
Imports RallaVik.ValretroFem
Imports RallaVik.ValretroTables
Imports RallaVik.ValretroFileIO

Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Graphics
Imports devDept.Geometry
Imports System.Math
Imports RallaVik.ValretroGWOpenings
Imports RallaVik.ValretroOutput
Imports System.Windows.Forms
Imports RallaVik.Module_TorqueMoments
Imports RallaVik.ValretroMaterials

Public Module Module_PtLoads

    ''' <summary>
    ''' One load at one point, with forces Fx, Fy, Fz and moments Mx, My, Mz about the global axes,
    ''' grouped by its LoadCase number.
    ''' </summary>
    Public Class clsPtLoad

        Public Property LoadCase As Integer
        Public Property Description As String
        Public Property Point As Point3D
        Public Property Fx() As Double
        Public Property Fy() As Double
        Public Property Fz() As Double
        Public Property Mx() As Double
        Public Property My() As Double
        Public Property Mz() As Double

        ''' <summary>
        ''' Builds a new load and copies every property across one by one, so later scaling with
        ''' Apply_Fac on the clone leaves the numeric fields of the original unchanged.
        ''' </summary>
        Public Function Clone() As clsPtLoad
            Dim objPtLoad_CLONE As New clsPtLoad
            With objPtLoad_CLONE
                .LoadCase = LoadCase
                .Description = Description
                .Point = Point
                .Fx = Fx
                .Fy = Fy
                .Fz = Fz
                .Mx = Mx
                ' Me.My must be written out because a bare My in Visual Basic names the My
                ' namespace, not this property.
                .My = Me.My
                .Mz = Mz
            End With
            Return objPtLoad_CLONE

        End Function

        ''' <summary>
        ''' The parameter order matches the one the collection's expanded Add overload uses when it
        ''' forwards its arguments here.
        ''' </summary>
        Public Sub SetAll(ByVal LC As Integer, ByVal Desc As String, ByVal Pt As Point3D, ByVal _Fx As Double, ByVal _Fy As Double, ByVal _Fz As Double, ByVal _Mx As Double, ByVal _My As Double, ByVal _Mz As Double
                          )
            'Sets all of the properties of the load
            LoadCase = LC
            Description = Desc
            Point = Pt
            Fx = _Fx
            Fy = _Fy
            Fz = _Fz
            Mx = _Mx
            Me.My = _My
            Mz = _Mz
        End Sub

        ''' <summary>
        ''' Combines only the two in-plane components, ignoring Fz; for example Fx = 3 and Fy = 4
        ''' give (9 + 16) ^ 0.5 = 5. With no declared return type the result comes back as Object.
        ''' </summary>
        Public Function GetFshear(UnitSystem As String)
            GetFshear = (((Fx) ^ 2) + ((Fy) ^ 2)) ^ 0.5
        End Function

        ''' <summary>
        ''' Euclidean length of the force vector; for example Fx = 2, Fy = 3, Fz = 6 give (4 + 9 +
        ''' 36) ^ 0.5 = 7. Load_Table and GenerateOutput report this value as Fresultant.
        ''' </summary>
        Public Function ForceResultant() As Double
            ForceResultant = (((Fx) ^ 2) + ((Fy) ^ 2) + ((Fz) ^ 2)) ^ 0.5
        End Function

        ''' <summary>
        ''' Same magnitude rule applied to the moments; for example Mx = 1, My = 2, Mz = 2 give 9 ^
        ''' 0.5 = 3.
        ''' </summary>
        Public Function MomentResultant() As Double
            MomentResultant = (((Mx) ^ 2) + ((Me.My) ^ 2) + ((Mz) ^ 2)) ^ 0.5
        End Function

        Public Function GetFx()
            'Returns Fx for the current loading condition
            GetFx = Fx
        End Function

        Public Function GetFy()
            'Returns Fy for current loading condition
            GetFy = Fy
        End Function

        Public Function GetFz()
            'Returns Fz for current loading condition
            GetFz = Fz
        End Function

        ''' <summary>
        ''' Reports only the three force components, each tagged "ENGLISH" with the big-force unit;
        ''' the moments are not included.
        ''' </summary>
        Public Function Load_Output() As clsOutput_Collection
            Dim obj As New clsPtLoad
            Dim objOutput As New clsOutput
            Dim objOutput_Col As New clsOutput_Collection

            objOutput.SetAll("Fx", "Force acting in X direction", Fx, "ENGLISH", Unit_Force_Big)
            objOutput_Col.Add(objOutput)
            ' A fresh clsOutput is created before each SetAll so the entry already added to the
            ' collection is not overwritten.
            objOutput = New clsOutput
            objOutput.SetAll("Fy", "Force acting in Y direction", Fy, "ENGLISH", Unit_Force_Big)
            objOutput_Col.Add(objOutput)
            objOutput = New clsOutput
            objOutput.SetAll("Fz", "Force acting in Z direction", Fz, "ENGLISH", Unit_Force_Big)
            objOutput_Col.Add(objOutput)
            Return objOutput_Col
        End Function

         ''' <summary>
         ''' Scales the numbers held by this load in place, so calling it twice compounds; for
         ''' example a factor of 1.5 turns Fx = 10 into 15, and a negative factor reverses every
         ''' component.
         ''' </summary>
         Public Sub Apply_Fac(ByVal Fac As Double)
            'Multiplies each load by the factor

            Fx *= Fac
            Fy *= Fac
            Fz *= Fac
            Mx *= Fac
            Me.My *= Fac
            Mz *= Fac
        End Sub
    End Class


    ''' <summary>
    ''' Untyped list of clsPtLoad items built on CollectionBase; entries are retrieved by zero-based
    ''' position.
    ''' </summary>
    Public Class clsPtLoad_Collection
        Inherits CollectionBase
        ''' <summary>
        ''' Builds a new load from the loose values through SetAll and appends it to the end of the
        ''' list.
        ''' </summary>
        Public Sub Add(LC As Integer, Desc As String, Pt As Point3D, FFx As Double, FFy As Double, FFz As Double, MMx As Double, MMy As Double, MMz As Double, UnInput As String)
            Dim ObjPtLoad As New clsPtLoad
            ObjPtLoad.SetAll(LC, Desc, Pt, FFx, FFy, FFz, MMx, MMy, MMz)

            List.Add(ObjPtLoad)
        End Sub

        Public Sub Add(ByVal Inst As clsPtLoad)
            List.Add(Inst)
        End Sub

        Public Sub Insert(Index As Integer, PtLoad As clsPtLoad)
            ' Any index outside 0 to Count - 1 is silently ignored, so Insert cannot append; with
            ' Count = 3, index 3 does nothing and an empty list never accepts an insert.
            If Index > Count - 1 Or Index < 0 Then Exit Sub
            List.Insert(Index, PtLoad)

        End Sub
        Public Sub Remove(index As Integer)
            ' An out-of-range index pops a message box and leaves the list unchanged instead of
            ' raising an error.
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As clsPtLoad
            Get
                ' Returns Nothing when the list is empty or the index is past the end; a negative
                ' index passes this check and goes on to the underlying list.
                If List.Count > 0 And index <= List.Count - 1 Then
                    Return List(index)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gathers one array per column in list order, so row n of every column belongs to the same
        ''' load, then defines the columns and renders the table. Pad is prepended only to the first
        ''' title argument.
        ''' </summary>
        Public Function Load_Table(Units As String, TOC_Col As clsTOC_Collection, ByVal Pad As String) As RichTextBox
            Dim CC As Integer

            Dim TableData As New clsTableData
            Dim obj As New clsPtLoad
            Dim ArrLoadCases As New ArrayList
            Dim ArrDesc As New ArrayList
            Dim ArrFx As New ArrayList
            Dim ArrFy As New ArrayList
            Dim ArrFz As New ArrayList
            Dim ArrTotal As New ArrayList

            For CC = 0 To List.Count - 1
                obj = List(CC)
                With obj
                    ArrLoadCases.Add(.LoadCase)
                    ' Descriptions are cut to their first 45 characters to keep the column narrow;
                    ' shorter text is kept whole.
                    Dim TXT As String = Left(.Description, 45)
                    ArrDesc.Add(TXT)
                    ArrFx.Add(.Fx)
                    ArrFy.Add(.Fy)
                    ArrFz.Add(.Fz)
                    ' The resultant column uses ForceResultant, which includes Fz, not GetFshear.
                    ArrTotal.Add(.ForceResultant)
                End With
            Next
            'Build Table
            With TableData
                .Cols.AddCol(("Load #"), "", Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, ArrLoadCases, "ENGLISH", Units)
                .Cols.AddCol(("Description"), "", Unit_None, HorizontalAlignment.Left, HorizontalAlignment.Center, ArrDesc, "ENGLISH", Units)
                .Cols.AddCol(("Fx"), "", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, ArrFx, "ENGLISH", Units)
                .Cols.AddCol(("Fy"), "", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, ArrFy, "ENGLISH", Units)
                .Cols.AddCol(("Fz"), "", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, ArrFz, "ENGLISH", Units)
                .Cols.AddCol(("Fresultant"), "", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, ArrTotal, "ENGLISH", Units)
                .SetAll(Pad & ("Load Cases"), ("Load Cases"), "", 4, 90, Font_Normal, Font_Normal, True, False, True, True, True)
            End With
            Return TableData.Table_Create(TOC_Col)
        End Function
        ''' <summary>
        ''' Gathers the same six columns as Load_Table but hands the unrendered table to a new
        ''' output collection instead of creating it against a table of contents.
        ''' </summary>
        Public Function GenerateOutput(Prefix As String, Units As String, Optional Prefix_Long As String = "") As clsOutput_Collection
            GenerateOutput = New clsOutput_Collection
            Dim CC As Integer

            Dim TableData As New clsTableData
            Dim obj As New clsPtLoad
            Dim ArrLoadCases As New ArrayList
            Dim ArrDesc As New ArrayList
            Dim ArrFx As New ArrayList
            Dim ArrFy As New ArrayList
            Dim ArrFz As New ArrayList
            Dim ArrTotal As New ArrayList

            For CC = 0 To List.Count - 1
                obj = List(CC)
                With obj
                    ArrLoadCases.Add(.LoadCase)
                    Dim TXT As String = Left(.Description, 45)
                    ArrDesc.Add(TXT)
                    ArrFx.Add(.Fx)
                    ArrFy.Add(.Fy)
                    ArrFz.Add(.Fz)
                    ArrTotal.Add(.ForceResultant)
                End With
            Next
            'Build Table
            With TableData
                .Cols.AddCol(("Load #"), "", Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, ArrLoadCases, "ENGLISH", Units)
                .Cols.AddCol(("Description"), "", Unit_None, HorizontalAlignment.Left, HorizontalAlignment.Center, ArrDesc, "ENGLISH", Units)
                .Cols.AddCol(("Fx"), "", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, ArrFx, "ENGLISH", Units)
                .Cols.AddCol(("Fy"), "", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, ArrFy, "ENGLISH", Units)
                .Cols.AddCol(("Fz"), "", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, ArrFz, "ENGLISH", Units)
                .Cols.AddCol(("Fresultant"), "", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, ArrTotal, "ENGLISH", Units)
                ' When Prefix_Long is supplied it replaces Prefix in the first title argument
                ' only; the second title argument always uses the short Prefix.
                If Prefix_Long = "" Then
                    .SetAll(Prefix & ("Load Cases"), Prefix & ("Load Cases"), "", 4, 90, Font_Normal, Font_Normal, True, False, True, True, True)
                Else
                    .SetAll(Prefix_Long & ("Load Cases"), Prefix & ("Load Cases"), "", 4, 90, Font_Normal, Font_Normal, True, False, True, True, True)
                End If
            End With
            GenerateOutput.AddTable(TableData)

        End Function
        ''' <summary>
        ''' LoadNum is the zero-based position in the list, not a LoadCase number, and it is read
        ''' through List directly rather than through Item.
        ''' </summary>
        Public Function Load_Output(LoadNum As Integer, Units As String) As RichTextBox
            Dim obj As New clsPtLoad
            Dim objOutput As New clsOutput
            Dim RTB As New RichTextBox

            'Get Load
            obj = List(LoadNum)

            With objOutput
                .SetAll("Fx", "Force producing strong axis bending on lug", obj.Fx, Units, Unit_Force_Big)
                .SetAll("Fy", "Force producing tension on the lug", obj.Fy, Units, Unit_Force_Big)
                .SetAll("Fz", "Force producing weak axis bengin on lug", obj.Fz, Units, Unit_Force_Big)
            End With

            Return RTB
        End Function
        ''' <summary>
        ''' ReadOrWrite is compared with "WRITE" and "READ"; the same sequence of LineIO calls
        ''' serves both directions, so the keys and their order stay matched.
        ''' </summary>
        Public Sub FileIO(ByVal Variable As String, objSR As IO.StreamReader, objSW As IO.StreamWriter, ByVal ReadOrWrite As String)
            'Read or write this object from or to text file

            Dim Txt As String
            Dim NumLoads As Integer
            Dim CC As Integer 'Load counter
            Dim obj As clsPtLoad

            Dim CX As Double, CY As Double, CZ As Double

            Try
                If ReadOrWrite = "WRITE" Then
                    'From variables to text file
                    NumLoads = List.Count
                    ' The count is written first because on reading it is the value that sets how
                    ' many loads the loop expects.
                    LineIO(objSR, objSW, ReadOrWrite, "LOADS.NUM", NumLoads, 0)
                Else
                    'From text file to variables
                    Me.Clear
                    LineIO(objSR, objSW, ReadOrWrite, "LOADS.NUM", NumLoads, 0)
                End If

                For CC = 0 To NumLoads - 1
                    obj = New clsPtLoad
                    If ReadOrWrite = "WRITE" Then
                        obj = List(CC)
                    End If
                    With obj
                        ' Keys are built from Variable, then "LOADS.", then StrInt of the
                        ' one-based position, so the first load's keys all start with Variable &
                        ' "LOADS." & StrInt(1) & ".".
                        Txt = Variable & "LOADS." & StrInt(CC + 1) & "."

                        ' A load without a point gets an empty Point3D so reading its coordinates
                        ' while writing does not fail on Nothing.
                        If .Point Is Nothing Then
                            .Point = New Point3D
                        End If
                        If ReadOrWrite = "WRITE" Then
                            ' The coordinates travel through the locals CX, CY and CZ; on read
                            ' they are only gathered into a point after all three have been
                            ' filled.
                            CX = .Point.X : CY = .Point.Y : CZ = .Point.Z
                        End If

                        LineIO(objSR, objSW, ReadOrWrite, Txt & "LOADNUM", .LoadCase, "")
                        LineIO(objSR, objSW, ReadOrWrite, Txt & "DESCRIPTION", .Description, "")

                        'Assign point and moment
                        LineIO(objSR, objSW, ReadOrWrite, Txt & "POINT_X", CX, 0)
                        LineIO(objSR, objSW, ReadOrWrite, Txt & "POINT_Y", CY, 0)
                        LineIO(objSR, objSW, ReadOrWrite, Txt & "POINT_Z", CZ, 0)

                        LineIO(objSR, objSW, ReadOrWrite, Txt & "FX", .Fx, 0)
                        LineIO(objSR, objSW, ReadOrWrite, Txt & "FY", .Fy, 0)
                        LineIO(objSR, objSW, ReadOrWrite, Txt & "FZ", .Fz, 0)

                        LineIO(objSR, objSW, ReadOrWrite, Txt & "MX", .Mx, 0)
                        LineIO(objSR, objSW, ReadOrWrite, Txt & "MY", .My, 0)
                        LineIO(objSR, objSW, ReadOrWrite, Txt & "MZ", .Mz, 0)

                        If ReadOrWrite = "READ" Then
                            ' A new Point3D is built from the three values just read, replacing
                            ' the placeholder created above.
                            Dim obj_Pt As New Point3D(CX, CY, CZ)
                            .Point = obj_Pt
                        End If

                    End With


                    If ReadOrWrite = "READ" Then
                        ' Each loaded item is appended through the single-object Add overload, so
                        ' file order becomes list order.
                        Add(obj)
                    End If
                Next


            Catch ex As Exception
                ' Errors from any LineIO call are rethrown to the caller, so reading stops partway
                ' with the loads already read left in the list.
                Throw ex
            End Try

        End Sub

    End Class

End Module
