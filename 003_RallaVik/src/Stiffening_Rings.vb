' Models the stiffening rings of a stack riser and turns them into section properties, spacings,
' weights and report tables. clsStiffener describes one ring shape (flat bar, rolled section or
' custom rectangles) and lists every elevation where that ring occurs. clsStiffener_Collection
' holds the stiffeners the user enters, saves and loads them as keyed values through LineIO, reads
' an older keyword text format, and prints the input tables. clsRiserStiffeningRing places one
' stiffener at one elevation with the local shell OD and thickness, and from these it computes the
' effective shell width and the combined rectangle section.
' clsRiserStiffeningRing_Collection.Setup gathers user stiffeners, flanges, guy lug rings and
' baseplate plates into one list sorted from top to bottom. The Ls, spacing, output and weight
' routines all depend on that sorted order.
Imports RallaVik.Module_Rectangle
Imports System.ComponentModel
Imports System.Windows.Forms

Public Module Stiffening_Rings
    ''' <summary>
    ''' Ring_Type values stored in clsRiserStiffeningRing.Ring_Type. Stiff_Ring_Desc in the riser
    ''' collection picks its label by matching these exact strings, and Wt_COG weighs only rings
    ''' whose type is Ring_Type_StiffRing.
    ''' </summary>
    Public Const Ring_Type_StiffRing As String = "Stiff Ring"
    Public Const Ring_Type_Baseplate As String = "Baseplate"
    Public Const Ring_Type_Cone As String = "Conical Transition"
    Public Const Ring_Type_Flange As String = "Flange"
    Public Const Ring_Type_GuyLug As String = "Guy Wire Ring"

    ''' <summary>
    ''' One stiffener definition. Shape selects where the geometry comes from: "FLAT" uses
    ''' Flat_Depth and Flat_Thk, "CUSTOM" uses the Custom rectangles, and any other shape is looked
    ''' up by Country and Size in the structural shape tables (see Setup_Rectangles in
    ''' clsRiserStiffeningRing). The same definition may sit at several elevations, and each one
    ''' becomes its own riser ring in Setup.
    ''' </summary>
    Public Class clsStiffener
        Public Property Country As String
        Public Property Shape As String
        Public Property Size As String
        Public Property Config As String
        Public Property Material As String
        Public Property Flat_Depth As Double
        Public Property Flat_Thk As Double
        ''' <summary>
        ''' Boxed Double values, one per elevation of this ring. A SetAll call without the optional
        ''' argument leaves this Nothing. Elevation_Add, the full write in FileIO and
        ''' Generate_Output replace Nothing with an empty list. Sort_Rings, Elev_Exists,
        ''' Find_Stiffener_Number and the extract branch of FileIO read Count directly.
        ''' </summary>
        Public Property Elevations As New ArrayList
        Public Property Number As Integer
        ''' <summary>
        ''' When True, Calc_Shell_Width ignores the code formulas and splits
        ''' Shell_Width_Override_Value evenly above and below the ring.
        ''' </summary>
        Public Property Shell_Width_Override As Boolean
        Public Property Shell_Width_Override_Value As Double
        Public Property Orientations As New ArrayList
        Public Property InsideOfTheStack As Boolean
        ''' <summary>
        ''' Rectangles for a CUSTOM shape. Several SetAll overloads set this to Nothing, which is
        ''' why Clone and the FileIO writer check it before use. The CUSTOM branch of
        ''' Setup_Rectangles calls Custom.Clone without a check, so a CUSTOM stiffener must carry a
        ''' collection.
        ''' </summary>
        Public Custom As New clsRectangle_Collection
        ''' <summary>
        ''' Per-ring entity-change records. FileIO saves and loads them after the whole ring block,
        ''' under a key ending in _ENTITYCHG_.
        ''' </summary>
        Public chg_Viewport As New clsEntityChange_Collection

        ''' <summary>
        ''' Copies the scalar fields. Elevations, Orientations and chg_Viewport are assigned by
        ''' reference, so the clone shares those objects with this stiffener, and editing one list
        ''' shows in both. Custom instead receives the result of Custom.Clone. If this stiffener's
        ''' Custom is Nothing, an empty collection is first stored on this instance, so the source
        ''' object changes as well.
        ''' </summary>
        Public Function Clone() As clsStiffener
            Dim NewObj As New clsStiffener
            With NewObj
                .Country = Country
                .Shape = Shape
                .Size = Size
                .Config = Config
                .Material = Material
                .Flat_Depth = Flat_Depth
                .Flat_Thk = Flat_Thk
                .Elevations = Elevations
                .Orientations = Orientations
                .Number = Number
                .Shell_Width_Override = Shell_Width_Override
                .Shell_Width_Override_Value = Shell_Width_Override_Value
                If Custom Is Nothing Then Custom = New Module_Rectangle.clsRectangle_Collection
                .Custom = Custom.Clone
                .chg_Viewport = chg_Viewport
                .InsideOfTheStack = InsideOfTheStack
            End With
            Clone = NewObj
        End Function
        ''' <summary>
        ''' Sets a rolled-section stiffener from its catalogue description. Flat_Depth and Flat_Thk
        ''' are reset to 0 and Custom to Nothing, so a reused stiffener keeps no flat or custom
        ''' geometry from before. Elevations takes the argument as given, which is Nothing when it
        ''' is omitted. Number and Orientations are not touched.
        ''' </summary>
        Public Sub SetAll(ByVal _Country As String, ByVal _Shape As String, ByVal _Config As String,
                        ByVal _Size As String, ByVal _Material As String,
                           Optional ByVal _Elevations As ArrayList = Nothing,
                           Optional ByVal _Shell_Width_Override As Boolean = False,
                           Optional ByVal _Shell_Width_Override_Value As Double = 0,
                           Optional ByVal _InsideOfTheStack As Boolean = False)
            Country = _Country
            Shape = _Shape
            Config = _Config
            Size = _Size
            Material = _Material
            InsideOfTheStack = _InsideOfTheStack
            Flat_Depth = 0
            Flat_Thk = 0
            Elevations = _Elevations
            Custom = Nothing
            Shell_Width_Override = _Shell_Width_Override
            Shell_Width_Override_Value = _Shell_Width_Override_Value
        End Sub
        ''' <summary>
        ''' Sets a flat bar from depth and thickness. Shape is forced to "FLAT", so Stiff_Ring_Desc,
        ''' Size_Desc and Setup_Rectangles take their flat branch. Size is left as it was. Setup
        ''' uses this overload for flanges, double guy lug plates and baseplate plates, passing only
        ''' depth, thickness and material.
        ''' </summary>
        Public Sub SetAll(ByVal _Flat_Depth As Double, ByVal _Flat_Thk As Double,
                       ByVal _Material As String,
                          Optional ByVal _Elevations As ArrayList = Nothing,
                          Optional ByVal _Shell_Width_Override As Boolean = False,
                          Optional ByVal _Shell_Width_Override_Value As Double = 0,
                          Optional ByVal _InsideOfTheStack As Boolean = False)
            Material = _Material
            Flat_Depth = _Flat_Depth
            Flat_Thk = _Flat_Thk
            Elevations = _Elevations
            Country = "American"        'set for old code
            Shape = "FLAT"              'set for old code
            Config = "Not Applicable"   'set for old code
            Custom = Nothing
            InsideOfTheStack = _InsideOfTheStack
            Shell_Width_Override = _Shell_Width_Override
            Shell_Width_Override_Value = _Shell_Width_Override_Value
        End Sub
        ''' <summary>
        ''' Sets every descriptive field at once. The optional Custom collection is stored by
        ''' reference, not copied.
        ''' </summary>
        Public Sub SetAll(ByVal _Country As String, ByVal _Shape As String, ByVal _Config As String,
                          ByVal _Size As String, ByVal _Material As String,
                          ByVal _Flat_Depth As Double, ByVal _Flat_Thk As Double,
                          Optional ByVal _Elevations As ArrayList = Nothing,
                          Optional ByVal _Custom As clsRectangle_Collection = Nothing,
                          Optional ByVal _Shell_Width_Override As Boolean = False,
                          Optional ByVal _Shell_Width_Override_Value As Double = 0,
                          Optional ByVal _InsideOfTheStack As Boolean = False)
            Country = _Country
            Shape = _Shape
            Config = _Config
            Size = _Size
            Material = _Material
            Flat_Depth = _Flat_Depth
            Flat_Thk = _Flat_Thk
            InsideOfTheStack = _InsideOfTheStack
            Elevations = _Elevations
            Custom = _Custom
            Shell_Width_Override = _Shell_Width_Override
            Shell_Width_Override_Value = _Shell_Width_Override_Value
        End Sub
        ''' <summary>
        ''' Makes a CUSTOM stiffener from a rectangle collection. Only the identity strings, Custom
        ''' and the override/inside flags are set. Material, Size, Flat_Depth, Flat_Thk and
        ''' Elevations keep their earlier values, which on a new instance are the constructor
        ''' defaults. The single guy lug branch of Setup builds its band-and-ring section through
        ''' this overload.
        ''' </summary>
        Public Sub SetAll(ByVal _Custom As clsRectangle_Collection,
                          Optional ByVal _Shell_Width_Override As Boolean = False,
                          Optional ByVal _Shell_Width_Override_Value As Double = 0,
                          Optional ByVal _InsideOfTheStack As Boolean = False)
            Country = "American"        'set for old code
            Shape = "CUSTOM"            'set for old code
            Config = "Not Applicable"   'set for old code
            Custom = _Custom
            Shell_Width_Override = _Shell_Width_Override
            Shell_Width_Override_Value = _Shell_Width_Override_Value
            InsideOfTheStack = _InsideOfTheStack
        End Sub
        ''' <summary>
        ''' These defaults are the same values FileIO passes as the default arguments to LineIO for
        ''' the matching fields.
        ''' </summary>
        Public Sub New()
            Country = "American"
            Shape = "FLAT"
            Size = ""
            Config = "Not Applicable"
            Material = "A-36"
            Flat_Depth = 3
            Flat_Thk = 0.5
            InsideOfTheStack = False
        End Sub
        ''' <summary>
        ''' Stores the caller's list itself, so later changes the caller makes to that list reach
        ''' this stiffener.
        ''' </summary>
        Public Sub Elevations_Set(ByVal _Elevations As ArrayList)
            Elevations = _Elevations
        End Sub
        ''' <summary>
        ''' Creates the list on first use, so this is safe to call after a SetAll that left
        ''' Elevations as Nothing.
        ''' </summary>
        Public Sub Elevation_Add(ByVal _Elevation As Double)
            If Elevations Is Nothing Then Elevations = New ArrayList
            Elevations.Add(_Elevation)
        End Sub

        ''' <summary>
        ''' Builds a one-line label. A flat bar gives "Flat Bar " followed by depth " X " thickness,
        ''' each formatted by Unit_Len.SendStrToForm in Units_Current. Every other shape, CUSTOM
        ''' included, gives "Shape, Size: Config", for example "CHANNEL, &lt;size&gt;: Channel
        ''' Rolled the Hard Way".
        ''' </summary>
        Public Function Stiff_Ring_Desc(ByVal Units_Current As String) As String
            Dim OutStr As String = ""
            Try
                If Shape = "FLAT" Then
                    OutStr = "Flat Bar " & Unit_Len.SendStrToForm(Flat_Depth, Units_Current, True, False) & " X " & Unit_Len.SendStrToForm(Flat_Thk, Units_Current, True, False)
                Else
                    OutStr = Shape & ", " & Size & ": " & Config
                End If
                Return OutStr
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Returns the Custom collection itself rather than a copy, so changes made through the
        ''' result affect this stiffener. The result is Nothing after a SetAll overload that cleared
        ''' Custom.
        ''' </summary>
        Public Function Get_Rectangles() As clsRectangle_Collection
            Dim Rectangles As clsRectangle_Collection
            Try
                Rectangles = Custom
                Get_Rectangles = Rectangles
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Text for the Size column of the input table: depth and thickness in the current units
        ''' for a flat bar, otherwise the Size string unchanged.
        ''' </summary>
        Public Function Size_Desc(ByVal Units_Current As String) As String
            Dim OutStr As String = ""
            Try
                If Shape = "FLAT" Then
                    OutStr = "Depth: " & Unit_Len.SendStrToForm(Flat_Depth, Units_Current, True, False) & " X Thk: " & Unit_Len.SendStrToForm(Flat_Thk, Units_Current, True, False)
                Else
                    OutStr = Size
                End If
                Size_Desc = OutStr
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class
    ''' <summary>
    ''' Ordered list of the user's stiffeners, where a stiffener's index is its identity elsewhere.
    ''' Generate_Output labels row n with Letter(n), Setup in the riser collection copies that same
    ''' label into Stiff_Ring_ID, and the legacy reader names rings by their 1-based position.
    ''' Removing an entry therefore relabels every stiffener after it.
    ''' </summary>
    Public Class clsStiffener_Collection
        Inherits CollectionBase
        Private DS_StiffRings As New clsDataset
        ''' <summary>
        ''' Filled by Sort_Rings with one stiffener index per elevation, in ascending order of
        ''' elevation.
        ''' </summary>
        Public Sorted_Rings As New ArrayList
        ''' <summary>
        ''' Backing field for Cone. It is public, so it can also be set directly. FileIO saves it
        ''' under the key Variable &amp; "StiffRing_Cone".
        ''' </summary>
        Public _Cone As Boolean
        Public Property Cone() As Boolean
            Get
                Return _Cone
            End Get
            Set(ByVal Value As Boolean)
                _Cone = Value
            End Set
        End Property
#Region "Add/Remove/Edit"
        ''' <summary>
        ''' Each Add overload builds a new clsStiffener through the SetAll overload with the
        ''' matching parameters and appends it. The order of appending decides the index, and so the
        ''' letter label, of each stiffener.
        ''' </summary>
        Public Sub Add(ByVal Country As String, ByVal Shape As String, ByVal Config As String,
                                            ByVal Size As String, ByVal Material As String,
                                            Optional ByVal Elevations As ArrayList = Nothing,
                                            Optional ByVal Custom As clsRectangle_Collection = Nothing,
                       Optional ByVal _Shell_Width_Override As Boolean = False,
                       Optional ByVal _Shell_Width_Override_Value As Double = 0,
                       Optional ByVal _InsideOfTheStack As Boolean = False)
            Dim NewEntry As New clsStiffener
            NewEntry.SetAll(Country, Shape, Config, Size, Material, Elevations, _Shell_Width_Override, _Shell_Width_Override_Value, _InsideOfTheStack)
            List.Add(NewEntry)
        End Sub
        Public Sub Add(ByVal Flat_Depth As Double, ByVal Flat_Thk As Double,
                                            ByVal Material As String,
                                            Optional ByVal Elevations As ArrayList = Nothing,
                       Optional ByVal _Shell_Width_Override As Boolean = False,
                       Optional ByVal _Shell_Width_Override_Value As Double = 0,
                       Optional ByVal _InsideOfTheStack As Boolean = False)
            Dim NewEntry As New clsStiffener
            NewEntry.SetAll(Flat_Depth, Flat_Thk, Material, Elevations, _Shell_Width_Override, _Shell_Width_Override_Value, _InsideOfTheStack)
            List.Add(NewEntry)
        End Sub
        Public Sub Add(ByVal Country As String, ByVal Shape As String, ByVal Config As String,
                                            ByVal Size As String, ByVal Material As String,
                                            ByVal Flat_Depth As Double, ByVal Flat_Thk As Double,
                                            Optional ByVal Elevations As ArrayList = Nothing,
                                            Optional ByVal Custom As clsRectangle_Collection = Nothing,
                       Optional ByVal _Shell_Width_Override As Boolean = False,
                       Optional ByVal _Shell_Width_Override_Value As Double = 0,
                       Optional ByVal _InsideOfTheStack As Boolean = False)
            Dim NewEntry As New clsStiffener
            NewEntry.SetAll(Country, Shape, Config, Size, Material, Flat_Depth, Flat_Thk, Elevations, Custom, _Shell_Width_Override, _Shell_Width_Override_Value, _InsideOfTheStack)
            List.Add(NewEntry)
        End Sub
        Public Sub Add(ByVal Custom As clsRectangle_Collection,
                       Optional ByVal _Shell_Width_Override As Boolean = False,
                       Optional ByVal _Shell_Width_Override_Value As Double = 0,
                       Optional ByVal _InsideOfTheStack As Boolean = False)
            Dim NewEntry As New clsStiffener
            NewEntry.SetAll(Custom, _Shell_Width_Override, _Shell_Width_Override_Value, _InsideOfTheStack)
            List.Add(NewEntry)
        End Sub
        ''' <summary>
        ''' Appends the given instance itself, not a copy. The FileIO read branch and the extract
        ''' branch add their stiffeners this way.
        ''' </summary>
        Public Sub Add(ByVal _Stiff_Rings As clsStiffener)
            List.Add(_Stiff_Rings)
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
        ''' On an empty list any index returns Nothing. Otherwise the index goes straight to
        ''' List.Item, which throws when it is out of range.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsStiffener
            Get
                If List.Count > 0 Then
                    Return CType(List.Item(index), clsStiffener)
                Else
                    Return Nothing
                End If
            End Get
        End Property
