' Lays out report tables as fixed-width text, one padded string per line, and writes them either
' into a RichTextBox or as <pre> lines into an HTML StringBuilder. A clsTableCol holds one
' column's header lines, unit object, alignments and cells, which SetAll stores on the "ENGLISH"
' scale. clsTableColCollection groups the columns and sums their widths, and clsTableData adds
' titles, margins, notes and flags and does the rendering. Rendering pads short columns with zeros
' and records which totals are zero. It then measures every column, which replaces each cell with
' its formatted text, before building the header, units, rule and data lines. Unity, result and
' difference columns decide each line's pass or fail font and the PASS, FAIL or NEUTRAL outcome
' handed to the contents header.
Imports System.Text
Imports System.Windows.Forms

Public Module ValretroTables

#Region " Table_Col "
    ''' <summary>
    ''' One table column: header lines print top to bottom, Units supplies labels, number formats
    ''' and conversion factors, and Row holds the cells. Measuring and rendering change the column
    ''' in place, so once a table has been drawn its cells hold text rather than the original
    ''' numbers.
    ''' </summary>
    Public Class clsTableCol
        ''' <summary>
        ''' Header text, one entry per printed line. The table writers append empty strings here so
        ''' every column has the same number of header lines; with the ArrayList overload of AddCol
        ''' this is the caller's own list.
        ''' </summary>
        Public Hdr As ArrayList
        Public Units As clsUnit
        ''' <summary>
        ''' Cells in row order: numbers, strings, or Nothing, which is shown as a single space.
        ''' Max_Col_Width overwrites each entry with its formatted text.
        ''' </summary>
        Public Row As New ArrayList
        Public Justify_Num As HorizontalAlignment
        Public Justify_Hdr As HorizontalAlignment
        ''' <summary>
        ''' Unit system the incoming rows are expressed in; SetAll scales numbers only when this is
        ''' neither "ENGLISH" nor "NONE" and the unit is not Unit_String.
        ''' </summary>
        Public Units_Input As String
        ''' <summary>
        ''' Unit system to display, compared exactly except in Unit_Format. Only "METRIC" picks the
        ''' metric number format in Fixed_Format, while the label and conversion tests treat
        ''' anything other than "ENGLISH" or "NONE", Nothing included, as metric.
        ''' </summary>
        Public Units_Output As String

        ''' <summary>
        ''' Row is cleared and refilled item by item rather than replaced by Data_Rows. Numbers
        ''' arriving in a system other than "ENGLISH" or "NONE" are multiplied by
        ''' Units.English_Per_Metric before storage, and display code multiplies by
        ''' Metric_Per_English for non-English output, so stored numbers share the scale that
        ''' "ENGLISH" input already uses.
        ''' </summary>
        Public Sub SetAll(ByVal Header As ArrayList, ByVal Unit_Type As clsUnit, _
                            ByVal Num_Justify As HorizontalAlignment, _
                            ByVal Hdr_Justify As HorizontalAlignment, _
                            ByVal Data_Rows As ArrayList, _
                            ByVal _Units_Input As String, ByVal _Units_Output As String)
            '-------------------------------------------------------------------------------
            'Sets all the variables of the Table_Col class.
            '-------------------------------------------------------------------------------
            Hdr = Header
            Units = Unit_Type
            Justify_Num = Num_Justify
            Justify_Hdr = Hdr_Justify
            Units_Input = _Units_Input
            Units_Output = _Units_Output

            'Add every item of Data_Rows to Row.
            Row.Clear()
            For i As Integer = 0 To Data_Rows.Count - 1
                ' Text units and unscaled systems copy each item as it is. Example: with
                ' Units_Input "METRIC" and an English_Per_Metric of 2, an input of 1.5 is stored
                ' as 3.0, while "n/a" in the same list is stored unchanged.
                If Units_Input = "ENGLISH" Or Units_Input = "NONE" _
                    Or Unit_Type Is ValretroUnits.Unit_String Then
                    Row.Add(Data_Rows.Item(i))
                Else
                    If TypeOf Data_Rows.Item(i) Is String Then
                        Row.Add(Data_Rows.Item(i))
                    Else
                        ' The item is converted implicitly, so a boxed Integer or Single is
                        ' widened to Double before scaling.
                        Dim value As Double
                        value = Data_Rows.Item(i)
                        Row.Add(value * Unit_Type.English_Per_Metric)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Short form used by the five-argument AddCol: Row becomes the caller's Data_Rows list
        ''' itself and no scaling is done, so padding and formatting by the table writers show up in
        ''' that list. Units_Input and Units_Output are not touched and stay Nothing on a new
        ''' column.
        ''' </summary>
        Public Sub SetAll(ByVal Header As ArrayList, ByVal Unit_Type As clsUnit, _
                          ByVal Num_Justify As HorizontalAlignment, _
                          ByVal Hdr_Justify As HorizontalAlignment, _
                          ByVal Data_Rows As ArrayList)
            Hdr = Header
            Units = Unit_Type
            Row = Data_Rows
            Justify_Num = Num_Justify
            Justify_Hdr = Hdr_Justify
        End Sub

        ''' <summary>
        ''' Header and row lists go through ValretroFunctions.ArrayList_Clone; every other field is
        ''' assigned directly.
        ''' </summary>
        Public Function Clone() As clsTableCol
            '---------------------------------------------------------------------------
            'Returns a new instance of the Table_Col class that is identical to this 
            'instance.
            '---------------------------------------------------------------------------
            Dim j As New clsTableCol

            With j
                .Hdr = ValretroFunctions.ArrayList_Clone(Hdr)
                ' Units is assigned, not cloned, so the copy and this column refer to the same
                ' unit object, which the pass/fail tests compare against the ValretroUnits
                ' instances.
                .Units = Units
                .Row = ValretroFunctions.ArrayList_Clone(Row)
                .Justify_Num = Justify_Num
                .Justify_Hdr = Justify_Hdr
                .Units_Input = Units_Input
                .Units_Output = Units_Output
            End With

            Return j

        End Function

        ''' <summary>
        ''' Points Row at Inst's row list, so the two columns then share it. Verify_Rows_Per_Col
        ''' calls this with the column itself, where Row is left as it was.
        ''' </summary>
        Public Sub SetRows(ByVal Inst As clsTableCol)
            With Inst
                Me.Row = .Row
            End With
        End Sub

        ''' <summary>
        ''' Width in characters: the longest of the header lines, the unit label and each cell's
        ''' formatted text. Measuring changes the column, because each cell is replaced by that
        ''' text; a later call measures the stored strings. This is why both table writers record
        ''' Zero_Totals before any width is taken.
        ''' </summary>
        Public Function Max_Col_Width() As Integer
            '-------------------------------------------------------------------------------
            'Returns the length of the longest line in the column. Values are formatted, but
            'no unit description is written. This uses the following length: (Hdr,Val).
            '-------------------------------------------------------------------------------

            Dim Lengths As New ArrayList
            Try
                Dim length As Integer
                Dim FormattedStr As String = ""
                Dim RowStr As String


                'Load in Hdr lengths
                For i As Integer = 0 To Hdr.Count - 1
                    ' Each header entry is measured through late binding, so entries are expected
                    ' to be strings; empty padding entries add 0.
                    Lengths.Add(Hdr.Item(i).length)
                Next

                'Add Units width
                If Units_Output = "ENGLISH" Or Units_Output = "NONE" Then
                    ' The label width is always counted, so the column is never narrower than the
                    ' English or metric label, including for "NONE", where Unit_Format prints only
                    ' a space.
                    Lengths.Add(Units.English_Unit.Length)
                Else
                    Lengths.Add(Units.Metric_Unit.Length)
                End If

                'Load in Number lengths
                RowStr = Fixed_Format(Units, Units_Output)

                For i As Integer = 0 To Row.Count - 1
                    Dim RowVal As Double
                    ' Strings are measured as they stand and Nothing as one space; numbers are
                    ' turned into text by Units.SendStrToForm for the output system.
                    If TypeOf Row.Item(i) Is String Then
                        RowStr = Row.Item(i)
                    ElseIf Row.Item(i) Is Nothing Then
                        RowStr = " "
                    Else
                        'Format the number before getting length
                        If Units.Equals(ValretroUnits.Unit_Elev) _
                            Or Units.Equals(ValretroUnits.Unit_Elev1) _
                            Or Units.Equals(ValretroUnits.Unit_Elev2) Then
                            ' The three elevation units pass True as the last argument and every
                            ' other unit passes False; Val turns the boxed number into a Double
                            ' first.
                            RowStr = Units.SendStrToForm(Val(Row.Item(i)), _
                                                     Units_Output, False, True)
                        Else
                            RowStr = Units.SendStrToForm(Val(Row.Item(i)), _
                                                     Units_Output, False, False)
                        End If
                    End If

                    ' Writes the text back into Row, so after this call every cell is a String and
                    ' the table writers print exactly what was measured.
                    Row(i) = RowStr

                    If TypeOf Row.Item(i) Is Double Or _
                        TypeOf Row.Item(i) Is Single Then
                        If Units_Output = "ENGLISH" Or Units_Output = "NONE" Then
                            RowVal = Row.Item(i)
                        ElseIf Units_Output = "METRIC" Then
                            RowVal = Row.Item(i) * Units.Metric_Per_English
                        Else
                            RowVal = Row.Item(i)
                        End If

                        'Change format to fixed type
                        FormattedStr = Format$(RowVal, Fixed_Format(Units, Units_Output))

                    ElseIf TypeOf Row.Item(i) Is String Then
                        FormattedStr = Row.Item(i)
                    End If
                    ' FormattedStr holds the text just written to Row(i), so the recorded length
                    ' is that of the cell's displayed text.
                    Lengths.Add(FormattedStr.Length)
                Next

                length = 0

                ' Lengths always holds at least the unit label entry, so a column with no header
                ' and no rows still returns that label's length.
                For i As Integer = 0 To Lengths.Count - 1
                    If Lengths.Item(i) > length Then
                        length = Lengths.Item(i)
                    End If
                Next

                Return length

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Makes every digit after the decimal point mandatory in the unit's number format, so all
        ''' values in a column show the same number of decimals and line up. Example: "#,##0.0##"
        ''' becomes "#,##0.000", while a format with no point, such as "0", is returned unchanged.
        ''' Any UnitSystem other than "METRIC" uses EnglishFormat.
        ''' </summary>
        Public Function Fixed_Format(ByVal Units As clsUnit, _
                                     ByVal UnitSystem As String) As String
            Try
                Dim Intermediate_Str As String
                'Returns the value of the number used to format the 
                'column, but in a fixed format convention.

                If UnitSystem = "METRIC" Then
                    Intermediate_Str = Units.MetricFormat
                Else 'Display English
                    Intermediate_Str = Units.EnglishFormat
                End If

                'Change format convention to fixed.
                Dim idx As Integer = InStr(Intermediate_Str, ".")

                Dim Left_Str As String, Right_Str As String

                If idx > 0 Then
                    ' InStr is one-based, so idx is the point's position: Left keeps everything up
                    ' to and including the point, and Right keeps the tail after it.
                    Left_Str = Left(Intermediate_Str, idx)
                    Right_Str = Right$(Intermediate_Str, Intermediate_Str.Length - idx)

                    Fixed_Format = Left_Str & Replace(Right_Str, "#", "0")
                Else
                    Fixed_Format = Intermediate_Str
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Label for the units line. Case is ignored here, unlike the exact comparisons elsewhere.
        ''' "NONE" gives a single space, so a table whose columns all use "NONE" builds a units line
        ''' of blanks, which the writers then drop.
        ''' </summary>
        Public Function Unit_Format() As String
            Try
                'Returns the unit string.
                If UCase(Me.Units_Output) = UCase("ENGLISH") Then

                    Return Me.Units.English_Unit

                ElseIf UCase(Me.Units_Output) = UCase("NONE") Then
                    Return " "
                Else
                    Return Me.Units.Metric_Unit
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class
#End Region

