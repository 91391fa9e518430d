' Builds report sections as HTML text. Each line writer formats one line, usually as a <pre>
' element with inline colour, alignment, size and style. It appends that line to the htValue
' buffer and adds one to the shared HtmlPageBreakSetting.SectionLineCounter. The line writers
' shown here append only to htValue and leave sb and ht alone. AddOutputToSelected closes a
' section: it appends the buffer to sb, records the new heading, stores the buffered text and its
' line count under the previous heading, then clears the buffer and resets the counter. Callers
' therefore write a heading, then that section's lines, and the next heading call files those
' lines.
Option Explicit On
Imports System.Drawing
Imports System.Windows.Forms

Public Module ValretroHtml
    ''' <summary>
    ''' Shared counters live for the whole process, so every report built in it shares them until
    ''' they are reset.
    ''' </summary>
    Public Class HtmlPageBreakSetting
        Public Shared HtmlLineCounter As Int32 = 0
        Public Shared LastBreakLineCounter As Int32 = 0
        ''' <summary>
        ''' Counts lines appended to htValue since the last section was filed. AddOutputToSelected
        ''' copies it into htSectionLineCount and sets it back to zero.
        ''' </summary>
        Public Shared SectionLineCounter As Integer = 0
        Public Shared LastSectionCounter As Integer = 0
    End Class

    ''' <summary>
    ''' Inside a &lt;pre&gt; block these four non-breaking space entities give a fixed
    ''' four-character indent.
    ''' </summary>
    Public Const HTMLLeftPad As String = "&nbsp;&nbsp;&nbsp;&nbsp;"
    Public Const HtmlFontNorm As String = "NORMAL"
    Public Const HtmlFontNormItalic As String = "NORMAL_ITALIC"
    Public Const HtmlFontNormUnderline As String = "NORMAL_UNDERLINE"
    Public Const HtmlFontNormBold As String = "NORMAL_BOLD"
    Public Const HtmlFontHdr As String = "HEADER"
    Public Const HtmlFontTitle As String = "TITLE"
    Public Const HtmlFontMedium As String = "MEDIUM"
    Public Const HtmlFontSmall As String = "SMALL"
    Public Const HtmlFontLineHdr As String = "LINE_HEADER"

    Public Const HtmlPageBreak As Int32 = 63

    Public Sub SB_Norm_Line1(ByRef sb As System.Text.StringBuilder,
                        ByVal Text As String,
                        ByVal Font As clsHTMLFont,
                        ByVal Alignment As HorizontalAlignment,
                        ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder,
                        Optional ByVal FontSize As Single = 12)
        Try
            ' Text is inserted as is, so any markup in it stays live HTML. The size comes from
            ' Font.Size, not from the FontSize argument.
            Dim htmlText As String = "<pre Style=""color:" + Font.Color.Name + ";text-align:" + Alignment.ToString() + ";font-size:" + Font.Size.ToString() + "px;Font-style:" + Font.Style.ToString() + ";" + """>" + Text + "</pre>"
            Dim htmlTextWithBreak As String = htmlText + "</br>"


            htValue.Append(htmlTextWithBreak)
            ' One increment per appended line keeps the section line count that
            ' AddOutputToSelected stores in step with the buffer.
            HtmlPageBreakSetting.SectionLineCounter += 1

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub SB_Norm_Line2(ByRef sb As System.Text.StringBuilder,
                        ByVal TxtAlign As HorizontalAlignment,
                        ByVal Text As String,
                        Optional ByVal FontSize As Single = 12)
    End Sub

    Public Sub SB_Norm_Line3(ByRef sb As System.Text.StringBuilder,
                    ByVal TxtAlign As HorizontalAlignment,
                    ByVal Text As String,
                    Optional ByVal FontName As String = HtmlFontNorm,
                    Optional ByVal textcolor As System.Drawing.Color = Nothing,
                    Optional ByVal HtmlFontStyle As HTMLFontStyle = HTMLFontStyle.Regular,
                    Optional ByVal FontSize As Single = 12)
    End Sub

    Public Sub SB_Param_Desc_Units(ByRef sb As System.Text.StringBuilder,
                            ByVal Parameter As String,
                            ByVal Description As String,
                            ByVal Value As Object,
                            ByVal Unit_Sys As clsUnit,
                            ByVal Units As String,
                            ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder,
                            Optional ByVal HtmlFontStyle As HTMLFontStyle = HTMLFontStyle.Regular,
                            Optional ByVal FontSize As Single = 12,
                            Optional ByVal LeftSpaces As Integer = 0,
                            Optional ByVal Alignment As _
                            HorizontalAlignment = HorizontalAlignment.Left,
                            Optional ByVal Parameter_Equal_Sign As Boolean = True,
                            Optional ByVal Parameter_Column_Num As Integer = 10,
                            Optional ByVal Value_Column_Num As Integer = 64)

        Try

            Dim Equal_sign As String = ""
            ' The sign is "= " or ": ", always two characters, so the description column starts at
            ' the same place either way.
            If Parameter_Equal_Sign Then Equal_sign = "= " Else Equal_sign = ": "

            ' When both texts are blank, two spaces replace the sign, keeping the row width
            ' without showing a lone separator.
            If Parameter = "" And Description = "" Then Equal_sign = "  "

            ' For example, Parameter "Fy" with LeftSpaces 0 and the default column 10 becomes "Fy
            ' = ", so descriptions line up at character 13.
            Dim Desc_Parameter As String = Space(LeftSpaces) & Parameter.PadRight(Parameter_Column_Num) & Equal_sign
            Dim Desc_Description = Desc_Parameter & Description.PadRight(Value_Column_Num)

            ' Unit_Sys must not be Nothing, because Equals is called on it. The unity and
            ' difference branches force left alignment and pick a pass/fail colour, while the
            ' standard branch uses the caller's Alignment and the normal colour.
            If Unit_Sys.Equals(Unit_Unity) Or Unit_Sys.Equals(Unit_Unity0) Then
                ' Unity check.
                Dim FailIfExceeds1 As Boolean
                ' Value is an Object compared late-bound. A ratio of exactly 1 stays green and
                ' 1.02 turns red, and negative ratios are not flagged here.
                If Value > 1 Then FailIfExceeds1 = True Else FailIfExceeds1 = False
                Dim text_color As Color
                If FailIfExceeds1 Then
                    text_color = Color.Red
                Else
                    text_color = Color.Green
                End If
                SB_Norm_Line_Units(sb, text_color, Desc_Description, Value, Unit_Sys, Units, ht, htValue,
                    HtmlFontStyle, FontSize, HorizontalAlignment.Left)

            ElseIf Unit_Sys.Equals(Unit_Difference) Then
                ' Difference.
                Dim FailIfLessThan0 As Boolean
                ' A difference of zero counts as passing; only values below zero are shown in red.
                If Value < 0 Then FailIfLessThan0 = True Else FailIfLessThan0 = False
                Dim text_color As Color
                If FailIfLessThan0 Then
                    text_color = Color.Red
                Else
                    text_color = Color.Green
                End If
                SB_Norm_Line_Units(sb, text_color, Desc_Description, Value, Unit_Sys, Units, ht, htValue,
                    HtmlFontStyle, FontSize, HorizontalAlignment.Left)

            Else
                ' Standard unit measure.

                SB_Norm_Line_Units(sb, Desc_Description, Value, Unit_Sys, Units, ht, htValue,
                    HtmlFontStyle, FontSize, Alignment)

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub SB_Norm_Col2_Units(ByRef sb As System.Text.StringBuilder,
                        ByVal Col1_Text As String,
                        ByVal Col1_Value As Object,
                        ByVal Col1_Unit As clsUnit,
                        ByVal Col2_Text As String,
                        ByVal Col2_Value As Object,
                        ByVal Col2_Unit As clsUnit,
                        ByVal units As String,
                       ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder,
                        Optional ByVal FontSize As Single = 12)
        Dim NoNegsignCol1 As Boolean = False

        Try

            Dim Col1_Units As String
            ' Both values are turned into display strings with the same units argument, so the two
            ' columns share one unit system.
            Col1_Units = Col1_Unit.SendStrToForm(Col1_Value, units)
            Dim Col2_Units = Col2_Unit.SendStrToForm(Col2_Value, units)
            Dim UnitStr1 As String = Col1_Unit.UnitStr(units)
            Dim UnitStr2 As String = Col2_Unit.UnitStr(units)
            Dim tab1 As Single
            Dim tab2 As Single

            Dim ColumnTotalWidth As Integer = 49
            tab1 = 30 ' Slightly greater than longest word in col1.
            tab2 = 30 ' Slightly greater than longest word in col2.

            Dim LineCol1 As String
            ' Col1_Text is padded to 30 before the sign. For example, "Weight" with value "12.5"
            ' and unit "kips" gives 30 + 2 + 4 + 1 + 4 + 1 = 42 characters.
            LineCol1 = Col1_Text.PadRight(CInt(tab2)) & "= " & Col1_Units & " " & UnitStr1 & " "
            If Len(LineCol1) < tab2 Then LineCol1 = LineCol1.PadRight(CInt(tab2))

            Dim LineCol2 As String
            ' NoNegsignCol1 is fixed at False, so only an empty second column drops the "= " and
            ' gets a single space instead.
            If Col2_Text = Nothing And Col2_Units = Nothing Or NoNegsignCol1 Then
                LineCol2 = Col2_Text.PadRight(CInt(tab1)) & " " & Col2_Units & " " & UnitStr2
            Else
                LineCol2 = Col2_Text.PadRight(CInt(tab1)) & "= " & Col2_Units & " " & UnitStr2
            End If

            ' The four-space indent plus padding to 49 puts column two at character 50. In the
            ' example above, 4 + 42 = 46 is padded to 49; a longer first column pushes column two
            ' right with no gap added.
            Dim Line As String = "    " & LineCol1
            Line = Line.PadRight(ColumnTotalWidth)
            Line &= LineCol2

            ' Colour and style come from HtmlFont_Normal, while the size comes from the FontSize
            ' argument.
            Dim htmlText As String = "<pre Style=""color:" + HtmlFont_Normal.Color.Name + ";text-align:" + HorizontalAlignment.Left.ToString() + ";font-size:" + FontSize.ToString() + "px;Font-style:" + HtmlFont_Normal.Style.ToString() + ";" + """>" + Line + "</pre></br>"
            htValue.Append(htmlText)
            HtmlPageBreakSetting.SectionLineCounter += 1

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub SB_Blank_Line(ByRef sb As System.Text.StringBuilder,
                         ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder,
                         Optional ByVal FontSize As Single = 12)
        Dim htmlText As String = "</br>"
        Dim htmlTextWithBreak As String = htmlText
        ' With no buffer, nothing is written and the line counter is left unchanged.
        If htValue IsNot Nothing Then
            htValue.Append(htmlTextWithBreak)
            HtmlPageBreakSetting.SectionLineCounter += 1
        End If
    End Sub

    ''' <summary>
    ''' Called when a new heading starts. It pushes the buffered lines into sb and files them in ht
    ''' under the heading that came before Line1.
    ''' </summary>
    Public Sub AddOutputToSelected(ByRef sb As System.Text.StringBuilder,
                          ByVal Line1 As String,
                          ByRef htIndex As Hashtable,
                          ByRef ht As Hashtable,
                          ByRef htSectionLineCount As Hashtable,
                          ByRef htValue As System.Text.StringBuilder,
                          Optional ByVal IsId As Boolean = True,
                          Optional ByVal TOCentry As String = "",
                          Optional ByVal FontSize As Single = 12)

        Dim str As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            ' str is a fresh copy of the buffer, so the htValue.Clear further down does not empty
            ' what is stored in ht.
            str.Append(htValue)

            sb.Append(str)

            Dim key_num As String = ""
            Dim key_content As String = ""
            Dim key As String = ""
            Dim HeaderLine As String = ""
            ' key_num points at the last index entry before this call. On the very first call it
            ' is "0", the same key Line1 is about to take.
            If htIndex.Count > 0 Then
                key_num = (htIndex.Count - 1).ToString
            Else
                key_num = (htIndex.Count).ToString
            End If

            ' Index keys are sequential numbers as strings, so key is never blank and the check
            ' below always lets Line1 into htIndex.
            key = htIndex.Count.ToString
            HeaderLine = Line1
            If Not htIndex.ContainsKey(key) Then htIndex.Add(key, "")
            If Not String.IsNullOrEmpty(key.Trim) Then
                If htIndex.ContainsKey(key) Then
                    htIndex(key) = Line1
                End If
            End If

            If Not HeaderLine Is Nothing Then
                If Not String.IsNullOrEmpty(HeaderLine.Trim) Then
                    ' ht and htSectionLineCount receive placeholder entries here; the content and
                    ' count are filled in when the next heading arrives.
                    If Not ht.ContainsKey(HeaderLine) Then
                        ht.Add(HeaderLine, "")
                        htSectionLineCount.Add(HeaderLine, 0)
                    Else
                        ' A duplicate title is not added to ht or htSectionLineCount, and its index
                        ' entry is left blank. The modal
                        ' message box waits for the user, and the call then continues.
                        htIndex(key) = ""
                        Windows.Forms.MessageBox.Show("'" + HeaderLine + "' title already exists for some other section. Please provide unique title.", "Duplicate Title", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    End If
                End If
            End If

            ' Traced: the first call with "A" files any preamble under "A". A second call with "B"
            ' has key_num "0", so the lines written after "A" replace that preamble under "A" and
            ' "B" waits for the next call.
            key_content = htIndex.Item(key_num)
            ' When the previous entry is blank or Nothing, htValue is not cleared and the counter
            ' is not reset, so those lines are carried into the next call's copy and appended to
            ' sb again.
            If Not key_content Is Nothing Then
                If Not String.IsNullOrEmpty(key_content.Trim) Then
                    If ht.ContainsKey(key_content) Then
                        ht(key_content) = str
                        htSectionLineCount(key_content) = HtmlPageBreakSetting.SectionLineCounter
                        HtmlPageBreakSetting.SectionLineCounter = 0
                    End If
                    htValue.Clear()
                End If
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub SB_Hdr_Line2(ByRef sb As System.Text.StringBuilder,
                    ByVal TOCentry As String,
                    ByVal Result As String,
                    ByVal Title1 As String, ByVal Title2 As String, ByVal CharIndex As Integer, ByRef htIndex As Hashtable,
                    ByRef ht As Hashtable, ByRef htSectionLineCount As Hashtable, ByRef htValue As _
                    System.Text.StringBuilder, Optional ByVal Align As HorizontalAlignment =
                    HorizontalAlignment.Center, Optional ByVal textcolor As Color = Nothing, Optional ByVal FontSize As Single = 12)
        Try

            ' A default Color (Nothing) or plain black is replaced by ColorHdr, so headings always
            ' use the header colour unless another colour is given.
            If textcolor = Nothing Then textcolor = ColorHdr
            If textcolor = Color.Black Then textcolor = ColorHdr

            If Len(Title1) <> 0 Then
                Title1 = Title1
            End If

            If Len(Title2) <> 0 Then
                Title2 = Title2
            End If

            ' The previous section is closed before Title1 is written, so the heading line opens
            ' the new buffer and is filed under Title1.
            If Len(Title1) <> 0 Then
                AddOutputToSelected(sb, Title1, htIndex, ht, htSectionLineCount, htValue, True, "", 12)
                SB_Hdr_Line1(sb, Align, Title1, ht, htValue, True, textcolor, "", FontSize)
            End If

            ' Title2 is written without starting a section and always at size 12, whatever
            ' FontSize says.
            If Len(Title2) <> 0 Then SB_Hdr_Line(sb, Align, Title2, ht, htValue, False, textcolor, "", 12)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub SB_Line_Cols3(ByRef sb As System.Text.StringBuilder,
                        ByVal Desc As String,
                        ByVal Val1 As Single,
                        ByVal Val2 As Single,
                        ByVal Val3 As Single,
                        ByVal UnitSys As clsUnit, ByVal Units As String,
                        ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder,
                        Optional ByVal FontSize As Single = 12)
        Try

            Dim str1 As String = ""
            Dim str2 As String = ""
            Dim str3 As String = ""
            Dim Val1Str As String = UnitSys.SendStrToForm(Val1, Units)
            Dim Val2Str As String = UnitSys.SendStrToForm(Val2, Units)
            Dim Val3Str As String = UnitSys.SendStrToForm(Val3, Units)

            ' The unit label in parentheses follows the description and falls inside the
            ' 54-character description field.
            Desc = Space(4) & Desc & " " & UnitSys.UnitParenthesisStr(Units)
            ' The description is padded to 54 and each value is right-aligned in 12 characters, so
            ' the values end at characters 66, 78 and 90. A description longer than 54 shifts all
            ' three values right.
            Desc = Desc.PadRight(54) & UnitSys.SendStrToForm(Val1, Units).PadLeft(12) &
                    UnitSys.SendStrToForm(Val2, Units).PadLeft(12) &
                    UnitSys.SendStrToForm(Val3, Units).PadLeft(12)

            Dim htmlText As String = "<pre Style=""color:" + ColorNorm.Name + ";text-align:" + HorizontalAlignment.Left.ToString() + ";font-size:" + FontSize.ToString() + "px;Font-style:" + HtmlFont_Normal.Style.ToString() + ";" + """>" + Desc + "</pre>"
            Dim htmlTextWithBreak As String = htmlText + "</br>"

            htValue.Append(htmlTextWithBreak)
            HtmlPageBreakSetting.SectionLineCounter += 1

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    Public Sub SB_Norm_Line_Units(ByRef sb As System.Text.StringBuilder, ByVal text_color As System.Drawing.Color, ByVal Desc As String,
                                  ByVal Val As Object,
                                  ByVal Unit_Sys As clsUnit,
                                  ByVal Units As String,
                                  ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder,
                                  Optional ByVal HtmlFontStyle As HTMLFontStyle = HTMLFontStyle.Regular,
                                  Optional ByVal FontSize As Single = 12,
                                  Optional ByVal Alignment As HorizontalAlignment = HorizontalAlignment.Left)

        Try
            Dim Str1 As String = Unit_Sys.SendStrToForm(Val, Units, True)

            ' After the four-space entity prefix, the description is padded to 75, so "= " begins
            ' at character 76 of the visible line.
            Desc = HTMLLeftPad & Desc.PadRight(75) & "= " & Str1
            ' Escaping runs after the prefix is added and leaves & alone, so the &nbsp; entities
            ' still render as spaces.
            If Desc.Contains("<") Then Desc = Desc.Replace("<", "&lt;")
            ' The value string is already part of Desc at this point, so < and > in it are escaped
            ' as well.
            If Desc.Contains(">") Then Desc = Desc.Replace(">", "&gt;")
            Dim htmlText As String = "<pre Style=""color:" + text_color.Name + ";text-align:" + Alignment.ToString() + ";font-size:" + FontSize.ToString() + "px;Font-style:" + HtmlFontStyle.ToString() + ";" + """>" + Desc + "</pre></br>"

            htValue.Append(htmlText)
            HtmlPageBreakSetting.SectionLineCounter += 1

        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    Public Sub SB_Norm_Line_Units(ByRef sb As System.Text.StringBuilder, ByVal Desc As String,
                                  ByVal Val As Object,
                                  ByVal Unit_Sys As clsUnit,
                                  ByVal Units As String,
                                  ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder,
                                  Optional ByVal HtmlFontStyle As HTMLFontStyle = HTMLFontStyle.Regular,
                                  Optional ByVal FontSize As Single = 12,
                                  Optional ByVal Alignment As HorizontalAlignment = HorizontalAlignment.Left)
        ' Uses ColorNorm as the text colour and forwards everything else unchanged.
        SB_Norm_Line_Units(sb, ColorNorm, Desc, Val, Unit_Sys, Units, ht, htValue, HtmlFontStyle,
                    FontSize, Alignment)
    End Sub

    Public Sub SB_Norm_Cols2(ByRef sb As System.Text.StringBuilder,
                    ByVal color As Color,
                    ByVal HtmlFontStyle As HTMLFontStyle,
                    ByVal FontSize As Single,
                    ByVal Alignment As String,
                    ByVal Desc As String,
                    ByVal Val As String,
                    ByVal Desc2 As String,
                    ByVal Val2 As String,
                    ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder)
        Dim tab2 As Integer = 30

        ' Under VB string comparison an empty string also equals Nothing, so both empty and
        ' Nothing values become one space before padding.
        If Val = Nothing Then Val = " "
        If Val2 = Nothing Then Val2 = " "

        Try
            ' Each value is cut or padded to exactly 30 characters. "ABC" gets 27 trailing spaces
            ' and a 35-character value keeps its first 30, which keeps Desc2 in a fixed column.
            If Val.Length > tab2 Then
                Val = Mid(Val, 1, tab2)
            Else
                Val = Val & Space(tab2 - Val.Length)
            End If

            If Val2.Length > tab2 Then
                Val2 = Mid(Val2, 1, tab2)
            Else
                Val2 = Val2 & Space(tab2 - Val2.Length)
            End If

            ' Desc and Desc2 are not padded, so only the value widths are fixed.
            Desc = Desc & Val & "  " & Desc2 & Val2

            Dim htmlText As String = "<pre Style=""color:" + color.Name + ";text-align:" + Alignment.ToString() + ";font-size:" + FontSize.ToString() + "px;Font-style:" + HtmlFontStyle.ToString() + ";" + """>" + Desc + "</pre>"
            Dim htmlTextWithBreak = htmlText + "</br>"

            htValue.Append(htmlTextWithBreak)
            HtmlPageBreakSetting.SectionLineCounter += 1

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' The formatted line goes to htValue; the sb that is returned is the argument itself,
    ''' unchanged.
    ''' </summary>
    Public Function SB_Append_String(
                            ByVal sb As System.Text.StringBuilder,
                            ByVal Text As String,
                            ByVal Font As clsHTMLFont,
                            ByVal Alignment As HorizontalAlignment,
                            ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder,
                            Optional ByVal FontSize As Single = 12) As System.Text.StringBuilder
        Try
            Dim htmlText As String = "<pre Style=""color:" + Font.Color.Name + ";text-align:" + Alignment.ToString() + ";font-size:" + FontSize.ToString() + "px;Font-style:" + Font.Style.ToString() + ";" + """>" + Text + "</pre>"
            Dim htmlTextWithBreak = htmlText + "</br>"

            htValue.Append(htmlTextWithBreak)
            HtmlPageBreakSetting.SectionLineCounter += 1
            Return sb
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Public Sub SB_Wt_COG(ByRef sb As System.Text.StringBuilder,
                 ByVal Desc As String,
                 ByVal Wt As Double, ByVal COG As Double, ByVal Units As String,
                 ByRef htIndex As Hashtable,
                 ByRef ht As Hashtable, ByRef htSectionLineCount As Hashtable, ByRef htValue As _
                    System.Text.StringBuilder,
                 Optional ByVal FontSize As Single = 12)

        Try


            Dim WtStr As String
            Dim ElevStr As String

            WtStr = Unit_Wt.SendStrToForm(Wt, Units, True)
            ElevStr = Unit_Elev.SendStrToForm(COG, Units, True)


            ' The heading line is written into the buffer before the section is closed, so it
            ' becomes the last line of the text filed under the previous heading.
            SB_Norm_Line(sb, HorizontalAlignment.Left,
                    Desc & " (Wt = " & WtStr & ", El COG = " & ElevStr & ")",
                     ht, htValue, HtmlFontNorm, ColorHdr, HTMLFontStyle.Regular, FontSize)

            ' The same text used for the display line is the section title, so it must be unique
            ' among titles or the duplicate prompt appears.
            AddOutputToSelected(sb, Desc & " (Wt = " & WtStr & ", El COG = " & ElevStr & ")", htIndex, ht, htSectionLineCount, htValue, True, "", 12)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    Public Sub PrintOutput(ByVal sb As System.Text.StringBuilder, ByVal Out As clsOutput, ByVal units As String, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal FontSize As Single = 12)

        Try
            Dim line As String
            Dim ValueFormat As String
            Dim UnitString As String
            Dim text_color As Color
            ' The pass/fail test parses the formatted string with Val, so it checks the value as
            ' displayed after rounding.
            ValueFormat = Out.GetValueFormat(units)

            If Out.UnitType.Equals(Unit_Unity) Then
                ' Unity passes only from 0 to 1 inclusive. For example, 0.85 passes while 1.05 and
                ' -0.1 fail, a stricter rule than SB_Param_Desc_Units, which only flags values
                ' above 1.
                If Val(ValueFormat) <= 1 And Val(ValueFormat) >= 0 Then
                    text_color = Color.Green
                    UnitString = "PASS"
                Else
                    text_color = Color.Red
                    UnitString = "FAIL"
                End If
            ElseIf Out.UnitType.Equals(Unit_Difference) Then
                If Val(ValueFormat) >= 0 Then
                    text_color = Color.Green
                    UnitString = "PASS"
                Else
                    text_color = Color.Red
                    UnitString = "FAIL"
                End If
            Else
                ' For ordinary measures the unit label is shown where PASS or FAIL would go, in
                ' black.
                UnitString = Out.GetUnits(units)
                text_color = Color.Black
            End If
            ' HtmlSpace(4) yields five &nbsp; entities. Out.Parameter and Out.Description must not
            ' be Nothing.
            line = HtmlSpace(4) & Out.Parameter.PadRight(10) & ": " & Out.Description.PadRight(62) & " = " & ValueFormat & " " & UnitString

            Dim htmlText As String = "<pre Style=""color:" + text_color.Name + ";text-align:" + HorizontalAlignment.Left.ToString() + ";font-size:" + FontSize.ToString() + "px;Font-style:" + HtmlFont_Normal.Style.ToString() + ";" + """>" + line + "</pre><br>"
            htValue.Append(htmlText)
            HtmlPageBreakSetting.SectionLineCounter += 1

        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' The loop runs from 0 to space inclusive, so it returns space + 1 entities. HtmlSpace(0)
    ''' returns one, and any negative count returns an empty string.
    ''' </summary>
    Public Function HtmlSpace(ByVal space As Integer) As String
        Dim i As Integer
        Dim str As String
        str = ""
        For i = 0 To space
            str &= "&nbsp;"
        Next
        Return str
    End Function
End Module