#End Region

        Public Sub New()
        End Sub

#Region "FileIO"
        ''' <summary>
        ''' Saves or loads the collection as keyed values through LineIO and ArrayListIO. Every key
        ''' is built from Variable: ring n uses the prefix Variable_StiffRing_n_ (n formatted by
        ''' StrInt), and custom rectangle m adds Custom_m_ to that. ReadOrWrite is expected to be
        ''' "READ" or "WRITE", and any other value falls into the read branch. On write with Extract
        ''' set, only rings that have an elevation between BotEl and TopEl are saved, shifted so
        ''' BotEl becomes 0. The cone flag and each ring's entity-change data follow the ring block
        ''' in every mode.
        ''' </summary>
        Public Sub FileIO(Variable As String, ByVal objSR As IO.StreamReader,
                          ByVal objSW As IO.StreamWriter, ByVal ReadOrWrite As String,
                          Optional ByVal Extract As Boolean = False,
                          Optional ByVal TopEl As Double = 0,
                          Optional ByVal BotEl As Double = 0)
            Try

                Dim VarPrin As String
                If ReadOrWrite = "READ" Then
                    ' Reading clears the existing entries first, so a load replaces the collection
                    ' rather than adding to it.
                    List.Clear()
                End If
                VarPrin = Variable & "_"
                If ReadOrWrite = "WRITE" And Extract = False Then
                    ' The ring count is written first, so the reader knows how many ring blocks
                    ' follow.
                    LineIO(objSR, objSW, ReadOrWrite, VarPrin & "StiffRing_Count", List.Count, 0)
                    If List.Count > 0 Then
                        For n = 0 To List.Count - 1
                            Dim varTemp As String = VarPrin & "StiffRing_" & StrInt(n) & "_"
                            Dim Stiff_Ring As clsStiffener = CType(List.Item(n), clsStiffener)
                            With Stiff_Ring
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Number", .Number, 0)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Country", .Country, "American")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Shape", .Shape, "FLAT")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Config", .Config, "Not Applicable")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Size", .Size, "")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Material", .Material, "A-36")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Flat_Depth", .Flat_Depth, 3)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Flat_Thk", .Flat_Thk, 0.5)
                                ' This field order is repeated in the extract and read branches.
                                ' Adding or moving a field means changing all three branches in
                                ' the same way.
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Shell_Width_Override", .Shell_Width_Override, False)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "InsideOfTheStack", .InsideOfTheStack, False)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Shell_Width_Override_Value", .Shell_Width_Override_Value, 0)
                                ' An empty list is substituted so ArrayListIO always has a list to
                                ' write. The ring keeps that list afterwards.
                                If .Elevations Is Nothing Then .Elevations = New ArrayList
                                ArrayListIO(objSR, objSW, ReadOrWrite, varTemp & "Elevations", .Elevations, True)

                                ' Custom_Count and the rectangles are written whenever Custom
                                ' exists, whatever the Shape. The read branch reads them back only
                                ' for Shape "CUSTOM".
                                If Stiff_Ring.Custom IsNot Nothing Then
                                    Dim Custom_Rectangles As clsRectangle_Collection = Stiff_Ring.Custom
                                    Dim Custom_Count As Integer = Custom_Rectangles.Count
                                    LineIO(objSR, objSW, ReadOrWrite, varTemp & "Custom_Count", Custom_Count, 0)
                                    For m = 0 To Custom_Count - 1
                                        Dim varTemp2 As String = varTemp & "Custom_" & StrInt(m) & "_"
                                        Dim Rectangle As clsRectangle = Custom_Rectangles.Item(m)
                                        With Rectangle
                                            'subsequent rectangles
                                            LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Desc", .Desc, "")
                                            LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Dx", .Dx, 0)
                                            LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Dy", .Dy, 0)
                                            LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Xc", .Xc, 0)
                                            LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Yc", .Yc, 0)
                                        End With
                                    Next
                                End If
                            End With
                        Next
                    End If
                ElseIf ReadOrWrite = "WRITE" And Extract = True Then
                    ' Builds a temporary collection of trimmed copies. Example with BotEl 20 and
                    ' TopEl 50: elevations [10, 30, 50] become [10, 30], because 10 lies outside
                    ' the window and the others are shifted down by 20. A ring whose elevations
                    ' all fall outside is left out entirely.
                    Dim DS_Temp As New clsStiffener_Collection
                    For Each temp As clsStiffener In List
                        Dim Found_Elev As Boolean = False
                        Dim TempElevs As New ArrayList
                        ' temp.Elevations must not be Nothing here, because this branch does not
                        ' substitute an empty list as the full write does.
                        For j = 0 To temp.Elevations.Count - 1
                            Dim Elev_Temp As Double = temp.Elevations(j)
                            ' An elevation that ElevMatch treats as equal to TopEl is snapped to
                            ' TopEl, so it passes the <= TopEl test below.
                            If ElevMatch(Elev_Temp, TopEl) Then Elev_Temp = TopEl
                            If Elev_Temp >= BotEl And Elev_Temp <= TopEl Then
                                Found_Elev = True
                                TempElevs.Add(Elev_Temp - BotEl)
                            End If
                        Next
                        If Found_Elev = True Then
                            ' Clone shares Elevations with the original. Assigning a new list
                            ' here, rather than editing the shared one, leaves the source ring's
                            ' elevations intact.
                            Dim newstiff As clsStiffener = temp.Clone
                            newstiff.Elevations = TempElevs
                            DS_Temp.Add(newstiff)
                        End If
                    Next
                    LineIO(objSR, objSW, ReadOrWrite, VarPrin & "StiffRing_Count", DS_Temp.Count, 0)
                    If DS_Temp.Count > 0 Then
                        For n = 0 To DS_Temp.Count - 1
                            Dim varTemp As String = VarPrin & "StiffRing_" & StrInt(n) & "_"
                            Dim Stiff_Ring As clsStiffener = DS_Temp.Item(n)
                            With Stiff_Ring
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Number", .Number, 0)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Country", .Country, "American")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Shape", .Shape, "FLAT")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Config", .Config, "Not Applicable")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Size", .Size, "")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Material", .Material, "A-36")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Flat_Depth", .Flat_Depth, 3)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Flat_Thk", .Flat_Thk, 0.5)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Shell_Width_Override", .Shell_Width_Override, False)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "InsideOfTheStack", .InsideOfTheStack, False)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Shell_Width_Override_Value", .Shell_Width_Override_Value, 0)
                                ArrayListIO(objSR, objSW, ReadOrWrite, varTemp & "Elevations", .Elevations, True)

                                If Stiff_Ring.Custom IsNot Nothing Then
                                    Dim Custom_Rectangles As clsRectangle_Collection = Stiff_Ring.Custom
                                    Dim Custom_Count As Integer = Custom_Rectangles.Count
                                    LineIO(objSR, objSW, ReadOrWrite, varTemp & "Custom_Count", Custom_Count, 0)
                                    For m = 0 To Custom_Count - 1
                                        Dim varTemp2 As String = varTemp & "Custom_" & StrInt(m) & "_"
                                        Dim Rectangle As clsRectangle = Custom_Rectangles.Item(m)
                                        With Rectangle
                                            'subsequent rectangles
                                            LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Desc", .Desc, "")
                                            LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Dx", .Dx, 0)
                                            LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Dy", .Dy, 0)
                                            LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Xc", .Xc, 0)
                                            LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Yc", .Yc, 0)
                                        End With
                                    Next
                                End If
                            End With
                        Next
                    End If
                Else
                    ' Read branch. Each block gets a fresh stiffener, is read in the write order,
                    ' and is appended with Add.
                    Dim Stiff_Ring_Count As Integer
                    LineIO(objSR, objSW, ReadOrWrite, VarPrin & "StiffRing_Count", Stiff_Ring_Count, 0)
                    If Stiff_Ring_Count > 0 Then
                        For n = 0 To Stiff_Ring_Count - 1
                            Dim varTemp As String = VarPrin & "StiffRing_" & StrInt(n) & "_"
                            Dim Stiff_Ring As New clsStiffener
                            With Stiff_Ring
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Number", .Number, 0)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Country", .Country, "American")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Shape", .Shape, "FLAT")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Config", .Config, "Not Applicable")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Size", .Size, "")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Material", .Material, "A-36")
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Flat_Depth", .Flat_Depth, 3)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Flat_Thk", .Flat_Thk, 0.5)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Shell_Width_Override", .Shell_Width_Override, False)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "InsideOfTheStack", .InsideOfTheStack, False)
                                LineIO(objSR, objSW, ReadOrWrite, varTemp & "Shell_Width_Override_Value", .Shell_Width_Override_Value, 0)
                                ArrayListIO(objSR, objSW, ReadOrWrite, varTemp & "Elevations", .Elevations, True)

                                Dim Custom_Rectangles As New clsRectangle_Collection
                                Dim Custom_Count As Integer = 0
                                ' Custom rectangles are read only for Shape "CUSTOM". Other shapes
                                ' keep the empty collection the constructor created.
                                If Stiff_Ring.Shape = "CUSTOM" Then
                                    LineIO(objSR, objSW, ReadOrWrite, varTemp & "Custom_Count", Custom_Count, 0)
                                    For m = 0 To Custom_Count - 1
                                        Dim NewRectangle As New clsRectangle
                                        Dim Desc As String = ""
                                        Dim Dx As Double
                                        Dim Dy As Double
                                        Dim Xc As Double
                                        Dim Yc As Double

                                        Dim varTemp2 As String = varTemp & "Custom_" & StrInt(m) & "_"
                                        LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Desc", Desc, "")
                                        LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Dx", Dx, 0)
                                        LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Dy", Dy, 0)
                                        LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Xc", Xc, 0)
                                        LineIO(objSR, objSW, ReadOrWrite, varTemp2 & "Yc", Yc, 0)

                                        ' Each rectangle is rebuilt through AddRect from the five
                                        ' saved values.
                                        Custom_Rectangles.AddRect(Desc, Dx, Dy, Xc, Yc, 0, True)
                                    Next
                                    .Custom = Custom_Rectangles
                                End If

                            End With
                            Add(Stiff_Ring)
                        Next
                    End If
                End If
                ' The key uses Variable without the trailing underscore that VarPrin adds, so it
                ' reads Variable & "StiffRing_Cone".
                LineIO(objSR, objSW, ReadOrWrite, Variable & "StiffRing_Cone", Cone, False)

                ' This runs after the ring block in every mode and loops over List. On read, List
                ' holds the rings just added. In extract mode it is still the full collection, so
                ' the entity-change keys use each ring's index in List, not its index in the
                ' extracted set.
                For m = 0 To List.Count - 1
                    Dim VarTemp As String = VarPrin & "StiffRing_" & StrInt(m) & "_ENTITYCHG_"

                    Dim Ring As clsStiffener = CType(List.Item(m), clsStiffener)
                    Ring.chg_Viewport.FileIO(VarTemp, objSR, objSW, ReadOrWrite)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Forwards to the stiffener at Index. An invalid index throws from List.Item.
        ''' </summary>
        Public Sub Elevations_Set(ByVal Index As Integer, ByVal Elevations As ArrayList)
            Try
                Dim Stiff_Ring As clsStiffener = CType(List.Item(Index), clsStiffener)
                Stiff_Ring.Elevations_Set(Elevations)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        Public Sub Elevation_Add(ByVal Index As Integer, ByVal Elevation As Double)
            Try
                Dim Stiff_Ring As clsStiffener = CType(List.Item(Index), clsStiffener)
                Stiff_Ring.Elevation_Add(Elevation)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Builds Sorted_Rings: every elevation of every stiffener is collected, sorted ascending,
        ''' and mapped back to the index of the stiffener that holds it. Example: ring 0 with [30,
        ''' 10] and ring 1 with [20] give elevations [10, 20, 30] and Sorted_Rings [0, 1, 0].
        ''' </summary>
        Public Sub Sort_Rings()
            Try
                Dim Elevs As New ArrayList
                For n = 0 To List.Count - 1
                    Dim stiff_ring As clsStiffener = CType(List.Item(n), clsStiffener)
                    Dim Ring_Elevs As ArrayList = stiff_ring.Elevations
                    For m = 0 To Ring_Elevs.Count - 1
                        Dim temp = CDbl(Ring_Elevs.Item(m))
                        ' A warning appears each time an elevation repeats, including a repeat
                        ' within one ring. The value is still added, so the sorted list holds it
                        ' twice.
                        If Elevs.Contains(temp) Then
                            MsgBox("Warning:  Elevation = " & temp.ToString & " is shown for more than one stiffening ring.")
                        End If
                        Elevs.Add(temp)
                    Next
                Next
                Elevs.Sort()

                Dim Index_Temp As New ArrayList
                For n = 0 To Elevs.Count - 1
                    Dim elev As Double = Elevs.Item(n)
                    ' Find_Stiffener_Number returns the first stiffener holding the elevation.
                    ' When two stiffeners share an elevation, both entries therefore map to the
                    ' lower index.
                    Dim index As Integer = Find_Stiffener_Number(elev)
                    Index_Temp.Add(index)
                Next
                Sorted_Rings = Index_Temp
                Exit Sub
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Uses exact Double equality with no ElevMatch tolerance, so values that differ only by
        ''' rounding count as different.
        ''' </summary>
        Public Function Elev_Exists(ByVal Find_Elev As Double) As Boolean
            Elev_Exists = False
            Try
                For n = 0 To List.Count - 1
                    Dim stiff_ring As clsStiffener = CType(List.Item(n), clsStiffener)
                    Dim Ring_Elevs As ArrayList = stiff_ring.Elevations
                    For m = 0 To Ring_Elevs.Count - 1
                        Dim Elev_Temp As Double = Ring_Elevs.Item(m)
                        If Elev_Temp = Find_Elev Then
                            Elev_Exists = True
                            Exit Function
                        End If
                    Next
                Next
                Exit Function
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Scans stiffeners in list order and returns the index of the first one holding Find_Elev
        ''' exactly, or -1 if none does.
        ''' </summary>
        Public Function Find_Stiffener_Number(ByVal Find_Elev As Double) As Integer
            Find_Stiffener_Number = 0
            Try
                For n = 0 To List.Count - 1
                    Dim stiff_ring As clsStiffener = CType(List.Item(n), clsStiffener)
                    Dim Ring_Elevs As ArrayList = stiff_ring.Elevations
                    For m = 0 To Ring_Elevs.Count - 1
                        Dim Elev_Temp As Double = Ring_Elevs.Item(m)
                        If Elev_Temp = Find_Elev Then
                            Find_Stiffener_Number = n
                            Exit Function
                        End If
                    Next
                Next
                Find_Stiffener_Number = -1
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' List.Item returns Object, so this call to Stiff_Ring_Desc is resolved late bound at run
        ''' time.
        ''' </summary>
        Public Function Stiff_Ring_Desc(ByVal Index As Integer, ByVal Units_Current As String) As String
            Try
                Stiff_Ring_Desc = List.Item(Index).Stiff_Ring_Desc(Units_Current)
                Exit Function
            Catch ex As Exception
                Throw ex
            End Try
        End Function
#Region "Output"
        ''' <summary>
        ''' Builds three kinds of table: a main table with one row per stiffener, an elevations
        ''' table when the list is not empty, and a rectangle table for each CUSTOM stiffener. Row
        ''' labels come from Letter(n), the same labels Setup gives as Stiff_Ring_ID, so these rows
        ''' can be matched with the riser ring summary.
        ''' </summary>
        Public Function Generate_Output(ByRef TOC As clsTOC_Collection, ByVal Units As String, ByVal Unique_Prefix As String) As clsOutput_Collection
            Try
                Dim Tbl_Main As New clsTableData
                Dim Outputs As New clsOutput_Collection

                Dim Var_Empty As New ArrayList
                Dim Var_Notes As New ArrayList
                Dim Country As New ArrayList
                Dim Shape As New ArrayList
                Dim Size As New ArrayList
                Dim Config As New ArrayList
                Dim Matl As New ArrayList
                Dim ID As New ArrayList

                For n = 0 To List.Count - 1
                    Dim Stiff_Ring As clsStiffener = CType(List.Item(n), clsStiffener)
                    ID.Add(Letter(n))
                    Country.Add(Stiff_Ring.Country)
                    Shape.Add(Stiff_Ring.Shape)
                    Size.Add(Stiff_Ring.Size_Desc(Units))
                    Config.Add(Stiff_Ring.Config)
                    Matl.Add(Stiff_Ring.Material)
                Next

                With Tbl_Main
                    .Cols.AddCol("ID", Unit_String, HorizontalAlignment.Center, HorizontalAlignment.Left, ID, "ENGLISH", Units)
                    .Cols.AddCol("Country", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Left, Country, "ENGLISH", Units)
                    .Cols.AddCol("Shape", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Left, Shape, "ENGLISH", Units)
                    .Cols.AddCol("Size", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Left, Size, "ENGLISH", Units)
                    .Cols.AddCol("Config", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Left, Config, "ENGLISH", Units)
                    .Cols.AddCol("Material", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Left, Matl, "ENGLISH", Units)
                    .AddNote("The material properties for the shell/ring section are based upon the shell.")
                    .AddNote("Software does not evaluate any problems that could arise if the riser is a ")
                    .AddNote("different material than the stiffening rings.")
                    Dim HdrToC As String
                    Dim HdrText As String
                    ' Heading text is used only when a TOC is supplied. The riser collection's
                    ' Generate_Output passes Nothing, so there the table prints without a heading.
                    If TOC IsNot Nothing Then
                        HdrToC = "    Stiffening Rings"
                        HdrText = "Stiffening Rings:"
                    Else
                        HdrToC = ""
                        HdrText = ""
                    End If
                    .SetAll(HdrToC, HdrText, "", 4, 0, Font_Normal, Font_Normal, True, False, True, True, False, HorizontalAlignment.Left, False)
                    For n = 0 To Var_Notes.Count - 1
                        .AddNote(Var_Notes.Item(n))
                    Next
                End With
                Outputs.AddTable(Tbl_Main, Nothing)
                Outputs.AddBlank()
                If List.Count > 0 Then
                    Dim Arr_ID As New ArrayList
                    Dim Arr_Elev As New ArrayList
                    For n = 0 To List.Count - 1
                        Dim Stiff_Ring As clsStiffener = CType(List.Item(n), clsStiffener)
                        ' Arr_ID and Arr_Elev are kept parallel: one ID entry is added here and
                        ' one elevation entry is added at the end of each ring, plus one matching
                        ' pair at each wrap.
                        Arr_ID.Add(Letter(n))
                        Dim Elev_String As String = ""
                        ' A ring with no elevation list is given an empty one. This changes the
                        ' stored stiffener, not only the output.
                        If Stiff_Ring.Elevations Is Nothing Then
                            Dim temp As New ArrayList
                            Stiff_Ring.Elevations = temp
                        End If
                        For m = 0 To Stiff_Ring.Elevations.Count - 1
                            ' Only positive elevations are listed. Val accepts the boxed values in
                            ' the ArrayList.
                            If Val(Stiff_Ring.Elevations.Item(m)) > 0 Then
                                Dim temp As String = Unit_Elev.SendStrToForm(Val(Stiff_Ring.Elevations.Item(m)), Units, False, True)
                                If m > 0 Then temp = ", " & temp
                                Elev_String = Elev_String & temp
                                ' Long lists wrap: once the text reaches 60 characters and more
                                ' elevations remain, the row is closed and a new row starts under
                                ' the same letter. Example: if ring A's text passes 60 characters
                                ' at its fifth of eight elevations, two rows labelled A are
                                ' produced, and the second holds the last three.
                                If Elev_String.Length >= 60 And m < Stiff_Ring.Elevations.Count - 1 Then
                                    Arr_Elev.Add(Elev_String)
                                    Arr_ID.Add(Letter(n))
                                    Elev_String = ""
                                End If
                            End If
                        Next
                        Arr_Elev.Add(Elev_String)
                    Next

                    Dim DS_Temp As New clsTableData
                    With DS_Temp
                        .Cols.AddCol("Stiff", "ID", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Left, Arr_ID, "ENGLISH", Units)
                        .Cols.AddCol("Elevations", Unit_Elev.UnitParenthesisStr(Units), Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Left, Arr_Elev, "ENGLISH", Units)
                        .SetAll("", "", "", 4, 85, Font_Normal, Font_Normal, True, False, False, True, False, HorizontalAlignment.Center, False)
                    End With
                    Outputs.AddTable(DS_Temp, Nothing)
                    Outputs.AddBlank()
                End If
                For n As Integer = 0 To List.Count - 1
                    Dim Stiff_Ring As clsStiffener = CType(List.Item(n), clsStiffener)
                    ' Only CUSTOM stiffeners get a rectangle table. ID is cleared because its
                    ' contents are no longer needed after the main table.
                    If Stiff_Ring.Shape = "CUSTOM" Then
                        ID.Clear()

                        Dim Description = New ArrayList
                        Dim Dx = New ArrayList
                        Dim Dy = New ArrayList
                        Dim Xc = New ArrayList
                        Dim Yc = New ArrayList

                        Dim Rectangles As clsRectangle_Collection = Stiff_Ring.Custom
                        For m = 0 To Rectangles.Count - 1
                            Description.Add(Rectangles(m).Desc)
                            Dx.Add(Rectangles(m).Dx)
                            Dy.Add(Rectangles(m).Dy)
                            Xc.Add(Rectangles(m).Xc)
                            Yc.Add(Rectangles(m).Yc)
                        Next
                        ' This clears only the local variable. The stiffener keeps its Custom
                        ' collection.
                        Rectangles = Nothing

                        Dim Tbl_Temp As New clsTableData
                        With Tbl_Temp
                            .Cols.AddCol("Description", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Left, Description, "ENGLISH", Units)
                            .Cols.AddCol("Dx", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Dx, "ENGLISH", Units)
                            .Cols.AddCol("Dy", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Dy, "ENGLISH", Units)
                            .Cols.AddCol("Xc", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Xc, "ENGLISH", Units)
                            .Cols.AddCol("Yc", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Yc, "ENGLISH", Units)
                            ' The title combines Unique_Prefix with the stiffener's letter, so it
                            ' can be traced back to the main table row.
                            .SetAll("", "Custom Stiffening Ring " & Unique_Prefix & " (" & Letter(n) & ")", "", 9, 60, Font_Normal, Font_Normal, True, False, True, True, True, HorizontalAlignment.Left, False)
                            .AddNote("Dx = Width in X direction,    Dy = Width in Y direction")
                            .AddNote("Xc = X distance to centroid   Yc = Y distance to centroid")
                            For j As Integer = 0 To Var_Notes.Count - 1
                                .AddNote(Var_Notes.Item(n))
                            Next
                        End With
                        Outputs.AddBlank()
                        Outputs.AddTable(Tbl_Temp, Nothing)
                        Outputs.AddBlank()
                    End If
                Next

                Return Outputs

            Catch ex As Exception
                Throw ex
            End Try
        End Function
#End Region

#Region "FileName IO"
#Region "v5.2   (10/22/07)"
        ''' <summary>
        ''' Imports stiffeners from the older keyword text file with the VB file functions. It finds
        ''' the "StiffRing" keyword, reads the ring records, maps each legacy shape code to a Shape
        ''' and Config, and then assigns elevations to rings by number. The collection is not
        ''' cleared first, so the imported rings are appended.
        ''' </summary>
        Sub FileIO_v5295(ByVal filename As String, ByVal versionnum As Integer)
            Dim EOFile As Short
            Dim Keyword As String
            Dim v As Integer
            Dim TempShort As Short
            Try
                v = FreeFile()
                FileOpen(v, filename, OpenMode.Input)
                Seek(v, 1)
                EOFile = CShort(v)
                '*****************************************************************
                Keyword = "StiffRing"
                ' On return the file is positioned just after the keyword line. TempShort is 99
                ' when the keyword is not found.
                findkeyword(EOFile, Keyword, TempShort)
                v = EOFile

                ' If the keyword is missing, nothing is imported and the collection is left as it
                ' was.
                If TempShort <> 99 Then
                    Dim dummy As String
                    'Not sure if I should do READ of Keyword here or in the Sub.
                    dummy = LineInput(v)  ' Keyword taken out in the sub
                    Dim Unit_System_Input As Boolean
                    Dim Num_Rings As Integer
                    ' Files from version 5120 on carry a unit-system flag, and from 5159 on an
                    ' explicit ring count. Older files lack these fields, so reading them would
                    ' misalign every following value.
                    If versionnum >= 5120 Then
                        Input(v, Unit_System_Input)
                    Else
                        Unit_System_Input = False
                    End If
                    If versionnum <= 5158 Then
                        ' Without a stored count, exactly ten ring records are read.
                        Num_Rings = 10                              'think it was all hard-coded to number 1 to 10.
                    Else
                        Input(v, Num_Rings)
                    End If
                    For n = 1 To Num_Rings
                        Dim Ring_Shape As String = ""
                        Dim Ring_Size As String = ""
                        Dim Ring_Matl As String = ""
                        Dim Ring_Dim1 As Double
                        Dim Ring_Dim2 As Double
                        Dim Ring_Dim3 As Double
                        Dim Ring_Dim4 As Double
                        Dim Ring_Dim5 As Double

                        ' Each ring record has eight fields in this order. Only shape, size,
                        ' material and the fourth and fifth dimensions are kept.
                        Input(v, Ring_Shape)
                        Input(v, Ring_Size)
                        Input(v, Ring_Matl)
                        Input(v, Ring_Dim1)
                        Input(v, Ring_Dim2)
                        Input(v, Ring_Dim3)
                        Input(v, Ring_Dim4)
                        Input(v, Ring_Dim5)
                        Dim Arraylist_Ring_Config As New ArrayList
                        Ring_Size = UCase(Ring_Size)
                        Dim Stiff_Shape As String
                        Dim Desc As String

                        Stiff_Shape = "FLAT"
                        Desc = ""
                        ' The shape code is a name followed by a digit that selects the
                        ' configuration. Example: "ANGLE3" becomes Shape "ANGLE" with "Unequal
                        ' Angle w/ Short Leg Inward". A last character that is not a digit gives
                        ' Val 0, which falls to the Else text.
                        If Left(Ring_Shape, 5) = "ANGLE" Then
                            Stiff_Shape = "ANGLE"
                            Dim Num As Integer = CInt(Val(Right(Ring_Shape, 1)))
                            If Num = 1 Then
                                Desc = "Unequal Angle w/ Short Leg Outward"
                            ElseIf Num = 2 Then
                                Desc = "Unequal Angle w/ Long Leg Outward"
                            ElseIf Num = 3 Then
                                Desc = "Unequal Angle w/ Short Leg Inward"
                            Else
                                Desc = "Unequal Angle w/ Long Leg Inward"
                            End If
                        ElseIf Left(Ring_Shape, 7) = "CHANNEL" Then
                            Stiff_Shape = "CHANNEL"
                            Dim Num As Integer = CInt(Val(Right(Ring_Shape, 1)))
                            If Num = 1 Then
                                Desc = "Channel Rolled the Hard Way"
                            ElseIf Num = 2 Then
                                Desc = "Channel Rolled Easy Way with Flanges Inward"
                            Else
                                Desc = "Channel Rolled Easy Way with Flanges Outward"
                            End If
                        ElseIf Left(Ring_Shape, 5) = "IBEAM" Then
                            Stiff_Shape = "IBEAM"
                            Dim Num As Integer = CInt(Val(Right(Ring_Shape, 1)))
                            If Num = 1 Then
                                Desc = "IBeam Rolled the Hard Way"
                            Else
                                Desc = "Ibeam Rolled the Easy way"
                            End If
                        ElseIf Left(Ring_Shape, 3) = "TEE" Then
                            Stiff_Shape = "TEE"
                            Dim Num As Integer = CInt(Val(Right(Ring_Shape, 1)))
                            If Num = 1 Then
                                Desc = "Tee with the Web Directed Outward"
                            Else
                                Desc = "Tee with the Web Directed Inward"
                            End If
                        ElseIf Left(Ring_Shape, 4) = "FLAT" Then
                            Stiff_Shape = "FLAT"
                        End If

                        ' Dim4 and Dim5 become Flat_Depth and Flat_Thk for every shape. For rolled
                        ' shapes Setup_Rectangles looks up Size instead and does not use them.
                        Add("American", Stiff_Shape, Desc, Ring_Size, Ring_Matl, Ring_Dim4, Ring_Dim5)
                    Next
                    'the line below should be one of the few unique settings for this piece of data
                    Dim IndivString As String = ""
                    Dim Arraylist1 As New ArrayList
                    Dim Arraylist2 As New ArrayList
                    Dim Num_Elevs As Integer

                    ' The elevation block is a count followed by pairs of an elevation and a
                    ' 1-based ring number. Example: 12.5 followed by "3" calls Elevation_Add(2,
                    ' 12.5). A ring number beyond the rings read makes List.Item throw, and the
                    ' catch closes the file.
                    Input(v, Num_Elevs)
                    For o = 1 To Num_Elevs
                        Dim Dim7 As Double
                        Input(v, Dim7)
                        Input(v, IndivString)
                        Elevation_Add(CInt(CDbl(IndivString) - 1), Dim7)
                    Next
                End If
                FileClose(v)
                Exit Sub
            Catch ex As Exception
                ' The file is closed on the error path too, before the exception is passed on.
                If v > 0 Then FileClose(v)
                Throw ex
            End Try
        End Sub
#End Region

#Region "findkeyword"
        ''' <summary>
        ''' Reads lines until it finds one that, after StripQuotesEnds and left-trimming, starts
        ''' with "=" and whose remaining text, trimmed, equals keyword ignoring case. Example: the
        ''' line "= stiffring" matches "StiffRing". If the file ends first, retval is set to 99.
        ''' LineInput throws if the file is already at its end on entry.
        ''' </summary>
        Sub findkeyword(ByRef index As Short, ByRef keyword As String, Optional ByRef retval As Short = 0)
            ' Static locals keep their values between calls, but each one is overwritten before it
            ' is read, so no state carries from one search to the next.
            Static nextstr As String
            Static nn As String
            Static fc As String
            Static keylen As Short
            Static keystr As String
            Dim keyteststr As String
            Try
                retval = 0
                Do
                    nextstr = LineInput(index)
                    nn = StripQuotesEnds(nextstr)
                    fc = Left(LTrim(nn), 1)
                    If fc = "=" Then
                        'Fixed a bug where it was not throwing out the first character of the name.
                        nn = RTrim(LTrim(Mid(LTrim(nn), 2)))
                        keylen = CShort(Len(nn))
                        keystr = Right(nn, keylen)
                        keyteststr = UCase(Trim(keystr.ToCharArray)) 'changes value into string and strips out the blanks
                        If keyteststr = UCase(Trim(keyword.ToCharArray)) Then
                            Exit Sub
                        End If
                    End If
                Loop Until EOF(index)
                If EOF(index) = True Then retval = 99
                Exit Sub
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region
#End Region
        ''' <summary>
        ''' Path of a subfolder under the user's roaming application data folder.
        ''' </summary>
        Private ReadOnly Property getAppDataPath() As String
            Get
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\ValretroStack"
            End Get
        End Property

    End Class
    ''' <summary>
    ''' One ring at one stack elevation, combining a clsStiffener with the local shell OD and
    ''' thickness. Stack_Above_Stiff and Stack_Below_Stiff cap how far the effective shell may
    ''' extend on each side; Setup fills them as elevation distances times 12. Calc_Shell_Width
    ''' fills the Effective_Shell_Width fields, Setup_Rectangles builds and caches the combined
    ''' section in Rectangles, and the collection's Setup fills the Stiffener_Spacing fields from
    ''' neighbouring rings.
    ''' </summary>
    <Serializable()> Public Class clsRiserStiffeningRing
        Public Elevation As Double
        Public Ring_Type As String
        Public Stress_Code As String                 'based upon code/stress analysis(ies) specified
        ''' <summary>
        ''' Holds whatever object SetAll was given. Setup passes a clone for user stiffeners and new
        ''' instances for the other ring types, so editing it does not reach the user's input.
        ''' </summary>
        Public Stiffening_Ring As New clsStiffener
        Public Stack_Above_Stiff As Double                'portion of shell to consider stack width for effective Shell_Width
        Public Stack_Below_Stiff As Double
        Public Stack_OD As Double
        Public Stack_Thk As Double
        Public Effective_Shell_Width_Above As Double
        Public Effective_Shell_Width_Below As Double
        Public Effective_Shell_Width As Double
        ''' <summary>
        ''' Explanatory lines rebuilt by every Calc_Shell_Width call.
        ''' </summary>
        Public Shell_Width_Notes As New ArrayList
        Public Stiffener_Spacing_Above As Double
        Public Stiffener_Spacing_Below As Double
        Public Stiffener_Spacing As Double
        Public Stiff_Ring_ID As String

        ''' <summary>
        ''' SectProp builds this only when it is empty. Setup_Rectangles clears and rebuilds it, and
        ''' in the CUSTOM case replaces it with a different object.
        ''' </summary>
        Public Rectangles As New clsRectangle_Collection            'Temp Storage to prevent resolving it each time.
        ''' <summary>
        ''' Dimension entities filled by Setup_Stiffener_Rectangles for flat and rolled shapes. It
        ''' stays empty for CUSTOM rings.
        ''' </summary>
        Public Dim_Collection As New clsLinearDimCollection
        ''' <summary>
        ''' Stores every placement value as given. Effective widths and spacings stay 0 until
        ''' Calc_Shell_Width and Setup run.
        ''' </summary>
        Public Sub SetAll(ByVal _Elevation As Double, ByVal _Ring_Type As String, ByVal _Stress_Code As String, ByVal _Stiffening_Ring As clsStiffener,
                          ByVal _Stack_Above_Stiff As Double, ByVal _Stack_Below_Stiff As Double,
                          ByVal _Stack_OD As Double, ByVal _Stack_Thk As Double,
                          Optional ByVal _Stiff_Ring_ID As String = "")
            Elevation = _Elevation
            Ring_Type = _Ring_Type
            Stress_Code = _Stress_Code
            Stiffening_Ring = _Stiffening_Ring
            Stack_Above_Stiff = _Stack_Above_Stiff
            Stack_Below_Stiff = _Stack_Below_Stiff
            Stack_OD = _Stack_OD
            Stack_Thk = _Stack_Thk
            Stiff_Ring_ID = _Stiff_Ring_ID
        End Sub
        ''' <summary>
        ''' Fills in default values: a plain stiffening ring with stress code "STS" and 36 allowed
        ''' on each side of the ring.
        ''' </summary>
        Public Sub SetAll(ByVal _Elevation As Double,
                          ByVal _Stiffening_Ring As clsStiffener,
                          ByVal _Stack_OD As Double, ByVal _Stack_Thk As Double,
                          Optional ByVal _Stiff_Ring_ID As String = "")
            Elevation = _Elevation
            Ring_Type = Ring_Type_StiffRing
            Stress_Code = "STS"
            Stiffening_Ring = _Stiffening_Ring
            Stack_Above_Stiff = 36.0#
            Stack_Below_Stiff = 36.0#
            Stack_OD = _Stack_OD
            Stack_Thk = _Stack_Thk
            Stiff_Ring_ID = _Stiff_Ring_ID
        End Sub
        ''' <summary>
        ''' Like the overload above, but it also uses a default shell OD of 36 and thickness of
        ''' 0.25.
        ''' </summary>
        Public Sub SetAll(ByVal _Elevation As Double,
                          ByVal _Stiffening_Ring As clsStiffener,
                          ByVal _Stiff_Ring_ID As String)
            Elevation = _Elevation
            Ring_Type = Ring_Type_StiffRing
            Stress_Code = "STS"
            Stiffening_Ring = _Stiffening_Ring
            Stack_Above_Stiff = 36.0#
            Stack_Below_Stiff = 36.0#
            Stack_OD = 36.0#
            Stack_Thk = 0.25
            Stiff_Ring_ID = _Stiff_Ring_ID
        End Sub
        ''' <summary>
        ''' Copies the placement and result fields. Stiffening_Ring and Shell_Width_Notes are shared
        ''' with the source by reference. Rectangles and Dim_Collection are not copied, so the clone
        ''' starts with empty ones and SectProp rebuilds them on first use.
        ''' </summary>
        Public Function Clone() As clsRiserStiffeningRing
            Dim NewObj As New clsRiserStiffeningRing
            With NewObj
                .Elevation = Elevation
                .Ring_Type = Ring_Type
                .Stress_Code = Stress_Code
                .Stiffening_Ring = Stiffening_Ring
                .Stack_Above_Stiff = Stack_Above_Stiff
                .Stack_Below_Stiff = Stack_Below_Stiff
                .Stack_OD = Stack_OD
                .Stack_Thk = Stack_Thk
                .Effective_Shell_Width_Above = Effective_Shell_Width_Above
                .Effective_Shell_Width_Below = Effective_Shell_Width_Below
                .Effective_Shell_Width = Effective_Shell_Width
                .Shell_Width_Notes = Shell_Width_Notes
                .Stiffener_Spacing_Above = Stiffener_Spacing_Above
                .Stiffener_Spacing_Below = Stiffener_Spacing_Below
                .Stiffener_Spacing = Stiffener_Spacing
                .Stiff_Ring_ID = Stiff_Ring_ID
            End With
            Clone = NewObj
        End Function
        ''' <summary>
        ''' Works out how much shell acts with the ring, as one width above and one below, each
        ''' capped by Stack_Above_Stiff and Stack_Below_Stiff. A manual override wins. CICIND-10
        ''' uses the root of 12 times OD times thickness, limited by the stiffener area. Every other
        ''' stress code uses 16 times the shell thickness.
        ''' </summary>
        Public Sub Calc_Shell_Width()
            Dim Temp As Double = 0
            Dim Temp_Above As Double = 0
            Dim Temp_Below As Double = 0
            ' Reads Rectangles as they stand when this is called. Inside Setup_Rectangles that is
            ' the stiffener alone, because the shell rectangles are appended after this call.
            Dim Stiffener_Area As Double = Rectangles.Comb_Area
            Shell_Width_Notes.Clear()
            Dim Cic As Boolean
            If Stiffening_Ring.Shell_Width_Override Then
                ' Example: an override of 10 gives 5 above and 5 below, with no cap from the stack
                ' distances.
                Temp_Above = Stiffening_Ring.Shell_Width_Override_Value / 2
                Temp_Below = Stiffening_Ring.Shell_Width_Override_Value / 2
                Shell_Width_Notes.Add("The user has manually specified the shell width that is to be considered. ")
            Else
                If Stress_Code = "Code_Stress_CICIND10" Then
                    Cic = True
                    Shell_Width_Notes.Add("Effective Shell Width = (D * Shell_Thk)^0.5 but cannot exceed Stiffener Area")
                Else
                    'AISI, AWWA, and ASME(BW etc.) codes do not consider this, since shell effective width does not enter into any calculation for
                    'resultant tension as it does for CICIND-10 analysis.
                    Shell_Width_Notes.Add("Effective Shell Width = 16 * Shell_Thk")
                End If

                If Cic = True Then 'Code_Stress_CICIND10
                    ' Example: Stack_OD 4 and Stack_Thk 0.25 give the root of 12, about 3.464, so
                    ' each side gets 1.732 unless Stack_Above_Stiff or Stack_Below_Stiff is
                    ' smaller.
                    Temp = (Stack_OD * 12 * Stack_Thk) ^ 0.5
                    Temp_Above = Math.Min(0.5 * Temp, Stack_Above_Stiff)
                    Temp_Below = Math.Min(0.5 * Temp, Stack_Below_Stiff)
                    Dim Eff_Width_xThk As Double = (Temp_Above + Temp_Below) * Stack_Thk     'if Eff width * Thk exceeds stiffener area then limit by ratio to stiffener
                    ' Continuing the example: shell area 3.464 × 0.25 = 0.866. Against a stiffener
                    ' area of 0.5, the ratio is about 0.577, so each side drops to about 1.0. Both
                    ' sides scale by the same ratio, so their proportion is kept.
                    If Eff_Width_xThk > Stiffener_Area Then
                        Dim Ratio As Double = Stiffener_Area / Eff_Width_xThk
                        Temp_Above = Ratio * Temp_Above
                        Temp_Below = Ratio * Temp_Below
                    End If
                Else
                    'Other codes use 8*Thk in each direction
                    Temp = 16 * Stack_Thk
                    Temp_Above = Math.Min(Temp * 0.5, Stack_Above_Stiff)
                    Temp_Below = Math.Min(Temp * 0.5, Stack_Below_Stiff)
                End If
            End If
            ' The total is the sum of the two sides, which can be unequal when one side was capped
            ' by a short stack distance.
            Effective_Shell_Width_Above = Temp_Above
            Effective_Shell_Width_Below = Temp_Below
            Effective_Shell_Width = Temp_Above + Temp_Below
        End Sub

        ''' <summary>
        ''' Returns the cached section and builds it only when it is empty. Incl_Shell therefore
        ''' matters only on the first build, and later calls return whatever was built before.
        ''' </summary>
        Public Function SectProp(ByVal Incl_Shell As Boolean) As clsRectangle_Collection
            Try
                If Rectangles.Count = 0 Then Setup_Rectangles(Incl_Shell, "ENGLISH")
                Return Rectangles
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds Rectangles from the stiffener and, when Include_Shell is set, adds the two
        ''' effective-shell strips. The shape catalogue is loaded on each call.
        ''' </summary>
        Public Sub Setup_Rectangles(ByVal Include_Shell As Boolean, Optional ByVal Units_Class As String = "ENGLISH")
            Try
                Dim Rectangle_Temp As New Valretro_StrucShapes.clsStrucShape
                Rectangles.Clear()
                Dim_Collection.Clear()          'get duplicate dimensions during changes/regenerations if not done.
                Dim Shapes As New Valretro_StrucShapes.clsShapes
                Shapes.Setup_Shapes(False)
                ' Flat bars and rolled shapes are both produced by the shape catalogue: a flat bar
                ' by depth and thickness, a rolled shape by Country and Size.
                ' Setup_Stiffener_Rectangles then lays the pieces out for the given Config.
                If Stiffening_Ring.Shape = "FLAT" Then
                    Rectangle_Temp = Shapes.StrucShape(Stiffening_Ring.Country, "", Stiffening_Ring.Flat_Depth, Stiffening_Ring.Flat_Thk)
                    Rectangle_Temp.Setup_Stiffener_Rectangles(Stiffening_Ring.Config, Rectangles, Dim_Collection, Units_Class)
                ElseIf Stiffening_Ring.Shape = "CUSTOM" Then
                    ' The CUSTOM branch replaces Rectangles with a copy of the user's rectangles,
                    ' so later additions do not change the stiffener's own Custom. Dim_Collection
                    ' stays empty.
                    Rectangles = Stiffening_Ring.Custom.Clone
                Else
                    Rectangle_Temp = Shapes.StrucShape(Stiffening_Ring.Country, Stiffening_Ring.Size, 0, 0)
                    Rectangle_Temp.Setup_Stiffener_Rectangles(Stiffening_Ring.Config, Rectangles, Dim_Collection, Units_Class)
                End If
                ' Shell strips sit at negative X, centred half a thickness inside the stiffener's
                ' origin, and extend along Y above and below the ring. Example: Stack_Thk 0.25 and
                ' 2 above give Dx 0.25, Dy 2, Xc -0.125 and Yc 1.
                If Include_Shell Then
                    Call Calc_Shell_Width()
                    Rectangles.AddRect("Shell Above", Stack_Thk, Effective_Shell_Width_Above, (-Stack_Thk / 2), Effective_Shell_Width_Above / 2, 0, True)
                    Rectangles.AddRect("Shell Below", Stack_Thk, Effective_Shell_Width_Below, (-Stack_Thk / 2), -Effective_Shell_Width_Below / 2, 0, True)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        Public Function Desc(ByVal Units As String) As String
            Try
                With Stiffening_Ring
                    Return .Stiff_Ring_Desc(Units)
                End With
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Returns the outermost X reach of the section, the largest Xc + Dx/2 among the
        ''' rectangles, scaled by mm_per_in/1000. Example: a piece at Xc 2 with Dx 4 reaches 4. Max
        ''' starts at 0, so a section lying entirely at negative X returns 0. This reads Rectangles
        ''' as they are, so they must be set up first.
        ''' </summary>
        Function CICIND_Br_RingWidth() As Double
            Try
                With Rectangles
                    Dim Max As Double = 0
                    For n = 0 To .Count - 1
                        Dim Rec As clsRectangle = .Item(n)
                        Dim temp As Double = Rec.Xc + Rec.Dx / 2
                        If temp > Max Then Max = temp
                    Next
                    CICIND_Br_RingWidth = Max * mm_per_in / 1000
                End With
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class
    ''' <summary>
    ''' The rings Setup places on the riser, sorted from highest to lowest elevation. Riser_Ls, the
    ''' spacing fields, Does_Stiff_Ring_Exist and the outputs all assume this order, so rings added
    ''' with Add after Setup stay out of order until SortCollection is called.
    ''' </summary>
    Public Class clsRiserStiffeningRing_Collection
        Inherits CollectionBase
        Public Stack_Ht As Double
        Public Stress_Code As String                    'based upon code/stress analysis(ies) specified
        Public Stiff_Ring_Collection As New clsStiffener_Collection
        Public Elev_Adj As Double
        ''' <summary>
        ''' Parallel lists filled by Find_Unique_Rings: for each distinct ring, its index, its
        ''' elevation text and its bracketed list of ring numbers.
        ''' </summary>
        Public Unique_Elevs As New ArrayList
        Public Unique_Index As New ArrayList
        Public Unique_ID As New ArrayList

#Region "Add/Remove"
        Public Sub Add(ByVal _Elevation As Double, ByVal _Ring_Type As String, ByVal _Stress_Code As String, ByVal _Stiffening_Ring As clsStiffener,
                             ByVal _Stack_Above_Stiff As Double, ByVal _Stack_Below_Stiff As Double,
                             ByVal _Stack_OD As Double, ByVal _Stack_Thk As Double,
                             Optional ByVal _Stiff_Ring_ID As String = "")
            Dim Inst As New clsRiserStiffeningRing
            Inst.SetAll(_Elevation, _Ring_Type, _Stress_Code, _Stiffening_Ring, _Stack_Above_Stiff,
                        _Stack_Below_Stiff, _Stack_OD, _Stack_Thk, _Stiff_Ring_ID)
            List.Add(Inst)
        End Sub
        Public Sub Add(ByVal _Elevation As Double, ByVal _Stiffening_Ring As clsStiffener, ByVal _Stack_OD As Double, ByVal _Stack_Thk As Double, ByVal _Stiff_Ring_ID As String)
            Dim Inst As New clsRiserStiffeningRing
            Inst.SetAll(_Elevation, _Stiffening_Ring, _Stack_OD, _Stack_Thk, _Stiff_Ring_ID)
            List.Add(Inst)
        End Sub
        Public Sub Add(ByVal _Elevation As Double, ByVal _Stiffening_Ring As clsStiffener, ByVal _Stiff_Ring_ID As String)
            Dim Inst As New clsRiserStiffeningRing
            Inst.SetAll(_Elevation, _Stiffening_Ring, _Stiff_Ring_ID)
            List.Add(Inst)
        End Sub
        Public Sub Add(ByVal Inst As clsRiserStiffeningRing)
            List.Add(Inst)
        End Sub
        ''' <summary>
        ''' Clones each ring, so the new rings share their stiffener objects with the originals. The
        ''' collection-level fields are not copied.
        ''' </summary>
        Public Function Clone() As clsRiserStiffeningRing_Collection
            Dim NewObj As New clsRiserStiffeningRing_Collection
            For Each inst As clsRiserStiffeningRing In List
                NewObj.Add(inst.Clone)
            Next
            Clone = NewObj
        End Function
        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub
        ''' <summary>
        ''' Every read through Item reruns Calc_Shell_Width on the ring, so its effective width
        ''' reflects the current Stress_Code, stack values and Rectangles. Code that reads List.Item
        ''' directly skips this recalculation.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsRiserStiffeningRing
            Get
                With CType(List.Item(index), clsRiserStiffeningRing)
                    .Calc_Shell_Width()
                End With
                Return CType(List.Item(index), clsRiserStiffeningRing)
            End Get
        End Property
#End Region

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Rebuilds the riser ring list from every source that acts as a ring: each positive
        ''' elevation of each user stiffener, each flange, guy lug rings when Include_Guylug is set,
        ''' and baseplate plates when Include_Baseplate is set. It then removes zero-elevation
        ''' entries that have no stiffener, sorts the list top to bottom, assigns Ls to every riser
        ''' element, and fills each ring's spacing fields from its neighbours.
        ''' </summary>
        Public Sub Setup(ByVal StiffRings As clsStiffener_Collection,
                                    ByVal Flange_Col As clsStrucFlange_Collection,
                          ByVal _Stress_Code As String,
                                    ByVal Guys As clsGuySys,
                                    ByVal Diameters As clsDiameter_Collection,
                                    ByVal Thickness As clsThickness_Collection,
                                    ByVal BP As clsBaseplate,
                          ByVal RisSupports As clsSupport_Collection,
                                        ByVal RisElems As clsRisElem_Collection,
                          Optional ByVal Include_Guylug As Boolean = True,
                          Optional ByVal Include_Baseplate As Boolean = True)
            ' Cleared before the Try, so the list is empty even if Setup fails partway.
            List.Clear()
            Try
                Dim Stack_Ht As Double = Diameters.StackHt
                Stress_Code = _Stress_Code
                Stiff_Ring_Collection = StiffRings
                ' Example: stiffener 1 with elevations [0, 40, 80] gives two rings, at 40 and 80,
                ' each with its own clone and the ID Letter(1). The elevation 0 is skipped.
                For n = 0 To StiffRings.Count - 1
                    'Moved it so that the stack height (in feet) now is calculated as part of elev.
                    With StiffRings.Item(n)
                        Dim Elevs As ArrayList = .Elevations

                        If Elevs IsNot Nothing Then
                            For m = 0 To Elevs.Count - 1
                                Dim Elev As Double = Elevs(m)
                                ' Elevation differences are multiplied by 12 to give the per-side
                                ' caps used in Calc_Shell_Width. Example: stack height 100 and
                                ' elevation 40 give 720 above and 480 below.
                                Dim Stack_Above_Stiff As Double = (Stack_Ht - Elev) * 12
                                Dim Stack_Below_Stiff As Double = (Elev - 0) * 12
                                Dim Stack_OD As Double = Diameters.FindDia(Elev, Thickness, False)
                                Dim Stack_Thk As Double = Thickness.FindThk(Elev)
                                Dim Stiff_Ring_ID As String = Letter(n)
                                If Elev > 0 Then
                                    Add(Elev, Ring_Type_StiffRing, _Stress_Code, .Clone, Stack_Above_Stiff,
                                        Stack_Below_Stiff, Stack_OD, Stack_Thk, Stiff_Ring_ID)
                                End If
                            Next
                        End If
                    End With
                Next
                If Flange_Col IsNot Nothing Then
                    For j = 0 To Flange_Col.Count - 1
                        'add flanges into stiffener collection if any
                        Dim Flange As clsStrucFlange
                        Flange = Flange_Col.Item(j)
                        ' A flange pair is treated as one flat bar. Its depth is the radial
                        ' distance from Ds to the outside diameter, and its thickness counts both
                        ' flanges. Example: Dod 30, Ds 24 and Tf 1 give depth 3 and thickness 2.
                        Dim Flange_Depth As Double = (Flange.Dod - Flange.Ds(Diameters, Thickness)) * 0.5
                        Dim Flange_Thk As Double = Flange.Tf * 2
                        Dim StiffenerForThicknes As New clsStiffener
                        StiffenerForThicknes.SetAll(Flange_Depth, Flange_Thk, Flange.Matl)
                        Dim Stack_Above_Stiff As Double = (Stack_Ht - Flange.Elev) * 12
                        Dim Stack_Below_Stiff As Double = (Flange.Elev - 0) * 12
                        Dim Stack_OD As Double = Diameters.FindDia(Flange.Elev, Thickness, False)
                        Dim Stack_Thk As Double = Thickness.FindThk(Flange.Elev)

                        If Flange.Elev > 0 Then
                            Add(Flange.Elev, Ring_Type_Flange, _Stress_Code, StiffenerForThicknes,
                                Stack_Above_Stiff, Stack_Below_Stiff, Stack_OD, Stack_Thk, Ring_Type_Flange)
                        End If
                    Next
                End If

                If Guys.NumGuys > 0 And Include_Guylug Then
                    'NEW WAY (start adding ring to guys on stack with single-non O.P lugs also)
                    For n = 1 To Guys.NumGuys()
                        Dim GuySet_Temp As clsGuySet = Guys.GuySets.Item(n - 1)
                        Dim Elev As Double = GuySet_Temp.Elev
                        With GuySet_Temp.GuyLug
                            Dim Stack_OD As Double = Diameters.FindDia(Elev, Thickness, False)
                            Dim Stack_Thk As Double = Thickness.FindThk(Elev)
                            ' A double lug becomes two flat rings, one above and one below the guy
                            ' elevation. Offsets in the same units as the plate sizes are divided
                            ' by 12 before they are added to the elevation. Example: Elev 50,
                            ' DepthOfPlate 6, LugHeight 10 and ThicknessOfStiffeners 0.5 give
                            ' Elev1 = 50 + 2.75/12 ≈ 50.229 and Elev2 = 50 - 4.75/12 ≈ 49.604.
                            If .EffGuyLugType() = "Double" Then
                                'used to create an I-beam for guy wire ring
                                Dim LugHeight As Double = .LugHeight
                                Dim DistFromEdgeOfStiffenerToHole As Double = .DistFromEdgeOfStiffenerToHole
                                Dim LugRadius As Double = .LugRadius
                                Dim HoleDiameter As Double = .HoleDiameter
                                Dim ThicknessOfCheekPlate As Double = .ThicknessOfCheekPlate
                                Dim ODOfCheckPlate As Double = .ODOfCheckPlate
                                Dim DepthOfPlate As Double = .DepthOfStiffeners
                                Dim ThicknessOfStiffeners As Double = .ThicknessOfStiffeners
                                Dim Depth_Flat_Bar As Double = LugHeight - 2 * ThicknessOfStiffeners
                                Dim Elev1 As Double = Elev + (DepthOfPlate / 2 - ThicknessOfStiffeners / 2) / 12
                                Dim Elev2 As Double = Elev - (LugHeight / 2 - ThicknessOfStiffeners / 2) / 12
                                Dim Stiffener_For_Thickness As New clsStiffener
                                Stiffener_For_Thickness.SetAll(DepthOfPlate, ThicknessOfStiffeners, "A-36")
                                Dim Stack_Above_Stiff As Double = (Stack_Ht - Elev1) * 12
                                Dim Stack_Below_Stiff As Double = (Elev + Elev2) * 12
                                ' Each ring is added only if its elevation and plate sizes are
                                ' positive. The two rings share one stiffener object and the same
                                ' Stack_Above_Stiff and Stack_Below_Stiff values.
                                If Elev1 > 0 And DepthOfPlate > 0 And ThicknessOfStiffeners > 0 Then
                                    Add(Elev1, Ring_Type_GuyLug, _Stress_Code, Stiffener_For_Thickness,
                                        Stack_Above_Stiff, Stack_Below_Stiff, Stack_OD, Stack_Thk, "Guy Wire Ring Top")
                                End If
                                If Elev2 > 0 And DepthOfPlate > 0 And ThicknessOfStiffeners > 0 Then
                                    Add(Elev2, Ring_Type_GuyLug, _Stress_Code, Stiffener_For_Thickness,
                                        Stack_Above_Stiff, Stack_Below_Stiff, Stack_OD, Stack_Thk, "Guy Wire Ring Bot")
                                End If
                            ' A single lug becomes one CUSTOM ring made of a band against the
                            ' shell and a ring outside it. Example: distance to hole 2 and lug
                            ' radius 1.5 give ring depth 3.5. With band thickness 0.5, the ring is
                            ' centred at X 0.5 + 1.75 = 2.25. Band height is 3 + 1.5 + 0.75 + 2 ×
                            ' 1 = 7.25 for a top distance of 3, ring thickness 0.75 and extension
                            ' 1.
                            ElseIf .EffGuyLugType() = "Single" Then
                                Dim SingleThk As Double = .StiffeningRingThickness
                                Dim SingleBand_Thk As Double = .RepadBandThickness
                                Dim SingleDist_ODOfRepad_ToHole As Double = .DistFromODOfRepadToHole
                                Dim SingleRadius_Of_Lug As Double = .RadiusOfLug
                                Dim SingleDistTopOfLugToHole As Double = .DistFromTopOfLugToHole
                                Dim SingleBandExtension As Double = .RepadBandExtensionAboveOrBelowLug
                                Dim SingleHoleDia As Double = .SingleHoleDiameter
                                Dim SingleCheckPlateOD As Double = .CheekPlateOD
                                Dim SingleThkCheekPlate As Double = .CheekPlateThickness
                                Dim SingleBandDepth As Double = SingleDist_ODOfRepad_ToHole + SingleRadius_Of_Lug
                                Dim SingleRingDepth As Double = SingleDist_ODOfRepad_ToHole + SingleRadius_Of_Lug
                                Dim SingleRingThk As Double = SingleThk
                                Dim SingleBandHt As Double = SingleDistTopOfLugToHole + SingleRadius_Of_Lug + SingleThk + 2 * SingleBandExtension
                                Dim SingleBandThk As Double = SingleBand_Thk
                                Dim StiffeningRing As New clsStiffener
                                Dim Rectangles As New clsRectangle_Collection
                                If SingleBandThk > 0 And SingleBandHt > 0 Then Rectangles.AddRect("GuyLug Band", SingleBandThk, SingleBandHt, SingleBandThk / 2, 0, 0, True)
                                If SingleRingDepth > 0 And SingleRingThk > 0 And SingleBandThk > 0 Then Rectangles.AddRect("GuyLug Ring", SingleRingDepth, SingleRingThk, SingleBandThk + SingleRingDepth / 2, 0, 0, True)
                                ' If neither rectangle had positive sizes, no ring is added for
                                ' this lug.
                                If Rectangles.Count > 0 Then
                                    StiffeningRing.SetAll(Rectangles, False, 0, False)

                                    Dim Stack_Above_Stiff As Double = (Stack_Ht - Elev) * 12
                                    Dim Stack_Below_Stiff As Double = (Elev - 0) * 12
                                    If Elev > 0 Then
                                        Add(Elev, Ring_Type_GuyLug, _Stress_Code, StiffeningRing,
                                            Stack_Above_Stiff, Stack_Below_Stiff, Stack_OD, Stack_Thk, Ring_Type_GuyLug)
                                    End If
                                End If
                            End If
                        End With
                    Next
                End If
                'Baseplate Rings
                With BP
                    If .Type <> "None" And Include_Baseplate Then
                        'Find Elev
                        'CHAIR Continuous Baseplate
                        If .Type = "Chair Continuous Plates" Then
                            Dim BelowSupportEl As Double
                            If RisSupports.Count = 0 Then
                                BelowSupportEl = 0
                            Else
                                BelowSupportEl = RisSupports.FindBaseplateEl
                            End If
                            Dim AboveSupportEl As Double = BelowSupportEl + .Hg / 12
                            Dim Highest_OD As Double = Diameters.FindDia(AboveSupportEl, Thickness, False) * 12
                            Dim Lowest_OD As Double = Diameters.FindDia(BelowSupportEl, Thickness, False) * 12
                            Dim ID As Double = .ID
                            Dim Highest_Thk As Double = Thickness.FindThk(AboveSupportEl)
                            Dim Lowest_Thk As Double = Thickness.FindThk(BelowSupportEl)
                            Dim Highest_Depth As Double = (.OD - Highest_OD) / 2
                            Dim Lowest_Depth As Double = (.OD - ID) / 2
                            Dim Top_Thk As Double = .Tt
                            Dim Bot_Thk As Double = .Tb
                            Dim Stiffening_Ring_Top As New clsStiffener
                            Dim Stiffening_Ring_Bot As New clsStiffener
                            Stiffening_Ring_Top.SetAll(Highest_Depth, Top_Thk, "A-36")
                            Stiffening_Ring_Bot.SetAll(Lowest_Depth, Bot_Thk, "A-36")

                            Dim Stack_Above_Stiff_Highest As Double = (Stack_Ht - AboveSupportEl) * 12
                            Dim Stack_Below_Stiff_Highest As Double = (AboveSupportEl) * 12
                            Dim Stack_Above_Stiff_Lowest As Double = (Stack_Ht - BelowSupportEl) * 12
                            Dim Stack_Below_Stiff_Lowest As Double = (BelowSupportEl) * 12

                            ' Baseplate rings are added without an elevation check. With no
                            ' supports the bottom plate sits at 0, and Strip_Zero_Elevations keeps
                            ' it because it has a stiffener.
                            Add(AboveSupportEl, Ring_Type_Baseplate, _Stress_Code, Stiffening_Ring_Top,
                                Stack_Above_Stiff_Highest, Stack_Below_Stiff_Highest, Highest_OD, Highest_Thk, "Baseplate Top")
                            Add(BelowSupportEl, Ring_Type_Baseplate, _Stress_Code, Stiffening_Ring_Bot,
                                Stack_Above_Stiff_Lowest, Stack_Below_Stiff_Lowest, Lowest_OD, Lowest_Thk, "Baseplate Bot")
                        ' These single plate types become one flat plate of depth (OD - ID)/2 and
                        ' thickness Tb at the support elevation, or at 0 when there are no
                        ' supports.
                        ElseIf .Type = "Single Baseplate" Or .Type = "Single Baseplate with Gussets" _
                        Or .Type = "Chair Segmented Plate" Then
                            'SINGLE Baseplate
                            Dim BasePlateElev As Double
                            If RisSupports.Count > 0 Then
                                BasePlateElev = RisSupports.FindBaseplateEl
                            Else
                                BasePlateElev = 0
                            End If
                            Dim Stress_OD As Double = Diameters.FindDia(BasePlateElev, Thickness, False) * 12
                            Dim ID As Double = .ID
                            Dim Stress_Thk As Double = Thickness.FindThk(BasePlateElev)
                            Dim Stress_Depth As Double = (.OD - ID) / 2
                            Dim Thickness_Use As Double = .Tb
                            Dim Stiffening_Ring As New clsStiffener
                            Stiffening_Ring.SetAll(Stress_Depth, Thickness_Use, "A-36")

                            Dim Stack_Above_Stiff As Double = (Stack_Ht - BasePlateElev) * 12
                            Dim Stack_Below_Stiff As Double = (BasePlateElev) * 12
                            Add(BasePlateElev, Ring_Type_Baseplate, _Stress_Code, Stiffening_Ring,
                                Stack_Above_Stiff, Stack_Below_Stiff, Stress_OD, Stress_Thk, "Baseplate Bot")
                        End If
                    End If
                End With

                Dim Stiff_ElevationUnSorted As New ArrayList
                Dim Stiff_ElevationSorted As New ArrayList
                For n = 0 To List.Count - 1
                    With CType(List.Item(n), clsRiserStiffeningRing)
                        Stiff_ElevationUnSorted.Add(.Elevation)
                    End With
                Next
                ' Only entries with elevation 0 and no stiffener are removed. Every ring added
                ' above has a stiffener, so zero-elevation baseplate rings stay in the list.
                Strip_Zero_Elevations()                         'Strip out stiffeners of zero height.
                Stiff_ElevationUnSorted.Clear()
                For n = 0 To List.Count - 1
                    With CType(List.Item(n), clsRiserStiffeningRing)
                        Stiff_ElevationUnSorted.Add(.Elevation)
                    End With
                Next
                ' After this descending sort, index 0 is the highest ring and index Count - 1 the
                ' lowest. Riser_Ls and the spacing loop below rely on this.
                SortCollection()
                For n = 0 To List.Count - 1
                    With CType(List.Item(n), clsRiserStiffeningRing)
                        Stiff_ElevationSorted.Add(.Elevation)
                    End With
                Next
                'Find and assign Ls
                For n = 0 To RisElems.Count - 1
                    With RisElems.Item(n)
                        .Ls = Riser_Ls(.Elev, Diameters)
                    End With
                Next

                'Find Stiffener_Spacing_Above(n), Below, and Total
                For n = 0 To List.Count - 1
                    With CType(List.Item(n), clsRiserStiffeningRing)
                        Dim Above As clsRiserStiffeningRing = New clsRiserStiffeningRing
                        If n < List.Count - 1 Then
                            Above = CType(List.Item(n + 1), clsRiserStiffeningRing)
                        End If
                        Dim Below As clsRiserStiffeningRing = New clsRiserStiffeningRing
                        If n > 0 Then
                            Below = CType(List.Item(n - 1), clsRiserStiffeningRing)
                        End If
                        ' With a single ring, the n = 0 branch runs, and the placeholder neighbour
                        ' has Elevation 0. The span below is then half the ring's elevation.
                        If n = 0 Then
                            .Stiffener_Spacing_Above = Stack_Ht - .Elevation
                            .Stiffener_Spacing_Below = (.Elevation - Above.Elevation) / 2
                        ElseIf n = List.Count - 1 Then
                            .Stiffener_Spacing_Above = (Below.Elevation - .Elevation) / 2
                            .Stiffener_Spacing_Below = (.Elevation - 0)
                        Else
                            .Stiffener_Spacing_Above = (Below.Elevation - .Elevation) / 2
                            .Stiffener_Spacing_Below = (.Elevation - Above.Elevation) / 2
                        End If
                        .Stiffener_Spacing = .Stiffener_Spacing_Above + .Stiffener_Spacing_Below
                    End With
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Walks from the end so that RemoveAt does not shift entries still to be checked.
        ''' </summary>
        Public Sub Strip_Zero_Elevations()
            Try
                For n = List.Count - 1 To 0 Step -1
                    With CType(List.Item(n), clsRiserStiffeningRing)
                        If .Elevation = 0 And .Stiffening_Ring Is Nothing Then
                            List.RemoveAt(n)
                        End If
                    End With
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#Region "Output"
        ''' <summary>
        ''' Prints the riser ring report: a heading, the stiffener input tables, one summary row per
        ''' ring, and a section-property table for each distinct ring. Returns Nothing for an empty
        ''' list. Each ring's Rectangles is rebuilt here with or without shell, and
        ''' Find_Unique_Rings compares those rebuilt sections.
        ''' </summary>
        Public Function Generate_Output(ByVal Units As String, ByVal TOC As clsTOC_Collection, Optional ByVal InclShell As Boolean = True) As clsOutput_Collection
            Dim Tbl_Main As New clsTableData
            Dim Outputs As New clsOutput_Collection
            Try
                Dim Var_Empty As New ArrayList
                Dim Var_Notes As New ArrayList
                Dim Var_Elev As New ArrayList
                Dim Var_Thk As New ArrayList
                Dim Var_WLd As New ArrayList
                Dim Var_Area As New ArrayList
                Dim Var_Ix As New ArrayList
                Dim Var_Iy As New ArrayList
                Dim Var_Sx As New ArrayList
                Dim Var_Xc As New ArrayList
                Dim Var_Yc As New ArrayList
                Dim Var_Ring_ID As New ArrayList
                Dim Var_Ring_Up_Down As New ArrayList

                If List.Count = 0 Then Return Nothing
                For n = 0 To List.Count - 1
                    ' Reading through Item reruns Calc_Shell_Width. Setup_Rectangles then rebuilds
                    ' the section that the columns and the later comparison use.
                    Dim Stiffening_Ring As clsRiserStiffeningRing = Item(n)
                    Var_Elev.Add(Stiffening_Ring.Elevation)
                    Var_Ring_ID.Add(Stiffening_Ring.Stiff_Ring_ID)
                    Stiffening_Ring.Setup_Rectangles(InclShell, "ENGLISH")

                    ' The column arrays keep their own names but hold: Var_Thk the effective shell
                    ' width, Var_WLd the shell thickness, Var_Ix the combined Iy, Var_Iy the
                    ' combined Sy, and Var_Yc the ring spacing printed as Ls.
                    Var_Thk.Add(Stiffening_Ring.Effective_Shell_Width)
                    Var_WLd.Add(Stiffening_Ring.Stack_Thk)
                    Var_Area.Add(Stiffening_Ring.Rectangles.Comb_Area)
                    Var_Ix.Add(Stiffening_Ring.Rectangles.Comb_Iy)
                    Var_Iy.Add(Stiffening_Ring.Rectangles.Comb_Sy)
                    Var_Xc.Add(Stiffening_Ring.Rectangles.Comb_Xc)
                    Var_Yc.Add(Stiffening_Ring.Stiffener_Spacing)
                    Var_Ring_Up_Down.Add(n + 1)
                    If n = 0 Then
                        Var_Notes = Stiffening_Ring.Shell_Width_Notes.Clone
                    End If
                Next

                With Tbl_Main
                    .Cols.AddCol("Ring", "Num", Unit_Integer, HorizontalAlignment.Right, HorizontalAlignment.Center, Var_Ring_Up_Down, "ENGLISH", Units)
                    .Cols.AddCol("Elev", "", Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Var_Elev, "ENGLISH", Units)

                    .Cols.AddCol("Stiff", "Ring", Unit_String, HorizontalAlignment.Center, HorizontalAlignment.Center, Var_Ring_ID, "ENGLISH", Units)

                    If InclShell Then
                        .Cols.AddCol("Eff Shell", "Width", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Var_Thk, "ENGLISH", Units)
                        .Cols.AddCol("Shell", "Thickness", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Var_WLd, "ENGLISH", Units)
                    End If
                    .Cols.AddCol(" Ls ", "", Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Var_Yc, "ENGLISH", Units)
                    .Cols.AddCol(" Area ", "", Unit_Len_2, HorizontalAlignment.Right, HorizontalAlignment.Center, Var_Area, "ENGLISH", Units)
                    .Cols.AddCol(" Mom of ", " Inertia ", Unit_Len_4, HorizontalAlignment.Right, HorizontalAlignment.Center, Var_Ix, "ENGLISH", Units)
                    .Cols.AddCol(" Section ", " Modulus ", Unit_Len_3, HorizontalAlignment.Right, HorizontalAlignment.Center, Var_Iy, "ENGLISH", Units)
                    .Cols.AddCol(" Xc ", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Var_Xc, "ENGLISH", Units)
                    .SetAll("", "Stiffening Ring by Elevation", "", 4, 85, Font_Normal, Font_Normal, True, False, False, True, False, HorizontalAlignment.Left, False)
                    If InclShell Then
                        .AddNote("Properties are for the combined stiffener and effective shell")
                    Else
                        .AddNote("Properties are for the Stiffener Only")
                    End If
                    .AddNote("Ls = Ring spacing, 1/2 of shell on each side of ring.")
                    .AddNote("Xc = Centroid of combined section from OD of stack shell")
                End With
                Outputs.AddBlank()
                Outputs.AddHdr("Riser Stiffening Ring Property Summary", "Riser Stiffening Ring Property Summary",
                                "All stiffening rings as well as other components that behave as stiffening rings",
                                    "NEUTRAL", HorizontalAlignment.Center, Nothing, 12, FontStyle.Bold)
                Outputs.AddBlank()
                ' The stiffener input tables come first. No TOC is passed, so they print without
                ' their heading.
                Outputs.Add(Stiff_Ring_Collection.Generate_Output(TOC:=Nothing, Units:=Units, Unique_Prefix:=""))
                Outputs.AddBlank()
                Outputs.AddTable(Tbl_Main, Nothing)
                Outputs.AddLine(" ", Nothing, HorizontalAlignment.Left, 12, FontStyle.Regular)

                ' For each group of identical rings, a header lists the group's ring numbers and
                ' elevations, followed by the section table of its first member.
                Find_Unique_Rings(Units)
                For Ring_Counter = 0 To Unique_Index.Count - 1
                    Dim Index As Integer = Unique_Index.Item(Ring_Counter)
                    Dim Stiff_Ring As clsRiserStiffeningRing = Item(Index)
                    Dim Ring_ID As String = Stiff_Ring_Desc(Index, Units)
                    Dim Output_String As String = "     Stiffening Ring: " + Unique_ID.Item(Ring_Counter) + " " + Stiff_Ring.Stiff_Ring_ID
                    Dim Elevs As String = Unique_Elevs.Item(Ring_Counter)

                    Outputs.AddBlank()
                    Outputs.AddHdr(Output_String, Output_String.Trim, Elevs,
                                    "NEUTRAL", HorizontalAlignment.Center, Nothing, 12, FontStyle.Bold)
                    Outputs.Add(Stiff_Ring.Rectangles.Sect_Prop_Table(Units, TOC, False, True))
                Next
                Return Outputs
            Catch ex As Exception
                Throw ex
            End Try
        End Function
#End Region

        ''' <summary>
        ''' Returns the stiffener of the first ring whose elevation equals elev exactly, or Nothing.
        ''' </summary>
        Public Function Stiff_Ring(ByVal elev As Double) As clsStiffener
            Try
                For n = 0 To List.Count - 1
                    Dim ring As clsRiserStiffeningRing = CType(List.Item(n), clsRiserStiffeningRing)
                    Dim ring_elev As Double = ring.Elevation
                    If elev = ring_elev Then
                        Return ring.Stiffening_Ring
                    End If
                Next
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' VB evaluates And before Or, so a ring qualifies if it lies within [elev - Dist_Below,
        ''' elev + Dist_Above] or if ElevMatch pairs it with elev. Example: elev 50, Dist_Above 2
        ''' and Dist_Below 1 accept 49 to 52. After Setup's sort, the first match found is the
        ''' highest ring in range.
        ''' </summary>
        Public Function Does_Stiff_Ring_Exist(ByVal elev As Double, Optional ByVal Dist_Above As Double = 0, Optional ByVal Dist_Below As Double = 0) As clsRiserStiffeningRing
            Try
                For n = 0 To List.Count - 1
                    Dim ring As clsRiserStiffeningRing = CType(List.Item(n), clsRiserStiffeningRing)
                    Dim ring_elev As Double = ring.Elevation
                    If ring_elev <= elev + Dist_Above And ring_elev >= elev - Dist_Below Or ElevMatch(ring_elev, elev) Then
                        Return ring
                    End If
                Next
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' When no ring sits exactly at Elev, sr is Nothing and the call below raises
        ''' NullReferenceException, which is passed on to the caller.
        ''' </summary>
        Public Function Stiff_Ring_Desc(ByVal Elev As Double, ByVal Units_Current As String) As String
            Try
                Dim sr As clsStiffener = Stiff_Ring(Elev)
                Dim Desc As String = sr.Stiff_Ring_Desc(Units_Current)
                Return Desc
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Builds the label by ring type. User stiffeners use their own description. Flanges and
        ''' guy lugs are shown as two plates using the stored flat depth and thickness. Baseplates
        ''' show only the type name. Any other type gives an empty string.
        ''' </summary>
        Public Function Stiff_Ring_Desc(ByVal Index As Integer, ByVal Units_Current As String) As String
            Try
                Dim SR As clsRiserStiffeningRing = Item(Index)
                Dim Output As String = ""
                Select Case SR.Ring_Type
                    Case Ring_Type_StiffRing
                        Output = SR.Stiffening_Ring.Stiff_Ring_Desc(Units_Current)
                    Case Ring_Type_Flange
                        Dim Depth = SR.Stiffening_Ring.Flat_Depth
                        Dim Thk = SR.Stiffening_Ring.Flat_Thk
                        Output = "Structural Flanges: Qty 2 x " & Unit_Len.SendStrToForm(Depth, Units_Current, True, False) & " Depth x " & Unit_Len.SendStrToForm(Thk, Units_Current, True, False) & " Thk"
                    Case Ring_Type_GuyLug
                        Dim Depth = SR.Stiffening_Ring.Flat_Depth
                        Dim Thk = SR.Stiffening_Ring.Flat_Thk
                        Output = "Guy Lug: Qty 2 x " & Unit_Len.SendStrToForm(Depth, Units_Current, True, False) & " Depth x " & Unit_Len.SendStrToForm(Thk, Units_Current, True, False) & " Thk"
                    Case Ring_Type_Baseplate
                        Output = SR.Ring_Type
                End Select

                Return Output
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Groups rings with identical sections. A ring joins the unique list unless it equals a
        ''' ring already chosen, so each group is represented by its first, highest, member.
        ''' Example: if rings 0 and 2 match and ring 1 differs, Unique_Index is [0, 1]; ring 0's
        ''' entry lists both elevations with IDs "[1, 3]".
        ''' </summary>
        Public Sub Find_Unique_Rings(ByVal Units As String)
            Try
                ' The three Unique lists are cleared together so they stay parallel.
                If Unique_Index.Count > 0 Then
                    Unique_Elevs.Clear()
                    Unique_ID.Clear()
                    Unique_Index.Clear()
                End If
                For n = 0 To List.Count - 1
                    Dim Test_Item As clsRiserStiffeningRing = Item(n)
                    Dim Unique As Boolean = True
                    If Unique_Index.Count > 0 Then
                        For k = 0 To Unique_Index.Count - 1
                            Dim index As Integer = Unique_Index(k)
                            If Equal_Rings(n, index) And n <> index Then
                                Unique = False
                                Exit For
                            End If
                        Next
                    End If
                    If Unique = True Then
                        Unique_Index.Add(n)
                    End If
                Next

                For n = 0 To Unique_Index.Count - 1
                    Dim index As Integer = Unique_Index.Item(n)
                    Dim ring As clsRiserStiffeningRing = Item(index)
                    Dim Temp_Elevs As New ArrayList
                    Dim Temp_IDs As New ArrayList

                    ' Every ring is tested, including the representative itself, so each group
                    ' lists all its members.
                    For k = 0 To List.Count - 1
                        If Equal_Rings(index, k) Then
                            Dim ring_temp As clsRiserStiffeningRing = Item(k)
                            Temp_Elevs.Add(ring_temp.Elevation)
                            Temp_IDs.Add(k + 1)
                        End If
                    Next
                    Dim Elev_String As String = "El "
                    Dim ID_String As String = "["
                    For k = 0 To Temp_Elevs.Count - 1
                        Dim Last_Item As Boolean
                        If k = Temp_Elevs.Count - 1 Then
                            Last_Item = True
                        Else
                            Last_Item = False
                        End If
                        ' SendStrToForm is passed True only for the last elevation in the list.
                        Dim ELEV As String = Unit_Elev.SendStrToForm(Temp_Elevs.Item(k), Units, Last_Item, True)
                        If k = 0 Then
                            Elev_String = Elev_String & ELEV
                            ID_String = ID_String & Temp_IDs(k).ToString
                        Else
                            Elev_String = Elev_String & ", " & ELEV
                            ID_String = ID_String & ", " & Temp_IDs(k).ToString
                        End If
                    Next
                    ID_String = ID_String & "]"
                    Unique_Elevs.Add(Elev_String)
                    Unique_ID.Add(ID_String)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Compares effective shell width, shell thickness and the combined area, Ix, Iy, Xc and Yc
        ''' with exact Double equality. The Rectangles must already be set up in the same way for
        ''' both rings, as Generate_Output does before calling this.
        ''' </summary>
        Private Function Equal_Rings(ByVal Index1 As Integer, ByVal Index2 As Integer) As Boolean
            Try
                Dim ring1 As clsRiserStiffeningRing = Item(Index1)
                Dim ring2 As clsRiserStiffeningRing = Item(Index2)
                Dim Equal As Boolean = True
                If ring1.Effective_Shell_Width <> ring2.Effective_Shell_Width Then Equal = False
                If ring1.Stack_Thk <> ring2.Stack_Thk Then Equal = False
                If ring1.Rectangles.Comb_Area <> ring2.Rectangles.Comb_Area Then Equal = False
                If ring1.Rectangles.Comb_Ix <> ring2.Rectangles.Comb_Ix Then Equal = False
                If ring1.Rectangles.Comb_Iy <> ring2.Rectangles.Comb_Iy Then Equal = False
                If ring1.Rectangles.Comb_Xc <> ring2.Rectangles.Comb_Xc Then Equal = False
                If ring1.Rectangles.Comb_Yc <> ring2.Rectangles.Comb_Yc Then Equal = False
                Return Equal
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Sorts the inner list with the descending comparer, putting the highest elevation first.
        ''' ArrayList.Sort is not stable, so rings at equal elevation may end up in either order.
        ''' </summary>
        Public Sub SortCollection()
            Try
                InnerList.Sort(New clsComparerRisStiffRing_Descending)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Returns the spacing stored by Setup; the value is 0 for rings added after Setup ran.
        ''' </summary>
        Public Function Stiffener_Spacing_Above(ByVal Index As Integer) As Double
            Try
                Dim ring As clsRiserStiffeningRing = CType(List.Item(Index), clsRiserStiffeningRing)
                Stiffener_Spacing_Above = ring.Stiffener_Spacing_Above
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function Stiffener_Spacing_Below(ByVal Index As Integer) As Double
            Try
                Dim ring As clsRiserStiffeningRing = CType(List.Item(Index), clsRiserStiffeningRing)
                Stiffener_Spacing_Below = ring.Stiffener_Spacing_Below
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function Stiffener_Spacing(ByVal Index As Integer) As Double
            Try
                Dim ring As clsRiserStiffeningRing = CType(List.Item(Index), clsRiserStiffeningRing)
                Stiffener_Spacing = ring.Stiffener_Spacing
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function Desc(ByVal Index As Integer, ByVal Units As String) As String
            Try
                Dim Rec As clsRiserStiffeningRing = CType(List.Item(Index), clsRiserStiffeningRing)
                Return Rec.Stiffening_Ring.Stiff_Ring_Desc(Units)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns the ring span Ls for a riser element at Elev, using the descending ring list.
        ''' Above the top ring, Ls is the full length above it plus half the gap below. Between two
        ''' rings, it is half of each adjacent gap. Below the lowest ring, it is the lowest ring's
        ''' elevation. With no rings it is the stack height. Example with stack 100 and rings 80,
        ''' 50, 20: Elev 90 gives 20+15=35, Elev 30 gives 15+15=30, and Elev 10 gives 20.
        ''' </summary>
        Public Function Riser_Ls(ByVal Elev As Double, Diameters As Riser_Diameters.clsDiameter_Collection) As Double
            Riser_Ls = 0
            Try
                If List.Count > 0 Then
                    If List.Count > 1 Then
                        Dim Dist_Up As Double
                        Dim Elev_Current As Double
                        Dim Elev_Below As Double
                        For n = 0 To List.Count - 2
                            Dim Stiffener As clsRiserStiffeningRing = CType(List.Item(n), clsRiserStiffeningRing)
                            Dim Stiffener_Below As clsRiserStiffeningRing = CType(List.Item(n + 1), clsRiserStiffeningRing)
                            Elev_Current = Stiffener.Elevation
                            Elev_Below = Stiffener_Below.Elevation
                            If n = 0 Then
                                ' This Dist_Up makes (Dist_Up - Elev_Current) * 0.5 equal the full
                                ' distance from the top ring to the stack top; at 80 on a 100
                                ' stack, (120 - 80) × 0.5 = 20.
                                Dist_Up = Diameters.StackHt + (Diameters.StackHt - Elev_Current)
                            Else
                                Dim Stiffener_Above As clsRiserStiffeningRing = CType(List.Item(n - 1), clsRiserStiffeningRing)
                                Dist_Up = Stiffener_Above.Elevation
                            End If
                            ' Snapping an element that ElevMatch treats as at the ring elevation
                            ' onto it makes the <= and > tests below put it on the correct side.
                            If ElevMatch(Elev, Stiffener.Elevation) Then
                                Elev = Stiffener.Elevation
                            End If
                            If n = 0 And Elev > Stiffener.Elevation Then
                                Riser_Ls = (Dist_Up - Elev_Current) * 0.5 + (Elev_Current - Elev_Below) * 0.5
                                Exit Function
                            ElseIf n = List.Count - 2 And Elev < Stiffener_Below.Elevation Then
                                Riser_Ls = Elev_Below - 0
                                Exit Function
                            ElseIf Elev <= Elev_Current And Elev > Elev_Below And Elev_Below > 0 Then
                                Riser_Ls = (Dist_Up - Elev_Current) * 0.5 + (Elev_Current - Elev_Below) * 0.5
                                Exit Function
                            ElseIf Elev <= Elev_Current And Elev > Elev_Below And Elev_Below = 0 Then
                                Riser_Ls = Elev_Current * 0.5
                            End If
                        Next
                    Else
                        Dim Stiffener As clsRiserStiffeningRing = CType(List.Item(0), clsRiserStiffeningRing)
                        If ElevMatch(Elev, Stiffener.Elevation) Then
                            Elev = Stiffener.Elevation
                        End If
                        ' With one ring, Ls is the full length above it plus half the length
                        ' below. Example: stack 100 and ring 40 give 60 + 20 = 80.
                        Riser_Ls = (Diameters.StackHt - Stiffener.Elevation) + (Stiffener.Elevation - 0) * 0.5
                    End If
                    Exit Function
                Else
                    Riser_Ls = Diameters.StackHt
                    Exit Function
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Returns elevations in list order, which is descending after Setup.
        ''' </summary>
        Public Function Arraylist_Elev() As ArrayList
            Dim Arrlist_Elev As New ArrayList
            Try
                For n = 0 To List.Count - 1
                    Dim ring As clsRiserStiffeningRing = CType(List.Item(n), clsRiserStiffeningRing)
                    With ring
                        Arrlist_Elev.Add(.Elevation)
                    End With
                Next
                Arraylist_Elev = Arrlist_Elev
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Weighs only the plain stiffening rings. Each one is modelled as its section swept around
        ''' the shell. Every ring's weight is added to RisMasses as a dead joint load and listed in
        ''' a table with a Total row placed at the centre of gravity. For an empty list, Wt and COG
        ''' are set to 0 and Output to Nothing.
        ''' </summary>
        Public Sub Wt_COG(ByRef Output As clsOutput_Collection, ByRef Wt As Double, ByRef COG As Double,
                          ByVal Diameters As clsDiameter_Collection,
                                    ByVal Thickness As clsThickness_Collection,
                                        ByVal RisMasses As clsRisMembJointLoad_Collection, ByVal Units As String,
                                            ByRef TOC As clsTOC_Collection)
            Try
                If List.Count > 0 Then
                    Wt = 0
                    COG = 0
                    Dim Wt_temp As Single
                    Dim Wt_Qty As Integer = 0
                    Dim Description_Ring As New ArrayList
                    Dim Row_Wt As New ArrayList
                    Dim Row_Elev As New ArrayList
                    Dim SortedElements(List.Count) As String
                    Try
                        For j = 0 To List.Count - 1
                            Dim ring As clsRiserStiffeningRing = CType(List.Item(j), clsRiserStiffeningRing)
                            If ring.Ring_Type = Ring_Type_StiffRing Then
                                Wt_Qty += 1
                                Dim Elev As Double = ring.Elevation
                                ' The stiffener alone is analysed, without shell strips, so the
                                ' shell is not weighed twice.
                                ring.Setup_Rectangles(False, "ENGLISH")
                                ring.Rectangles.Analyze()
                                ' The diameter is the scaled stack OD plus twice the section's
                                ' largest X extent.
                                Dim Dia As Double = (12 * Diameters.FindDia(Elev, Thickness, False)) + (2 * ring.Rectangles.Max_X_Dim)
                                ' Square inches are divided by 144 to give square feet. This is
                                ' multiplied by the circumference π·Dia/12 and by the constant
                                ' 490. Example: area 1.5 and Dia 60 give 1.5/144 × 15.708 × 490 ≈
                                ' 80.2.
                                Wt_temp = ring.Rectangles.Comb_Area / 144 * (Math.PI * Dia / 12) * 490
                                ' The zero-area test runs after the weight is computed. Exit Sub
                                ' leaves Wt and COG with partial sums and adds no table. Joint
                                ' loads already added for earlier rings remain.
                                If ring.Rectangles.Comb_Area <= 0 Then
                                    MsgBox("There was a stiffening ring entered with zero area, please recheck input.")
                                    Exit Sub
                                End If
                                Dim ID As String = ring.Stiff_Ring_ID & ": " & ring.Desc(Units)
                                SortedElements(j + 1) = ring.Stiff_Ring_ID & ": " & ring.Desc(Units)
                                Description_Ring.Add(ID)
                                Row_Wt.Add(Wt_temp)
                                Row_Elev.Add(Elev)
                                Wt += Wt_temp
                                COG = COG + Wt_temp * Elev
                                Call RisMasses.AddJointLd(ID, Elev, Wt_temp, "Dead", Wt_temp)
                            End If
                        Next
                    Catch ex As Exception
                        Throw ex
                    End Try
                    ' COG is the weight-weighted mean elevation, Σ(w·e)/Σw. It is 0 when nothing
                    ' was weighed.
                    If Wt > 0 Then
                        COG = COG / Wt
                    Else
                        COG = 0
                    End If
                    ' The Total row is appended after the per-ring rows, with the summed weight
                    ' and the COG as its elevation.
                    Description_Ring.Add("Total")
                    Row_Wt.Add(Arraylist_Summation(Row_Wt))
                    Row_Elev.Add(COG)
                    If Description_Ring.Count > 0 Then
                        Dim Wt_String = Unit_Wt.SendStrToForm(Wt, Units, True, False)
                        Dim COG_String = Unit_Elev.SendStrToForm(COG, Units, True, False)
                        Output.AddWtCog("Stiffening Rings", Wt, COG, TOC)
                        Dim Output_Table As New clsTableData
                        With Output_Table
                            .Cols.AddCol("Description", "", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, Description_Ring, "ENGLISH", Units)
                            .Cols.AddCol("Elevation", "", Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, Row_Elev, "ENGLISH", Units)
                            .Cols.AddCol("Weight", "", Unit_Wt, HorizontalAlignment.Right, HorizontalAlignment.Center, Row_Wt, "ENGLISH", Units)
                            .SetAll("", "", "", 4, 90, Font_Normal, Font_Normal, True, True, False, True, True, HorizontalAlignment.Left, False)
                        End With
                        Output.AddTable(Output_Table, Nothing)
                        Output.AddBlank()
                    End If
                Else
                    Wt = 0
                    COG = 0
                    Output = Nothing
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub 'Weight and COG of stiffening rings & baseplate

#Region "FileName IO"
#Region "v5.2   (10/22/07)"
        ''' <summary>
        ''' Opens the given file at its start and closes it again, reading no data.
        ''' </summary>
        Sub FileIO_v5295(ByVal filename As String, ByVal versionnum As Integer)
            Dim v As Integer
            Try
                v = FreeFile()
                FileOpen(v, filename, OpenMode.Input)
                Seek(v, 1)
                FileClose(v)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region