#Region "Table Col Collection"
    ''' <summary>
    ''' Ordered columns of one table, kept in CollectionBase's inner list; list order is print order
    ''' from left to right.
    ''' </summary>
    Public Class clsTableColCollection
        Inherits CollectionBase

        ''' <summary>
        ''' Builds a new collection holding each column's Clone in the same order.
        ''' </summary>
        Public Function Clone() As clsTableColCollection
            '---------------------------------------------------------------------------
            'Returns a new instance of the Table_Col_collection class that is identical to 
            'this instance.
            '---------------------------------------------------------------------------
            Dim Inst As New clsTableColCollection

            For Each i As clsTableCol In List
                Inst.Add(i.Clone)
            Next

            Return Inst

        End Function

        ''' <summary>
        ''' Adds a column with a caller-supplied header list, stored as given, so header padding
        ''' added while rendering lands in the caller's list. Rows go through ArrayList_Clone and
        ''' then SetAll, which scales numbers unless Units_Input is "ENGLISH" or "NONE".
        ''' </summary>
        Public Sub AddCol(ByVal Header As ArrayList, ByVal Units As clsUnit, _
                        ByVal Justify_Num As HorizontalAlignment, _
                        ByVal Justify_Hdr As HorizontalAlignment, ByVal Rows As ArrayList, _
                        ByVal _Units_Input As String, ByVal _Units_Output As String)
            '------------------------------------------------------------------------------
            'Adds a new Table_Col object to the collection.
            '------------------------------------------------------------------------------

            Dim NewCol As New clsTableCol

            NewCol.SetAll(Header, Units, Justify_Num, Justify_Hdr, _
                          ValretroFunctions.ArrayList_Clone(Rows), _
                          _Units_Input, _Units_Output)

            List.Add(NewCol)

        End Sub

        Public Sub Add(ByVal Inst As clsTableCol)
            List.Add(Inst)
        End Sub

        ''' <summary>
        ''' Single header line; rows are copied and scaled by the seven-argument SetAll.
        ''' </summary>
        Public Sub AddCol(ByVal Header1 As String, ByVal Units As clsUnit, _
                            ByVal Justify_Num As HorizontalAlignment, _
                            ByVal Justify_Hdr As HorizontalAlignment, _
                          ByVal Rows As ArrayList, ByVal _Units_Input As String, _
                            ByVal _Units_Output As String)
            '------------------------------------------------------------------------------
            'Adds a new Table_Col object to the collection.
            '------------------------------------------------------------------------------

            Dim NewCol As New clsTableCol
            Dim Header As New ArrayList

            Header.Add(Header1)

            NewCol.SetAll(Header, Units, Justify_Num, Justify_Hdr, Rows, _Units_Input, _Units_Output)

            List.Add(NewCol)

        End Sub

        ''' <summary>
        ''' Two header lines. Units_Input defaults to "ENGLISH", so rows are stored unscaled unless
        ''' another system is named. Units_Output defaults to Nothing, which takes the metric label
        ''' and conversion but the English number format.
        ''' </summary>
        Public Sub AddCol(ByVal Header1 As String, ByVal Header2 As String, _
                            ByVal Unit_Sys As clsUnit, _
                            ByVal Justify_Num As HorizontalAlignment, _
                            ByVal Justify_Hdr As HorizontalAlignment,
                          ByVal Rows As ArrayList, Optional ByVal _Unit_Input As String = "ENGLISH", _
                          Optional ByVal _Unit_Output As String = Nothing)
            '------------------------------------------------------------------------------
            'Adds a new Table_Col object to the collection.
            '------------------------------------------------------------------------------
            Dim NewCol As New clsTableCol
            Dim Header As New ArrayList

            Header.Add(Header1)
            Header.Add(Header2)

            NewCol.SetAll(Header, Unit_Sys, Justify_Num, Justify_Hdr, Rows, _Unit_Input, _Unit_Output)

            List.Add(NewCol)
        End Sub

        ''' <summary>
        ''' Three header lines, otherwise the same as the single-header overload.
        ''' </summary>
        Public Sub AddCol(ByVal Header1 As String, ByVal Header2 As String, _
            ByVal Header3 As String, ByVal Units As clsUnit, _
            ByVal Justify_Num As HorizontalAlignment, _
            ByVal Justify_Hdr As HorizontalAlignment, _
            ByVal Rows As ArrayList, ByVal _Units_Input As String, _
            ByVal _Units_Output As String)
            '------------------------------------------------------------------------------
            'Adds a new Table_Col object to the collection.
            '------------------------------------------------------------------------------

            Dim NewCol As New clsTableCol
            Dim Header As New ArrayList

            Header.Add(Header1)
            Header.Add(Header2)
            Header.Add(Header3)

            NewCol.SetAll(Header, Units, Justify_Num, Justify_Hdr, Rows, _Units_Input, _Units_Output)

            List.Add(NewCol)

        End Sub

        ''' <summary>
        ''' Single header line without unit systems. The short SetAll is used, so the column holds
        ''' the caller's Rows list itself and both systems stay Nothing until set.
        ''' </summary>
        Public Sub AddCol(ByVal Header1 As String, ByVal Units As clsUnit, _
                        ByVal Justify_Num As HorizontalAlignment, _
                        ByVal Justify_Hdr As HorizontalAlignment, _
                        ByVal Rows As ArrayList)
            '------------------------------------------------------------------------------ 
            'Adds a new Table_Col object to the collection with the same units system.
            '------------------------------------------------------------------------------

            Dim NewCol As New clsTableCol
            Dim Header As New ArrayList

            Header.Add(Header1)

            NewCol.SetAll(Header, Units, Justify_Num, Justify_Hdr, Rows)

            List.Add(NewCol)

        End Sub

        ''' <summary>
        ''' An out-of-range index shows a message box and leaves the collection unchanged instead of
        ''' throwing.
        ''' </summary>
        Public Sub RemoveCol(ByVal index As Integer)
            '---------------------------------------------------------------------------
            'Removes the Table_Col at the specified index.
            '---------------------------------------------------------------------------
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        ''' <summary>
        ''' Default property, so Cols(i) returns the i-th column; an out-of-range index throws from
        ''' the inner list.
        ''' </summary>
        Default Public ReadOnly Property ItemCol(ByVal index As Integer) As clsTableCol
            Get
                Return CType(List.Item(index), clsTableCol)
            End Get
        End Property

        ''' <summary>
        ''' Sum of Max_Col_Width over all columns, without the gaps between them. As a side effect
        ''' every cell of every column becomes formatted text.
        ''' </summary>
        Public Function Tot_Col_Width() As Integer
            '-------------------------------------------------------------------------------
            'Returns the total column width of all the columns.
            '-------------------------------------------------------------------------------

            Tot_Col_Width = 0
            Try


                'Find total width of columns
                Dim j As clsTableCol
                Dim ColWidth As Integer

                For i As Integer = 0 To List.Count - 1
                    j = CType(List(i), clsTableCol)
                    ColWidth = j.Max_Col_Width
                    Tot_Col_Width += ColWidth
                Next

                Return Tot_Col_Width

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Sub AddRow()
            Try
                Dim j As clsTableCol
                For i As Integer = 0 To List.Count - 1
                    j = CType(List(i), clsTableCol)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class
#End Region

#Region "Table Data"
    ''' <summary>
    ''' Holds layout settings, columns and notes for one table. Table_Create renders it into a
    ''' RichTextBox and HTML_Table_Create into HTML; both change Cols in place by padding rows and
    ''' headers and replacing cells with text.
    ''' </summary>
    Public Class clsTableData
        '-------------------------------------------------------------------------------
        'This class is used to create tables for reports.
        '-------------------------------------------------------------------------------

        Property TOC As String
        Property Title1 As String
        Property Title2 As String
        ''' <summary>
        ''' Columns in print order, created empty with the table.
        ''' </summary>
        Property Cols As New clsTableColCollection
        ''' <summary>
        ''' Every printed line starts with this many spaces.
        ''' </summary>
        Property LeftCol As Integer
        ''' <summary>
        ''' RightCol minus LeftCol is the width the writers try to fill by widening the gaps between
        ''' columns.
        ''' </summary>
        Property RightCol As Integer
        ''' <summary>
        ''' clsFont pair set by the first SetAll overload; the HTML pair below is set by the second.
        ''' </summary>
        Property Font_Hdr As clsFont
        Property Font_Num As clsFont
        Property HtmlFont_Hdr As clsHTMLFont
        Property HtmlFont_Num As clsHTMLFont
        ''' <summary>
        ''' Adds a dashed rule under the headers; the same rule text is reused above the totals
        ''' line.
        ''' </summary>
        Property HdrLine_Show As Boolean
        ''' <summary>
        ''' Note text in order; a note whose first character is a space prints without a number.
        ''' </summary>
        Property Notes As New ArrayList
        ''' <summary>
        ''' Treats the last row as a totals line: a rule is printed above it, a zero in the first
        ''' column becomes "Total", and zeros in other columns become blanks.
        ''' </summary>
        Property Bottom_Line As Boolean
        Property PrintTitle As Boolean
        ''' <summary>
        ''' When False, header and units lines are left out, but the rule line is still added if
        ''' HdrLine_Show is set.
        ''' </summary>
        Property Print_Header As Boolean
        ''' <summary>
        ''' When False, no note is numbered.
        ''' </summary>
        Property Print_Note_Numbers As Boolean
        Property IsHeader As Boolean
        Property Header_Alignment As HorizontalAlignment

        ''' <summary>
        ''' Sets everything except the columns and notes, which come through Cols and AddNote. This
        ''' overload fills the RichTextBox fonts and leaves the HTML fonts as they were.
        ''' </summary>
        Public Sub SetAll(ByVal TOC_Entry As String, ByVal Table_Title1 As String, _
                            ByVal Table_Title2 As String, ByVal Col_Left As Integer, ByVal Col_Right As Integer, _
                            ByVal Header_Font As clsFont, ByVal Num_Font As clsFont, _
                            ByVal Header_Line_Show As Boolean, ByVal Print_Bottom_Line As Boolean, _
                            ByVal Print_Title As Boolean,
                            Optional ByVal _Print_Header As Boolean = True, _
                            Optional ByVal _Print_Note_Numbers As Boolean = True, _
                            Optional ByVal _Header_Alignment As HorizontalAlignment = HorizontalAlignment.Left,
                            Optional ByVal _IsHeader As Boolean = False)
            '----------------------------------------------------------------------------------
            TOC = TOC_Entry
            Title1 = Table_Title1
            Title2 = Table_Title2
            LeftCol = Col_Left
            RightCol = Col_Right
            Font_Hdr = Header_Font
            Font_Num = Num_Font
            HdrLine_Show = Header_Line_Show
            Bottom_Line = Print_Bottom_Line
            PrintTitle = Print_Title
            Print_Header = _Print_Header
            Print_Note_Numbers = _Print_Note_Numbers
            Header_Alignment = _Header_Alignment
            IsHeader = _IsHeader
        End Sub

        ''' <summary>
        ''' Same as the previous overload, but stores the HTML fonts and leaves the clsFont fields
        ''' as they were.
        ''' </summary>
        Public Sub SetAll(ByVal TOC_Entry As String, ByVal Table_Title1 As String,
                            ByVal Table_Title2 As String, ByVal Col_Left As Integer, ByVal Col_Right As Integer,
                            ByVal Header_Font As clsHTMLFont, ByVal Num_Font As clsHTMLFont,
                            ByVal Header_Line_Show As Boolean, ByVal Print_Bottom_Line As Boolean,
                            ByVal Print_Title As Boolean,
                            Optional ByVal _Print_Header As Boolean = True,
                            Optional ByVal _Print_Note_Numbers As Boolean = True,
                            Optional ByVal _Header_Alignment As HorizontalAlignment = HorizontalAlignment.Left,
                            Optional ByVal _IsHeader As Boolean = False)
            '----------------------------------------------------------------------------------
            TOC = TOC_Entry
            Title1 = Table_Title1
            Title2 = Table_Title2
            LeftCol = Col_Left
            RightCol = Col_Right
            HtmlFont_Hdr = Header_Font
            HtmlFont_Num = Num_Font
            HdrLine_Show = Header_Line_Show
            Bottom_Line = Print_Bottom_Line
            PrintTitle = Print_Title
            Print_Header = _Print_Header
            Print_Note_Numbers = _Print_Note_Numbers
            Header_Alignment = _Header_Alignment
            IsHeader = _IsHeader
        End Sub

        ''' <summary>
        ''' Columns are copied through Cols.Clone and notes through ArrayList_Clone; font objects
        ''' are assigned, so the copy shares them with this table.
        ''' </summary>
        Public Function Clone() As clsTableData
            '--------------------------------------------------------------------------
            'Clones the current instance and returns its value.

            Dim Tmp As New clsTableData

            With Tmp
                .TOC = Me.TOC
                .Title1 = Me.Title1
                .Title2 = Me.Title2
                .Cols = Me.Cols.Clone
                .LeftCol = Me.LeftCol
                .RightCol = Me.RightCol
                .Font_Hdr = Me.Font_Hdr
                .Font_Num = Me.Font_Num
                .HtmlFont_Hdr = Me.HtmlFont_Hdr
                .HtmlFont_Num = Me.HtmlFont_Num
                .HdrLine_Show = Me.HdrLine_Show
                .Notes = ValretroFunctions.ArrayList_Clone(Me.Notes)
                .Bottom_Line = Me.Bottom_Line
                .PrintTitle = Me.PrintTitle
                .Print_Header = Me.Print_Header
                .Print_Note_Numbers = Me.Print_Note_Numbers
                .IsHeader = Me.IsHeader
                .Header_Alignment = Me.Header_Alignment
            End With

            Return Tmp

        End Function

        ''' <summary>
        ''' Longest row list among the columns, or 0 with no columns; after Verify_Rows_Per_Col
        ''' every column has this many rows.
        ''' </summary>
        Public Function Calc_MaxNumRows() As Integer
            Try
                'Find the column with the most number of rows.
                Dim j As clsTableCol
                Dim Num_Rows As Integer
                For i As Integer = 0 To Cols.Count - 1
                    j = Cols(i)
                    If j.Row.Count > Num_Rows Then
                        Num_Rows = j.Row.Count
                    End If
                Next
                Return Num_Rows
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Renders the table as text lines into a RichTextBox. With no RTB, everything goes into a
        ''' new box that is returned; when RTB is passed, lines go straight into it and the returned
        ''' box gets nothing. Order: pad rows, record zero totals, measure columns, choose font size
        ''' and gaps, build the lines with their fonts, derive the result, then write the title, the
        ''' lines and any notes.
        ''' </summary>
        Public Function Table_Create(ByVal TOC_Col As clsTOC_Collection, _
                                        Optional ByRef RTB As RichTextBox = Nothing) _
                                                        As RichTextBox
            Try
                'Verifies the number of rows in each column is the same.
                'This is needed to properly print the table.
                Verify_Rows_Per_Col()

                'Calculate spaces between columns.
                Dim Width As Integer = RightCol - LeftCol
                Dim NumCols As Integer = Cols.Count
                ' Taken while the rows are still numbers.
                Dim ZeroTotals As List(Of Boolean) = Zero_Totals()
                ' This must come after Zero_Totals: Tot_Col_Width calls Max_Col_Width on every
                ' column, which replaces each cell with its text, so from here on every cell is a
                ' String.
                Dim ColHdrWidth As Integer = Cols.Tot_Col_Width
                ' Widths plus one space per gap, the narrowest the table can be; this value only
                ' picks the font size.
                Dim TotalColWidth As Integer = ColHdrWidth + _
                                                    (Cols.Count - 1)
                Dim MaxSpaces As Integer = 10
                Dim MinSpaces As Integer = 1
                ' Even share of the free width per gap. Example: width 70, column widths summing
                ' to 53, four columns: 17 / 3 = 5.67.
                Dim SpacesBetCol As Single = (Width - ColHdrWidth) _
                                                    / (NumCols - 1)
                Dim ColSpaces As New ArrayList
                Dim PassFailCol As New List(Of String)
                Dim FontList As New List(Of clsFont)
                Dim RTB_Table As New RichTextBox
                Dim tmp As String = ""
                Dim Heading_Font As New clsFont
                Dim Val_Font As New clsFont

                ' Wider tables get smaller fonts: 84 or more is small, 81 to 83 medium, 80 or less
                ' normal. Example: widths 30, 30 and 22 over three columns give 82 + 2 = 84, so
                ' small.
                If TotalColWidth >= 84 Then
                    Heading_Font = ValretroGeneral.Font_Small
                    Val_Font = ValretroGeneral.Font_Small
                ElseIf TotalColWidth > 80 Then
                    Heading_Font = ValretroGeneral.Font_Medium
                    Val_Font = ValretroGeneral.Font_Medium
                Else
                    Heading_Font = ValretroGeneral.Font_Normal
                    Val_Font = ValretroGeneral.Font_Normal
                End If

                'Calculate spaces to put between columns.
                If SpacesBetCol < MinSpaces Then
                    ' The gap never drops below one space, even when the columns already exceed
                    ' the width; the table then runs past RightCol.
                    SpacesBetCol = MinSpaces
                ElseIf SpacesBetCol > MaxSpaces Then
                    SpacesBetCol = MaxSpaces
                Else
                    ' Between the limits the share is truncated, 5.67 becoming 5, so SpacesBetCol
                    ' is a whole number from here on and the leftover is handed out below.
                    SpacesBetCol = Int(SpacesBetCol)
                End If

                'Calculate extra spaces and add to array.
                Dim ExtraSpaces As Integer = Width - _
                                            ColHdrWidth - _
                                            SpacesBetCol * (NumCols - 1)

                ' One gap after each column but the last; the last column gets 0 so the line ends
                ' at its right edge.
                For i As Integer = 0 To NumCols - 2
                    ColSpaces.Add(SpacesBetCol)
                Next
                ColSpaces.Add(0)

                ' Leftover spaces go one each to the gaps, starting with the gap before the last
                ' column and moving left. Continuing the example, 70 - 53 - 5 × 3 = 2 extra, so
                ' gaps 5, 5, 5 become 5, 6, 6. Each gap gets at most one, so when the gap was
                ' capped at 10 some width stays unfilled.
                If ExtraSpaces > 0 Then
                    For i As Integer = NumCols - 2 To 0 Step -1
                        ColSpaces.Item(i) += 1
                        ExtraSpaces -= 1
                        If ExtraSpaces <= 0 Then Exit For
                    Next
                End If

                'Find number of spaces to Left and Right of column
                Dim col As clsTableCol
                Dim Left_Str As String

                Dim ExtraJust As Single = 0
                Dim ExtraAdd As Integer
                Dim SpaceLeft As Boolean = True
                Dim Unit_Line As Boolean
                Dim Title_Line As Boolean
                Dim UnitAdded As Boolean = False
                Dim Num_Blank_Lines As Integer = 0
                Dim MaxHdrRows As Integer = 0
                Dim HdrCol As New clsTableCol

                ' MaxHdrRows is the deepest header line holding text in any column; trailing empty
                ' entries do not count. Example: headers ("Load", "(kips)", "") and ("Name") give
                ' 2.
                For i As Integer = 0 To Cols.Count - 1
                    HdrCol = Cols(i)
                    If HdrCol.Hdr.Count > MaxHdrRows Then

                        For j As Integer = HdrCol.Hdr.Count - 1 To 0 Step -1
                            If HdrCol.Hdr.Item(j) <> "" Then
                                MaxHdrRows = Math.Max(MaxHdrRows, j + 1)
                                Exit For
                            End If
                        Next

                    End If
                Next
                ' Shorter header lists get empty strings up to MaxHdrRows, so Hdr.Item(j) exists
                ' for every printed line: ("Name") becomes ("Name", ""). Longer lists are kept,
                ' but only their first MaxHdrRows entries print.
                For i As Integer = 0 To Cols.Count - 1
                    HdrCol = Cols(i)
                    If HdrCol.Hdr.Count < MaxHdrRows Then

                        For j As Integer = HdrCol.Hdr.Count To MaxHdrRows - 1
                            HdrCol.Hdr.Add("")
                        Next

                    End If
                Next

                ' One output line per header level: each column's entry is padded to the column
                ' width according to Justify_Hdr and followed by its gap.
                For j As Integer = 0 To MaxHdrRows - 1

                    Left_Str = Space(LeftCol)

                    For i As Integer = 0 To Cols.Count - 1

                        col = Cols(i)
                        ' Width is taken again for each column on each line; the cells are already
                        ' text, so the result does not change.
                        Dim MaxColWidth As Integer = col.Max_Col_Width
                        Dim left_spaces As Integer = 0
                        Dim right_spaces As Integer = 0
                        Spaces_LeftRight(col.Hdr.Item(j).Length, MaxColWidth, _
                                    col.Justify_Hdr, left_spaces, right_spaces)

                        Left_Str = Left_Str + Space(left_spaces) + col.Hdr.Item(j) _
                                    + Space(right_spaces) + _
                                        Space(ColSpaces(i))

                    Next

                    ' The line is built even when Print_Header is False but only kept when it is
                    ' True. Every addition to PassFailCol has a matching FontList entry, so the
                    ' two lists stay index-aligned.
                    If Print_Header Then
                        PassFailCol.Add(Left_Str)
                        FontList.Add(Val_Font)
                    End If

                Next

                'Calculate units line
                Left_Str = Space(LeftCol)

                ' Units line: each column's label from Unit_Format, justified like its header.
                For i As Integer = 0 To Cols.Count - 1

                    col = Cols(i)
                    Dim MaxColWidth As Integer = col.Max_Col_Width

                    Dim left_spaces As Integer = 0
                    Dim right_spaces As Integer = 0

                    With col
                        Dim unitStr As String = col.Unit_Format()

                        Spaces_LeftRight(unitStr.Length, MaxColWidth, .Justify_Hdr, left_spaces, right_spaces)

                        Left_Str = Left_Str & Space(left_spaces) & unitStr _
                            & Space(right_spaces) & _
                                        Space(ColSpaces(i))

                    End With

                Next

                'Add unit string to collection and add blank line
                'after string
                If LTrim(Left_Str) <> "" Then
                    ' Reached only when some label is visible; an all-blank units line is dropped.
                    If Print_Header Then
                        PassFailCol.Add(Left_Str)
                        FontList.Add(Val_Font)
                    End If
                End If

                'Insert line between header and values
                If HdrLine_Show Then
                    ' Dashes as wide as each column, with the same gaps, so the rule lines up with
                    ' the text above and below.
                    Left_Str = Space(LeftCol)

                    For i As Integer = 0 To Cols.Count - 1

                        col = Cols(i)
                        Dim MaxColWidth As Integer = col.Max_Col_Width

                        For ii As Integer = 1 To MaxColWidth
                            Left_Str = Left_Str & "-"
                        Next

                        Left_Str = Left_Str & Space(ColSpaces(i))

                    Next

                    'Add to RichTextBox
                    tmp = Left_Str
                    ' tmp keeps the rule for the totals line; with HdrLine_Show False it stays
                    ' empty, and the line added above the totals is empty.
                    PassFailCol.Add(Left_Str)
                    FontList.Add(Val_Font)

                End If

                ' Equal for every column, because Verify_Rows_Per_Col padded the short ones.
                Dim MaxRows As Integer = Calc_MaxNumRows()

                Dim DisplayResult_Pass As Boolean = False
                Dim DisplayResult_Fail As Boolean = False

                'Fill out RichTextBox
                For j As Integer = 0 To MaxRows - 1

                    Left_Str = Space(LeftCol)

                    Dim Color_Line As Boolean = False
                    Dim Line_Failed As Boolean = False

                    ' Before the last row of a totals table the rule line is inserted, so the
                    ' totals sit below it.
                    If Bottom_Line And j = MaxRows - 1 Then
                        PassFailCol.Add(tmp)
                        FontList.Add(Val_Font)
                    End If

                    For i As Integer = 0 To Cols.Count - 1

                        col = Cols(i)
                        Dim ColUnits As String = col.Units_Output

                        Dim left_spaces As Integer = 0
                        Dim right_spaces As Integer = 0

                        Dim Val_Str As String

                        ' Every cell arrives here as the text written by Max_Col_Width.
                        If TypeOf col.Row(j) Is String Then
                            Val_Str = col.Row(j)
                        ElseIf col.Row(j) Is Nothing Then
                            Val_Str = " "
                        Else
                            Dim Val_Num As Double
                            If UCase(col.Hdr(0)).contains("DX") And _
                                Val_Num >= 0.24 And Val_Num <= 0.26 Then
                                System.Diagnostics.Debugger.Break()
                            End If
                            'Convert value to string
                            If ColUnits = "ENGLISH" Or ColUnits = "NONE" Then
                                Val_Num = col.Row(j)
                            Else 'ColUnits = "METRIC"
                                Val_Num = col.Row(j) * col.Units.Metric_Per_English
                            End If

                            'Add reference elevation
                            Val_Str = Format$(Val_Num + col.Units.RefElevs.Elev_Adj, _
                                                                 col.Fixed_Format(col.Units, ColUnits))

                            If Bottom_Line And j = MaxRows - 1 And Val_Num = 0 Then
                                If i = 0 Then
                                    Val_Str = "Total"
                                Else
                                    Val_Str = Space(Len(Val_Str))
                                End If
                            End If
                        End If

                        ' Zero totals are decided from the numbers recorded before measuring,
                        ' since the cells are text by now. A column whose last value was 0 prints
                        ' "Total" when it is the first column and blanks of the same length
                        ' otherwise.
                        If Bottom_Line And j = MaxRows - 1 And ZeroTotals(i) Then
                            If i = 0 Then
                                Val_Str = "Total"
                            Else
                                Val_Str = Space(Len(Val_Str))
                            End If
                        End If

                        ' The shown text is written back so the width taken next and the pass/fail
                        ' tests below see what is printed.
                        col.Row.Item(j) = Val_Str
                        ' Taken after the write-back, so a "Total" longer than the column's other
                        ' entries widens this line's cell.
                        Dim ColWidth As Integer = col.Max_Col_Width

                        ' Unity-type and result columns make the line a pass/fail line and mark
                        ' the table as evaluated; one failing cell fails the whole line.
                        If col.Units.Equals(ValretroUnits.Unit_Unity) = True _
                            Or col.Units.Equals(ValretroUnits.Unit_UnitySci) = True _
                            Or col.Units.Equals(ValretroUnits.Unit_Unity0) = True _
                            Or col.Units.Equals(ValretroUnits.Unit_Result) = True Then
                            Color_Line = True
                            DisplayResult_Pass = True

                            If col.Units.Equals(ValretroUnits.Unit_Result) Then
                                ' Result columns fail only on the exact text "FAIL".
                                If col.Row(j) = "FAIL" Then
                                    Line_Failed = True
                                    DisplayResult_Fail = True
                                End If
                            Else
                                ' Unity columns fail above 1: 1.05 fails, while 1.00 and 0.98
                                ' pass. The cell text is converted to a number for the comparison.
                                If col.Row(j) > 1 Then
                                    Line_Failed = True
                                    DisplayResult_Fail = True
                                End If
                            End If
                        ElseIf col.Units.Equals(ValretroUnits.Unit_Difference) = True Then
                            Color_Line = True
                            DisplayResult_Pass = True
                            ' Difference columns fail below zero, so -0.3 fails and 0 passes.
                            If col.Row(j) < 0 Then
                                Line_Failed = True
                                DisplayResult_Fail = True
                            End If
                        End If
                        ' Pads the cell to the column width according to Justify_Num; text wider
                        ' than the column gets no padding.
                        Spaces_LeftRight(Val_Str.Length, ColWidth, col.Justify_Num, _
                                    left_spaces, right_spaces)

                        Left_Str = Left_Str & Space(left_spaces) & Val_Str & _
                                    Space(right_spaces) & Space(ColSpaces(i))

                        ExtraJust += SpacesBetCol - Int(SpacesBetCol)

                        If ExtraJust >= 1 Then
                            Left_Str = Left_Str & Space(ExtraJust)
                            ExtraJust -= Int(ExtraJust)
                        End If

                    Next
                    ' The data line is added here and its font right after, keeping FontList in
                    ' step with PassFailCol.
                    PassFailCol.Add(Left_Str)

                    ' Lines with a pass/fail column get Font_Fail or Font_Pass and others
                    ' Font_Normal, each as a Clone set to the size chosen by table width.
                    If Color_Line Then
                        If Line_Failed Then
                            Dim b As clsFont = ValretroGeneral.Font_Fail.Clone
                            b.Font_size = Heading_Font.Font_size
                            FontList.Add(b)
                        Else
                            Dim b As clsFont = ValretroGeneral.Font_Pass.Clone
                            b.Font_size = Heading_Font.Font_size
                            FontList.Add(b)
                        End If
                    Else
                        Dim b As clsFont = ValretroGeneral.Font_Normal.Clone
                        b.Font_size = Heading_Font.Font_size
                        FontList.Add(b)
                    End If

                Next

                Dim Result As String

                ' NEUTRAL when no unity, result or difference column exists; otherwise FAIL if any
                ' cell failed and PASS if none did. It is worked out before the title so it can be
                ' passed to Add_Header.
                If DisplayResult_Pass Then
                    If DisplayResult_Fail Then
                        Result = "FAIL"
                    Else
                        Result = "PASS"
                    End If
                Else
                    Result = "NEUTRAL"
                End If

                ' The title goes to whichever box receives the lines; without TOC_Col no title is
                ' written.
                If PrintTitle = True And TOC_Col IsNot Nothing Then
                    Dim tmp_str As String = ""

                    If Header_Alignment = HorizontalAlignment.Left Then
                        tmp_str = Space(LeftCol)
                    End If

                    If RTB Is Nothing Then
                        TOC_Col.Add_Header(RTB_Table, TOC, Result, Title1, Title2, _
                                              Header_Alignment)
                        IsHeader = True
                    Else
                        TOC_Col.Add_Header(RTB, TOC, Result, Title1, Title2, _
                                              Header_Alignment)
                        IsHeader = True
                    End If
                End If

                ' A blank line follows the title, or starts the output when there is none.
                If RTB Is Nothing Then
                    ValretroRTB.RTB_Blank_Line(RTB_Table)
                Else
                    ValretroRTB.RTB_Blank_Line(RTB)
                End If

                IsHeader = False

                'Add table to RichTextBox
                For i As Integer = 0 To PassFailCol.Count - 1

                    ' Temporary box used to format one line before it is appended to RTB_Table; it
                    ' is disposed at the end of each pass.
                    Dim RTB_Line As New RichTextBox


                    ' When headers are printed, the first MaxHdrRows lines are written with
                    ' Val_Font; every later line uses its own FontList entry.
                    If Print_Header And i <= MaxHdrRows - 1 Then
                        ' The first MaxHdrRows indexes are header lines only when Print_Header is
                        ' True; when it is False, those indexes hold later lines and use their own
                        ' FontList fonts.
                        If RTB Is Nothing Then

                            ValretroRTB.RTBAppend(RTB_Table, ValretroRTB.RTB_Append_String(RTB_Line, _
                                                                                    PassFailCol(i), Val_Font))
                        Else
                            ValretroRTB.RTB_Append_String(RTB, _
                                                      PassFailCol(i), Val_Font,
                                                      HorizontalAlignment.Left)
                        End If
                    Else
                        If RTB Is Nothing Then
                            ValretroRTB.RTBAppend(RTB_Table, ValretroRTB.RTB_Append_String(RTB_Line, _
                                                                                   PassFailCol(i), FontList(i)))
                        Else
                            ValretroRTB.RTB_Append_String(RTB, _
                                              PassFailCol(i), FontList(i),
                                              HorizontalAlignment.Left)
                        End If

                    End If
                    ' RTB_Blank_Line is called after every table line, in whichever box is
                    ' receiving output.
                    If RTB Is Nothing Then
                        ValretroRTB.RTB_Blank_Line(RTB_Table)
                    Else
                        ValretroRTB.RTB_Blank_Line(RTB)
                    End If
                    RTB_Line.Dispose()
                Next

                ' Notes follow one more RTB_Blank_Line, as the box built by RTBNotes.
                If Notes.Count > 0 Then
                    If RTB Is Nothing Then
                        ValretroRTB.RTB_Blank_Line(RTB_Table)
                        ValretroRTB.RTBAppend(RTB_Table, Me.RTBNotes)
                    Else
                        ValretroRTB.RTB_Blank_Line(RTB)
                        ValretroRTB.RTBAppend(RTB, Me.RTBNotes)
                    End If
                End If

                ' This is the new box; when RTB was given, the output is in RTB and this box has
                ' nothing written by this method.
                Return RTB_Table

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Writes each note as an HTML line through ValretroHtml.SB_Norm_Line, passing ht and
        ''' htValue on. Numbering matches RTBNotes, but "&lt;" and "&gt;" become "&amp;lt;" and
        ''' "&amp;gt;" so note text is not read as markup.
        ''' </summary>
        Public Sub SBNotes(ByRef SB As StringBuilder, ByRef ht As Hashtable, _
                        ByRef htValue As StringBuilder)
            ' ----------------------------------------------------------------------------
            'Places a StringBuilder object after the table and then updates the hash tables.
            ' ----------------------------------------------------------------------------
            Try
                Dim Note_Num As Integer = 1
                For i As Integer = 0 To Notes.Count - 1
                    Dim Has_NumSign As Boolean = False
                    ' A leading space marks a note to print without a number; such notes do not
                    ' advance Note_Num.
                    If Left(Notes.Item(i), 1) = " " Then
                        Has_NumSign = True
                    End If
                    Dim Note_Text As String = Notes.Item(i)
                    If Print_Note_Numbers And Not Has_NumSign Then
                        'Add Line List.
                        If Note_Text.Contains("<") Then _
                            Note_Text = Note_Text.Replace("<", "&lt;")
                        If Note_Text.Contains(">") Then _
                            Note_Text = Note_Text.Replace(">", "&gt;")
                        ' Str gives positive numbers a leading space, so Note_Num 1 yields "    1.
                        ' " before the text. Example: notes "A", " B", "C" print as "    1. A", "
                        ' B" and "    2. C".
                        ValretroHtml.SB_Norm_Line(SB, HorizontalAlignment.Left, _
                                                    "   " + Str(Note_Num) + ". " + _
                                                     Note_Text,
                                                        ht, htValue)
                        Note_Num += 1
                    Else
                        If Note_Text.Contains("<") Then _
                            Note_Text = Note_Text.Replace("<", "&lt;")
                        If Note_Text.Contains(">") Then _
                            Note_Text = Note_Text.Replace(">", "&gt;")
                        ValretroHtml.SB_Norm_Line(SB, HorizontalAlignment.Left, _
                                                    "   " + Note_Text,
                                                        ht, htValue)
                    End If
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' HTML counterpart of Table_Create with the same layout, width, gap and pass/fail rules.
        ''' Each line is wrapped in &lt;pre&gt; so its spaces survive, fonts are clsHTMLFont, and
        ''' output collects in SB_Table before being appended to Sb. htIndex, ht, htSectionLineCount
        ''' and htValue are passed on to the TOC and ValretroHtml helpers. Cell text is not written
        ''' back into the rows here.
        ''' </summary>
        Public Sub HTML_Table_Create(ByVal TOC_Col As clsTOC_Collection, _
                ByRef htIndex As Hashtable, ByRef ht As Hashtable, _
                ByRef htSectionLineCount As Hashtable,
                                  ByRef htValue As StringBuilder,
                                  Optional ByRef Sb As StringBuilder = Nothing)
            Try
                'Verifies the number of rows in each column is the same.
                'This is needed to properly print the table.
                Verify_Rows_Per_Col()

                'Calculate spaces between columns.
                Dim Width As Integer = RightCol - LeftCol
                Dim NumCols As Integer = Cols.Count
                ' Taken while the rows are still numbers.
                Dim ZeroTotals As List(Of Boolean) = Zero_Totals()
                ' Measuring turns every cell into text, which is why Zero_Totals had to run first.
                Dim ColHdrWidth As Integer = Cols.Tot_Col_Width
                Dim TotalColWidth As Integer = ColHdrWidth + _
                                                    (Cols.Count - 1)

                Dim MaxSpaces As Integer = 10
                Dim MinSpaces As Integer = 1
                Dim SpacesBetCol As Single = (Width - ColHdrWidth) _
                                                    / (NumCols - 1)
                Dim ColSpaces As New ArrayList
                Dim PassFailCol As New List(Of String)
                Dim FontList As New List(Of clsHTMLFont)
                Dim SB_Table As New StringBuilder
                Dim tmp As String = ""
                Dim Heading_Font As New clsHTMLFont
                Dim Val_Font As New clsHTMLFont

                ' Same thresholds as Table_Create: 84 or more small, 81 to 83 medium, otherwise
                ' normal.
                If TotalColWidth >= 84 Then
                    Heading_Font = ValretroGeneral.HtmlFont_Small
                    Val_Font = ValretroGeneral.HtmlFont_Small
                ElseIf TotalColWidth > 80 Then
                    Heading_Font = ValretroGeneral.HtmlFont_Medium
                    Val_Font = ValretroGeneral.HtmlFont_Medium
                Else
                    Heading_Font = ValretroGeneral.HtmlFont_Normal
                    Val_Font = ValretroGeneral.HtmlFont_Normal
                End If

                'Calculate spaces to put between columns.
                If SpacesBetCol < MinSpaces Then
                    SpacesBetCol = MinSpaces
                ElseIf SpacesBetCol > MaxSpaces Then
                    SpacesBetCol = MaxSpaces
                Else
                    SpacesBetCol = Int(SpacesBetCol)
                End If

                'Calculate extra spaces and add to array.
                Dim ExtraSpaces As Integer = Width - _
                                            ColHdrWidth - _
                                            SpacesBetCol * (NumCols - 1)

                ' Gaps are built as in Table_Create: one clamped gap per column but the last, a
                ' last gap of 0, and leftovers added from the right.
                For i As Integer = 0 To NumCols - 2
                    ColSpaces.Add(SpacesBetCol)
                Next
                ColSpaces.Add(0)

                If ExtraSpaces > 0 Then
                    For i As Integer = NumCols - 2 To 0 Step -1
                        ColSpaces.Item(i) += 1
                        ExtraSpaces -= 1
                        If ExtraSpaces <= 0 Then Exit For
                    Next
                End If

                'Find number of spaces to Left and Right of column
                Dim col As clsTableCol
                Dim Left_Str As String

                Dim ExtraJust As Single = 0
                Dim ExtraAdd As Integer
                Dim SpaceLeft As Boolean = True
                Dim Unit_Line As Boolean
                Dim Title_Line As Boolean
                Dim UnitAdded As Boolean = False
                Dim Num_Blank_Lines As Integer = 0
                Dim MaxHdrRows As Integer = 0
                Dim HdrCol As New clsTableCol

                ' MaxHdrRows and header padding follow Table_Create, and the padding changes the
                ' columns' own Hdr lists.
                For i As Integer = 0 To Cols.Count - 1
                    HdrCol = Cols(i)
                    If HdrCol.Hdr.Count > MaxHdrRows Then

                        For j As Integer = HdrCol.Hdr.Count - 1 To 0 Step -1
                            If HdrCol.Hdr.Item(j) <> "" Then
                                MaxHdrRows = Math.Max(MaxHdrRows, j + 1)
                                Exit For
                            End If
                        Next

                    End If
                Next
                For i As Integer = 0 To Cols.Count - 1
                    HdrCol = Cols(i)
                    If HdrCol.Hdr.Count < MaxHdrRows Then

                        For j As Integer = HdrCol.Hdr.Count To MaxHdrRows - 1
                            HdrCol.Hdr.Add("")
                        Next

                    End If
                Next

                For j As Integer = 0 To MaxHdrRows - 1
                    Left_Str = Space(LeftCol)

                    For i As Integer = 0 To Cols.Count - 1
                        col = Cols(i)
                        Dim MaxColWidth As Integer = col.Max_Col_Width
                        Dim left_spaces As Integer = 0
                        Dim right_spaces As Integer = 0
                        Spaces_LeftRight(col.Hdr.Item(j).Length, MaxColWidth, _
                                    col.Justify_Hdr, left_spaces, right_spaces)
                        Left_Str = Left_Str + Space(left_spaces) + col.Hdr.Item(j) _
                                + Space(right_spaces) + _
                                    Space(ColSpaces(i))
                    Next

                    If Print_Header Then
                        ' <pre> keeps the runs of spaces that align the columns.
                        PassFailCol.Add("<pre>" & Left_Str & "</pre>")
                        FontList.Add(Val_Font)
                    End If
                Next

                'Calculate units line
                Left_Str = Space(LeftCol)

                For i As Integer = 0 To Cols.Count - 1

                    col = Cols(i)
                    Dim MaxColWidth As Integer = col.Max_Col_Width

                    Dim left_spaces As Integer = 0
                    Dim right_spaces As Integer = 0

                    With col
                        Dim unitStr As String = col.Unit_Format()

                        Spaces_LeftRight(unitStr.Length, MaxColWidth, .Justify_Hdr, left_spaces, right_spaces)

                        Left_Str = Left_Str & Space(left_spaces) & unitStr _
                            & Space(right_spaces) & _
                                        Space(ColSpaces(i))
                    End With
                Next

                'Add unit string to collection and add blank line
                'after string
                If LTrim(Left_Str) <> "" Then
                    If Print_Header Then
                        PassFailCol.Add("<pre>" & Left_Str & "</pre>")
                        FontList.Add(Val_Font)
                    End If
                End If

                'Insert line between header and values
                If HdrLine_Show Then
                    Left_Str = Space(LeftCol)

                    For i As Integer = 0 To NumCols - 1

                        col = Cols(i)
                        Dim MaxColWidth As Integer = col.Max_Col_Width

                        For ii As Integer = 1 To MaxColWidth
                            Left_Str = Left_Str & "-"
                        Next

                        Left_Str = Left_Str & Space(ColSpaces(i))

                    Next

                    'Add to the table lines
                    tmp = Left_Str
                    ' As in Table_Create, tmp keeps the bare rule for the totals line.
                    PassFailCol.Add("<pre>" & Left_Str & "</pre>")
                    FontList.Add(Val_Font)

                End If

                Dim MaxRows As Integer = Calc_MaxNumRows()

                Dim DisplayResult_Pass As Boolean = False
                Dim DisplayResult_Fail As Boolean = False

                'Fill out the table lines
                For j As Integer = 0 To MaxRows - 1

                    Left_Str = Space(LeftCol)

                    Dim Color_Line As Boolean = False
                    Dim Line_Failed As Boolean = False

                    ' The rule above the totals line is wrapped here, since tmp holds only the
                    ' bare text.
                    If Bottom_Line And j = MaxRows - 1 Then
                        PassFailCol.Add("<pre>" & tmp & "</pre>")
                        FontList.Add(Val_Font)
                    End If

                    For i As Integer = 0 To Cols.Count - 1

                        col = Cols(i)
                        Dim ColUnits As String = col.Units_Output
                        ' Taken once per cell before any totals text is chosen, so "Total" does
                        ' not change the width used for this line.
                        Dim MaxColWidth As Integer = col.Max_Col_Width
                        Dim left_spaces As Integer = 0
                        Dim right_spaces As Integer = 0

                        Dim Val_Str As String

                        ' Cells are text from measuring, which is why the totals test below relies
                        ' on ZeroTotals.
                        If TypeOf col.Row(j) Is String Then
                            Val_Str = col.Row(j)
                        ElseIf col.Row(j) Is Nothing Then
                            Val_Str = " "
                        Else
                            Dim Val_Num As Double
                            'Convert value to string
                            If ColUnits = "ENGLISH" Or ColUnits = "NONE" Then
                                Val_Num = col.Row(j)
                            Else 'ColUnits = "METRIC"
                                Val_Num = col.Row(j) * col.Units.Metric_Per_English
                            End If

                            'Add reference elevation
                            Val_Str = Format$(Val_Num + col.Units.RefElevs.Elev_Adj, _
                                                                 col.Fixed_Format(col.Units, ColUnits))

                            If Bottom_Line And j = MaxRows - 1 And Val_Num = 0 Then
                                If i = 0 Then
                                    Val_Str = "Total"
                                Else
                                    Val_Str = Space(Len(Val_Str))
                                End If
                            End If
                        End If

                        If Bottom_Line And j = MaxRows - 1 And ZeroTotals(i) Then
                            If i = 0 Then
                                Val_Str = "Total"
                            Else
                                Val_Str = Space(Len(Val_Str))
                            End If
                        End If

                        ' The row is not overwritten in this method, so the tests read the
                        ' measured cell text, not Val_Str; a totals cell blanked above is still
                        ' tested on its measured text.
                        If col.Units.Equals(ValretroUnits.Unit_Unity) = True _
                            Or col.Units.Equals(ValretroUnits.Unit_UnitySci) = True _
                            Or col.Units.Equals(ValretroUnits.Unit_Unity0) = True _
                            Or col.Units.Equals(ValretroUnits.Unit_Result) = True Then
                            Color_Line = True
                            DisplayResult_Pass = True

                            If col.Units.Equals(ValretroUnits.Unit_Result) Then
                                If col.Row(j) = "FAIL" Then
                                    Line_Failed = True
                                    DisplayResult_Fail = True
                                End If
                            Else
                                If col.Row(j) > 1 Then
                                    Line_Failed = True
                                    DisplayResult_Fail = True
                                End If
                            End If
                        ElseIf col.Units.Equals(ValretroUnits.Unit_Difference) = True Then
                            Color_Line = True
                            DisplayResult_Pass = True
                            If col.Row(j) < 0 Then
                                Line_Failed = True
                                DisplayResult_Fail = True
                            End If
                        End If

                        Spaces_LeftRight(Val_Str.Length, MaxColWidth, col.Justify_Num, _
                                    left_spaces, right_spaces)

                        Left_Str = Left_Str & Space(left_spaces) & Val_Str & _
                                    Space(right_spaces) & Space(ColSpaces(i))
                    Next
                    ' The data line and its font are added together, keeping FontList
                    ' index-aligned with PassFailCol.
                    PassFailCol.Add("<pre>" & Left_Str & "</pre>")

                    If Color_Line Then
                        If Line_Failed Then
                            Dim b As clsHTMLFont = ValretroGeneral.HtmlFont_Fail.Clone
                            b.Font_size = Heading_Font.Font_size
                            FontList.Add(b)
                        Else
                            Dim b As clsHTMLFont = ValretroGeneral.HtmlFont_Pass.Clone
                            b.Font_size = Heading_Font.Font_size
                            FontList.Add(b)
                        End If
                    Else
                        Dim b As clsHTMLFont = ValretroGeneral.HtmlFont_Normal.Clone
                        b.Font_size = Heading_Font.Font_size
                        FontList.Add(b)
                    End If

                Next

                Dim Result As String

                If DisplayResult_Pass Then
                    If DisplayResult_Fail Then
                        Result = "FAIL"
                    Else
                        Result = "PASS"
                    End If
                Else
                    Result = "NEUTRAL"
                End If

                ' The whole table, title and notes included, sits in one outer div.
                SB_Table.Append("<div>")

                If PrintTitle = True And TOC_Col IsNot Nothing Then
                    Dim tmp_str As String = ""

                    If Header_Alignment = HorizontalAlignment.Left _
                        Then tmp_str = Space(LeftCol)

                    TOC_Col.Add_Header(SB_Table, TOC, Result, Title1, Title2, _
                                              Header_Alignment, htIndex, ht, htSectionLineCount, htValue)
                    IsHeader = True
                End If
                IsHeader = False

                ValretroHtml.SB_Blank_Line(SB_Table, ht, htValue)

                ' Lines go in an inner div only when there are any, so a table with no lines adds
                ' no empty div.
                If PassFailCol.Count > 0 Then
                    SB_Table.Append("<div>")
                    'Add table lines
                    For i As Integer = 0 To PassFailCol.Count - 1

                        Dim SB_Line As New StringBuilder
                        ' Header lines use Val_Font as in Table_Create; every other line uses its
                        ' own FontList entry.
                        If Print_Header And i <= MaxHdrRows - 1 Then
                            ValretroHtml.SB_Norm_Line1(SB_Table, PassFailCol(i), Val_Font, HorizontalAlignment.Left, ht, htValue)
                        Else
                            ValretroHtml.SB_Norm_Line1(SB_Table, PassFailCol(i), FontList(i), _
                                                                HorizontalAlignment.Left, ht, htValue)
                        End If
                    Next
                    SB_Table.Append("</div>")
                End If

                ' Notes get their own div through SBNotes, with a blank line before and after.
                If Notes.Count > 0 Then
                    ValretroHtml.SB_Blank_Line(SB_Table, ht, htValue)
                    SB_Table.Append("<div>")
                    SBNotes(SB_Table, ht, htValue)
                    SB_Table.Append("</div>")
                    ValretroHtml.SB_Blank_Line(SB_Table, ht, htValue)
                End If
                SB_Table.Append("</div>")
                ' Sb is appended to here, so callers need to pass a StringBuilder even though the
                ' parameter is Optional.
                If SB_Table IsNot Nothing AndAlso Not String.IsNullOrEmpty(SB_Table.ToString) Then
                    Sb.Append(SB_Table)
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Splits the free space, MaxColWidth minus the text length, into left and right padding by
        ''' alignment. Example: width 10 and text 3 with Center gives 3 left (Int(3.5)) and 4 right;
        ''' Right gives 7 and 0; Left gives 0 and 7.
        ''' </summary>
        Private Sub Spaces_LeftRight(ByVal ColWidth As Integer, ByVal MaxColWidth As Integer, _
                            ByVal Justify As HorizontalAlignment, _
                            ByRef LeftSpaces As Integer, ByRef RightSpaces As Integer)
            Try

                Select Case Justify
                    Case HorizontalAlignment.Left
                        LeftSpaces = (0)
                        RightSpaces = (MaxColWidth - ColWidth)
                    Case HorizontalAlignment.Right
                        LeftSpaces = (MaxColWidth - ColWidth)
                        RightSpaces = (0)
                    Case HorizontalAlignment.Center
                        LeftSpaces = (Int((MaxColWidth - ColWidth) / 2))
                        RightSpaces = (MaxColWidth - ColWidth - LeftSpaces)
                End Select
                ' Text wider than the column gets zero padding instead of a negative count, so the
                ' line simply grows.
                If LeftSpaces < 0 Then
                    LeftSpaces = 0
                End If
                If RightSpaces < 0 Then
                    RightSpaces = 0
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' For each column, whether its last row is a numeric zero on the bottom totals line.
        ''' </summary>
        Private Function Zero_Totals() As List(Of Boolean)
            Dim ZeroTotals As New List(Of Boolean)
            For Each c As clsTableCol In Cols
                Dim v As Object = Nothing
                ' An empty column yields Nothing and therefore False.
                If c.Row.Count > 0 Then v = c.Row(c.Row.Count - 1)
                ' Only numeric values count, so a text "0" or a Nothing cell never marks a zero
                ' total, and without Bottom_Line every entry is False. Example: last rows 12.5, 0
                ' and "OK" give False, True, False.
                ZeroTotals.Add(Bottom_Line AndAlso v IsNot Nothing AndAlso _
                               Not TypeOf v Is String AndAlso CDbl(v) = 0)
            Next
            Return ZeroTotals
        End Function

        ''' <summary>
        ''' Pads each column shorter than the longest with Integer zeros at the end, so the writers
        ''' can read Row(j) in every column for each j below Calc_MaxNumRows. With Bottom_Line,
        ''' padding zeros count as zero totals and print as blanks.
        ''' </summary>
        Public Sub Verify_Rows_Per_Col()
            Try
                Dim RowCount As Integer = 0
                Dim tmp As clsTableCol
                For i As Integer = 0 To Cols.Count - 1
                    tmp = Cols(i)
                    If tmp.Row.Count > RowCount Then
                        RowCount = tmp.Row.Count
                    End If
                Next

                For i As Integer = 0 To Cols.Count - 1
                    tmp = Cols(i)
                    If tmp.Row.Count < RowCount Then
                        ' Adds RowCount minus Row.Count zeros: a column of 3 rows beside one of 5
                        ' gets two.
                        For iii As Integer = tmp.Row.Count + 1 To RowCount
                            tmp.Row.Add(0)
                        Next
                        ' tmp is the column itself, so this leaves Row unchanged.
                        Cols(i).SetRows(tmp)

                    End If
                Next

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Prefix the text with a space to print it without a number.
        ''' </summary>
        Public Sub AddNote(ByVal Temp As String)
            'Adds a note to the table.
            Notes.Add(Temp)

        End Sub

        ''' <summary>
        ''' Returns a new RichTextBox with a "Notes:" line followed by one line per note, numbered
        ''' as in SBNotes but with the text left unescaped. The caller owns the returned box.
        ''' </summary>
        Public Function RTBNotes() As RichTextBox
            'Adds the notes to a RichTextBox.
            Dim RTB As New RichTextBox
            Try
                RTB_Norm_Line(RTB, 0, "Notes:")
                Dim Note_Num As Integer = 1
                For i As Integer = 0 To Notes.Count - 1
                    Dim Has_NumSign As Boolean = False
                    If Left(Notes.Item(i), 1) = " " Then
                        Has_NumSign = True
                    End If
                    If Print_Note_Numbers And Not Has_NumSign Then
                        'Add Line List.
                        RTB_Norm_Line(RTB, 0, "   " + Str(Note_Num) + ". " + Notes.Item(i))
                        Note_Num += 1
                    Else
                        RTB_Norm_Line(RTB, 0, "   " + Notes.Item(i))
                    End If
                Next

                Return RTB

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Applies the writers' pass/fail rules to the current rows without rendering: NEUTRAL with
        ''' no unity, result or difference column, FAIL if any cell fails, otherwise PASS. Before
        ''' rendering the rows may still be numbers; afterwards the comparisons convert their text.
        ''' </summary>
        Public Function Result() As String
            '------------------------------------------------------------------------------
            'Returns the result of the table using the unity units.
            '------------------------------------------------------------------------------
            Dim Str_Result As String
            Dim DisplayResult_Pass As Boolean = False
            Dim DisplayResult_Fail As Boolean = False

            Dim MaxRows As Integer = Calc_MaxNumRows()

            'Check every row
            For j As Integer = 0 To MaxRows - 1

                Dim Color_Line As Boolean = False
                Dim Line_Failed As Boolean = False

                For i As Integer = 0 To Cols.Count - 1

                    Dim col As clsTableCol = Cols(i)

                    If col.Units.Equals(ValretroUnits.Unit_Unity) = True _
                    Or col.Units.Equals(ValretroUnits.Unit_UnitySci) = True _
                    Or col.Units.Equals(ValretroUnits.Unit_Unity0) = True _
                    Or col.Units.Equals(ValretroUnits.Unit_Result) = True Then
                        Color_Line = True
                        DisplayResult_Pass = True

                        If col.Units.Equals(ValretroUnits.Unit_Result) Then
                            If col.Row(j) = "FAIL" Then
                                Line_Failed = True
                                DisplayResult_Fail = True
                            End If
                        Else
                            ' For the unity units, a value above 1 fails, as in the writers.
                            If col.Row(j) > 1 Then
                                Line_Failed = True
                                DisplayResult_Fail = True
                            End If
                        End If
                    ElseIf col.Units.Equals(ValretroUnits.Unit_Difference) = True Then
                        Color_Line = True
                        DisplayResult_Pass = True
                        If col.Row(j) < 0 Then
                            Line_Failed = True
                            DisplayResult_Fail = True
                        End If
                    End If
                Next
            Next

            If DisplayResult_Pass Then
                If DisplayResult_Fail Then
                    Str_Result = "FAIL"
                Else
                    Str_Result = "PASS"
                End If
            Else
                Str_Result = "NEUTRAL"
            End If

            Str_Result = Str_Result
            Return Str_Result
        End Function


    End Class
#End Region

#Region "Table Collection"

    ''' <summary>
    ''' Tables of a report, kept in the order they were added.
    ''' </summary>
    Public Class clsTableData_Collection
        Inherits CollectionBase

        Default ReadOnly Property Item(ByVal Index As Integer) As clsTableData
            Get
                ' An index past the end, or any index on an empty collection, returns Nothing
                ' instead of throwing.
                If List.Count > 0 And Index <= List.Count - 1 Then
                    Return CType(List.Item(Index), clsTableData)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Sub Add(ByVal Table As clsTableData)
            List.Add(Table)
        End Sub

    End Class
#End Region

End Module
