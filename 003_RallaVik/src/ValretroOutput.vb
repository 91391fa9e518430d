' Builds a report as an ordered list of typed entries and then renders that list either into a
' RichTextBox or into HTML held in a StringBuilder plus a set of hashtables. Callers fill a
' clsOutput_Collection through its Add* methods, each of which creates a clsOutput and tags it
' with one of the OutputType constants. Later, RTBAdd or HTMLAdd walks the list in insertion order
' and calls the matching per-entry renderer, which selects on that tag. While rendering, headers
' and tables append rows to a clsTOC_Collection passed in by the caller, so the table of contents
' is filled as a side effect of output. clsOutSummaryCollectiontion separately keeps the highest
' unity ratio per description and can be read from or written to a text stream.
Imports System.Drawing
Imports RallaVik.ValretroFileIO
Imports RallaVik.ValretroGeneral
Imports RallaVik.ValretroHtml
Imports RallaVik.ValretroRTB
Imports RallaVik.ValretroTables
Imports RallaVik.ValretroUnits
Public Module ValretroOutput

    ''' <summary>
    ''' Tag values stored in clsOutput.OutputType and matched by the Select Case in each renderer;
    ''' none of those Select Case blocks has a Case Else, so an entry whose tag is not one of these
    ''' strings produces no output.
    ''' </summary>
    Public Const OutputType_ParamDescUnit = "Parameter_Description_Unit"
    Public Const OutputType_Line = "Line"
    Public Const OutputType_BlankLine = "Blank Line"
    Public Const OutputType_Header = "Header"
    Public Const OutputType_Table = "Table"
    Public Const OutputType_DescUnit2Col = "Desc_Unit_2_Col"
    Public Const OutputType_WtCOG = "Wt and COG"
    Public Const OutputType_1Desc3Cols = "1_Desc_3_Cols"


    ''' <summary>
    ''' One summary row: a load case number, a description and the unity ratio found for it.
    ''' </summary>
    Public Class clsOutSummary
        Dim LoadCase As Integer
        Dim Desc As String
        Dim Unity As Double

        ''' <summary>
        ''' Writes the three backing fields directly, so a row can be filled in one call before it
        ''' is compared or stored.
        ''' </summary>
        Sub SetAll(Load_Case As Integer, Description As String, Unity_Ratio As Double)
            LoadCase = Load_Case
            Desc = Description
            Unity = Unity_Ratio
        End Sub

        Public Property Load_Case As Integer
            Get
                Return LoadCase
            End Get
            Set(value As Integer)
                LoadCase = value
            End Set
        End Property

        Public Property Unity_Ratio As Double
            Get
                Return Unity
            End Get
            Set(value As Double)
                Unity = value
            End Set
        End Property
        Public Property Description As String
            Get
                Return Desc
            End Get
            Set(value As String)
                Desc = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Summary list that, when filled through the three-argument Add, holds one row per description
    ''' carrying the largest unity ratio seen for it.
    ''' </summary>
    Public Class clsOutSummaryCollectiontion
        Inherits CollectionBase
        Sub New()
        End Sub

        Public Sub Add(Inst As clsOutSummary)
            List.Add(Inst)
        End Sub
        ''' <summary>
        ''' Keeps the maximum per description. Example: with "Lug A" stored at 0.8, Add(3, "Lug A",
        ''' 0.9) replaces that row with the new load case and 0.9. Add(4, "Lug A", 0.5) finds the
        ''' match but does not replace it and does not append, so the list is unchanged. An equal
        ''' ratio also keeps the existing row. Only a description not found anywhere in the list is
        ''' appended.
        ''' </summary>
        Public Sub Add(Load_Case As Integer, Description As String, Unity_Ratio As Double)
            Try
                Dim Unity_Assigned As Boolean = False
                Dim Inst As New clsOutSummary
                Inst.SetAll(Load_Case, Description, Unity_Ratio)
                Dim i As Integer
                For i = 0 To List.Count - 1
                    Dim Out As New clsOutSummary
                    Out = List(i)
                    If Out.Description = Description Then
                        Unity_Assigned = True
                        ' The scan stops at the first row it replaces; a match that is not
                        ' replaced lets the scan go on, so any later rows with the same
                        ' description are still compared.
                        If Unity_Ratio > Out.Unity_Ratio Then
                            List(i) = Inst
                            Exit For
                        End If
                    End If
                Next
                If Unity_Assigned = False Then List.Add(Inst)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' An out-of-range index shows a message box and returns without throwing, so callers get
        ''' no error back.
        ''' </summary>
        Public Sub Remove(index As Integer)
            If index > Count - 1 Or index < 0 Then
                System.Windows.Forms.MessageBox.Show("Index not valid!")
                Exit Sub
            End If
            List.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' No range check here; an invalid index reaches the CollectionBase list, which throws
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsOutSummary
            Get
                Return List(index)
            End Get
        End Property

        ''' <summary>
        ''' One routine serves both directions: ReadOrWrite selects whether each LineIO call reads a
        ''' keyed line from objSR or writes it to objSW. The count comes first, under key
        ''' "&lt;Variable&gt;.OutSummary.Num", and then three keyed lines per row follow, so reads
        ''' and writes have to stay in the same order.
        ''' </summary>
        Public Sub FileIO(Variable As String, objSR As IO.StreamReader, objSW As IO.StreamWriter, ReadOrWrite As String, Extract As Boolean, TopEl As Double, BotEl As Double)

            Try

                Dim Num As Integer = 0
                Dim VarString As String = Variable + ".OutSummary."
                ' On READ, Num starts at 0, so rows are read only if LineIO fills Num from the
                ' stream.
                If ReadOrWrite = "WRITE" Then Num = List.Count
                ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, VarString + "Num", Num, 0)
                If Num > 0 Then
                    For i = 0 To Num - 1
                        Dim Out As New clsOutSummary
                        If ReadOrWrite = "WRITE" Then Out = List(i)
                        With Out
                            ' Str returns non-negative numbers with a leading space, so the trims
                            ' are needed. Example: Variable "Job" and i = 2 give
                            ' "Job.OutSummary.2.", and then keys like
                            ' "Job.OutSummary.2.LOAD_CASE".
                            VarString = Variable + ".OutSummary." + LTrim(RTrim(Str(i))) + "."
                            ' The properties of Out are passed straight to LineIO; if LineIO takes
                            ' them ByRef, VB writes the value back through each setter after the
                            ' call, which is how a READ would fill Out.
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, VarString + "LOAD_CASE", .Load_Case, 0)
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, VarString + "DESCRIPTION", .Description, "")
                            ValretroFileIO.LineIO(objSR, objSW, ReadOrWrite, VarString + "UNITY_RATIO", .Unity_Ratio, 0)
                        End With
                        ' Rows that are read are appended without clearing first and without the
                        ' per-description check in Add, so reading into a collection that already
                        ' has rows adds to them.
                        If ReadOrWrite = "READ" Then List.Add(Out)
                    Next
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' One report entry. Which fields matter depends on OutputType: for example, a header uses
    ''' TOCentry, Result and the two descriptions, while a table entry uses only Table and
    ''' UnitsOutputOverride.
    ''' </summary>
    Public Class clsOutput


        Dim _Parameter As String
        Property Parameter() As String
            Get
                Return _Parameter
            End Get
            Set(value As String)
                _Parameter = value
            End Set
        End Property
        Dim _Parameter2 As String
        Property Parameter2() As String
            Get
                Return _Parameter2
            End Get
            Set(value As String)
                _Parameter2 = value
            End Set
        End Property
        Dim _Description As String
        Property Description() As String
            Get
                Return _Description
            End Get
            Set(value As String)
                _Description = value
            End Set
        End Property

        Dim _Description2 As String
        Property Description2() As String
            Get
                Return _Description2
            End Get
            Set(value As String)
                _Description2 = value
            End Set
        End Property

        ''' <summary>
        ''' Unit system the stored Value is in; GetValue treats "ENGLISH" as English and any other
        ''' value, Nothing included, as metric.
        ''' </summary>
        Dim _UnitsInput As String
        Property UnitsInput() As String
            Get
                Return _UnitsInput
            End Get
            Set(value As String)
                _UnitsInput = value
            End Set
        End Property
        ''' <summary>
        ''' When set, this replaces the caller's unit system, but only for
        ''' Parameter_Description_Unit entries; the other entry types always use the caller's
        ''' system.
        ''' </summary>
        Dim _UnitsOutputOverride As String
        Property UnitsOutputOverride() As String
            Get
                Return _UnitsOutputOverride
            End Get
            Set(value As String)
                _UnitsOutputOverride = value
            End Set
        End Property
        Dim _UnitType As clsUnit
        Property UnitType() As clsUnit
            Get
                Return _UnitType
            End Get
            Set(value As clsUnit)
                _UnitType = value
            End Set
        End Property

        Dim _UnitType2 As clsUnit
        Property UnitType2() As clsUnit
            Get
                Return _UnitType2
            End Get
            Set(value As clsUnit)
                _UnitType2 = value
            End Set
        End Property
        Dim _OutputType As String
        Property OutputType() As String
            Get
                Return _OutputType
            End Get
            Set(value As String)
                _OutputType = value
            End Set
        End Property

        ''' <summary>
        ''' Held as Object so numbers and strings share one field; the multiplication in GetValue
        ''' depends on late binding.
        ''' </summary>
        Dim _Value As Object
        Property Value() As Object
            Get
                Return _Value
            End Get
            Set(value As Object)
                _Value = value
            End Set
        End Property
        Dim _Value2 As Object
        Property Value2() As Object
            Get
                Return _Value2
            End Get
            Set(value As Object)
                _Value2 = value
            End Set
        End Property
        Dim _Value3 As Object
        Property Value3() As Object
            Get
                Return _Value3
            End Get
            Set(value As Object)
                _Value3 = value
            End Set
        End Property

        Dim _TextColor As System.Drawing.Color
        Property TextColor() As System.Drawing.Color
            Get
                Return _TextColor
            End Get
            Set(value As System.Drawing.Color)
                _TextColor = value
            End Set
        End Property

        Dim _Align As System.Windows.Forms.HorizontalAlignment
        Property Align() As System.Windows.Forms.HorizontalAlignment
            Get
                Return _Align
            End Get
            Set(value As System.Windows.Forms.HorizontalAlignment)
                _Align = value
            End Set
        End Property

        ''' <summary>
        ''' Zero, which is the default, is replaced with 12 by the collection's RTBAdd and HTMLAdd
        ''' before rendering.
        ''' </summary>
        Dim _TextSize As Double
        Property TextSize() As Double
            Get
                Return _TextSize
            End Get
            Set(value As Double)
                _TextSize = value
            End Set
        End Property

        Dim _TextStyle As System.Drawing.FontStyle
        Property TextStyle() As System.Drawing.FontStyle
            Get
                Return _TextStyle
            End Get
            Set(value As System.Drawing.FontStyle)
                _TextStyle = value
            End Set
        End Property

        Dim _TOCentry As String
        Property TOCentry() As String
            Get
                Return _TOCentry
            End Get
            Set(value As String)
                _TOCentry = value
            End Set
        End Property

        ''' <summary>
        ''' Pass/fail text for a header, defaulting to "NEUTRAL" in SetHdr and AddHdr; it is copied
        ''' into the TOC row that the header creates.
        ''' </summary>
        Dim _Result As String
        Property Result() As String
            Get
                Return _Result
            End Get
            Set(value As String)
                _Result = value
            End Set
        End Property

        ''' <summary>
        ''' Stored by reference; Clone copies only the reference, so a cloned entry shares its table
        ''' with the original.
        ''' </summary>
        Dim _Table As clsTableData
        Property Table() As ValretroTables.clsTableData
            Get
                Return _Table
            End Get
            Set(value As ValretroTables.clsTableData)
                _Table = value
            End Set
        End Property

        ''' <summary>
        ''' Sets up a Parameter_Description_Unit entry. Text color, size and alignment are left at
        ''' their defaults, and RTBAdd and HTMLAdd fill those in later.
        ''' </summary>
        Sub SetAll(Param As String, Desc As String, Value1 As Object, Units_Input As String, Unit_Type As clsUnit,
                   Optional Units_Output_Override As String = Nothing)
            Me.Parameter = Param
            Me.Description = Desc
            Me.Value = Value1
            Me.UnitsInput = Units_Input
            Me.UnitType = Unit_Type
            OutputType = OutputType_ParamDescUnit
            UnitsOutputOverride = Units_Output_Override
        End Sub
        ''' <summary>
        ''' Copies only six fields: the second description, second and third values, styling, TOC
        ''' data, table and unit override are not copied. When an entry is passed itself, as
        ''' clsOutput_Collection.Add(Output, textcolor) does, each assignment writes a field back to
        ''' its own value.
        ''' </summary>
        Sub SetAll(Output As clsOutput)
            With Output
                Parameter = .Parameter
                Description = .Description
                Value = .Value
                UnitsInput = .UnitsInput
                UnitType = .UnitType
                OutputType = .OutputType
            End With
        End Sub
        Sub SetLine(Desc As String, Optional _Color As System.Drawing.Color = Nothing,
                    Optional _Align As System.Windows.Forms.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Left,
                    Optional _TextSize As Double = 12, Optional _TextStyle As System.Drawing.FontStyle = FontStyle.Regular)
            Description = Desc
            OutputType = OutputType_Line
            ' An omitted color arrives as the default Color value, so this test maps "no color
            ' given" to black.
            If _Color = Nothing Then
                TextColor = System.Drawing.Color.Black
            Else
                TextColor = _Color
            End If
            Align = _Align
            TextSize = _TextSize
            TextStyle = _TextStyle
        End Sub

        ''' <summary>
        ''' Header defaults are centered, bold, size 12 and result "NEUTRAL"; the TOC row for it is
        ''' added only when the entry is rendered.
        ''' </summary>
        Sub SetHdr(_TOCentry As String, _Title1 As String, _Title2 As String,
                   Optional _Result As String = "NEUTRAL",
                   Optional _Align As System.Windows.Forms.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center,
                   Optional _Color As System.Drawing.Color = Nothing,
                   Optional _Size As Double = 12, Optional _Style As System.Drawing.FontStyle = FontStyle.Bold)
            TOCentry = _TOCentry
            Description = _Title1
            Description2 = _Title2
            Align = _Align
            Result = _Result
            If _Color = Nothing Then
                TextColor = System.Drawing.Color.Black
            Else
                TextColor = _Color
            End If
            TextSize = _Size
            TextStyle = _Style
            OutputType = OutputType_Header
        End Sub

        Sub SetBlank()
            OutputType = OutputType_BlankLine
        End Sub


        ''' <summary>
        ''' Unlike AddTable, this stores the caller's table object itself and registers its TOC row
        ''' right away. Table_TOC has to be supplied, because its Add method is called on it.
        ''' </summary>
        Sub SetTable(_Table As clsTableData, Optional ByVal Units_Output_Override As String = Nothing,
                     Optional ByRef Table_TOC As clsTOC_Collection = Nothing)
            OutputType = OutputType_Table
            Table = _Table
            Table_TOC.Add(_Table.TOC, _Table.Result, _Table.Title1, 0)
            Me.UnitsOutputOverride = Units_Output_Override
        End Sub


        Sub Set2col(Desc1 As String, Val1 As Object, Unit1 As clsUnit, Desc2 As String, Val2 As Object, Unit2 As clsUnit, Units_Input As String, Optional Override_Units_Output As String = Nothing)
            Description = Desc1
            Description2 = Desc2
            Value = Val1
            Value2 = Val2
            UnitType = Unit1
            UnitType2 = Unit2
            UnitsInput = Units_Input
            UnitsOutputOverride = Override_Units_Output
            OutputType = OutputType_DescUnit2Col
        End Sub

        ''' <summary>
        ''' The three values are boxed into the Object fields; all three share the one UnitType.
        ''' </summary>
        Sub Set1Desc3Col(Desc As String, Val1 As Double, Val2 As Double, Val3 As Double, Unit_Type As clsUnit, Units_Input As String, Optional Override_Units_Output As String = Nothing)
            Description = Desc
            Value = Val1
            Value2 = Val2
            Value3 = Val3
            UnitsInput = Units_Input
            UnitsOutputOverride = Override_Units_Output
            UnitType = Unit_Type
            OutputType = OutputType_1Desc3Cols
        End Sub


        ''' <summary>
        ''' Weight and COG are always taken as English input. No UnitType is set, because the
        ''' renderers format these values through Unit_Wt and the elevation units directly.
        ''' </summary>
        Sub SetWtCOG(Desc As String, Wt As Double, COG As Double)
            OutputType = OutputType_WtCOG
            UnitsInput = "ENGLISH"
            Description = Desc
            Value = Wt
            Value2 = COG
        End Sub

        ''' <summary>
        ''' Copies every field, but reference values are shared: UnitType, UnitType2, Table and any
        ''' object held in the Value fields.
        ''' </summary>
        Function Clone() As clsOutput
            Dim Out As New clsOutput
            With Out
                .Parameter = Me.Parameter
                .Description = Me.Description
                .Description2 = Me.Description2
                .UnitsInput = Me.UnitsInput
                .UnitsOutputOverride = Me.UnitsOutputOverride
                .UnitType = Me.UnitType
                .UnitType2 = Me.UnitType2
                .OutputType = Me.OutputType
                .Value = Me.Value
                .Value2 = Me.Value2
                .Value3 = Me.Value3
                .TextColor = Me.TextColor
                .Align = Me.Align
                .TextSize = Me.TextSize
                .TextStyle = Me.TextStyle
                .TOCentry = Me.TOCentry
                .Result = Me.Result
                .Table = Me.Table
            End With
            Return Out
        End Function

        ''' <summary>
        ''' Only the exact string "METRIC" selects the metric label; anything else, including
        ''' Nothing or "metric", returns the English label. UnitType must be set.
        ''' </summary>
        Public Function GetUnits(UnitSystem As String) As String
            If UnitSystem = "METRIC" Then
                Return UnitType.Metric_Unit
            Else
                Return UnitType.English_Unit
            End If
        End Function



        ''' <summary>
        ''' Returns Value converted from UnitsInput to UnitSystem. Unitless and string unit types
        ''' come back unchanged. Otherwise the value is multiplied by the unit's factor only when
        ''' the two systems differ. Example: Value 10, UnitsInput "METRIC" and UnitSystem "ENGLISH"
        ''' give 10 * English_Per_Metric. Any UnitSystem other than "ENGLISH" counts as metric.
        ''' </summary>
        Function GetValue(UnitSystem As String) As Object


            If UnitType = Unit_None0 Or UnitType = Unit_None1 Or UnitType = Unit_None2 _
                Or UnitType = Unit_None3 Or UnitType = Unit_None4 = True Then
                Return Value
            ElseIf UnitType = Unit_String Then
                Return Value
            End If


            If UnitSystem = "ENGLISH" Then
                If UnitsInput = "ENGLISH" Then
                    Return Value
                Else
                    Return Value * UnitType.English_Per_Metric
                End If

            Else    'Selected system is metric
                If UnitsInput = "ENGLISH" Then
                    Return Value * UnitType.Metric_Per_English
                Else
                    Return Value
                End If
            End If

        End Function

        ''' <summary>
        ''' String units skip formatting. Numeric values are converted first and then formatted with
        ''' the format string of the target system; as in GetValue, only "ENGLISH" selects English.
        ''' </summary>
        Function GetValueFormat(UnitSystem As String) As String
            If UnitType = Unit_String Then
                Return Value.ToString
            End If

            If UnitSystem = "ENGLISH" Then
                Return Format(GetValue(UnitSystem), UnitType.EnglishFormat)
            End If
            Return Format(GetValue(UnitSystem), UnitType.MetricFormat)

        End Function

        ''' <summary>
        ''' Renders this entry into a new RichTextBox and returns it rather than appending to an
        ''' existing one. Parameter_Description_Unit entries with no UnitType return Nothing instead
        ''' of a box, so callers have to check the result.
        ''' </summary>
        Public Function RTBLineOut(_Units As String, ByRef TOC As clsTOC_Collection, Optional ByVal LeftSpaces As Integer = 0, Optional ByVal FontStyle As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular, Optional ByVal FontSize As Single = 12, Optional ByVal Alignment As System.Windows.Forms.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Left, Optional ByVal Parameter_Equal_Sign As Boolean = True, Optional ByVal Parameter_Column_Num As Integer = 10, Optional ByVal Value_Column_Num As Integer = 64) As System.Windows.Forms.RichTextBox
            Dim RTB As System.Windows.Forms.RichTextBox = New System.Windows.Forms.RichTextBox

            Dim Units As String
            ' Comparing a string with Nothing in VB is true for both Nothing and "", so an empty
            ' override also falls back to the caller's system.
            If UnitsOutputOverride = Nothing Then
                Units = _Units
            Else
                Units = UnitsOutputOverride
            End If
            Select Case OutputType
                Case OutputType_BlankLine
                    RTB_Blank_Line(RTB)
                Case OutputType_Line
                    RTB_Norm_Line(RTB, Alignment, Space(LeftSpaces) + Description, Nothing, TextColor, FontStyle)
                Case OutputType_ParamDescUnit
                    If UnitType Is Nothing Then Return Nothing
                    ' Unity ratios are dimensionless and passed raw; every other unit is first put
                    ' into English units by GetValue, and the display system goes along in Units.
                    If UnitType.Equals(Unit_Unity) Then
                        RTB_Param_Desc_Units(RTB, Parameter, Description, Value, UnitType, Units, FontStyle, FontSize, LeftSpaces, Alignment, Parameter_Equal_Sign, Parameter_Column_Num, Value_Column_Num)
                    Else
                        RTB_Param_Desc_Units(RTB, Parameter, Description, GetValue("ENGLISH"), UnitType, Units, FontStyle, FontSize, LeftSpaces, Alignment, Parameter_Equal_Sign, Parameter_Column_Num, Value_Column_Num)
                    End If

                Case OutputType_Header
                    ' This path always uses alignment 0 and size 12, whatever the entry's own
                    ' style. The TOC row is skipped when TOCentry is blank; VB's Trim turns
                    ' Nothing into "", so Nothing is skipped too.
                    RTB_Hdr_Line2(RTB, TOCentry, Result, Description, Description2, 0, TextColor, 12)
                    If Trim(TOCentry) <> "" Then TOC.Add(TOCentry, Result, Description, 0)
                Case OutputType_Table
                    RTBAppend(RTB, Table.Table_Create(Nothing, Nothing), 0)
                    ' The table's TOC row is added only when it has a TOC key, has a title and
                    ' prints that title.
                    If Table.TOC <> "" And Table.Title1 <> "" And Table.PrintTitle = True Then  'Add the Table Header to the TOC
                        TOC.Add(Table.TOC, Table.Result, Table.Title1, 0)
                    End If
                    Return RTB
                Case OutputType_DescUnit2Col
                    RTB_Norm_Col2_Units(RTB, Description, Value, UnitType, Description2, Value2, UnitType2, _Units)
                Case OutputType_WtCOG
                    ' This form indents the text by four spaces, has no colon and adds no TOC row,
                    ' unlike the RTBLineAdd version of the same entry type.
                    RTB_Norm_Line(RTB, 0, "    " + Description + " (Wt = " + Unit_Wt.SendStrToForm(Value, _Units, True) + ", El COG = " + Unit_Elev.SendStrToForm(Value2, _Units, True) + ")")
                Case OutputType_1Desc3Cols
                    RTB_Line_Cols3(RTB, Description, Value, Value2, Value3, UnitType, _Units)
            End Select
            Return RTB
        End Function


        ''' <summary>
        ''' Appends this entry to the caller's RichTextBox and adds any TOC row to the caller's TOC.
        ''' UnitType is not checked for Nothing here, so Parameter_Description_Unit entries need it
        ''' set before this is called.
        ''' </summary>
        Public Sub RTBLineAdd(_Units As String, ByRef TOC As clsTOC_Collection, ByRef RTB As System.Windows.Forms.RichTextBox, Optional ByVal LeftSpaces As Integer = 0, Optional ByVal FontStyle As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular, Optional ByVal FontSize As Single = 12, Optional ByVal Alignment As System.Windows.Forms.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Left, Optional ByVal Parameter_Equal_Sign As Boolean = True, Optional ByVal Parameter_Column_Num As Integer = 10, Optional ByVal Value_Column_Num As Integer = 64)
            Try
                Dim Units As String
                If UnitsOutputOverride = Nothing Then
                    Units = _Units
                Else
                    Units = UnitsOutputOverride
                End If
                Select Case OutputType
                    Case OutputType_BlankLine
                        RTB_Blank_Line(RTB)
                    Case OutputType_Line
                        RTB_Norm_Line(RTB, Alignment, Space(LeftSpaces) + Description, Nothing, TextColor, FontStyle)
                    Case OutputType_ParamDescUnit
                        If UnitType.Equals(Unit_Unity) Then
                            ValretroRTB.RTB_Param_Desc_Units(RTB, Parameter, Description, Value, UnitType, Units, FontStyle, FontSize, LeftSpaces, Alignment, Parameter_Equal_Sign, Parameter_Column_Num, Value_Column_Num)
                        Else
                            RTB_Param_Desc_Units(RTB, Parameter, Description, GetValue("ENGLISH"), UnitType, Units, FontStyle, FontSize, LeftSpaces, Alignment, Parameter_Equal_Sign, Parameter_Column_Num, Value_Column_Num)
                        End If
                    Case OutputType_Header
                        ' Each title that is not empty becomes its own header line; an empty
                        ' second title adds no blank line.
                        If Description <> "" Then RTB_Hdr_Line1(RTB, Me.Align, Description, Me.TextColor, FontSize)
                        If Description2 <> "" Then RTB_Hdr_Line1(RTB, Me.Align, Description2, Me.TextColor, FontSize)
                        If Trim(TOCentry) <> "" Then TOC.Add(TOCentry, Result, Description, 0)
                    Case OutputType_Table
                        ' The table writes its internal TOC rows into this local collection, which
                        ' is not passed back; only the table's own row below reaches the caller's
                        ' TOC.
                        Dim Table_TOC As clsTOC_Collection = New clsTOC_Collection
                        Table.Table_Create(Table_TOC, RTB)

                        If Trim(Table.TOC) <> "" Then TOC.Add(Table.TOC, Table.Result, Table.Title1, 0)

                    Case OutputType_DescUnit2Col
                        RTB_Norm_Col2_Units(RTB, Description, Value, UnitType, Description2, Value2, UnitType2, _Units)
                    Case OutputType_WtCOG
                        ' The weight/COG line goes out in blue, and a TOC row is added under the
                        ' indented description, with the whole line as its header text.
                        Dim Line As String = Description + ": (Wt = " + Unit_Wt.SendStrToForm(Value, _Units, True) + ", El COG = " + Unit_Elev.SendStrToForm(Value2, _Units, False, True) + ")"
                        RTB_Norm_Line(RTB, 0, Line, , System.Drawing.Color.Blue)
                        If Trim(Description) <> "" Then TOC.Add("    " + Description, "NEUTRAL", Line, 0)
                    Case OutputType_1Desc3Cols
                        RTB_Line_Cols3(RTB, Description, Value, Value2, Value3, UnitType, _Units)
                End Select
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' HTML counterpart of RTBLineAdd. It writes through the SB_ helpers into sb and the shared
        ''' hashtables: htIndex maps "0", "1", ... to keys of ht, ht holds the finished sections,
        ''' and htValue collects the section being built. HTMLAdd later joins the sections in index
        ''' order.
        ''' </summary>
        Public Sub HTMLLineAdd(_Units As String, ByRef TOC As clsTOC_Collection, ByRef sb As System.Text.StringBuilder, ByRef htIndex As Hashtable, ByRef ht As Hashtable, ByRef htSectionLineCount As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal LeftSpaces As Integer = 0, Optional ByVal FontStyle As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular, Optional ByVal FontSize As Single = 12, Optional ByVal Alignment As System.Windows.Forms.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Left, Optional ByVal Parameter_Equal_Sign As Boolean = True, Optional ByVal Parameter_Column_Num As Integer = 10, Optional ByVal Value_Column_Num As Integer = 64)
            Try
                Dim Units As String
                If UnitsOutputOverride = Nothing Then
                    Units = _Units
                Else
                    Units = UnitsOutputOverride
                End If
                Select Case OutputType
                    Case OutputType_BlankLine
                        SB_Blank_Line(sb, ht, htValue, 12)
                    Case OutputType_Line
                        ' Unlike the RTB path, the entry's own TextSize is passed here.
                        SB_Norm_Line(sb, Alignment, Space(LeftSpaces) + Description, ht, htValue, Nothing, TextColor, FontStyle, TextSize)
                    Case OutputType_ParamDescUnit
                        If UnitType.Equals(Unit_Unity) Then
                            SB_Param_Desc_Units(sb, Parameter, Description, Value, UnitType, Units, ht, htValue, FontStyle, FontSize, LeftSpaces, Alignment, Parameter_Equal_Sign, Parameter_Column_Num, Value_Column_Num)
                        Else
                            SB_Param_Desc_Units(sb, Parameter, Description, GetValue("ENGLISH"), UnitType, Units, ht, htValue, FontStyle, FontSize, LeftSpaces, Alignment, Parameter_Equal_Sign, Parameter_Column_Num, Value_Column_Num)
                        End If
                    Case OutputType_Header
                        ' Headers go through SB_Hdr_Line2, which receives htIndex and
                        ' htSectionLineCount, so section bookkeeping for the HTML is handled by
                        ' that helper.
                        SB_Hdr_Line2(sb, TOCentry, Result, Description, Description2, 0, htIndex, ht, htSectionLineCount, htValue, Alignment, TextColor, FontSize)
                        If Trim(TOCentry) <> "" Then TOC.Add(TOCentry, Result, Description, 0)
                    Case OutputType_Table

                        Dim Table_TOC As clsTOC_Collection = New clsTOC_Collection

                        Table.HTML_Table_Create(Table_TOC, htIndex, ht, htSectionLineCount, htValue, sb)

                        If Trim(Table.TOC) <> "" Then TOC.Add(Table.TOC, Table.Result, Table.Title1, 0)

                    Case OutputType_DescUnit2Col
                        SB_Norm_Col2_Units(sb, Description, Value, UnitType, Description2, Value2, UnitType2, _Units, ht, htValue)
                    Case OutputType_WtCOG
                        ' Elevation here is formatted through Unit_Elev2, not the Unit_Elev used
                        ' by the RTB paths.
                        Dim Line As String = Description + ": (Wt = " + Unit_Wt.SendStrToForm(Value, _Units, True) + ", El COG = " + Unit_Elev2.SendStrToForm(Value2, _Units, True, True) + ")"

                        ' A weight/COG line with a description becomes its own indented header
                        ' section with a TOC row; without a description it is written as a plain
                        ' blue header line and stays out of the TOC.
                        If Trim(Description) <> "" Then
                            TOC.Add("    " + Description, "NEUTRAL", "    " + Line, 0)

                            SB_Hdr_Line2(sb, "    " + Description, "NEUTRAL", "    " + Line, "", 0, htIndex, ht, htSectionLineCount, htValue, Windows.Forms.HorizontalAlignment.Left, Drawing.Color.Blue)

                        Else
                            SB_Hdr_Line(sb, Windows.Forms.HorizontalAlignment.Left, Line, ht, htValue, True, Drawing.Color.Blue)
                        End If

                    Case OutputType_1Desc3Cols
                        SB_Line_Cols3(sb, Description, Value, Value2, Value3, UnitType, _Units, ht, htValue)
                End Select
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Minimal renderer without a TOC or unit system: only Line and Header entries produce
        ''' text, headers add no TOC row, and every other entry type returns an empty box.
        ''' </summary>
        Public Function RTBLineAdd(Optional ByVal LeftSpaces As Integer = 0, Optional ByVal FontStyle As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular, Optional ByVal FontSize As Single = 12, Optional ByVal Alignment As System.Windows.Forms.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Left, Optional ByVal Parameter_Equal_Sign As Boolean = True, Optional ByVal Parameter_Column_Num As Integer = 10, Optional ByVal Value_Column_Num As Integer = 64) As System.Windows.Forms.RichTextBox
            Dim RTB As System.Windows.Forms.RichTextBox = New System.Windows.Forms.RichTextBox
            Select Case OutputType
                Case OutputType_Line
                    RTB_Norm_Line(RTB, Alignment, Description, Nothing, TextColor, FontStyle)
                Case OutputType_Header
                    RTB_Hdr_Line2(RTB, TOCentry, Result, Description, Description2)
            End Select
            Return RTB
        End Function

    End Class

    ''' <summary>
    ''' Ordered list of report entries. RTBAdd and HTMLAdd render them in the order they were added,
    ''' so the order of Add calls is the order of the report.
    ''' </summary>
    Public Class clsOutput_Collection
        Inherits CollectionBase
        Public Result As String ' Maintains the overall result related to the collection of Outputs, i.e. "PASS", "FAIL", "NEUTRAL"
        Private Result_Check As String
        Private Result_Unity As Double
        Private Result_LoadNum As Integer
        Private Result_LugNum As Integer
        Private Result_ResDesc As String


        ''' <summary>
        ''' Defaults to English input and no unit. Rendering through RTBLineAdd or HTMLLineAdd needs
        ''' Unit_Type set, because both call UnitType.Equals.
        ''' </summary>
        Public Sub Add(Param As String, Desc As String, Value As Object, Optional UnitsInput As String = "ENGLISH", Optional Unit_Type As clsUnit = Nothing, Optional UnitsOutputOverride As String = Nothing)
            Dim Output As New clsOutput
            Output.SetAll(Param, Desc, Value, UnitsInput, Unit_Type, UnitsOutputOverride)
            List.Add(Output)
        End Sub

        ''' <summary>
        ''' Stores the reference, not a copy, so later changes to Output show up in this collection.
        ''' </summary>
        Public Sub Add(Output As clsOutput)
            List.Add(Output)
        End Sub

        ''' <summary>
        ''' Appends the entries of another collection in order, sharing the same objects; a Nothing
        ''' argument is ignored. The Result fields are not merged.
        ''' </summary>
        Public Sub Add(Output_Collection As clsOutput_Collection)
            If Output_Collection IsNot Nothing Then
                Dim i As Integer
                For i = 0 To Output_Collection.Count - 1
                    Dim Output As clsOutput = Output_Collection.Item(i)
                    Add(Output)
                Next i
            End If
        End Sub

        ''' <summary>
        ''' The color is set on the caller's object itself, and that same object is stored.
        ''' </summary>
        Public Sub Add(Output As clsOutput, textcolor As System.Drawing.Color)
            Output.SetAll(Output)
            Output.TextColor = textcolor
            List.Add(Output)
        End Sub

        ''' <summary>
        ''' Builds the same Line entry that clsOutput.SetLine does, including the mapping of an
        ''' omitted color to black.
        ''' </summary>
        Public Sub AddLine(Desc As String, Optional _Color As System.Drawing.Color = Nothing,
                           Optional _Align As System.Windows.Forms.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Left,
                           Optional _TextSize As Double = 12, Optional _TextStyle As System.Drawing.FontStyle = FontStyle.Regular)
            Dim Inst As New clsOutput
            With Inst
                .Description = Desc
                .OutputType = OutputType_Line
                If _Color = Nothing Then
                    .TextColor = System.Drawing.Color.Black
                Else
                    .TextColor = _Color
                End If
                .Align = _Align
                .TextSize = _TextSize
                .TextStyle = _TextStyle
            End With
            List.Add(Inst)
        End Sub

        Public Sub AddBlank()
            Dim Out As New clsOutput
            Out.SetBlank()
            List.Add(Out)
        End Sub

        ''' <summary>
        ''' Same defaults as clsOutput.SetHdr; no TOC row is made here, because renderers add it
        ''' when TOCentry is not blank.
        ''' </summary>
        Public Sub AddHdr(_TOCentry As String, _Title1 As String, _Title2 As String,
                   Optional _Result As String = "NEUTRAL",
                   Optional _Align As System.Windows.Forms.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center,
                   Optional _Color As System.Drawing.Color = Nothing,
                   Optional _Size As Double = 12, Optional _Style As System.Drawing.FontStyle = FontStyle.Bold)
            Dim Inst As New clsOutput
            With Inst
                .TOCentry = _TOCentry
                .Description = _Title1
                .Description2 = _Title2
                .Align = _Align
                .Result = _Result
                If _Color = Nothing Then
                    .TextColor = System.Drawing.Color.Black
                Else
                    .TextColor = _Color
                End If
                .TextSize = _Size
                .TextStyle = _Style
                .OutputType = OutputType_Header
            End With
            List.Add(Inst)
        End Sub

        ''' <summary>
        ''' Stores _Table.Clone instead of the caller's table, and does not register a TOC row now;
        ''' the row is added when the entry is rendered.
        ''' </summary>
        Public Sub AddTable(_Table As clsTableData, Optional UnitsOutputOverride As String = Nothing)
            Dim Out As New clsOutput
            With Out
                .OutputType = OutputType_Table
                .Table = _Table.Clone
                .UnitsOutputOverride = UnitsOutputOverride
            End With
            List.Add(Out)
        End Sub

        Public Sub Add2Col(Desc1 As String, Val1 As Object, Unit1 As clsUnit, Desc2 As String, Val2 As Object, Unit2 As clsUnit, Units_Input As String, Optional Override_Units_Output As String = Nothing)
            Dim Output As New clsOutput
            Output.Set2col(Desc1, Val1, Unit1, Desc2, Val2, Unit2, Units_Input, Override_Units_Output)
            List.Add(Output)
        End Sub
        ''' <summary>
        ''' The TOC row for this line is made when it is rendered, not when it is added.
        ''' </summary>
        Public Sub AddWtCog(Desc As String, Wt As Double, COG As Double, ByRef TOC As clsTOC_Collection)
            Dim Output As New clsOutput
            Output.SetWtCOG(Desc, Wt, COG)

            List.Add(Output)
        End Sub

        Public Sub Add1Desc3Cols(Desc As String, Val1 As Double, Val2 As Double, Val3 As Double, UnitType As clsUnit, Units_Input As String, Optional Override_Units_Output As String = Nothing)
            Dim Output As New clsOutput
            Output.Set1Desc3Col(Desc, Val1, Val2, Val3, UnitType, Units_Input, Override_Units_Output)
            List.Add(Output)
        End Sub

        ''' <summary>
        ''' Each entry is copied with clsOutput.Clone, so the UnitType, Table and value objects
        ''' inside are still shared. The private Result fields are copied too, which is allowed
        ''' because this code is inside the same class.
        ''' </summary>
        Public Function Clone() As clsOutput_Collection
            Dim Out As New clsOutput_Collection
            For Each _Output As clsOutput In List
                Out.Add(_Output.Clone)
            Next
            Out.Result = Result
            Out.Result_Check = Result_Check
            Out.Result_Unity = Result_Unity
            Out.Result_LoadNum = Result_LoadNum
            Out.Result_LugNum = Result_LugNum
            Out.Result_ResDesc = Result_ResDesc

            Return Out
        End Function

        Public Sub Remove(index As Integer)
            If index > Count - 1 Or index < 0 Then
                System.Windows.Forms.MessageBox.Show("Index not valid!")
                Exit Sub
            End If
            List.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' No range check; an invalid index throws from the CollectionBase list, unlike Remove.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsOutput
            Get
                Return List(index)
            End Get
        End Property

        ''' <summary>
        ''' Property wrapper around the public Result field; both names read and write the same
        ''' value.
        ''' </summary>
        Public Property Output_Result() As String
            Get
                Return Result
            End Get
            Set(value As String)
                Result = value
            End Set
        End Property

        ''' <summary>
        ''' Adds Out only if no stored entry has the same Description. Example: if "Max Stress" is
        ''' already present, a second "Max Stress" is dropped without any message. Because VB string
        ''' equality treats Nothing and "" as equal, an entry with no description blocks any other
        ''' entry with no description.
        ''' </summary>
        Sub AddOut(Out As clsOutput)
            Dim j As Integer
            For j = 0 To List.Count - 1
                Dim O2 As clsOutput = List(j)
                Dim DescMatch As Boolean
                If Out.Description = O2.Description Then
                    DescMatch = True
                Else
                    DescMatch = False
                End If
                If DescMatch Then Exit Sub
            Next
            List.Add(Out)
        End Sub

        ''' <summary>
        ''' Unlike the one-argument AddOut, this overload does no duplicate check. Units_Output is
        ''' stored as the entry's input unit system.
        ''' </summary>
        Public Sub AddOut(Param As String, Desc As String, Value1 As Object, Units_Output As String, Unit_Type As clsUnit)
            Dim Output As New clsOutput
            Output.SetAll(Param, Desc, Value1, Units_Output, Unit_Type, Nothing)
            List.Add(Output)
        End Sub


        ''' <summary>
        ''' Fills in missing style values in the stored entries themselves: a TextSize of 0 becomes
        ''' 12, and an empty color becomes ColorNorm. Each entry is then drawn with zero left
        ''' spaces, an equal sign and parameter column 10; only Value_Column_Num is taken from the
        ''' caller.
        ''' </summary>
        Public Sub RTBAdd(Units As String, ByRef TOC As clsTOC_Collection, ByRef RTB As System.Windows.Forms.RichTextBox, Optional ByVal LeftSpaces As Integer = 0, Optional ByVal Parameter_Equal_Sign As Boolean = True, Optional ByVal Parameter_Column_Num As Integer = 10, Optional ByVal Value_Column_Num As Integer = 64)
            Try
                If List.Count = 0 Then Exit Sub
                Dim i As Integer
                For i = 0 To List.Count - 1
                    Dim Output As clsOutput = List(i)
                    With Output
                        If .TextSize = Nothing Then .TextSize = 12
                        If .TextColor.IsEmpty Then .TextColor = ColorNorm

                        Output.RTBLineAdd(Units, TOC, RTB, 0, .TextStyle, .TextSize, .Align, True, 10, Value_Column_Num)

                    End With
                Next

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Renders every entry into the HTML section tables, then moves the section still pending
        ''' in htValue into ht, then rebuilds SB from ht in htIndex order. Example: htIndex {"0"
        ''' -&gt; A, "1" -&gt; B} means the pending htValue is stored as ht(B) and SB becomes ht(A)
        ''' followed by ht(B). An empty list returns before SB is cleared, so SB is left unchanged.
        ''' </summary>
        Public Sub HTMLAdd(Units As String, tOC As clsTOC_Collection, ByRef SB As System.Text.StringBuilder, ByRef htIndex As Hashtable, ByRef ht As Hashtable, ByRef htSectionLineCount As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal LeftSpaces As Integer = 0, Optional ByVal Parameter_Equal_Sign As Boolean = True, Optional ByVal Parameter_Column_Num As Integer = 10, Optional ByVal Value_Column_Num As Integer = 64)

            Try
                Dim i As Integer = 0
                Dim j As Integer = 0
                Dim Outside_Loop As Boolean = False

                If List.Count = 0 Then Exit Sub

                ' Errors while rendering or assembling are caught here and reported in a message
                ' box with the loop counter, not rethrown, so SB may be left partly built.
                Try
                    For i = 0 To List.Count - 1
                        Dim Output As clsOutput = List(i)
                        With Output
                            If .TextSize = Nothing Then .TextSize = 12
                            If .TextColor.IsEmpty Then .TextColor = ColorNorm

                            Output.HTMLLineAdd(Units, tOC, SB, htIndex, ht, htSectionLineCount, htValue, 0, .TextStyle, .TextSize, .Align, True, 10, Value_Column_Num)
                        End With

                    Next
                    If Outside_Loop = False Then
                        j = i
                    End If
                    If htValue IsNot Nothing Then
                        If Not String.IsNullOrEmpty(htValue.ToString) Then
                            ' The pending text belongs to the last section that was opened, which
                            ' is the highest index in htIndex.
                            ht(htIndex(CStr(htIndex.Count - 1))) = htValue
                        End If

                    End If

                    SB.Clear()
                    ' Missing sections are skipped, so the page holds only sections that have
                    ' content.
                    For k As Integer = 0 To htIndex.Count - 1 Step 1
                        If ht(htIndex(CStr(k))) IsNot Nothing Then
                            SB.Append(ht(htIndex(CStr(k))))
                        End If

                    Next

                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show("Value of j is: " & i.ToString)
                End Try
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Wraps the accumulated body in an HTML page with an inline stylesheet and writes it to
        ''' HtmlFilePath. A builder that is empty or only whitespace writes nothing and leaves the
        ''' file untouched. The caller's builder is changed in place, so calling this twice on it
        ''' wraps the page twice.
        ''' </summary>
        Public Sub HTMLCreate(HtmlFilePath As String, ByRef StringBuild As System.Text.StringBuilder)
            Try
                If Not String.IsNullOrEmpty(StringBuild.ToString.Trim) Then
                    StringBuild.Insert(0, "<!DOCTYPE html><html><head>
                    <style>
                    div
                    {
                     font-size: 15px !important;
                     color:Blue;
                     text-align:Left;

                    }
                      body 
                    {
                        font-family:""Courier New"";
                     }
                    pre
                    {
                        display: inline;
                        margin: 0;
                        font-size: 15px !important;
                    }
                    img
                    {
                        align:middle !important;
                    }
                    </style></head><body>")
                    StringBuild.Append("</body></html>")

                    ' Opening with append set to False truncates any existing file, so each call
                    ' replaces the whole page.
                    Dim oWrite As New IO.StreamWriter(HtmlFilePath, False)
                    If IO.File.Exists(HtmlFilePath) = True Then
                        oWrite.WriteLine(StringBuild)
                    Else
                        MkDir(HtmlFilePath)
                        oWrite.WriteLine(StringBuild)
                    End If
                    oWrite.Close()

                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Console listing for inspecting a report: it prints the entries of type OutType whose
        ''' description, or for tables whose title, contains SearchString; String.Contains is
        ''' case-sensitive. An empty SearchString matches every entry of that type. The printed
        ''' index counts every entry in the list, so it can be used directly with Item.
        ''' </summary>
        Public Sub ConsoleWriteline(OutType As String, SearchString As String, Optional TableColIndex As Integer = 0, Optional TableRowIndex As Integer = 0)

            Dim i As Integer = 0
            Dim SearchPass As Boolean = False

            Try
                For Each _Output As clsOutput In List
                    SearchPass = False
                    If _Output.OutputType = OutType Then
                        If SearchString <> "" Then

                            Select Case OutType
                                Case OutputType_Table
                                    If _Output.Table.Title1.Contains(SearchString) = True Then
                                        SearchPass = True
                                    Else
                                        SearchPass = False
                                    End If


                                Case Else
                                    If _Output.Description.Contains(SearchString) = True Then
                                        SearchPass = True
                                    Else
                                        SearchPass = False
                                    End If

                            End Select

                        Else
                            SearchPass = True
                        End If

                        If SearchPass = True Then

                            Dim TextOut As String
                            Select Case OutType
                                Case OutputType_Table
                                    TextOut = _Output.Table.Title1
                                    ' For tables, the cell at TableColIndex and TableRowIndex is
                                    ' also printed, formatted in English units through that
                                    ' column's unit.
                                    TextOut = TextOut + "  Col Index = " + TableColIndex.ToString + "  Row Index = " + TableRowIndex.ToString + "  " + _Output.Table.Cols(TableColIndex).Units.SendStrToForm(_Output.Table.Cols(TableColIndex).Row(TableRowIndex), "ENGLISH", True)

                                Case Else
                                    TextOut = _Output.Description
                            End Select
                            Console.WriteLine("Output Index = " + i.ToString + "   Description = " + TextOut)

                        End If

                    End If
                    i += 1
                Next

            Catch ex As Exception
                Throw ex
            End Try

        End Sub

    End Class

    ''' <summary>
    ''' One table-of-contents row. Print is left False and CharIndex 0 by every path in this module
    ''' except Add.
    ''' </summary>
    Public Class clsTOC
        Public TOC As String
        Public Header As String
        Public Result As String
        Public Print As Boolean
        Public CharIndex As Integer

        ''' <summary>
        ''' Sets all five fields at once, including Print and CharIndex, which the collection's
        ''' string Add leaves at their defaults.
        ''' </summary>
        Public Sub Add(_TOC As String, _Header As String, _Result As String, _Print As Boolean, _CharIndex As Integer)
            TOC = _TOC
            Header = _Header
            Result = _Result
            Print = _Print
            CharIndex = _CharIndex
        End Sub

        Public Function Clone() As clsTOC
            Dim Out As New clsTOC
            With Out
                .TOC = Me.TOC
                .Header = Me.Header
                .Result = Me.Result
                .Print = Me.Print
                .CharIndex = Me.CharIndex
            End With
            Return Out
        End Function
    End Class
    ''' <summary>
    ''' Table of contents filled while the report is rendered, plus a list of numbered notes that
    ''' are printed and then emptied.
    ''' </summary>
    Public Class clsTOC_Collection
        Inherits CollectionBase
        ''' <summary>
        ''' Filled by callers and printed and cleared by Add_Notes_TO_RTB; Clone gives the copy its
        ''' own list holding the same note objects.
        ''' </summary>
        Public Notes As ArrayList = New System.Collections.ArrayList

        Public Sub Add(TOC_Inst As clsTOC)
            List.Add(TOC_Inst)
        End Sub

        ''' <summary>
        ''' Appends the other collection's rows as shared objects, not copies; its Notes are not
        ''' merged.
        ''' </summary>
        Public Sub Add(TOC_Col As clsTOC_Collection)
            Dim i As Integer
            For i = 0 To TOC_Col.Count - 1
                Dim TOC_Inst As clsTOC = TOC_Col(i)
                List.Add(TOC_Inst)
            Next
        End Sub

        ''' <summary>
        ''' Records Title1 as the row's header; Title1 is not changed even though it is passed
        ''' ByRef.
        ''' </summary>
        Public Sub Add(TOC As String, Result As String, ByRef Title1 As String, CharIndex As Integer)

            Dim inst As New clsTOC
            With inst
                .TOC = TOC
                .Result = Result
                .Header = Title1
                .CharIndex = CharIndex
            End With
            List.Add(inst)
        End Sub

        ''' <summary>
        ''' Writes an optional notes header, then each note as "Note (1)  text", "Note (2)  text",
        ''' and so on; Str gives " 1", and LTrim removes the space. The list is cleared afterwards
        ''' even when it is empty, so each note is printed only once.
        ''' </summary>
        Sub Add_Notes_TO_RTB(ByRef RTB As System.Windows.Forms.RichTextBox, NoteTOC As String, NoteTitle As String)
            Try
                Dim i As Integer

                If NoteTOC <> "" Then Add_Header(RTB, NoteTOC, "NEUTRAL", NoteTitle, "", System.Windows.Forms.HorizontalAlignment.Left)
                If Notes.Count > 0 Then
                    For i = 0 To Notes.Count - 1
                        RTB_Norm_Line(RTB, 0, "Note " + "(" + LTrim(Str(i + 1)) + ")  " + Notes(i).ToString)
                    Next
                    RTB_Norm_Line(RTB, 0, " ")
                End If
                Notes.Clear()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Writes the titles that are not empty and always adds a TOC row, even when TOCentry is
        ''' empty, unlike the clsOutput renderers, which skip blank entries.
        ''' </summary>
        Sub Add_Header(ByRef rtb As System.Windows.Forms.RichTextBox, TOCentry As String, Result As String, ByRef Title1 As String, ByRef Title2 As String, Justify As System.Windows.Forms.HorizontalAlignment)
            Try
                If Len(Title1) <> 0 Then
                    RTB_Hdr_Line1(rtb, Justify, Title1)
                End If
                If Len(Title2) <> 0 Then
                    RTB_Hdr_Line1(rtb, Justify, Title2)
                End If
                Dim inst As New clsTOC
                With inst
                    .TOC = TOCentry
                    .Header = Title1
                    .Result = Result
                End With
                List.Add(inst)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' HTML version of Add_Header: the first title also goes through AddOutputToSelected with
        ''' the section hashtables before its header line is written, and the second title is
        ''' written with SB_Hdr_Line. As in the RTB version, a TOC row is always added.
        ''' </summary>
        Sub Add_Header(ByRef sb As System.Text.StringBuilder, TOCentry As String, ByVal Result As String, ByRef Title1 As String, ByRef Title2 As String, Justify As System.Windows.Forms.HorizontalAlignment, ByRef htIndex As Hashtable, ByRef ht As Hashtable, ByRef htSectionLineCount As Hashtable, ByRef htValue As System.Text.StringBuilder)
            Try



                If Len(Title1) <> 0 Then
                    AddOutputToSelected(sb, Title1, htIndex, ht, htSectionLineCount, htValue)
                    SB_Hdr_Line1(sb, Justify, Title1, ht, htValue)
                End If
                If Len(Title2) <> 0 Then
                    SB_Hdr_Line(sb, Justify, Title2, ht, htValue)
                End If
                Dim inst As New clsTOC
                With inst
                    .TOC = TOCentry
                    .Header = Title1
                    .Result = Result
                End With
                List.Add(inst)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        Public Sub Remove(index As Integer)
            If index > Count - 1 Or index < 0 Then
                System.Windows.Forms.MessageBox.Show("Index not valid!")
                Exit Sub
            End If
            List.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' An index past the end returns Nothing instead of throwing, so loops that go past the end
        ''' get Nothing; a negative index still reaches the list and throws.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsTOC
            Get
                If index > List.Count - 1 Then
                    Return Nothing
                Else
                    Return List(index)
                End If

            End Get
        End Property

        ''' <summary>
        ''' Copies each row and gives the copy its own Notes list, so adding to or clearing one
        ''' collection does not change the other.
        ''' </summary>
        Public Function Clone() As clsTOC_Collection
            Dim TOC As New clsTOC_Collection
            For Each _TOC As ValretroOutput.clsTOC In List
                TOC.Add(_TOC.Clone)
            Next
            TOC.Notes = CType(Notes.Clone, ArrayList)
            Return TOC
        End Function
    End Class

End Module
