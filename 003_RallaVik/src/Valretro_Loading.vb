Imports System.Windows.Forms
Imports Bluebit.MatrixLibrary

''' <summary>
''' The load type strings are written as LOADTYPE in combination files and compared with LoadType in
''' every lookup. Changing a value breaks matching with saved files and with existing objects.
''' </summary>
Public Module Valretro_Loading
    ''' @StartGroup Load Types @Parent Loading @Desc Loading Type Constants
    ''' @Desc Dead
    Public Const LoadType_Dead As String = "Dead"
    ''' @Desc Live
    Public Const LoadType_Live As String = "Live"
    ''' @Desc Operating
    Public Const LoadType_Oper As String = "Oper"
    ''' @Desc Hot
    Public Const LoadType_ThermalHot As String = "Thermal Hot"
    ''' @Desc Cold
    Public Const LoadType_ThermalCold As String = "Thermal Cold"
    ''' @Desc Wind 
    Public Const LoadType_Wind As String = "Wind"
    ''' @Desc Static Wind  
    Public Const LoadType_WindStatic As String = "Wind Static"
    ''' @Desc Seismic
    Public Const LoadType_Seismic As String = "Seismic"
    ''' @Desc Vertical Seismic
    Public Const LoadType_SeismicVer As String = "Seismic Vertical"
    ''' @Desc Vortex
    Public Const LoadType_Vortex As String = "Vortex"
    ''' @Desc Vortex Along Wind
    Public Const LoadType_VortexAlong As String = "Vortex Along"
    ''' @Desc Vortex Fatigue
    Public Const LoadType_VortexFat As String = "Vortex Fatigue"
    ''' @Desc Guy Pretension
    Public Const LoadType_GuyPretension As String = "Guy Pretension"
    ''' @Desc Pressure
    Public Const LoadType_Pressure As String = "Pressure"
    ''' @Desc Impact Loading
    Public Const LoadType_Impact As String = "Impact Load"
    ''' @EndGroup

    ''' @StartClass Primary Load Class @Generate IO @StartSection @SubTitle Primary Load @Parent Loading @Desc Class that Holds the Primary Loads @Child clsLoadPrimary_Collection
    Public Class clsLoadPrimary
        ''' @GenerateAccess
        Public Property Number As Integer
        ''' @GenerateAccess
        Public Property Desc_Long As String
        ''' @GenerateAccess
        Public Property Desc_Short As String
        ''' @GenerateAccess
        Public Property LoadType As String
        ''' @GenerateAccess @Child Valretro_FEA.clsConfig
        Public Property Config As Valretro_FEA.clsConfig
        ''' @GenerateAccess
        Public Property Forces As Bluebit.MatrixLibrary.Vector
        ''' @GenerateSetAll
        Public Sub SetAll(ByVal _Number As Integer, ByVal _Desc_Long As String, ByVal _Desc_Short As String, ByVal _LoadType As String, ByVal _Config As Valretro_FEA.clsConfig, ByVal _Forces As Bluebit.MatrixLibrary.Vector)
            Number = _Number : Desc_Long = _Desc_Long : Desc_Short = _Desc_Short : LoadType = _LoadType : Config = _Config : Forces = _Forces
        End Sub
        ''' @StartFunction Forces_Dir @Desc Function to Return the X, Y and Z forces for a given direction (0 deg = X)  @Return Vector of Forces
        ''' @Param DirAngle Angle (Degrees) to Rotate the Lateral forces
        Public Function Forces_Dir(ByVal DirAngle As Double) As Bluebit.MatrixLibrary.Vector
            ' Returns a new vector the same length as Forces and only reads Forces. DirAngle is in
            ' degrees.
            Try
                Dim cos As Double = System.Math.Cos(DegToRad(DirAngle))
                Dim cos2 As Double = 1
                Dim sin As Double = System.Math.Sin(DegToRad(DirAngle))
                Dim Fout As New Vector
                Fout.Resize(Me.Forces.Length)
                ' Forces holds six entries per node in the order Fx, Fy, Fz, Mx, My, Mz. The loop
                ' only walks whole groups, so entries past the last full group of six are not
                ' written.
                For i = 0 To Me.Forces.Length - 6 Step 6
                    Dim Fx As Double = Me.Forces(i)
                    Dim Fy As Double = Me.Forces(i + 1)
                    Dim Fz As Double = Me.Forces(i + 2)
                    Dim Mx As Double = Me.Forces(i + 3)
                    Dim My As Double = Me.Forces(i + 4)
                    Dim Mz As Double = Me.Forces(i + 5)
                    ' Rotates the horizontal X and Z parts about the vertical Y axis, and Y parts
                    ' pass through unchanged. At DirAngle 90, cos is 0 and sin is 1, so Fx = 10
                    ' with Fz = 0 gives an output X of 0 and Z of 10. This matches the "0 Deg = X
                    ' Axis, 90 Deg = Z Axis" note in the combination table.
                    Fout(i) = Fx * cos - Fz * sin
                    Fout(i + 1) = Fy
                    Fout(i + 2) = Fx * sin + Fz * cos
                    ' Moment parts are turned by the same angle as the force parts.
                    Fout(i + 3) = Mx * cos - Mz * sin
                    Fout(i + 4) = My
                    Fout(i + 5) = Mx * sin + Mz * cos
                Next
                Return Fout
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @StartFunction Clone @Desc Returns a copy of the object @Return Object copied
        Public Function Clone() As clsLoadPrimary
            Clone = New clsLoadPrimary
            With Clone
                .Number = Me.Number
                .Desc_Long = Me.Desc_Long
                .Desc_Short = Me.Desc_Short
                .LoadType = Me.LoadType
                .Config = Me.Config
                .Forces = Me.Forces
            End With
        End Function
    End Class
    ''' @EndSection  @EndClass

    ''' @StartClass Primary Load Combination Collection Class @Generate IO @StartSection @SubTitle Primary Load @Parent Loading @Desc Class that Holds Mutiple clsLoadPrimary objects, Controls the Properties and Methods for the primary loads in addition the primary load objects @Child clsLoadPrimary
    Public Class clsLoadPrimary_Collection : Inherits CollectionBase
        Public Sub New()
            MyBase.New()
        End Sub
        ''' @StartFunction Item @Desc Property to return a given Primary Load Combination Object @Return clsLoadPrimary - Load Combination
        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsLoadPrimary
            Get
                ' A negative Index passes this test and List.Item throws. An Index at or past
                ' Count returns Nothing.
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return CType(List.Item(Index), clsLoadPrimary)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        ''' @StartFunction Add @Desc Add a Primary Load Combination Object to the collection
        Public Sub Add(ByVal Number As Integer, ByVal Desc_Long As String, ByVal Desc_Short As String, ByVal LoadType As String, ByVal Forces As Bluebit.MatrixLibrary.Vector, Optional ByVal Config As Valretro_FEA.clsConfig = Nothing)
            Dim LoadPrimary As New clsLoadPrimary
            ' A Nothing Forces is dropped without notice.
            If Not (Forces Is Nothing) Then
                With LoadPrimary : .SetAll(Number, Desc_Long, Desc_Short, LoadType, Config, Forces) : End With
                List.Add(LoadPrimary)
            End If
        End Sub
        ''' @StartFunction Add @Desc Add a Primary Load Combination Object to the collection
        Private Sub Add(ByVal LoadPrimary As clsLoadPrimary)
            ' Clone uses this, so entries with Nothing Forces are left out of a copy.
            If Not (LoadPrimary.Forces Is Nothing) Then
                List.Add(LoadPrimary)
            End If
        End Sub
        ''' @StartFunction Add @Desc Add a Primary Load Combination Object to the collection (Automatically assigns a Number to the Load Combination Object
        Public Sub Add(ByVal Desc_Long As String, ByVal Desc_Short As String, ByVal LoadType As String, ByVal Forces As Bluebit.MatrixLibrary.Vector, Optional ByVal Config As Valretro_FEA.clsConfig = Nothing)
            Dim LoadPrimary As New clsLoadPrimary
            ' The new number is one more than the highest: numbers 1, 2 and 5 give 6, and an empty
            ' collection gives 1. Forces is not checked here, unlike the numbered Add.
            Dim Number As Integer = Max_Load_Num()
            With LoadPrimary : .SetAll(Number + 1, Desc_Long, Desc_Short, LoadType, Config, Forces) : End With
            List.Add(LoadPrimary)
        End Sub
        ''' @StartFunction Find_Vector_Index @Desc Locates the index in the Primary Load Combination Collection for a given Load Type  
        ''' @Param _LoadType Load Type (i.e. Dead, Live, Wind, etc.)
        ''' @Return System.Collections.ArrrayList - Index in the Load Combinaiton Collection for a given Load Type
        Public Function Find_Vector_Index(ByVal _LoadType As String) As System.Collections.ArrayList
            Find_Vector_Index = New System.Collections.ArrayList
            Try
                For i As Integer = 0 To List.Count - 1
                    Dim LoadPrimary As clsLoadPrimary = CType(List(i), clsLoadPrimary)
                    ' The match is exact, with case. All matching positions are returned in
                    ' ascending order, and the list is empty when none match.
                    If LoadPrimary.LoadType = _LoadType Then
                        Find_Vector_Index.Add(i)
                    End If
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @StartFunction Matrix @Desc Returns a Matrix that Combines all the Primary Load Combinations into a matrix
        Public Function Matrix() As Bluebit.MatrixLibrary.Matrix
            Matrix = New Bluebit.MatrixLibrary.Matrix
            Try
                Matrix.Cols = List.Count
                For i As Integer = 0 To List.Count - 1
                    Dim LoadPrimary As clsLoadPrimary = CType(List(i), clsLoadPrimary)
                    Matrix.Rows = LoadPrimary.Forces.Length
                    Matrix.SetColumn(i, LoadPrimary.Forces)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @StartFunction Find_LoadType @Desc Returns the Primary Load Combination Object for a Given Load Type @Return Primary Load Combination Object
        ''' @Param LoadType Load Type (i.e. Dead, Live, Wind, etc.)
        Public Function Find_LoadType(ByVal LoadType As String) As clsLoadPrimary
            Try
                For Each LoadP As clsLoadPrimary In List
                    ' This comparison ignores case. Find_Vector_Index, Find_LoadType_Index and
                    ' Find_LoadType_List compare exactly.
                    If UCase(LoadP.LoadType) = UCase(LoadType) Then
                        Return LoadP
                    End If
                Next
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction

        ''' @StartFunction Find_LoadType_Index @Desc Returns the index of the Primary Load Combination Object for a Given Load Type @Return Index of the Primary Load Combination Object
        ''' @Param LoadType Load Type (i.e. Dead, Live, Wind, etc.)
        Public Function Find_LoadType_Index(ByVal LoadType As String) As Integer
            Try
                For i As Integer = 0 To List.Count - 1
                    Dim LoadPrimary As clsLoadPrimary = CType(List(i), clsLoadPrimary)
                    If LoadPrimary.LoadType = LoadType Then
                        Return i
                    End If
                Next
                ' A miss returns 0, the same value as a match at the first position.
                ' clsLoadFac_Collection.Find_Index returns -1 instead.
                Return 0
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction Find_LoadType_List @Desc Returns an ArrayList of the indices of the Primary Load Combinations for a given Load Type  @Return ArrayList of indices
        ''' @Param LoadType Load Type (i.e. Dead, Live, Wind, etc.)
        Public Function Find_LoadType_List(ByVal LoadType As String) As System.Collections.ArrayList
            Find_LoadType_List = New System.Collections.ArrayList
            Try
                For i As Integer = 0 To List.Count - 1
                    Dim LoadPrimary As clsLoadPrimary = CType(List(i), clsLoadPrimary)
                    If LoadPrimary.LoadType = LoadType Then
                        Find_LoadType_List.Add(i)
                    End If
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction Load_Dead @Desc Returns the First Primary Dead Load @Return Primary Load Combination Object
        Public Function Load_Dead() As clsLoadPrimary
            ' Returns the first match or Nothing, with case ignored. The other Load_ helpers below
            ' work the same way.
            Return Find_LoadType(LoadType_Dead)
        End Function
        ''' @EndFunction
        ''' @StartFunction Load_Live @Desc Returns the First Primary Live Load @Return Primary Load Combination Object
        Public Function Load_Live() As clsLoadPrimary
            Return Find_LoadType(LoadType_Live)
        End Function
        ''' @EndFunction
        ''' @StartFunction Load_Wind @Desc Returns the First Primary Wind Load @Return Primary Load Combination Object
        Public Function Load_Wind() As clsLoadPrimary
            Return Find_LoadType(LoadType_Wind)
        End Function
        ''' @EndFunction
        ''' @StartFunction Load_Operating @Desc Returns the First Primary Operating Load @Return Primary Load Combination Object
        Public Function Load_Operating() As clsLoadPrimary
            Return Find_LoadType(LoadType_Oper)
        End Function
        ''' @EndFunction
        ''' @StartFunction Load_Seismic @Desc Returns the First Primary Seismic Load @Return Primary Load Combination Object
        Public Function Load_Seismic() As clsLoadPrimary
            Return Find_LoadType(LoadType_Seismic)
        End Function
        ''' @EndFunction
        ''' @StartFunction Load_Pretension @Desc Returns the First Primary Pretension Load @Return Primary Load Combination Object
        Public Function Load_Pretension() As clsLoadPrimary
            Return Find_LoadType(LoadType_GuyPretension)
        End Function
        ''' @EndFunction
        ''' @StartFunction Unique_Primary_Loads @Desc Returns an ArrayList of Unique Primary Loads @Return ArrayList of Primary Loads
        Public Function Unique_Primary_Loads() As System.Collections.ArrayList
            Unique_Primary_Loads = New System.Collections.ArrayList
            Try
                For Each Primary As clsLoadPrimary In List
                    ' Collects LoadType strings, not the primary load objects.
                    Arraylist_Add_Unique_Object(Unique_Primary_Loads, Primary.LoadType)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction Generate_Output @Desc Generates the Output for the object @Return clsOutput_Collection @Child ValretroOutput.clsOutput_Collection
        ''' @Param TOC Table of contents
        ''' @Param Units Units (i.e. English, SI or Custom)
        Public Function Generate_Output(ByRef TOC As ValretroOutput.clsTOC_Collection, ByVal Units As String) As ValretroOutput.clsOutput_Collection
            Dim Output As New ValretroOutput.clsOutput_Collection
            Dim vNum As New ArrayList
            Dim vDesc As New ArrayList
            Dim vAbbrev As New ArrayList
            Try
                'Table 
                For i As Integer = 0 To List.Count - 1
                    Dim LoadP As clsLoadPrimary = CType(List(i), clsLoadPrimary)
                    ' The Number column shows the position from 1, not LoadP.Number.
                    vNum.Add(i + 1)
                    vDesc.Add(LoadP.Desc_Long)
                    vAbbrev.Add(LoadP.Desc_Short)
                Next
                Dim LoadSum As New ValretroTables.clsTableData
                With LoadSum
                    .Cols.AddCol("Number", "", ValretroUnits.Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, vNum, "ENGLISH", Units)
                    .Cols.AddCol("Description", "", ValretroUnits.Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, vDesc, "ENGLISH", Units)
                    .Cols.AddCol("Abbreviation", "", ValretroUnits.Unit_String, HorizontalAlignment.Center, HorizontalAlignment.Center, vAbbrev, "ENGLISH", Units)
                    .SetAll("Primary Loads", "Primary Loads", "Abbreviations are used in Load Combinations", 20, 85, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, False, True, True, False, HorizontalAlignment.Center, False)
                End With
                Output.AddBlank() : Output.AddTable(LoadSum, Nothing) : Output.AddBlank()
                Return Output

            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction Max_Load_Num @Desc Function to provide the next Primary Load Combination Number  @Return Next Primary Load Combination Number
        Public Function Max_Load_Num() As Integer
            ' Starts from 0, so numbers of zero or below never count. A collection holding only
            ' negative numbers gives 0.
            Max_Load_Num = 0
            Try
                For i As Integer = 0 To List.Count - 1
                    Dim LoadCombo As clsLoadPrimary = CType(List(i), clsLoadPrimary)
                    If LoadCombo.Number > Max_Load_Num Then
                        Max_Load_Num = LoadCombo.Number
                    End If
                Next
                Return Max_Load_Num
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction ConsoleWriteline @Desc Writes the collection to the Console Window
        Public Sub ConsoleWriteline()
            For i As Integer = 0 To List.Count - 1
                Dim L As clsLoadPrimary = CType(List(i), clsLoadPrimary)
                With L
                    Dim str As String = ""
                    str &= " Number = " & .Number.ToString
                    str &= " Desc_Long = " & .Desc_Long
                    str &= " Desc_Short = " & .Desc_Short
                    str &= " LoadType = " & .LoadType
                    Console.WriteLine(str)
                End With
            Next
        End Sub
        ''' @EndFunction
        ''' @StartFunction Clone @Desc Returns a copy of the object  @Return Object copied
        ''' @Child Primary_Load.clsLoadPrimary_Collection
        Friend Function Clone() As clsLoadPrimary_Collection
            Clone = New clsLoadPrimary_Collection
            For Each Element As clsLoadPrimary In List
                Clone.Add(Element.Clone)
            Next
        End Function
    End Class
    ''' @EndSection  @EndClass

    ''' @StartClass Load Combination Class @Generate IO @StartSection @SubTitle Load Combinations @Parent Loading @Desc Class that Holds the Load Combinations used in analysis @Child clsLoadPrimary_Collection,clsLoadFac_Collection
    Public Class clsLoadCombo
        ''' @GenerateAccess
        Public Property Number As Integer
        ''' @GenerateAccess
        Public Property Desc_Long As String
        ''' @GenerateAccess
        Public Property Desc_Short As String
        ''' @GenerateAccess @Child clsConfig
        Public Property Config As Valretro_FEA.clsConfig
        ''' @GenerateAccess
        Public Property Stress As Boolean
        ''' @GenerateAccess
        Public Property Defl As Boolean
        ''' @GenerateAccess
        Public Property SF As Single
        ''' @GenerateAccess @Child clsLoadFac_Collection
        Public Property Load_Factors As New clsLoadFac_Collection
        ''' @GenerateAccess @Child clsLoadPrimary_Collection
        Public Property PrimaryLoads As New clsLoadPrimary_Collection
        ''' @GenerateSetAll
        Public Sub SetAll(ByVal _Number As Integer, ByVal _Desc_Long As String, ByVal _Desc_Short As String, ByVal _Config As Valretro_FEA.clsConfig, ByVal _Active As Boolean, ByVal _Defl As Boolean, ByVal _SF As Single, ByVal _Load_Factors As clsLoadFac_Collection, ByVal _PrimaryLoads As clsLoadPrimary_Collection)
            ' _Active sets Stress. The file tag ACTIVE holds the same flag.
            Number = _Number : Desc_Long = _Desc_Long : Desc_Short = _Desc_Short : Config = _Config : Stress = _Active : Defl = _Defl : SF = _SF : Load_Factors = _Load_Factors : PrimaryLoads = _PrimaryLoads
        End Sub
        ''' @GenerateSetStandard
        Public Sub SetStandard(ByVal _Desc_Long As String, ByVal _Active As Boolean, ByVal _Defl As Boolean, ByVal _SF As Single, ByVal _Load_Factors As clsLoadFac_Collection)
            Number = _Number : Desc_Long = _Desc_Long : Desc_Short = _Desc_Short : Config = _Config : Stress = _Active : Defl = _Defl : SF = _SF : Load_Factors = _Load_Factors
        End Sub
        ''' @StartFunction LoadVector @Desc Function to return the load vector for the load combination @Return Load vector for the load combination
        Public Function LoadVector() As Bluebit.MatrixLibrary.Vector
            ' The primary forces are added as stored, with no turning to Config.Direction.
            ' LoadMatrix gives the turned form.
            Try
                'Dummy Vector
                Dim LoadVec As New Vector
                ' The first primary load sets the length of the result, so every primary load must
                ' have the same length. An empty PrimaryLoads makes the indexer return Nothing,
                ' and the next line throws.
                Dim LoadP As clsLoadPrimary = PrimaryLoads(0)
                LoadVec.Resize(LoadP.Forces.Length)
                'Step through each primary load and combine into a single vector
                For Each LF As clsLoadFac In Load_Factors
                    ' The lookup ignores case and takes the first primary load of that type. A
                    ' factor with no matching primary load adds nothing. Each factor entry adds
                    ' its own term, so two entries of one type add that load twice.
                    Dim PLoad As clsLoadPrimary = PrimaryLoads.Find_LoadType(LF.LoadType)
                    If Not (PLoad Is Nothing) Then
                        ' Any exception while adding this term is discarded. The term is left out
                        ' and the other terms still sum.
                        Try
                            LoadVec += PLoad.Forces * CDbl(LF.Factor)
                        Catch ex As Exception
                        End Try
                    End If
                Next
                Return LoadVec
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @StartFunction LoadMatrix @Desc Function to return the load Matrix for the load combination @Return Load Matrix for the load combination
        Public Function LoadMatrix() As Bluebit.MatrixLibrary.Matrix
            Dim LoadMat As New Matrix : Dim LoadVector As New Vector
            Try
                'Dummy Vector
                Dim LoadP As clsLoadPrimary = PrimaryLoads(0)
                LoadVector.Resize(LoadP.Forces.Length) : LoadMat.Resize(LoadP.Forces.Length, 1)
                'Step through each primary load and combine into a single vector
                For Each LF As clsLoadFac In Load_Factors
                    ' PLoad is replaced by the lookup result, so a type with no primary load
                    ' leaves it Nothing and its term is skipped.
                    Dim PLoad As New clsLoadPrimary
                    Dim LoadVector2 As New Vector
                    Select Case LF.LoadType
                        ' Only Wind, Seismic and Vortex are turned to Config.Direction. Wind
                        ' Static, Vortex Along and Seismic Vertical are added as stored. Config
                        ' must be set on any combination that uses one of the three, since
                        ' Direction is read from it.
                        Case LoadType_Wind, LoadType_Seismic, LoadType_Vortex
                            PLoad = PrimaryLoads.Find_LoadType(LF.LoadType)
                            If Not PLoad Is Nothing Then LoadVector2 = PLoad.Forces_Dir(Me.Config.Direction)
                        Case Else
                            PLoad = PrimaryLoads.Find_LoadType(LF.LoadType)
                            If Not PLoad Is Nothing Then LoadVector2 = PLoad.Forces
                    End Select
                    If Not PLoad Is Nothing Then
                        Try
                            ' An exception while adding this term is discarded, as in LoadVector.
                            LoadVector += LoadVector2.Clone() * LF.Factor
                        Catch ex As Exception

                        End Try
                    End If
                Next
                ' The result is a single-column matrix that holds the combined vector.
                LoadMat.SetColumn(0, LoadVector)
                Return LoadMat
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction FindLoadType @Desc Function to determine if a given load type is assigned to the load combination with a non-zero factor @Return True/False if given load type is active and nonzero 
        ''' @Param LoadType Load Type (i.e. Dead, Live, Wind, etc.)
        Public Function FindLoadType(ByVal LoadType As String) As Boolean
            Try
                For Each LF As clsLoadFac In Load_Factors
                    ' A zero factor counts as absent. The match is exact, with case.
                    If LF.LoadType = LoadType And LF.Factor <> 0 Then Return True
                Next
                Return False
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        
        ''' @EndFunction
        ''' @StartFunction Clone @Desc Returns a copy of the object @Return Object copied
        Public Function Clone() As clsLoadCombo
            Clone = New clsLoadCombo
            With Clone
                .Number = Me.Number
                .Desc_Long = Me.Desc_Long
                .Desc_Short = Me.Desc_Short
                .Config = Me.Config
                .Stress = Me.Stress
                .Defl = Me.Defl
                .SF = Me.SF
                ' Load factors and primary loads are rebuilt through their own Clone methods. The
                ' primary load copy leaves out entries with Nothing Forces.
                .Load_Factors = Me.Load_Factors.Clone
                .PrimaryLoads = Me.PrimaryLoads.Clone
            End With
        End Function

    End Class
    ''' @EndSection  @EndClass

    ''' @StartClass Load Combination Collection Class @Generate IO @StartSection @SubTitle Load Combinations @Parent Loading @Desc Class that Holds Mutiple clsLoadCombination objects, Controls the Properties and Methods for the load combination in addition the load combo objects @Child clsLoadCombo
    Public Class clsLoadCombo_Collection : Inherits CollectionBase
        ''' @GenerateAccess
        Public Property Automatic As Boolean = True
        ''' @GenerateAccess
        Public Property ASD As Boolean = True
        ''' @StartFunction Item @Desc Functions used to return certain information of a Load Combination @Return clsLoadCombo - Load Combination
        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsLoadCombo
            Get
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return CType(List.Item(Index), clsLoadCombo)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        ''' @EndFunction
        ''' @StartFunction FindCombo @Desc Returns the Load Combination Object for a Given Load Combination Number @Return Load Combination Object
        ''' @Param LoadNum Load Combination Number
        Public Function FindCombo(ByVal LoadNum As Integer) As clsLoadCombo
            For Each lcombo As clsLoadCombo In List
                ' Returns the first combination with that Number, or Nothing. Combinations read by
                ' FileIO all have Number 0.
                If lcombo.Number = LoadNum Then Return lcombo
            Next
            Return Nothing
        End Function
        ''' @EndFunction 

        ''' @GenerateAccess
        Public Property Description As New ArrayList
        ''' @StartFunction Add @Desc Add a Load Combination to the collection
        Public Sub Add(ByVal Desc_Long As String, ByVal Desc_Short As String, ByVal Config As Valretro_FEA.clsConfig, ByVal Active As Boolean, ByVal Defl As Boolean, ByVal SF As Single, ByVal Load_Factors As clsLoadFac_Collection, ByVal PrimaryLoads As clsLoadPrimary_Collection, Optional ByVal Number As Integer = 0)
            Dim LoadCombo As New clsLoadCombo
            ' Number defaults to 0. This Add does not assign numbers the way
            ' clsLoadPrimary_Collection does.
            With LoadCombo : .SetAll(Number, Desc_Long, Desc_Short, Config, Active, Defl, SF, Load_Factors, PrimaryLoads) : End With
            List.Add(LoadCombo)
        End Sub
        ''' @EndFunction
        ''' @StartFunction Add @Desc Add a Load Combination to the collection
        Public Sub Add(ByVal LoadCombo As clsLoadCombo)
            List.Add(LoadCombo)
        End Sub
        ''' @EndFunction
        ''' @StartFunction Add @Desc Add a Load Combination to the collection
        Public Sub Add(ByVal LoadCombos As clsLoadCombo_Collection)
            For Each LC As clsLoadCombo In LoadCombos
                ' The same clsLoadCombo objects are added, so both collections share them, and
                ' changes through one show in the other.
                List.Add(LC)
            Next
        End Sub
        ''' @EndFunction
        ''' @StartFunction AddStandard @Desc Adds a standard load combination without any Primary Loads
        Public Sub AddStandard(ByVal Desc_Long As String, ByVal Active As Boolean, ByVal Defl As Boolean, ByVal SF As Single, ByVal Load_Factors As clsLoadFac_Collection)
            Dim LoadCombo As New clsLoadCombo
            With LoadCombo : .SetStandard(Desc_Long, Active, Defl, SF, Load_Factors) : End With
            List.Add(LoadCombo)
        End Sub
        ''' @EndFunction 
        ''' @StartFunction AddDisclaimer @Desc Used to add a disclimer statement to the notes section of the report
        Public Sub AddDisclaimer()
            ' Each call appends the lines again. They appear as table notes after the fixed notes.
            With Description
                .Add("") : .Add("Disclaimer:")
                .Add("  No direct guidance is provided in the selected standards for the load combinations and/or") : .Add("  Stress factors used in this design.  The designer of the stack must confirm that the ")
                .Add("  parameters used are approrpiate to use in this design.")
            End With
        End Sub
        ''' @EndFunction
        ''' @StartFunction AddGuyorSelf @Desc Adds a guy/self supporting load combinations, only add the Pretenion Load (Guyed Towers) and Hot/Cold Primary Loads when the stack is guyed
        ''' @Param Desc Description of Load Combination
        ''' @Param Stress Utilization
        ''' @Param Defl Deflection
        ''' @Param SF Stress Factor
        ''' @Param LF Load Factor
        ''' @Param IsGuyed
        Public Sub AddGuyorSelf(ByVal Desc As String, ByVal Stress As Boolean, ByVal Defl As Boolean, ByVal SF As Single, ByVal LF As clsLoadFac_Collection, ByVal IsGuyed As Boolean)
            Try
                If IsGuyed Then
                    ' LF is the caller's collection and is changed here. Afterwards it holds
                    ' Thermal Hot 0, Thermal Cold 1 and Guy Pretension 1. Each combination gets
                    ' its own Clone, so the later changes do not reach the Hot combination.
                    LF.Add(LoadType_ThermalHot, 1.0#) : LF.Add(LoadType_GuyPretension, 1.0#)
                    Call Me.AddStandard(Desc & " (Hot)", Stress, Defl, SF, LF.Clone)
                    ' ChgFactor changes only the first entry of a type. If LF already held a
                    ' Thermal Hot entry, Add appended a second one, and that second entry keeps
                    ' its factor of 1 in the Cold combination.
                    LF.ChgFactor(LoadType_ThermalHot, 0) : LF.ChgFactor(LoadType_ThermalCold, 1.0#)
                    Call Me.AddStandard(Desc & " (Cold)", Stress, Defl, SF, LF.Clone)
                Else
                    Call Me.AddStandard(Desc, Stress, Defl, SF, LF.Clone)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction Matrix @Desc Returns a matrix where the columns contain each load combination @Return Bluebit Matrix
        Public Function Matrix() As Bluebit.MatrixLibrary.Matrix
            Matrix = New Bluebit.MatrixLibrary.Matrix
            Try
                Matrix.Cols = List.Count
                For i As Integer = 0 To List.Count - 1
                    Dim LoadCombo As clsLoadCombo = CType(List(i), clsLoadCombo)
                    Dim Column As Vector = LoadCombo.LoadMatrix.ColVector(0)
                    Matrix.Rows = Column.Length
                    Matrix.SetColumn(i, Column)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction Unique_Primary_Loads @Desc Returns an arraylist a unique primary loads or primary loads that exist in each load combination @Return Arraylist of Primary Loads
        Public Function Unique_Primary_Loads() As System.Collections.ArrayList
            Unique_Primary_Loads = New System.Collections.ArrayList
            Try
                'Step through the load combos and their load factors
                For Each LCombo As clsLoadCombo In List
                    For Each LF As clsLoadFac In LCombo.Load_Factors
                        ' Collects LoadType strings from every load factor of every combination,
                        ' including factors of zero.
                        Arraylist_Add_Unique_Object(Unique_Primary_Loads, LF.LoadType)
                    Next
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction FileIO @Desc Routine to Read and Write data in the XML format @Child ValretroFileIO
        ''' @Param	objSR	 Input Stream
        ''' @Param	objSW	 Output Stream
        ''' @Param	readOrWrite	 Read or Write
        Public Sub FileIO(objSR As System.IO.StreamReader, objSW As System.IO.StreamWriter, readOrWrite As String)
            Try
                ' Automatic and ASD sit before the branch because both directions handle them the
                ' same way.
                Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, "LOADCOMBO.AUTOMATIC", Automatic, True)
                Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, "LOADCOMBO.ASD", ASD, True)
                ' The read branch must ask for the same tags in the same order as this write
                ' branch. Each combination stores only Stress, Defl, Desc_Long, SF and the load
                ' factors. Number, Desc_Short, Config and PrimaryLoads are not stored, so
                ' combinations read back have Number 0 and Config Nothing.
                If readOrWrite = "WRITE" Then
                    Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, "LOADCOMBO.NUM", List.Count, 0)
                    For i As Integer = 0 To List.Count - 1
                        Dim LoadCombo As clsLoadCombo = CType(List(i), clsLoadCombo)
                        ' Tags are keyed by list position. The second factor of the first
                        ' combination is stored under "LOADCOMBO." & StrInt(0) & "." & StrInt(1) &
                        ' ".FACTOR".
                        Dim tag As String = "LOADCOMBO." & StrInt(i) & "."
                        Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag & "ACTIVE", LoadCombo.Stress, True)
                        Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag & "DEFLECTION", LoadCombo.Defl, False)
                        Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag & "DESC_LONG", LoadCombo.Desc_Long, "")
                        Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag & "SF", LoadCombo.SF, 1)
                        Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag & "LOAD_FACTORS", LoadCombo.Load_Factors.Count, 0)
                        For j As Integer = 0 To LoadCombo.Load_Factors.Count - 1
                            Dim LF As clsLoadFac = LoadCombo.Load_Factors(j)
                            Dim tag2 As String = tag & StrInt(j) & "."
                            Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag2 & "LOADTYPE", LF.LoadType, True)
                            Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag2 & "FACTOR", LF.Factor, False)
                        Next
                    Next
                Else
                    Dim numitems As Integer = 0
                    ' The list is cleared before reading, so existing combinations are dropped
                    ' even when the file holds none.
                    List.Clear()
                    Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, "LOADCOMBO.NUM", numitems, 0)
                    For i As Integer = 0 To numitems - 1
                        Dim LoadCombo As New clsLoadCombo
                        Dim tag As String = "LOADCOMBO." & StrInt(i) & "."
                        Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag & "ACTIVE", LoadCombo.Stress, True)
                        Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag & "DEFLECTION", LoadCombo.Defl, True)
                        Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag & "DESC_LONG", LoadCombo.Desc_Long, "")
                        Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag & "SF", LoadCombo.SF, 1)
                        Dim nL As Integer = 0
                        Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag & "LOAD_FACTORS", nL, 0)
                        Dim LCollec As New clsLoadFac_Collection
                        For j As Integer = 0 To nL - 1
                            Dim LF As New clsLoadFac
                            Dim tag2 As String = tag & StrInt(j) & "."
                            Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag2 & "LOADTYPE", LF.LoadType, "")
                            Call ValretroFileIO.LineIO(objSR, objSW, readOrWrite, tag2 & "FACTOR", LF.Factor, 0)
                            LCollec.Add(LF)
                        Next
                        LoadCombo.Load_Factors = LCollec
                        List.Add(LoadCombo)
                    Next
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction FileIO_v5295 @Deprecated @Desc Routine to Read and Write data using the older Fortran Syntax
        ''' @Param	filename	 
        ''' @Param	versionnum	 
        Public Sub FileIO_v5295(ByVal filename As String, ByVal versionnum As Integer)
            Dim retval As Short
            Dim scratch As String = ""
            Dim nLdCombos As Integer = 0
            Dim ManualLoadGen As Boolean = False
            Dim ASDFactoring As Boolean = True
            Dim f As Integer = FreeFile()
            Try
                FileOpen(f, filename, OpenMode.Input)
                Seek(f, 1)
                findkeyword(f, "combinations", retval)
                If retval <> 99 Then
                    ' Files older than 5112 hold no stored combinations. Both flags are forced
                    ' True and nothing more is read.
                    If versionnum < 5112 Then
                        Automatic = True : ASD = True
                    Else
                        ' Reading is positional. The order is: combination count, ASD flag, manual
                        ' flag, then for each combination the stress flag, a second field, the
                        ' description, the stress factor and the load factors. These Input calls
                        ' must keep that order.
                        Input(f, nLdCombos)
                        Input(f, ASDFactoring)
                        Input(f, ManualLoadGen)
                        ' With automatic generation, the count and flags are consumed but no
                        ' combinations are read, and Automatic and ASD keep their current values.
                        If ManualLoadGen Then
                            Automatic = False
                            ASD = ASDFactoring
                            ' Combinations are appended. The list is not cleared first, unlike
                            ' FileIO.
                            For i = 1 To nLdCombos
                                Dim LdCombo As New clsLoadCombo
                                Dim LdType As String = ""
                                With LdCombo
                                    Input(f, .Stress)
                                    Input(f, LdType)
                                    'checks for data error from version 5.21 release
                                    If LdType.Contains("##ERROR").ToString().ToUpper().Trim() Then
                                        Dim newDescOrDeflAry As String() = LdType.Split("#")
                                        Automatic = True
                                        'assign default for desc and deflection
                                        If newDescOrDeflAry.Count > 1 Then
                                            .Defl = System.Convert.ToBoolean(newDescOrDeflAry(1))
                                        Else
                                            .Defl = False
                                        End If
                                        .Desc_Long = "#ERROR 448#"
                                    Else
                                        ' Outside the error case the second field is read and
                                        ' discarded, so Defl stays False.
                                        Input(f, .Desc_Long)
                                    End If
                                    'reads in the stresss factors and translates them to load factors
                                    If versionnum <= 5194 Then
                                        Dim val As String = ""
                                        Input(f, val)
                                        .SF = StrVal(val)
                                    Else 'read as a float
                                        Input(f, .SF)
                                    End If

                                    Dim Dead, Live, Operating, HT, Wind, Pressure, Seismic, Vortex As Double
                                    Dim Temp1 As Double
                                    Dim GuyPT As Double
                                    ' The file order puts Pressure before Wind. Changing the order
                                    ' of these reads shifts every later factor.
                                    Input(f, Dead) : Input(f, Live) : Input(f, Operating) : Input(f, HT) : Input(f, Pressure) : Input(f, Wind) : Input(f, Seismic) : Input(f, Vortex) : Input(f, GuyPT)
                                    ' This branch is only reached with versionnum at least 5112,
                                    ' so the cold factor is always read here.
                                    If versionnum >= 5112 Then
                                        Input(f, Temp1)
                                    End If
                                    ' Zero factors are not added, so a type missing from
                                    ' Load_Factors means zero. Get_Factor returns 0 in both cases.
                                    If Dead <> 0 Then .Load_Factors.Add(LoadType_Dead, Dead)
                                    If Live <> 0 Then .Load_Factors.Add(LoadType_Live, Live)
                                    If Operating <> 0 Then .Load_Factors.Add(LoadType_Oper, Operating)
                                    If HT <> 0 Then .Load_Factors.Add(LoadType_ThermalHot, HT)
                                    If Temp1 <> 0 Then .Load_Factors.Add(LoadType_ThermalCold, Temp1)
                                    If Pressure <> 0 Then .Load_Factors.Add(LoadType_Pressure, Pressure)
                                    If Wind <> 0 Then .Load_Factors.Add(LoadType_Wind, Wind)
                                    If Seismic <> 0 Then .Load_Factors.Add(LoadType_Seismic, Seismic)
                                    If Vortex <> 0 Then .Load_Factors.Add(LoadType_Vortex, Vortex)
                                    If GuyPT <> 0 Then .Load_Factors.Add(LoadType_GuyPretension, GuyPT)
                                End With
                                List.Add(LdCombo)
                            Next
                        End If
                    End If
                End If
                FileClose(f)
                Exit Sub
            Catch ex As Exception
                FileClose(f)
                Throw ex
            End Try
        End Sub

        ''' @EndFunction
        ''' @StartFunction findkeyword @Desc Finds the location of the start of the keyword
        ''' @Param index File number
        ''' @Param keyword keyword to find
        ''' @Param retval Returns 99 when the keyword is not found (Optional)
        Public Sub findkeyword(ByRef index As Short, ByRef keyword$, Optional ByRef retval As Short = 0)
            ' Searches forward from the current file position. It looks for a line whose first
            ' non-blank character is "=", followed by the keyword, compared without case or
            ' surrounding blanks. On a match the file is left just after that line, so the next
            ' Input reads the keyword's data. The Static locals keep values between calls, but
            ' each is rewritten before it is read.
            Static strname$, value$, code$, scratch$
            Static leng As Short
            Try
                ' retval is reset on each call, so 99 only reports the current search. Reaching
                ' end of file without a match sets 99. A call made when already at end of file
                ' throws from LineInput instead.
                retval = 0
NextLine:
                value$ = LineInput(index)
                strname$ = StripQuotesEnds(value$)
                code$ = Left(LTrim(strname$), 1)
                If code$ = "=" Then
                    strname$ = RTrim(LTrim(Right(strname$, Len(strname$) - 1)))
                    leng = Len(strname$)
                    ' leng is the full length, so scratch is the whole trimmed name.
                    scratch$ = Right(strname$, leng)
                    If UCase(Trim(scratch.ToCharArray)) = UCase(Trim(keyword.ToCharArray)) Then
                        Exit Sub
                    End If
                End If
                If Not EOF(index) Then GoTo NextLine
                If EOF(index) Then retval = 99
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction Generate_Output @Desc Generates the Output for the object @Return clsOutput_Collection
        ''' @Param PrimaryLoads Primary Load Combinations
        ''' @Param IsPressure Internal Pressure or not 
        ''' @Param TOC - Table of Contents
        ''' @Param Units Units (i.e. English, SI, Custom)
        Public Function Generate_Output(ByVal PrimaryLoads As Valretro_Loading.clsLoadPrimary_Collection, ByVal IsPressure As Boolean, ByRef TOC As ValretroOutput.clsTOC_Collection, ByVal Units As String) As ValretroOutput.clsOutput_Collection
            Try
                Dim Output As New ValretroOutput.clsOutput_Collection
                Dim vNum, vDesc, vConfig, vDir, vSF, vStress, vDefl As New ArrayList
                Dim LdSum As ValretroTables.clsTableData
                Dim vPload, vPloadAbbrev As New ArrayList
                Dim vDataLoads As New List(Of ArrayList)
                'Add the Primary Loads to the tables
                For i = 0 To PrimaryLoads.Count - 1
                    Dim LP As clsLoadPrimary = PrimaryLoads(i)
                    vPload.Add(LP.LoadType) : vPloadAbbrev.Add(LP.Desc_Short) : vDataLoads.Add(New ArrayList)
                Next
                If IsPressure = True Then
                    vPload.Add(LoadType_Pressure) : vPloadAbbrev.Add("P") : vDataLoads.Add(New ArrayList)
                End If
                For i As Integer = 0 To List.Count - 1
                    Dim LdCombo As clsLoadCombo = CType(List(i), clsLoadCombo)
                    ' Combinations are numbered after the primary loads: with 3 primary loads, the
                    ' first combination shows as 4. The number is the list position, not
                    ' LoadCombo.Number.
                    vNum.Add(PrimaryLoads.Count + i + 1)
                    ' Long descriptions are cut to 30 characters for the table.
                    vDesc.Add(Microsoft.VisualBasic.Left(LdCombo.Desc_Long, 30))
                    vConfig.Add(LdCombo.Config)
                    ' Every combination needs a Config here, since Direction is read from it.
                    vDir.Add(LdCombo.Config.Direction)
                    vSF.Add(LdCombo.SF)
                    If LdCombo.Stress = True Then vStress.Add("X") Else vStress.Add(" ")
                    If LdCombo.Defl = True Then vDefl.Add("X") Else vDefl.Add(" ")
                    For ldtype As Integer = 0 To vPload.Count - 1
                        ' Find_Index ignores case and takes the first entry. A missing type and a
                        ' zero factor both give a blank cell. Format "0.0##" keeps one to three
                        ' decimals: 1 becomes "1.0", 1.25 stays "1.25" and 0.1234 becomes "0.123".
                        Dim index As Integer = LdCombo.Load_Factors.Find_Index(vPload(ldtype))
                        If index >= 0 Then
                            Dim LF As clsLoadFac = LdCombo.Load_Factors(index)
                            If LF.Factor <> 0 Then
                                vDataLoads(ldtype).Add(Format(LF.Factor, "0.0##"))
                            Else
                                vDataLoads(ldtype).Add("")
                            End If
                        Else
                            vDataLoads(ldtype).Add("")
                        End If
                    Next
                Next

                LdSum = New ValretroTables.clsTableData
                With LdSum
                    .Cols.AddCol("Num", "", ValretroUnits.Unit_Integer, HorizontalAlignment.Center, HorizontalAlignment.Center, vNum, "ENGLISH", Units)
                    .Cols.AddCol("Description", "", ValretroUnits.Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, vDesc, "ENGLISH", Units)
                    .Cols.AddCol("S", "", ValretroUnits.Unit_String, HorizontalAlignment.Center, HorizontalAlignment.Center, vStress, "ENGLISH", "ENGLISH")
                    .Cols.AddCol("D", "", ValretroUnits.Unit_String, HorizontalAlignment.Center, HorizontalAlignment.Center, vDefl, "ENGLISH", "ENGLISH")
                    .Cols.AddCol("FS", "", ValretroUnits.Unit_None3, HorizontalAlignment.Center, HorizontalAlignment.Center, vSF, "ENGLISH", Units)
                    .Cols.AddCol("Dir", "", ValretroUnits.Unit_Deg0, HorizontalAlignment.Right, HorizontalAlignment.Center, vDir, "ENGLISH", Units)
                    For ldtype As Integer = 0 To vPload.Count - 1
                        .Cols.AddCol(vPloadAbbrev(ldtype), "", ValretroUnits.Unit_None3, HorizontalAlignment.Right, HorizontalAlignment.Center, vDataLoads(ldtype), "ENGLISH", Units)
                    Next
                    .SetAll("Load Combinations", "Load Combinations", "Column Abbreviations can be found in the Primary Load Table", 4, 87, ValretroGeneral.Font_Normal, ValretroGeneral.Font_Normal, True, False, True, True, False, HorizontalAlignment.Center, False)
                    If Automatic = False Then
                        .AddNote("** These load combinations were manually entered by the user. **")
                    End If
                    .AddNote("FS:  Factor of Safety used in Conjunction with the Stress Code which has been selected.")
                    .AddNote("Dir: Direction of Lateral Loads (WInd/Seismic/Vortex), 0 Deg = X Axis, 90 Deg = Z Axis")
                    .AddNote("P:   Internal Pressure (Doesn't produce support loads only used for stack tensile stress)")
                    .AddNote("S:   Include in Stress Analysis                         D:  Calculate Deflections ")
                    ' Description lines, such as the disclaimer, go after the fixed notes.
                    If Not Description Is Nothing Then
                        For i As Integer = 0 To Description.Count - 1
                            .AddNote(Description(i))
                        Next
                    End If
                End With
                Output.AddTable(LdSum, Nothing) : Return Output
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction Clone @Desc Returns a copy of the object  @Return Object copied
        Public Function Clone() As clsLoadCombo_Collection
            Clone = New clsLoadCombo_Collection
            With Clone
                For Each Element As clsLoadCombo In List
                    .Add(Element.Clone)
                Next
                .Automatic = Automatic
                .ASD = ASD
                ' Description refers to the same ArrayList, so AddDisclaimer on either collection
                ' shows in both. The combinations themselves are cloned.
                .Description = Description
            End With
        End Function
    End Class
    ''' @EndSection  @EndClass


    ''' @StartClass Load Factor Class @Generate IO @StartSection @SubTitle Load Factors @Parent Loading @Desc Class that holds the Load Factors used to generate load combinations @Child clsLoadFac_Collection
    Public Class clsLoadFac
        ''' @GenerateAccess
        Public Property LoadType As String
        ''' @GenerateAccess
        Public Property Factor As Single

        ''' @GenerateSetAll
        Public Sub SetAll(ByVal _Load As String, ByVal _Factor As Single)
            LoadType = _Load : Factor = _Factor
        End Sub
        ''' @StartFunction Clone @Desc Returns a copy of the object   @Return Object copied
        Public Function Clone() As clsLoadFac
            Clone = New clsLoadFac
            With Clone : .LoadType = LoadType : .Factor = Factor : End With
        End Function
        ''' @StartFunction Load_Type_Abbreviation @Desc Creates the load type abbreviation for a given load type, i.e. Operating = O @Return Load Type Abbreviation
        Public Function Load_Type_Abbreviation() As String
            ' Matches the load type constants exactly, with case. An unknown type gives Nothing,
            ' which Combo_String renders as an empty abbreviation. These abbreviations are
            ' separate from the Desc_Short used as table headings.
            Select Case LoadType
                Case LoadType_Dead : Return "D"
                Case LoadType_Live : Return "L"
                Case LoadType_Oper : Return "O"
                Case LoadType_ThermalCold : Return "TC"
                Case LoadType_ThermalHot : Return "TH"
                Case LoadType_Wind : Return "W"
                Case LoadType_WindStatic : Return "WS"
                Case LoadType_Seismic : Return "S"
                Case LoadType_SeismicVer : Return "SV"
                Case LoadType_Vortex : Return "V"
                Case LoadType_VortexAlong : Return "VA"
                Case LoadType_VortexFat : Return "VF"
                Case LoadType_GuyPretension : Return "PT"
                Case LoadType_Pressure : Return "P"
                Case LoadType_Impact : Return "I"
                Case Else : Return Nothing
            End Select
        End Function
        ''' @EndFunction
    End Class
    ''' @EndSection  @EndClass

    ''' @StartClass Load Factor Collection Class @Generate IO @StartSection @SubTitle Load Factors @Parent Loading @Desc Class that Holds Mutiple clsLdcase objects, Controls the Properties and Methods for the load factor collection in addition the load factor objects @Child clsLoadFac
    Public Class clsLoadFac_Collection : Inherits CollectionBase
        Public Sub New()
            MyBase.New()
        End Sub
        ''' @StartFunction Item @Desc Property to return a given loadcase @Return clsLdcase - Load factor object
        Default Public ReadOnly Property Item(ByVal Index As Integer) As clsLoadFac
            Get
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return CType(List.Item(Index), clsLoadFac)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        ''' @EndFunction
        ''' @StartFunction Add @Desc Add a load factor to the collection
        Public Sub Add(ByVal Load As String, ByVal Factor As Single)
            Dim LF As New clsLoadFac
            With LF : .SetAll(Load, Factor) : End With
            ' There is no duplicate check, so a type can appear more than once. Lookups then use
            ' the first entry.
            List.Add(LF)
        End Sub
        ''' @EndFunction
        ''' @StartFunction AddDead @Desc Function to add a dead load factor to the collection
        ''' @Param Factor Factor to use for the Dead Load
        Public Sub AddDead(ByVal Factor As Single)
            Try
                Add(LoadType_Dead, Factor)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @AddLive @Desc Function to add a live load factor to the collection
        ''' @StartFunction AddLive
        ''' @Param Factor Factor to use for the Live Load
        Public Sub AddLive(ByVal Factor As Single)
            Try
                Add(LoadType_Live, Factor)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @AddWind @Desc Function to add a Wind Load factor to the collection
        ''' @StartFunction AddWind
        ''' @Param Factor Factor to use for the Wind load
        Public Sub AddWind(ByVal Factor As Single)
            Try
                Add(LoadType_Wind, Factor)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @StartFunction AddWindStatic @Desc Function to add a Static Wind Load factor to the collection
        ''' @Param Factor Factor to use for the Static Wind load
        Public Sub AddWindStatic(ByVal Factor As Single)
            Try
                Add(LoadType_WindStatic, Factor)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction AddSeismic @Desc Function to add a Seismic Load factor to the collection
        ''' @Param Factor Factor to use for the Seismic load
        Public Sub AddSeismic(ByVal Factor As Single)
            Try
                Add(LoadType_Seismic, Factor)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction AddSeismicVer @Desc Function to add a Vertical Seismic Load factor to the collection
        ''' @Param Factor Factor to use for the Vertical Seismic load
        Public Sub AddSeismicVer(ByVal Factor As Single)
            Try
                Add(LoadType_SeismicVer, Factor)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction AddOper @Desc Function to add a Operating Load factor to the collection
        ''' @Param Factor Factor to use for the Operating Load
        Public Sub AddOper(ByVal Factor As Single)
            Try
                Add(LoadType_Oper, Factor)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction AddHot @Desc Function to add a Hot Load factor to the collection
        ''' @Param Factor Factor to use for the Hot Load
        Public Sub AddHot(ByVal Factor As Single)
            Try
                Add(LoadType_ThermalHot, Factor)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction AddCold @Desc Function to add a Cold Load factor to the collection
        ''' @Param Factor Factor to use for the Cold Load
        Public Sub AddCold(ByVal Factor As Single)
            Try
                Add(LoadType_ThermalCold, Factor)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction AddVortex @Desc Function to add a Vortex Load factor to the collection
        ''' @Param Factor Factor to use for the Vortex Load
        Public Sub AddVortex(ByVal Factor As Single)
            Try
                Add(LoadType_Vortex, Factor)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction AddGuyPT @Desc Function to add a Guy Pretension Load factor to the collection
        ''' @Param Factor Factor to use for the Guy Pretension Load
        Public Sub AddGuyPT(ByVal Factor As Single)
            Try
                Add(LoadType_GuyPretension, Factor)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction AddAll @Desc Function to add a all of the load factors to the collection
        Public Sub AddAll(ByVal Dead As Single, ByVal Live As Single, ByVal Wind As Single, ByVal Seismic As Single, ByVal Oper As Single, ByVal Hot As Single, ByVal Cold As Single, ByVal GuyPT As Single)
            Try
                ' Zero factors are skipped. Entries are added in this fixed order, whatever the
                ' argument order.
                If Dead <> 0 Then AddDead(Dead)
                If Live <> 0 Then AddLive(Live)
                If Wind <> 0 Then AddWind(Wind)
                If Seismic <> 0 Then AddSeismic(Seismic)
                If Oper <> 0 Then AddOper(Oper)
                If Hot <> 0 Then AddHot(Hot)
                If Cold <> 0 Then AddCold(Cold)
                If GuyPT <> 0 Then AddGuyPT(GuyPT)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction Add @Desc Add a load factor to the collection
        Public Sub Add(ByVal LoadFac As clsLoadFac)
            List.Add(LoadFac)
        End Sub
        ''' @EndFunction

        ''' @StartFunction ChgFactor @Desc If a load has already been added, the factor is changed
        ''' @Param LoadType Load Type (i.e. Dead, Live, Wind, etc.)
        ''' @Param Factor Load Factor
        Public Sub ChgFactor(ByVal LoadType As String, ByVal Factor As Double)
            Try
                For Each LF As clsLoadFac In List
                    If LF.LoadType = LoadType Then
                        ' Only the first entry of that type is changed, and the Double factor is
                        ' narrowed to Single. When no entry of the type exists, a new one is
                        ' added.
                        LF.Factor = Factor
                        Exit Sub
                    End If
                Next
                Add(LoadType, Factor)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' @EndFunction
        ''' @StartFunction Get_Factor @Desc Get_Factor Returns the factor assigned to a given load type
        ''' @Param LoadType Load Type (i.e. Dead, Live, Wind, etc.)
        ''' @Return Factor
        Public Function Get_Factor(ByVal LoadType As String) As Single
            Try
                For Each LF As clsLoadFac In List
                    If MatchStr(LF.LoadType, LoadType) Then
                        Return LF.Factor
                    End If
                Next
                ' A missing type and a zero factor both return 0.
                Return 0
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction List_LoadType @Desc List_LoadType Returns an arraylist of the load types or primary loads in the load combination
        ''' @Return Arraylist of load types in load combination
        Public Function List_LoadType() As ArrayList
            List_LoadType = New ArrayList
            Try
                For i = 0 To List.Count - 1
                    Dim LF As clsLoadFac = CType(List(i), clsLoadFac)
                    List_LoadType.Add(LF.LoadType)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction List_Factor @Desc List of factor Returns an arraylist of the factors in the load combination
        ''' @Return Arraylist of factors in load combination
        Public Function List_Factor() As ArrayList
            List_Factor = New ArrayList
            Try
                For i = 0 To List.Count - 1
                    Dim LF As clsLoadFac = CType(List(i), clsLoadFac)
                    List_Factor.Add(LF.Factor)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction Find_Index @Desc Function to find the index for the load factor in the collection for a given load type
        ''' @Param LoadType Load Type (i.e. Dead, Live, Wind, etc.)
        ''' @Return Index of Load Factor in the collection
        Public Function Find_Index(ByVal LoadType As String) As Integer
            Try
                For i = 0 To List.Count - 1
                    Dim LF As clsLoadFac = CType(List(i), clsLoadFac)
                    If UCase(LF.LoadType) = UCase(LoadType) Then
                        Return i
                    End If
                Next
                ' Returns -1 on a miss. The match ignores case.
                Return -1
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction Clone @Desc Returns a copy of the object  @Return Object copied
        ''' @Child LoadFac.clsLoadFac_Collection
        Public Function Clone() As clsLoadFac_Collection
            Clone = New clsLoadFac_Collection
            Try
                ' Copies are built from LoadType and Factor only. Any exception ends the copy
                ' quietly, and the entries copied so far are returned.
                For i As Integer = 0 To List.Count - 1
                    Dim LF As clsLoadFac = CType(List(i), clsLoadFac)
                    Dim type As String = LF.LoadType
                    Dim fac As Single = LF.Factor
                    Clone.Add(type, fac)
                Next
            Catch
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction ConsoleWriteline @Desc Writes the collection to the Console Window
        Public Sub ConsoleWriteline()
            For Each Element As clsLoadFac In List
                With Element
                    Dim str As String = ""
                    str &= " Load = " & .LoadType
                    str &= " Factor = " & .Factor.ToString
                    Console.WriteLine(str)
                End With
            Next
        End Sub
        ''' @EndFunction
        ''' @StartFunction Combo_String @Desc Combo_String Generates a string of the load factors
        ''' @Param Prefix Starting part of string 'i.e. "1.0*D"
        ''' @Return String of load combo
        Public Function Combo_String(ByVal Prefix As String) As String
            ' With an empty Prefix, factors D 1.0 and W 0.6 give "1.0*D+0.6*W". A "+" goes before
            ' each term once the string is not empty.
            Combo_String = Prefix
            Try
                For Each LF As clsLoadFac In List
                    Dim strf As String = Format(LF.Factor, "0.0##")
                    If Combo_String <> "" Then Combo_String &= "+"
                    Combo_String &= strf & "*" & LF.Load_Type_Abbreviation
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' @EndFunction
        ''' @StartFunction Remove_Redundant_Entries @Desc  Goes thru and removes redundant entries in collection
        Public Sub Remove_Redundant_Entries()
            Dim tempColl As New clsLoadFac_Collection
            ' Keeps the first entry of each LoadType, compared exactly, in the original order.
            ' Later duplicates are dropped whatever their factor: D 1.0, W 0.6, D 1.2 becomes D
            ' 1.0, W 0.6.
            For Each LF1 As clsLoadFac In List
                If tempColl.Count > 0 Then
                    Dim fnd As Boolean = False
                    For Each LF2 As clsLoadFac In tempColl
                        If LF2.LoadType = LF1.LoadType Then fnd = True
                    Next
                    If fnd = False Then 'if not in the collection add it 
                        tempColl.Add(LF1.Clone)
                    End If
                Else 'if collection is empty add it
                    tempColl.Add(LF1.Clone)
                End If
            Next
            ' The kept entries are clones, so references held to the old entries no longer point
            ' into this collection.
            List.Clear()
            'rebuilds list 
            For Each LFac As clsLoadFac In tempColl
                Add(LFac)
            Next
        End Sub
        ''' @EndFunction
    End Class
    ''' @EndSection  @EndClass

    ''' @EndGroup

End Module
