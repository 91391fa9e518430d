' Holds one input record per parameter (clsUserInput) and ordered collections of them
' (clsUserInputCollection), and moves their values between storage, a four-column DataGridView and
' report output. A form first calls Datagrid_Initialize to build the Parameter, Description, Value
' and Units columns and set the shared cell colors. It then calls Datagrid_Load, which fills one
' row per record and picks a text, button, checkbox or combo cell from the entry type. Edited text
' comes back through GetValFromDGV, which converts it to the record's native units and stores it,
' while SetValToDGV writes values the other way. Output flattens the collection, minus inactive
' override parameters, into a one- or two-column clsOutput_Collection.
Imports System.Windows.Forms
Imports System.Drawing
Imports RallaVik.ValretroUnits
Imports RallaVik.ValretroFileIO
Imports RallaVik.ValretroOutput
Imports RallaVik.ValretroFunctions

Public Module ValretroInput
    Public Const Menu_SF As String = "MENU_SF"
    Public Const Menu_StiffRIng As String = "MENU_STIFFRING"

    ''' <summary>
    ''' Shared by every grid built in this module. Datagrid_Initialize assigns these colors and
    ''' Datagrid_Load reads them, so loading before initializing styles rows with default, empty
    ''' colors.
    ''' </summary>
    Friend CellReadOnly As strucCellColors
    Friend CellWrite As strucCellColors
    Friend CellTitle As strucCellColors

    ''' <summary>
    ''' clsUserInput is used to store input data for a single 'variable'.  This is the basis of the datagridview on each form from which input data is entered.
    ''' </summary>
    ''' <remarks>Input data can be stored in a specificed unit of length for subsequence use or the input units can be over-ridden by setting the Units_Displayed_Override variable and then accessing
    ''' the data using the Displayed Units</remarks>
    Public Class clsUserInput
        ''' <summary>
        ''' Key for the record. FindUI, GetUnitSys and the grid row lookups in GetValFromDGV and
        ''' SetValToDGV all locate records by this name.
        ''' </summary>
        Public Property Parameter As String
        Public Property Description As String
        ''' <summary>
        ''' Holds a number, string or Boolean depending on EntryType. Numeric values are held in the
        ''' unit system named by Units_Native.
        ''' </summary>
        Public Property ValueInput As Object
        Public Property Units_Native As String  'Either "ENGLISH" or "METRIC", Units that the data is actually stored in
        Public Property Units_Displayed_Override As String  'Units of "METRIC", "ENGLISH" or Nothing, when data is displayed on a form, the local units will be used unless this variable is set other than Nothing
        ''' <summary>
        ''' Supplies the conversion factor, the metric and English unit labels and the text
        ''' formatting used by every display and read-back method here.
        ''' </summary>
        Public Property UnitType As clsUnit
        Public Property EntryType As String  'Either "SINGLE", "DOUBLE", "INTEGER" or "STRING", "DROPDOWN", "CHECKBOX", 
        Public Property ToolTip As String
        Public Property Menu As String
        Public Property Tag As String
        ''' <summary>
        ''' Items for the combo cell built by Datagrid_Load. Only DROPDOWN records fill it, through
        ''' SetDropDown.
        ''' </summary>
        Public Property DropDownList As ArrayList
        ''' <summary>
        ''' Backing flag for Read_Only. The public property exposes it as a string.
        ''' </summary>
        Private _Read_Only As Boolean
        Public Property Read_Only As String
            Get
                ' CStr turns the flag into "True" or "False". Datagrid_Load converts it back with
                ' CBool before locking the row.
                Return CStr(_Read_Only)
            End Get
            Set(value As String)
                ' CBool accepts "True"/"False" or numeric text. Any other string raises an
                ' exception here.
                _Read_Only = CBool(value)
            End Set
        End Property

        'Has to be kept in sync with clsUserInputCol routine "Add"
        Public Sub SetAll(ByVal _Parameter As String,
                          ByVal _Description As String,
                          ByVal _ValueInput As Object,
                          ByVal _Units_Native As String,
                          ByVal _UnitType As clsUnit,
                          ByVal _EntryType As String,
                          ByVal _ToolTip As String,
                          Optional ByVal Mnu As String = "",
                          Optional ByVal Tag As String = "",
                          Optional ByVal _Units_Displayed_Override As String = Nothing,
                          Optional ByVal _Read_Only As Boolean = False)


            ' Each argument is copied straight into its property with no unit conversion, so
            ' _ValueInput must already be in _Units_Native. DropDownList is reset to Nothing, so
            ' dropdown records are built with SetDropDown instead.
            Parameter = _Parameter
            Description = _Description
            EntryType = _EntryType
            UnitType = _UnitType
            ToolTip = _ToolTip
            Units_Native = _Units_Native
            DropDownList = Nothing
            ValueInput = _ValueInput
            Units_Displayed_Override = _Units_Displayed_Override
            Menu = Mnu
            ' The Boolean argument is converted to "True" or "False" by the string-typed property.
            Read_Only = _Read_Only
            ' Me is needed because the parameter named Tag hides the property of the same name.
            Me.Tag = Tag
        End Sub

        ''' <summary>
        ''' Field-by-field copy. The strings are immutable, but DropDownList and UnitType are
        ''' references, so the copy and the original share the same list and unit objects. Read_Only
        ''' makes a round trip through its string form.
        ''' </summary>
        Public Function Clone() As clsUserInput
            Dim NewUI As New clsUserInput
            With NewUI
                .Parameter = Parameter
                .Description = Description
                .ValueInput = ValueInput
                .Units_Native = Units_Native
                .Units_Displayed_Override = Units_Displayed_Override
                .UnitType = UnitType
                .EntryType = EntryType
                .ToolTip = ToolTip
                .Menu = Menu
                .Tag = Tag
                .DropDownList = DropDownList
                .Read_Only = Read_Only
            End With
            Return NewUI
        End Function

        'Simple basic entry data of value and units. The data is converted into internal program units of inches for storage
        Public Sub Create(ByVal Val1 As Object,
                          ByVal Units As String,
                          ByVal _UnitType As clsUnit,
                          ByVal _EntryType As String)
            Try

                ' Units_Native, Units_Displayed_Override, Tag and Read_Only are not touched here,
                ' so they keep whatever values the instance already had.
                Parameter = ""
                Description = ""
                EntryType = _EntryType
                UnitType = _UnitType
                ToolTip = ""
                DropDownList = Nothing
                Menu = ""

                'Convert data into inches from native units
                If Units = "ENGLISH" Then
                    ValueInput = Val1
                Else
                    ValueInput = Val1 * UnitType.English_Per_Metric
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Fully populates raw httc dropdown lists without the need for DG2 to update the data, since DG2 is not shown 
        ''' </summary>
        ''' <param name="Param">Parameter</param>
        ''' <param name="Desc">Description</param>
        ''' <param name="Val11">Value</param>
        ''' <param name="Drop_Down_List">Drowdown list</param>
        ''' <param name="Tool_Tip">Tool Tip</param>
        ''' <param name="Units">'ENGLISH' or 'METRIC'.  Tells us how to store the data (always store in English but can convert from Metric here)</param>
        ''' <remarks></remarks>
        Public Sub SetDropDown(ByVal Param As String,
                               ByVal Desc As String,
                               ByVal Val11 As Object,
                               ByVal Drop_Down_List As ArrayList,
                               ByVal Tool_Tip As String,
                               ByVal Mnu As String,
                               ByVal Units As String,
                               Optional _Tag As String = "")
            Try
                Parameter = Param
                Description = Desc
                ' Dropdown records always get entry type DROPDOWN and Unit_String, whatever type
                ' the value has.
                EntryType = "DROPDOWN"
                UnitType = Unit_String
                ToolTip = Tool_Tip
                DropDownList = Drop_Down_List
                Menu = Mnu
                Tag = _Tag
                ' A missing value becomes an empty string, which the string test below then stores
                ' unchanged.
                If Val11 Is Nothing Then Val11 = New String("") 'If no value sent, create a blank starting value

                'Convert data into inches from native units 
                If Units = "ENGLISH" Then
                    ValueInput = Val11
                ElseIf Val11.GetType() Is GetType(System.String) Then 'If the parameter is a string, don't try to change to metric
                    ValueInput = Val11
                Else
                    If IsError(Val11 * UnitType.English_Per_Metric) Then    'If fail, don't try to change to metric, e.g. thread description
                        ValueInput = Val11
                    Else
                        ValueInput = Val11 * UnitType.English_Per_Metric
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' The Get and Set wrappers below read or assign the properties directly. GetUnitType
        ''' returns the clsUnit typed as Object.
        ''' </summary>
        Public Function GetParameter() As String
            Return Parameter
        End Function

        Public Function GetDescription() As String
            Return Description
        End Function

        Public Function GetValueInput() As Object
            Return ValueInput
        End Function

        Public Function GetUnitType() As Object
            Return UnitType
        End Function

        Public Function GetDropDownList() As ArrayList
            Return DropDownList
        End Function

        Public Function GetToolTip() As String
            ' In VB, comparing a string with Nothing also matches "", so both a missing and a
            ' blank tool tip fall back to the description.
            If ToolTip = Nothing Then Return Description Else Return ToolTip
        End Function

        Public Function GetEntryType() As String
            Return EntryType
        End Function

        Public Function GetMenu() As String
            Return Menu
        End Function

        Public Sub SetValueInput(ByVal val1 As Object, ByVal Units As String)
            Try
                ' Records with Unit_None keep the value exactly as given in any units. Other
                ' records scale non-ENGLISH input into English storage, the same way Create does.
                If UnitType = Unit_None Then
                    ValueInput = val1
                Else
                    If Units = "ENGLISH" Then
                        ValueInput = val1
                    Else
                        ValueInput = val1 * UnitType.English_Per_Metric
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Sub SetParameter(ByVal val1 As String)
            Parameter = val1
        End Sub

        Public Sub SetMenu(ByVal val1 As String)
            Menu = val1
        End Sub

        Public Sub SetDescription(ByVal val1 As String)
            Description = val1
        End Sub

        Public Sub SetEntryType(ByVal val1 As String)
            EntryType = val1
        End Sub

        Public Sub SetUnitType(ByVal val1 As clsUnit)
            UnitType = val1
        End Sub


        ''' <summary>
        ''' Set units of a UserInput where 'UnitSystem' is actual system and 'Units_Displayed_Override' overides that, first if Units_Displayed_Override is other than Nothing, second if it is other than Nothing, use the UnitSystem
        ''' </summary>
        ''' <param name="UnitSystem"></param>
        ''' <remarks></remarks>
        Public Function GetUnits(ByVal UnitSystem As String) As String
            Try
                'If we are over-riding the local units, then use the over-ride
                If Not Units_Displayed_Override = "" Then
                    If Units_Displayed_Override = "METRIC" Then Return UnitType.Metric_Unit Else Return UnitType.English_Unit
                End If

                'Not over-riding the local units, so use the local unit system
                If UnitSystem = "METRIC" Then Return UnitType.Metric_Unit Else Return UnitType.English_Unit
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Sets the input variable and writes to a DGV text string
        ''' </summary>
        ''' <param name="Units_DGV"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SendStrToDGV(ByVal Units_DGV As String) As String
            Try
                'If we are over-riding the local units, then use the over-ride
                Dim Units As String
                ' The override replaces the grid's unit system. For example, Units_DGV "ENGLISH"
                ' with override "METRIC" formats the value as METRIC.
                If Units_Displayed_Override = Nothing Then
                    Units = Units_DGV
                Else
                    Units = Units_Displayed_Override
                End If

                ' Non-dimensional and English-stored values are passed to SendStrToForm with the
                ' chosen units, and any conversion is left to the unit class. Only METRIC-stored
                ' values are converted in this method.
                If UnitType.NonDimensional Then
                    Return UnitType.SendStrToForm(ValueInput, Units)
                ElseIf Units_Native = "ENGLISH" Then
                    Return UnitType.SendStrToForm(ValueInput, Units)
                ElseIf Units_Native = "METRIC" Then
                    If Units = "METRIC" Then
                        Return UnitType.SendStrToForm(ValueInput, "NONE")   'Return metric data, do not round at all
                    ElseIf Units = "ENGLISH" Then
                        ' CDbl requires ValueInput to hold a numeric value or numeric text on this
                        ' path.
                        Dim dblVal As Double = UnitType.Conversion(CDbl(ValueInput), "METRIC", "ENGLISH")
                        Return UnitType.SendStrToForm(dblVal, "ENGLISH")  'Return inches, round at 1/16th
                    Else  'Can't decipher UnitSystem
                        Return UnitType.SendStrToForm(ValueInput, Units)
                    End If
                Else    'Can't decipher Units_Native
                    Return UnitType.SendStrToForm(ValueInput, Units)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetValFromDGV(ByVal Text_DGV As String, ByVal Units_DGV As String) As Object
            Try
                ' Reverses SendStrToDGV: the cell text is turned back into native units and also
                ' written into ValueInput, so reading the grid updates the record. The caller's
                ' Units_DGV alone decides how the text is read.
                If UnitType.NonDimensional Then
                    ' Non-dimensional records store the cell text as it is.
                    ValueInput = Text_DGV
                Else
                    If Units_Native = "ENGLISH" Then
                        ValueInput = UnitType.GetValFromForm(Text_DGV, Units_DGV)
                    ElseIf Units_Native = "METRIC" Then
                        If Units_DGV = "METRIC" Then 'String is returned in METRIC, so return a value
                            ' Val reads the leading number and ignores trailing text, so "12.5 mm"
                            ' gives 12.5 and text with no leading number gives 0.
                            ValueInput = Val(Text_DGV)
                        ElseIf Units_DGV = "ENGLISH" Then
                            Dim dblVal = Val(Text_DGV)
                            ' ENGLISH text for a METRIC-stored record is converted from English to
                            ' METRIC, the opposite direction of the conversion in SendStrToDGV.
                            ValueInput = UnitType.Conversion(dblVal, "ENGLISH", "METRIC")
                        Else  'Can't decipher UnitSystem
                            ValueInput = Text_DGV
                        End If
                    Else    'Can't decipher Units_Native
                        ValueInput = Text_DGV

                    End If
                End If
                ' The stored native-unit value is both kept on the record and returned to the
                ' caller.
                Return ValueInput
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetValueFmt(ByVal UnitSystem As String) As String
            Try
                ' Formats without consulting Units_Displayed_Override. English-stored and
                ' non-dimensional values go straight to SendStrToForm in UnitSystem.
                If UnitType.NonDimensional Then
                    Return UnitType.SendStrToForm(ValueInput, UnitSystem)
                ElseIf Units_Native = "ENGLISH" Then
                    Return UnitType.SendStrToForm(ValueInput, UnitSystem)
                ElseIf Units_Native = "METRIC" Then
                    ' METRIC-stored values are treated as text, parsed as METRIC by
                    ' GetValFromForm, then formatted in the requested system.
                    Dim strVal As String = ValueInput
                    Dim dblVal = UnitType.GetValFromForm(strVal, "METRIC")
                    Return UnitType.SendStrToForm(dblVal, UnitSystem)
                Else
                    ' Values with unrecognized native units use Str, which puts a leading space in
                    ' front of non-negative numbers.
                    Return Str(ValueInput)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetValueUnitString(ByVal UnitSystem As String) As String
            Try
                ' Unit_None records return the raw value with no formatting or unit label. All
                ' others return the formatted value, a space, then Metric_Unit for "METRIC" or
                ' English_Unit for any other system.
                If UnitType = Unit_None Then
                    Return ValueInput
                Else
                    If UnitSystem = "METRIC" Then
                        Dim MetUnit = GetValueFmt(UnitSystem) & " " & UnitType.Metric_Unit
                        Return MetUnit
                    Else
                        Dim EngUnit = GetValueFmt(UnitSystem) & " " & UnitType.English_Unit.ToString
                        Return EngUnit
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetTag() As String
            ' Returns "" instead of Nothing, so grid cells receive an empty string as their Tag.
            If Tag = Nothing Then Return "" Else Return Tag
        End Function

    End Class

    ''' <summary>
    ''' Ordered, index-addressed list of clsUserInput records built on CollectionBase. Insertion
    ''' order is the row order in Datagrid_Load and the line order in Output.
    ''' </summary>
    Public Class clsUserInputCollection
        Inherits CollectionBase

        ''' <summary>
        ''' Add a clsUserInput
        ''' </summary>
        ''' <remarks>Has to be kept in sync with clsUserInput routing 'SetAll'</remarks>
        Public Sub Add(ByVal Param As String, ByVal Desc As String, ByVal Val1 As Object, ByVal Units_Native As String, ByVal UnitType As Object, ByVal EntryType As String, ByVal Tool_Tip As String, Optional ByVal Menu As String = "", Optional ByVal Tag As String = "", Optional ByVal Units_Displayed_Override As String = Nothing, Optional ByVal Read_Only As Boolean = False)
            'Can't over-ride to 'CHECKBOX', since that's a comparison of 2 items and never a real unit
            If Units_Displayed_Override <> "METRIC" And Units_Displayed_Override <> "ENGLISH" Then Units_Displayed_Override = Nothing

            ' By this point any override other than METRIC or ENGLISH, including "" or a
            ' misspelling, has been reduced to Nothing. GetUnits and SendStrToDGV then fall back
            ' to the grid's units.
            Dim NewUI As New clsUserInput
            ' The arguments are positional, so their order must match SetAll's parameter list.
            ' UnitType arrives as Object and is converted to clsUnit when SetAll receives it.
            NewUI.SetAll(Param, Desc, Val1, Units_Native, UnitType, EntryType, Tool_Tip, Menu, Tag, Units_Displayed_Override, Read_Only)
            List.Add(NewUI)
        End Sub

        ''' <summary>
        ''' Adds the given instance itself, not a copy, so later edits through either reference are
        ''' shared.
        ''' </summary>
        Public Sub Add(ByVal UI As clsUserInput)
            List.Add(UI)
        End Sub

        ''' <summary>
        ''' Appends the other collection's records by reference, in their order. The source
        ''' collection is left unchanged.
        ''' </summary>
        Public Sub Add(ByVal UI_Col As clsUserInputCollection)
            For Each UI As clsUserInput In UI_Col
                List.Add(UI)
            Next
        End Sub

        ''' <summary>
        ''' Copies records by reference like Add(collection) but skips inactive overrides. A record
        ''' is skipped if its Parameter contains "O_" anywhere (case-sensitive) and its value reads
        ''' as 0 through Val. Example: "O_TS" with "0" or "" is skipped, "O_TS" with "0.25" is kept,
        ''' and "TS" with 0 is kept.
        ''' </summary>
        Public Sub AddStripUnusedOverrides(ByVal UI_Col As clsUserInputCollection)
            Try
                For Each UI As clsUserInput In UI_Col
                    'Skip overrides that are not active
                    If UI.Parameter.Contains("O_") And Val(UI.ValueInput) = 0 Then Continue For
                    List.Add(UI)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Units defaults to ENGLISH, so numeric dropdown values are stored unconverted unless
        ''' METRIC is passed.
        ''' </summary>
        Public Sub AddDropDown(ByVal Param As String, ByVal Desc As String, ByVal Val1 As Object, ByVal Drop_Down_List As ArrayList,
                               ByVal Tool_Tip As String, Optional ByVal Units As String = "ENGLISH", Optional ByVal Menu As String = "",
                               Optional ByVal Tag As String = "")
            Try
                Dim NewUI As New clsUserInput
                NewUI.SetDropDown(Param, Desc, Val1, Drop_Down_List, Tool_Tip, Menu, Units, Tag)
                List.Add(NewUI)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Checkbox records are stored as ENGLISH with Unit_String and no override. Datagrid_Load
        ''' puts Val1 into a checkbox cell unformatted, and Output passes it through
        ''' Boolean_To_String.
        ''' </summary>
        Public Sub AddCheckbox(ByVal Param As String, ByVal Desc As String, ByVal Val1 As Object, ByVal Tool_Tip As String, Optional ByVal Menu As String = "", Optional ByVal Tag As String = "")
            Try
                Dim NewUI As New clsUserInput
                NewUI.SetAll(Param, Desc, Val1, "ENGLISH", Unit_String, "CHECKBOX", Tool_Tip, Menu, Tag)
                List.Add(NewUI)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


        ''' <summary>
        ''' An index outside 0 to Count-1 shows a message box, removes nothing and returns normally.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                System.Windows.Forms.MessageBox.Show("Index not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        ''' <summary>
        ''' Default property, so coll(i) returns the record at position i.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsUserInput
            Get
                Return List.Item(index)
            End Get
        End Property

        ''' <summary>
        ''' Each record is duplicated with clsUserInput.Clone, so changing a field on a copy leaves
        ''' the original record alone. DropDownList and UnitType objects stay shared between them.
        ''' </summary>
        Public Function Clone() As clsUserInputCollection
            Dim NewCol As New clsUserInputCollection
            With NewCol
                For Each UserInput As clsUserInput In List
                    NewCol.Add(UserInput.Clone)
                Next
            End With
            Return NewCol
        End Function

        ''' <summary>
        ''' This accessor and the ones below go through List.Item, so an out-of-range index raises
        ''' the list's range exception instead of showing the message that Remove shows.
        ''' </summary>
        Public Function getValue(ByVal index As Integer) As Object
            Try
                Dim UI As clsUserInput = List.Item(index)
                Dim ValOut = UI.GetValueInput
                Return ValOut
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Delegates to SetValueInput, so a METRIC value is scaled into English storage unless the
        ''' record has Unit_None.
        ''' </summary>
        Public Sub setValue(ByVal Index As Integer, ByVal val1 As Object, ByVal Units As String)
            Try
                Dim UI As clsUserInput = List.Item(Index)
                UI.SetValueInput(val1, Units)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Function getParameter(ByVal index As Integer) As String
            Try
                Dim UI As clsUserInput = List.Item(index)
                Dim StrOut = UI.Parameter
                Return StrOut
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Sub setParameter(ByVal Index As Integer, ByVal val1 As String)
            Try
                Dim UI As clsUserInput = List.Item(Index)
                UI.SetParameter(val1)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Function getDescription(ByVal index As Integer) As String
            Try
                Dim UI As clsUserInput = List.Item(index)
                Dim StrOut = UI.GetDescription
                Return StrOut
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Sub setDescription(ByVal Index As Integer, ByVal val1 As String)
            Try
                Dim UI As clsUserInput = List.Item(Index)
                UI.SetDescription(val1)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Sub setEntryType(ByVal Index As Integer, ByVal val1 As String)
            Try
                Dim UI As clsUserInput = List.Item(Index)
                UI.SetEntryType(val1)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Function getEntryType(ByVal index As Integer) As String
            Try
                Dim UI As clsUserInput = List.Item(index)
                Dim StrOut = UI.GetEntryType
                Return StrOut
            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Write Collection to a file
        ''' </summary>
        ''' <param name="FileName">File name</param>
        ''' <param name="ReadOrWrite"></param>
        Public Sub FileIO(ByVal FileName As String, ByVal ReadOrWrite As String, ByVal GProgVer As Integer)
            ' Reads or writes only the version number through LineIO. WRITE opens FileName for
            ' output and supplies GProgVer, REFRESH opens no file and passes handle 99, and any
            ' other mode opens the file for input.
            Dim VersionNum As String = ""
            Dim Line As String = ""
            Dim FileNum As Integer
            Try
                ReadOrWrite = UCase(ReadOrWrite)

                'Test for lazy test condition
                If Len(FileName) = 0 Or FileName = "*.wnd" Then
                    MsgBox("You must select 'File-Save As' on the main menu to save the file.  Caution file is not saved.")
                    Exit Sub
                End If

                'Get a file
                FileNum = FreeFile()
                If Not FileName = "REFRESH" Then
                    If ReadOrWrite = "WRITE" Then
                        FileOpen(FileNum, FileName, OpenMode.Output, OpenAccess.Write)
                        VersionNum = GProgVer  'Last version number that this will run under
                    Else
                        FileOpen(FileNum, FileName, OpenMode.Input, OpenAccess.Read)
                        ' Reads the first field. If it is "= VERSION" after trimming and
                        ' upper-casing, the file is closed and nothing more is read. Otherwise
                        ' Seek returns to position 1, so LineIO reads from the start of the file.
                        Input(FileNum, Line)
                        If Trim(UCase(Line)) = "= VERSION" Then
                            FileClose(FileNum)
                            Exit Sub
                        Else
                            Seek(FileNum, 1)
                        End If
                    End If
                Else
                    ' REFRESH uses the fixed number 99 with no FileOpen, and the close after
                    ' LineIO is skipped for it.
                    FileNum = 99
                End If
                ' In read mode VersionNum starts as "". The last argument, "0000", is passed to
                ' LineIO along with the field name.
                Call LineIO(FileNum, ReadOrWrite, "VersionNum", VersionNum, "0000")
                If FileNum <> 99 Then FileClose(FileNum)

            Catch ex As Exception
                ' The file is also closed on failure. The version number is the only field this
                ' routine passes to LineIO.
                FileClose(FileNum)
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Widths come from list positions 0 to 3 in the order Parameter, Description, Value,
        ''' Units. A list with fewer than four entries raises from the index lookup.
        ''' </summary>
        Public Sub Datagrid_Initialize(ByRef DG As DataGridView, ByVal Col_Width_List As ArrayList)
            Datagrid_Initialize(DG, CInt(Col_Width_List(0)), CInt(Col_Width_List(1)), CInt(Col_Width_List(2)), CInt(Col_Width_List(3)))
        End Sub

        ''' <summary>
        ''' Has to be called before Datagrid_Load
        ''' </summary>
        ''' <param name="DG"></param>
        ''' <param name="Width_Param"></param>
        ''' <param name="Width_Desc"></param>
        ''' <param name="Width_Value"></param>
        ''' <param name="Width_Units"></param>
        ''' <remarks></remarks>
        Public Sub Datagrid_Initialize(ByRef DG As DataGridView,
                                       Optional ByVal Width_Param As Integer = 70, Optional ByVal Width_Desc As Integer = 250,
                                       Optional ByVal Width_Value As Integer = 110, Optional ByVal Width_Units As Integer = 50)
            ' Columns are rebuilt from scratch on each call. Indexes 0 to 3, used throughout
            ' Datagrid_Load, GetValFromDGV and SetValToDGV, therefore mean Parameter, Description,
            ' Value and Units.
            Try
                With DG
                    ' This should clear elements in a combobox cell
                    .Columns.Clear()

                    'Set standard cell colors
                    CellReadOnly.ForeColor = Color.Black
                    ' These module-wide colors are reused by Datagrid_Load for DESCRIPTION, TITLE
                    ' and BUTTON rows.
                    CellReadOnly.BackColor = Color.White
                    CellWrite.ForeColor = Color.Blue
                    CellWrite.BackColor = Color.White
                    CellTitle.ForeColor = Color.Red
                    CellTitle.BackColor = Color.LightGreen

                    'Set selection to a full row
                    .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                    ' Full-row selection plus edit-on-enter lets the user type into the Value cell
                    ' as soon as it is entered.
                    .EditMode = DataGridViewEditMode.EditOnEnter

                    'Add columns
                    Dim Column As Integer
                    ' Columns.Add returns the new column's index, which the following lines use to
                    ' style that column.
                    Column = .Columns.Add("Parameter", "Parameter")
                    .Columns(Column).Width = Width_Param
                    .Columns(Column).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Columns(Column).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .Columns(Column).DefaultCellStyle.BackColor = CellReadOnly.BackColor
                    .Columns(Column).DefaultCellStyle.ForeColor = CellReadOnly.ForeColor
                    .Columns(Column).ReadOnly = True

                    Column = .Columns.Add("Description", "Description")
                    .Columns(Column).Width = Width_Desc
                    .Columns(Column).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Columns(Column).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .Columns(Column).DefaultCellStyle.BackColor = CellReadOnly.BackColor
                    .Columns(Column).DefaultCellStyle.ForeColor = CellReadOnly.ForeColor
                    .Columns(Column).ReadOnly = True

                    Column = .Columns.Add("Value", "Value")
                    .Columns(Column).Width = Width_Value
                    .Columns(Column).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Columns(Column).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Columns(Column).DefaultCellStyle.BackColor = CellWrite.BackColor
                    .Columns(Column).DefaultCellStyle.ForeColor = CellWrite.ForeColor
                    ' Only the Value column is editable by default. Datagrid_Load can still lock
                    ' individual rows or cells.
                    .Columns(Column).ReadOnly = False

                    Column = .Columns.Add("Units", "Units")
                    .Columns(Column).Width = Width_Units
                    .Columns(Column).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Columns(Column).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Columns(Column).DefaultCellStyle.BackColor = CellReadOnly.BackColor
                    .Columns(Column).DefaultCellStyle.ForeColor = CellReadOnly.ForeColor
                    .Columns(Column).ReadOnly = True
                End With
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Loads a collection into a datagridview.  If the entry type is checkbox, then load into a checkbox cell
        ''' </summary>
        ''' <param name="dgv"></param>
        ''' <param name="units"></param>
        ''' <remarks></remarks>
        Public Sub Datagrid_Load(ByRef dgv As DataGridView, ByVal units As String, Optional ByVal Flage As Boolean = True, Optional ByVal GridButton As Boolean = False)
            ' Rows are rebuilt from the collection on each call, so any grid edits not yet read
            ' back through GetValFromDGV are discarded.
            dgv.SelectAll()
            dgv.Rows.Clear()
            ' With the new-row placeholder disabled, Rows.Count - 1 below is the row just added
            ' rather than the blank entry row.
            dgv.AllowUserToAddRows = False
            Try
                Dim Row As Integer
                Dim Cell0 As System.Windows.Forms.DataGridViewButtonCell
                Dim CheckCell As System.Windows.Forms.DataGridViewCheckBoxCell
                For i As Integer = 0 To List.Count - 1
                    'Add row to the table
                    Dim UserInput As clsUserInput = List.Item(i)
                    With dgv
                        .Rows.Add()
                        Row = .Rows.Count - 1
                        ' The record's tool tip, or its description when the tool tip is blank,
                        ' goes on every cell of the row. Some cases below set single cells again
                        ' with the same text.
                        For j = 0 To .Rows(Row).Cells.Count - 1
                            .Rows(Row).Cells(j).ToolTipText = UserInput.GetToolTip
                        Next

                        .Rows(Row).Cells(0).ReadOnly = True
                        .Rows(Row).Cells(1).ReadOnly = True
                        .Rows(Row).Cells(2).ReadOnly = False
                        .Rows(Row).Cells(3).ReadOnly = True
                        ' Comparisons are case-sensitive, so entry types must be upper-case. A
                        ' type not listed leaves the row with only tool tips and read-only flags.
                        Select Case UserInput.GetEntryType
                            Case "SINGLE", "DOUBLE", "INTEGER", "STRING"
                                .Rows(Row).Cells(0).Value = UserInput.GetParameter
                                .Rows(Row).Cells(1).Value = UserInput.GetDescription
                                .Rows(Row).Cells(2).Value = UserInput.SendStrToDGV(units)
                                .Rows(Row).Cells(3).Value = UserInput.GetUnits(units)

                                ' The string flag is converted back with CBool. A read-only record
                                ' locks its whole row and grays its value cell.
                                If CBool(UserInput.Read_Only) Then
                                    .Rows(Row).ReadOnly = True
                                    .Rows(Row).Cells(2).Style.BackColor = Color.LightGray
                                End If
                            ' DESCRIPTION and TITLE rows show text only in the Description column
                            ' and lock the whole row. TITLE rows also take the title colors.
                            Case "DESCRIPTION"
                                .Rows(Row).Cells(1).Value = UserInput.GetDescription
                                .Rows(Row).DefaultCellStyle.BackColor = CellReadOnly.BackColor
                                .Rows(Row).DefaultCellStyle.ForeColor = CellReadOnly.ForeColor
                                .Rows(Row).Cells(2).ReadOnly = True
                                .Rows(Row).ReadOnly = True
                            Case "TITLE"
                                .Rows(Row).Cells(1).Value = UserInput.GetDescription
                                .Rows(Row).DefaultCellStyle.BackColor = CellTitle.BackColor
                                .Rows(Row).DefaultCellStyle.ForeColor = CellTitle.ForeColor
                                .Rows(Row).Cells(2).ReadOnly = True
                                .Rows(Row).ReadOnly = True
                            Case "BUTTON"
                                ' With GridButton, the Value column becomes a button showing the
                                ' formatted value and carrying the record's Tag. Otherwise the
                                ' Description column becomes the button and the value stays in a
                                ' text cell.
                                If GridButton = True Then
                                    .Rows(Row).Cells(0).Value = UserInput.GetParameter

                                    Cell0 = New System.Windows.Forms.DataGridViewButtonCell
                                    .Rows(Row).Cells(1).Value = UserInput.GetDescription
                                    .Rows(Row).Cells(2) = Cell0
                                    .Rows(Row).Cells(2).Value = UserInput.SendStrToDGV(units)
                                    .Rows(Row).Cells(2).Tag = UserInput.GetTag
                                    Cell0 = Nothing

                                    ' Flage True locks the Value cell; False leaves it editable.
                                    If Flage = True Then
                                        .Rows(Row).Cells(2).ReadOnly = True
                                    Else
                                        .Rows(Row).Cells(2).ReadOnly = False
                                    End If
                                Else
                                    .Rows(Row).Cells(0).Value = UserInput.GetParameter

                                    Cell0 = New System.Windows.Forms.DataGridViewButtonCell
                                    .Rows(Row).Cells(1) = Cell0
                                    .Rows(Row).Cells(1).Value = UserInput.GetDescription
                                    .Rows(Row).Cells(1).Tag = UserInput.GetTag
                                    Cell0 = Nothing

                                    .Rows(Row).Cells(2).Value = UserInput.SendStrToDGV(units)

                                    If Flage = True Then
                                        .Rows(Row).Cells(2).ReadOnly = True
                                    Else
                                        .Rows(Row).Cells(2).ReadOnly = False
                                    End If
                                End If

                                .Rows(Row).DefaultCellStyle.ForeColor = CellReadOnly.ForeColor
                                .Rows(Row).Cells(3).Value = UserInput.GetUnits(units)
                                .Rows(Row).Cells(1).ToolTipText = UserInput.GetToolTip

                            Case "CHECKBOX"
                                .Rows(Row).Cells(0).Value = UserInput.GetParameter
                                .Rows(Row).Cells(1).Value = UserInput.GetDescription

                                ' The text cell in the Value column is replaced by a checkbox cell
                                ' before the value is assigned.
                                CheckCell = New DataGridViewCheckBoxCell
                                .Rows(Row).Cells(2) = CheckCell

                                'We can't use SendStrToDGV, since it just returns a string.  We need to set the checked aspect
                                .Rows(Row).Cells(2).Value = UserInput.GetValueInput()
                                CheckCell = Nothing

                                .Rows(Row).Cells(3).Value = UserInput.GetUnits(units)
                                .Rows(Row).Cells(2).ToolTipText = UserInput.GetToolTip  'Tool tip for checkbox cell
                            Case "DROPDOWN"
                                .Rows(Row).Cells(0).Value = UserInput.GetParameter
                                .Rows(Row).Cells(1).Value = UserInput.GetDescription

                                Dim ComboCell As DataGridViewComboBoxCell = New DataGridViewComboBoxCell

                                ' When the list is empty the Value column keeps its text cell, so
                                ' the Tag, value and ValueType below apply to that text cell.
                                If UserInput.GetDropDownList.Count > 0 Then
                                    For i1 As Integer = 0 To UserInput.GetDropDownList.Count - 1
                                        ComboCell.Items.Add(UserInput.GetDropDownList(i1))
                                    Next
                                    .Rows(Row).Cells(2) = ComboCell
                                End If
                                .Rows(Row).Cells(2).Tag = UserInput.GetTag 'Tag for combobox cell

                                'Sets default value for the cell
                                If IsComboListValidValue(ComboCell, UserInput.SendStrToDGV(units)) = True Then
                                    .Rows(Row).Cells(2).Value = UserInput.SendStrToDGV(units)
                                Else
                                    If ComboCell IsNot Nothing Then
                                        If ComboCell.Items.Count > 0 Then
                                            .Rows(Row).Cells(2).Value = ComboCell.Items(0)
                                        End If
                                    End If
                                End If
                                ' SendStrToDGV returns a String, so the cell's ValueType becomes
                                ' String.
                                .Rows(Row).Cells(2).ValueType = UserInput.SendStrToDGV(units).GetType   'Set the type to be consistant with the mixed class list

                                .Rows(Row).Cells(3).Value = UserInput.GetUnits(units)
                                .Rows(Row).Cells(2).ToolTipText = UserInput.GetToolTip  'Tool tip for combobox cell
                        End Select
                        .AllowUserToAddRows = False
                        .RowHeadersVisible = False
                    End With

                Next i
                ' Clears the selection on the first two rows, so the grid opens without those rows
                ' highlighted.
                If dgv.Rows.Count > 0 Then dgv.Rows(0).Selected = False
                If dgv.Rows.Count > 1 Then dgv.Rows(1).Selected = False
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Returns the UnitType of the first record whose Parameter matches exactly,
        ''' case-sensitive. If none matches it returns Unit_None, so SetValToDGV still has a unit
        ''' object to format with.
        ''' </summary>
        Public Function GetUnitSys(ByVal Param As String) As clsUnit
            For Each HttcInput As clsUserInput In List
                If HttcInput.GetParameter = Param Then Return HttcInput.GetUnitType
            Next
            Return Unit_None
        End Function

        ''' <summary>
        ''' Retreives value from ValretroInput Datagrid cell and returns in 'native' units of the clsUserInput collection
        ''' </summary>
        ''' <param name="Param">Value parameter</param>
        ''' <param name="Units_DGV">"METRIC" or "ENGLISH", current system of the param</param>
        ''' <param name="dgv">DGV in which the value is stored</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetValFromDGV(ByVal Param As String, ByVal Units_DGV As String, ByVal dgv As DataGridView) As Object
            ' Rows are matched with MatchStr on the Parameter cell, but the record is looked up
            ' with FindUI's exact comparison, so the row and the record must carry the same name.
            ' The first matching row wins, and Nothing is returned when no row matches.
            Try
                For i = 0 To dgv.Rows.Count - 1
                    If MatchStr(dgv.Item(0, i).Value, Param) Then
                        'Convert the cell value based on the units passed
                        Dim strDGV As String = dgv.Item(2, i).Value 'This is the Value
                        Dim UserInput = FindUI(Param)
                        ' Besides returning the value, this call overwrites the record's
                        ' ValueInput.
                        Dim ParamValue = UserInput.GetValFromDGV(strDGV, Units_DGV)   'Gets the value in Native Units
                        Return ParamValue
                    End If
                Next
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Writes double value of param to the DGV
        ''' </summary>
        ''' <param name="Param"></param>
        ''' <param name="ParamVal"></param>
        ''' <param name="Units"></param>
        ''' <param name="dgv"></param>
        ''' <remarks></remarks>
        Public Sub SetValToDGV(ByVal Param As String, ByVal ParamVal As Object, ByVal Units As String, ByRef dgv As DataGridView)
            Try
                ' A Nothing value is ignored. Every row whose Parameter matches is updated, not
                ' just the first.
                If Not ParamVal Is Nothing Then
                    For i = 0 To dgv.Rows.Count - 1
                        If MatchStr(dgv.Item(0, i).Value, Param) Then
                            Dim UnitSystem As clsUnit = GetUnitSys(Param)
                            ' Strings and Booleans are written unformatted. Other values go
                            ' through the unit's SendStrToForm in the given Units, without the
                            ' record's display override.
                            If ParamVal.GetType = GetType(String) Then
                                dgv.Item(2, i).Value = ParamVal
                            ElseIf ParamVal.GetType = GetType(Boolean) Or ParamVal.GetType = GetType(String) Then
                                dgv.Item(2, i).Value = ParamVal         'If bool or str, don't convert
                            Else
                                dgv.Item(2, i).Value = UnitSystem.SendStrToForm(ParamVal, Units)
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

#Region "Output Handling"
        ''' <summary>
        ''' Create an Output collection from a UserInput Collection
        ''' </summary>
        ''' <param name="Units">'ENGLIS' or 'METRIC'</param>
        ''' <param name="LeftSpaces">Number of speaces at left of string</param>
        ''' <param name="Use2Columns">Output with 2 columns or only 1</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Output(ByVal Units As String,
                               Optional ByVal LeftSpaces As Integer = 0,
                               Optional ByVal Use2Columns As Boolean = False,
                               Optional ByVal StripUnusedOverrides As Boolean = False,
                               Optional ByVal ProjectName As String = "") As clsOutput_Collection
            Try
                Dim Out_Col As New clsOutput_Collection
                ' Output works on a clone, so this collection's records are never touched.
                ' OutInput then holds the clone's records minus inactive overrides, as
                ' AddStripUnusedOverrides describes.
                Dim CloneInput As clsUserInputCollection = Clone() 'No strip or write occurs, this is simply a clone of current
                Dim OutInput As New clsUserInputCollection
                OutInput.AddStripUnusedOverrides(CloneInput)

                'Two column output
                If Use2Columns Then
                    Dim _UserInput As New clsUserInputCollection 'Ensures no titles or buttons are presented in the output
                    ' Width of the longest kept Parameter, used to pad names so the colons line
                    ' up. For example, names "TS" and "DIAM" give 4, so "TS" gets two spaces.
                    Dim ParamSpace As Integer = 0
                    Dim EvenCount As Boolean
                    Dim LastEntry As Integer
                    For i = 0 To OutInput.Count - 1
                        Dim _UI1 As clsUserInput = OutInput(i)
                        With _UI1
                            If .EntryType IsNot "TITLE" And .EntryType IsNot "BUTTON" Then
                                _UserInput.Add(_UI1)
                                If _UI1.Parameter.Length > ParamSpace Then ParamSpace = _UI1.Parameter.Length
                            End If
                        End With

                    Next

                    'If the number of parameters is odd, it is handled as a special case at the end of the loop
                    If Int(_UserInput.Count / 2) = _UserInput.Count / 2 Then
                        EvenCount = True
                        LastEntry = _UserInput.Count - 2
                    Else
                        EvenCount = False
                        LastEntry = _UserInput.Count - 3
                    End If

                    For i As Integer = 0 To LastEntry Step 2
                        Dim _UI1 As clsUserInput = _UserInput(i)
                        Dim _UI2 As clsUserInput = _UserInput(i + 1)
                        Dim SpaceCt1 As Integer = ParamSpace - _UI1.Parameter.Length
                        Dim Parameter1 As String = _UI1.Parameter & Space(SpaceCt1) & ": " & _UI1.Description
                        Dim Value1 As Object
                        ' Checkbox values are turned into text with Boolean_To_String. Other
                        ' values are passed in stored form, with their UnitType, for
                        ' clsOutput_Collection to format.
                        If _UI1.EntryType = "CHECKBOX" Then
                            Value1 = Boolean_To_String(_UI1.ValueInput)
                        Else
                            Value1 = _UI1.ValueInput
                        End If
                        Dim SpaceCt2 As Integer = ParamSpace - _UI2.Parameter.Length
                        Dim Parameter2 As String = _UI2.Parameter & Space(SpaceCt2) & ": " & _UI2.Description
                        Dim Value2 As Object
                        If _UI2.EntryType = "CHECKBOX" Then
                            Value2 = Boolean_To_String(_UI2.ValueInput)
                        Else
                            Value2 = _UI2.ValueInput
                        End If
                        ' Each pair is written as one output row through Add2Col, together with
                        ' the report's unit system.
                        Out_Col.Add2Col(Parameter1, Value1, _UI1.UnitType, Parameter2, Value2, _UI2.UnitType, Units, _UI2.Units_Displayed_Override)
                    Next

                    'Special case for odd number of parameters
                    If Not EvenCount Then
                        Dim _UI1 As clsUserInput = _UserInput(_UserInput.Count - 1)
                        Dim SpaceCt1 As Integer = ParamSpace - _UI1.Parameter.Length
                        Dim Parameter1 As String = _UI1.Parameter & Space(SpaceCt1) & ": " & _UI1.Description
                        Dim Value1 As Object
                        If _UI1.EntryType = "CHECKBOX" Then
                            Value1 = Boolean_To_String(_UI1.ValueInput)
                        Else
                            Value1 = _UI1.ValueInput
                        End If
                        Dim Parameter2 As String = ""
                        ' The leftover record fills the left half. The right half gets an empty
                        ' label, no value and Unit_String.
                        Out_Col.Add2Col(Parameter1, Value1, _UI1.UnitType, "", Nothing, Unit_String, Units, _UI1.Units_Displayed_Override)
                    End If


                Else 'One column output

                    'Standard output
                    If ProjectName = "" Then
                        For i As Integer = 0 To OutInput.Count - 1
                            Dim _UI1 As clsUserInput = OutInput(i)
                            With _UI1
                                If .EntryType IsNot "TITLE" And .EntryType IsNot "BUTTON" Then
                                    If .EntryType Is "CHECKBOX" Then
                                        Out_Col.Add(.Parameter, .Description, Boolean_To_String(.ValueInput), .Units_Native, .UnitType, .Units_Displayed_Override)
                                    Else
                                        Out_Col.Add(.Parameter, .Description, .ValueInput, .Units_Native, .UnitType, .Units_Displayed_Override)
                                    End If
                                End If
                            End With
                        Next
                    ElseIf UCase(ProjectName) = "MECALUG" Then
                        ' isStiff and isRepad are taken from DROPDOWN records as the loop reaches
                        ' them, so they only filter records that come later in the collection.
                        ' Until then both are "" and nothing is dropped.
                        Dim isStiff As String = ""
                        Dim isRepad As String = ""
                        For i As Integer = 0 To OutInput.Count - 1
                            Dim _UI1 As clsUserInput = OutInput(i)
                            With _UI1
                                If .EntryType IsNot "TITLE" And .EntryType IsNot "BUTTON" Then
                                    If .EntryType Is "CHECKBOX" Then
                                        Out_Col.Add(.Parameter, .Description, Boolean_To_String(.ValueInput), .Units_Native, .UnitType, .Units_Displayed_Override)
                                    Else
                                        If .EntryType Is "DROPDOWN" Then
                                            Out_Col.Add(.Parameter, .Description, .ValueInput, .Units_Native, .UnitType, .Units_Displayed_Override)
                                            ' Values are compared upper-cased, so "False" and
                                            ' "FALSE" both count as false.
                                            If UCase(.Parameter) = "ISSTIFF" Then isStiff = .ValueInput
                                            If UCase(.Parameter) = "ISREPAD" Then isRepad = .ValueInput
                                        Else
                                            ' While isStiff is "FALSE", its branch drops RT, RW
                                            ' and RL too when isRepad is "FALSE". CHECKBOX and
                                            ' DROPDOWN rows are never filtered here.
                                            If UCase(isStiff) = "FALSE" Then
                                                ' Example: with isStiff "False" and isRepad "True",
                                                ' TS, WS and DS are dropped while RT, RW and RL are
                                                ' kept.
                                                If UCase(.Parameter) = "TS" Or UCase(.Parameter) = "WS" Or UCase(.Parameter) = "DS" Or
                                                    (UCase(isRepad) = "FALSE" And (UCase(.Parameter) = "RT" Or UCase(.Parameter) = "RW" Or UCase(.Parameter) = "RL")) Then
                                                    Continue For
                                                Else
                                                    Out_Col.Add(.Parameter, .Description, .ValueInput, .Units_Native, .UnitType, .Units_Displayed_Override)
                                                End If
                                            ElseIf UCase(isRepad) = "FALSE" Then
                                                If UCase(.Parameter) = "RT" Or UCase(.Parameter) = "RW" Or UCase(.Parameter) = "RL" Then
                                                    Continue For
                                                Else
                                                    Out_Col.Add(.Parameter, .Description, .ValueInput, .Units_Native, .UnitType, .Units_Displayed_Override)
                                                End If
                                            Else
                                                Out_Col.Add(.Parameter, .Description, .ValueInput, .Units_Native, .UnitType, .Units_Displayed_Override)
                                            End If

                                        End If
                                    End If
                                End If
                            End With
                        Next
                    End If
                End If
                Return Out_Col
            Catch ex As Exception
                Throw ex
            End Try
        End Function
#End Region

        ''' <summary>
        ''' Returns the first record whose Parameter equals Param exactly, case-sensitive, or
        ''' Nothing if none does. GetValFromDGV uses the result directly.
        ''' </summary>
        Public Function FindUI(ByVal Param As String) As clsUserInput
            Try
                Dim Name As String
                For Each UI As clsUserInput In List
                    Name = UI.GetParameter
                    If Name = Param Then Return UI
                Next
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class

    ''' <summary>
    ''' A pair of colors for one kind of grid cell. The three module fields above hold the
    ''' read-only, editable and title styles.
    ''' </summary>
    Public Structure strucCellColors
        Public ForeColor As System.Drawing.Color
        Public BackColor As System.Drawing.Color
    End Structure

End Module