#Region "findkeyword"
        ''' <summary>
        ''' Same search as the stiffener collection's findkeyword. It reads lines until one starting
        ''' with "=" matches keyword, trimmed and ignoring case, and sets retval to 99 when the file
        ''' ends first.
        ''' </summary>
        Sub findkeyword(ByRef index As Short, ByRef keyword As String, Optional ByRef retval As Short = 0)
            Static nextstr As String
            Static nn As String
            Static fc As String
            Static keylen As Short
            Static keystr As String
            Dim keyteststr As String
            Try
                retval = 0
                Do
                    nextstr = LineInput(index)
                    nn = StripQuotesEnds(nextstr)
                    fc = Left(LTrim(nn), 1)
                    If fc = "=" Then
                        'Fixed a bug where it was not throwing out the first character of the name.
                        nn = RTrim(LTrim(Mid(LTrim(nn), 2)))
                        keylen = CShort(Len(nn))
                        keystr = Right(nn, keylen)
                        keyteststr = UCase(Trim(keystr.ToCharArray)) 'changes value into string and strips out the blanks
                        If keyteststr = UCase(Trim(keyword.ToCharArray)) Then
                            Exit Sub
                        End If
                    End If
                Loop Until EOF(index)
                If EOF(index) = True Then retval = 99
                Exit Sub
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region
#End Region
        Private ReadOnly Property getAppDataPath() As String
            Get
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\ValretroStack"
            End Get
        End Property
    End Class
#Region "Sort_RisStiffRing/Element withing Collection"
    ''' <summary>
    ''' Orders rings by rising elevation and returns 0 for equal elevations.
    ''' </summary>
    Public Class clsComparerRisStiffRing_Ascending : Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Try
                Dim stiff_ring1 As clsRiserStiffeningRing = CType(x, clsRiserStiffeningRing)
                Dim stiff_ring2 As clsRiserStiffeningRing = CType(y, clsRiserStiffeningRing)
                Dim Elev1, Elev2 As Double
                Elev1 = stiff_ring1.Elevation
                Elev2 = stiff_ring2.Elevation
                If Elev1 = Elev2 Then Return 0
                If Elev1 > Elev2 Then Return 1
                If Elev1 < Elev2 Then Return -1
                Exit Function
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Orders rings by falling elevation. SortCollection uses this comparer, which puts the highest
    ''' ring at index 0.
    ''' </summary>
    Public Class clsComparerRisStiffRing_Descending : Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Try
                Dim stiff_ring1 As clsRiserStiffeningRing = CType(x, clsRiserStiffeningRing)
                Dim stiff_ring2 As clsRiserStiffeningRing = CType(y, clsRiserStiffeningRing)
                Dim Elev1, Elev2 As Double
                Elev1 = stiff_ring1.Elevation
                Elev2 = stiff_ring2.Elevation
                If Elev1 = Elev2 Then Return 0
                If Elev1 > Elev2 Then Return -1
                If Elev1 < Elev2 Then Return 1
                Exit Function
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class
#End Region
End Module
