' Builds an HTML report one line at a time. Each writer method wraps text, often padded into
' fixed-width columns or formatted through the unit objects, in a styled pre or div element. It
' appends that element to the caller's htValue buffer and adds one to the shared
' HtmlPageBreakSetting.SectionLineCounter. AddOutputToSelected marks section boundaries: it copies
' the buffer into the running document sb, records the new title in htIndex, ht and
' htSectionLineCount, files the buffered HTML and its line count under the previous title, and
' empties the buffer. SB_Hdr_Line2 and SB_Wt_COG pair a writer with that flush, and all counters
' are Shared, so they carry over from one report to the next unless the caller resets them.
Imports ValretroGeneral

Public Module ValretroHtml

    ''' <summary>
    ''' Process-wide counters shared by every writer in this module; because they are Shared, two
    ''' reports built at once would add to the same totals.
    ''' </summary>
    Public Class HtmlPageBreakSetting
        ''' <summary>
        ''' Raised only by SB_Hdr_Line1, once per heading it writes, and used there in the
        ''' page-break test.
        ''' </summary>
        Public Shared HtmlLineCounter As Integer = 0
        Public Shared LastBreakLineCounter As Integer = 0
        ''' <summary>
        ''' Lines written since the last flush or page-break reset; every writer adds one per
        ''' appended element, AddOutputToSelected stores it per section and then zeroes it.
        ''' </summary>
        Public Shared SectionLineCounter As Integer = 0
        ''' <summary>
        ''' Holds the section count captured when SB_Hdr_Line1 last crossed the HtmlPageBreak
        ''' threshold, and is subtracted in that same test.
        ''' </summary>
        Public Shared LastSectionCounter As Integer = 0
    End Class
    ''' <summary>
    ''' Four non-breaking spaces, so the indent survives HTML whitespace collapsing; prefixed to
    ''' normal lines, unit lines and headings.
    ''' </summary>
    Public Const HTMLLeftPad As String = "&nbsp;&nbsp;&nbsp;&nbsp;"
    ''' <summary>
    ''' Font names matched by the Select Case in SB_Norm_Line; any other string falls through to the
    ''' normal preset.
    ''' </summary>
    Public Const HtmlFontNorm As String = "NORMAL"
    Public Const HtmlFontNormItalic As String = "NORMAL_ITALIC"
    Public Const HtmlFontNormUnderline As String = "NORMAL_UNDERLINE"
    Public Const HtmlFontNormBold As String = "NORMAL_BOLD"
    Public Const HtmlFontHdr As String = "HEADER"
    Public Const HtmlFontTitle As String = "TITLE"
    Public Const HtmlFontMedium As String = "MEDIUM"
    Public Const HtmlFontSmall As String = "SMALL"
    Public Const HtmlFontLineHdr As String = "LINE_HEADER"
    ''' <summary>
    ''' Threshold compared in SB_Hdr_Line1 against the combined line counters to decide when to
    ''' reset the section count.
    ''' </summary>
    Public Const HtmlPageBreak As Integer = 63

    ''' <summary>
    ''' Writes one pre line whose colour, size and style all come from the supplied font object,
    ''' followed by a line break, and counts it as one section line.
    ''' </summary>
    Public Sub SB_Norm_Line1(ByRef sb As System.Text.StringBuilder, Text As String, Font As ValretroGeneral.clsHTMLFont, Alignment As Windows.Forms.HorizontalAlignment, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal FontSize As Single = 12)
        Try
            ' A pre element keeps the spaces in Text, so padded columns stay aligned when
            ' rendered.
            Dim htmlText As String = "<pre Style=""color:" & Font.Color.Name & ";text-align:" & Alignment.ToString & ";font-size:" & Font.Size.ToString & "px;Font-style:" & Font.Style.ToString & ";" & """>" & Text & "</pre>"
            Dim BrText As String = htmlText & "</br>"
            htValue.Append(BrText)
            HtmlPageBreakSetting.SectionLineCounter += 1
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub SB_Norm_Line2(ByRef sb As System.Text.StringBuilder, TxtAlign As Windows.Forms.HorizontalAlignment, Text As String, Optional ByVal FontSize As Single = 12)

    End Sub


    Public Sub SB_Norm_Line3(ByRef sb As System.Text.StringBuilder, TxtAlign As Windows.Forms.HorizontalAlignment, Text As String, Optional ByVal FontName As String = HtmlFontNorm, Optional ByVal textcolor As System.Drawing.Color = Nothing, Optional ByVal HtmlFontStyle As ValretroGeneral.HTMLFontStyle = HTMLFontStyle.Regular, Optional ByVal FontSize As Single = 12)

    End Sub

    ''' <summary>
    ''' Writes one indented line using a named font preset, optionally overriding colour and raising
    ''' the size, and appends it to htValue when that buffer exists.
    ''' </summary>
    Public Sub SB_Norm_Line(ByRef sb As System.Text.StringBuilder, TxtAlign As Windows.Forms.HorizontalAlignment, Text As String, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal FontName As String = HtmlFontNorm, Optional ByVal textcolor As System.Drawing.Color = Nothing, Optional ByVal FontStyle As ValretroGeneral.HTMLFontStyle = HTMLFontStyle.Regular, Optional ByVal FontSize As Single = 12)
        ' The indent is added before the font choice, so every branch below emits it inside its
        ' element.
        Text = HTMLLeftPad & Text

        Dim stOut As String = ""
        Dim BrText As String = ""

        ' A Nothing name is treated as the normal font; an unknown name reaches Case Else, which
        ' also uses the normal preset.
        If FontName Is Nothing Then FontName = HtmlFontNorm

        Dim font As clsHTMLFont

        ' Each case picks a preset, fills in the colour if none was given, enforces the preset
        ' size as a minimum, and builds the markup in a way specific to that preset.
        Select Case FontName
            Case HtmlFontMedium
                font = HtmlFont_Medium
                ' Comparing a Color with Nothing tests it against the default empty Color, so an
                ' omitted argument takes the preset's colour while any explicit colour is kept.
                If textcolor = Nothing Then textcolor = font.Color
                ' The preset size acts as a floor: if it were 14, a request of 12 becomes 14,
                ' while a request of 16 stays 16.
                If FontSize < font.Size Then FontSize = font.Size
                stOut = "<pre Style=""color:" & textcolor.Name & ";text-align:" & TxtAlign.ToString & ";font-size:" & FontSize.ToString & "px;Font-style:" & font.Style.ToString & ";" & """>" & Text & "</pre>"

            Case HtmlFontSmall
                font = HtmlFont_Small
                If textcolor = Nothing Then textcolor = font.Color
                If FontSize < font.Size Then FontSize = font.Size
                stOut = "<pre Style=""color:" & textcolor.Name & ";text-align:" & TxtAlign.ToString & ";font-size:" & FontSize.ToString & "px;Font-style:" & font.Style.ToString & ";" & """>" & Text & "</pre>"

            Case HtmlFontNorm
                font = HtmlFont_Normal

                If textcolor = Nothing Then textcolor = font.Color
                If FontSize < font.Size Then FontSize = font.Size
                ' The normal preset writes Font-style:Regular literally instead of reading the
                ' preset's style.
                stOut = "<pre Style=""color:" & textcolor.Name & ";text-align:" & TxtAlign.ToString & ";font-size:" & FontSize.ToString & "px;Font-style:Regular;" & """>" & Text & "</pre>"

            Case HtmlFontHdr
                font = HtmlFont_Header
                If textcolor = Nothing Then textcolor = font.Color
                If FontSize < font.Size Then FontSize = font.Size
                ' Headers get bold through a B tag and write no Font-style entry.
                stOut = "<pre Style=""color:" & textcolor.Name & ";text-align:" & TxtAlign.ToString & ";font-size:" & FontSize.ToString & "px;" & """><B>" & Text & "</B></pre>"

            Case HtmlFontTitle
                font = HtmlFont_Title
                If textcolor = Nothing Then textcolor = font.Color
                If FontSize < font.Size Then FontSize = font.Size
                ' Titles are wrapped in both bold and italic tags.
                stOut = "<pre Style=""color:" & textcolor.Name & ";text-align:" & TxtAlign.ToString & ";font-size:" & FontSize.ToString & "px;" & """><B><I>" & Text & "</I></B></pre>"

            Case HtmlFontLineHdr
                font = HtmlFont_Line_Header
                If textcolor = Nothing Then textcolor = font.Color
                If FontSize < font.Size Then FontSize = font.Size
                stOut = "<pre Style=""color:" & textcolor.Name & ";text-align:" & TxtAlign.ToString & ";font-size:" & FontSize.ToString & "px;Font-style:" & font.Style.ToString & ";" & """>" & Text & "</pre>"

            Case HtmlFontNormBold
                font = HtmlFont_Normal_Bold
                If textcolor = Nothing Then textcolor = font.Color
                If FontSize < font.Size Then FontSize = font.Size
                stOut = "<pre Style=""color:" & textcolor.Name & ";text-align:" & TxtAlign.ToString & ";font-size:" & FontSize.ToString & "px;" & """><B>" & Text & "</B></pre>"


            Case HtmlFontNormItalic
                font = HtmlFont_Normal_Italic
                If textcolor = Nothing Then textcolor = font.Color
                If FontSize < font.Size Then FontSize = font.Size
                stOut = "<pre Style=""color:" & textcolor.Name & ";text-align:" & TxtAlign.ToString & ";font-size:" & FontSize.ToString & "px;Font-style:" & font.Style.ToString & ";" & """>" & Text & "</pre>"


            Case HtmlFontNormUnderline
                font = HtmlFont_Normal_Underline
                If textcolor = Nothing Then textcolor = font.Color
                If FontSize < font.Size Then FontSize = font.Size
                ' Underlined text is placed in a one-cell table inside the pre, with a U tag
                ' around the text.
                stOut = "<pre Style=""color:" & textcolor.Name & ";text-align:" & TxtAlign.ToString & ";font-size:" & FontSize.ToString & "px;" & """><table><tr><td><U>" & Text & "</U></td></tr></table></pre>"

            Case Else
                font = HtmlFont_Normal
                If textcolor = Nothing Then textcolor = font.Color
                If FontSize < font.Size Then FontSize = font.Size
                stOut = "<pre Style=""color:" & textcolor.Name & ";text-align:" & TxtAlign.ToString & ";font-size:" & FontSize.ToString & "px;Font-style:" & font.Style.ToString & ";" & """>" & Text & "</pre>"

        End Select
        ' From here on, a runtime error moves on to the next statement instead of being raised to
        ' the caller.
        On Error Resume Next
        BrText = stOut & "</br>"
        ' A Nothing buffer means no output and no change to SectionLineCounter.
        If htValue IsNot Nothing Then
            htValue.Append(BrText)

            HtmlPageBreakSetting.SectionLineCounter += 1
        End If

    End Sub

    ''' <summary>
    ''' Formats one parameter line in fixed columns and colours it by unit kind: unity ratios and
    ''' differences get red or green, and anything else uses the normal colour.
    ''' </summary>
    Public Sub SB_Param_Desc_Units(ByRef sb As System.Text.StringBuilder, _
                                   Parameter As String, _
                                   Description As String, _
                                   Value As Object, _
                                   Unit_Sys As ValretroUnits.clsUnit, _
                                   Units As String, _
                                   ByRef ht As Hashtable, _
                                   ByRef htValue As System.Text.StringBuilder, _
                                   Optional ByVal HtmlFontStyle As ValretroGeneral.HTMLFontStyle = HTMLFontStyle.Regular, _
                                   Optional ByVal FontSize As Single = 12, _
                                   Optional ByVal LeftSpaces As Integer = 0, _
                                   Optional ByVal Alignment As Windows.Forms.HorizontalAlignment = Windows.Forms.HorizontalAlignment.Left, _
                                   Optional ByVal Parameter_Equal_Sign As Boolean = True, _
                                   Optional ByVal Parameter_Column_Num As Integer = 10, _
                                   Optional ByVal Value_Column_Num As Integer = 64)
        Try

            Dim sign As String = ""
            If Parameter_Equal_Sign = True Then
                sign = "= "
            Else
                sign = ": "
            End If
            ' When both name and description are empty, two spaces replace the sign so the column
            ' widths stay the same.
            If Parameter = "" And Description = "" Then sign = "  "

            ' PadRight widens but never truncates. With no left spaces, an empty parameter column
            ' is 10 characters plus 2 for the sign plus 64 for the description, giving 76, so the
            ' later pad to 75 in SB_Norm_Line_Units adds nothing.
            Dim str As String = Space(LeftSpaces) & Parameter.PadRight(Parameter_Column_Num) & sign
            str &= Description.PadRight(Value_Column_Num)
            ' Either unity unit goes red above 1 and green otherwise, so 1.2 is red and 1.0 is
            ' green; the coloured branches always pass Left alignment instead of Alignment.
            If Unit_Sys.Equals(ValretroUnits.Unit_Unity) Or Unit_Sys.Equals(ValretroUnits.Unit_Unity0) Then
                Dim color As Drawing.Color
                ' Value is an Object, so this comparison is resolved at run time from whatever
                ' type the caller passed.
                If Value > 1 Then
                    color = Drawing.Color.Red
                Else
                    color = Drawing.Color.Green
                End If
                SB_Norm_Line_Units(sb, color, str, Value, Unit_Sys, Units, ht, htValue, HtmlFontStyle, FontSize, Windows.Forms.HorizontalAlignment.Left)
            ElseIf Unit_Sys.Equals(ValretroUnits.Unit_Difference) Then
                Dim color As Drawing.Color
                If Value < 0 Then
                    color = Drawing.Color.Red
                Else
                    color = Drawing.Color.Green
                End If
                SB_Norm_Line_Units(sb, color, str, Value, Unit_Sys, Units, ht, htValue, HtmlFontStyle, FontSize, Windows.Forms.HorizontalAlignment.Left)
            Else
                ' Other units use the overload that supplies the normal colour, and this is the
                ' only branch that honours the caller's Alignment.
                SB_Norm_Line_Units(sb, str, Value, Unit_Sys, Units, ht, htValue, HtmlFontStyle, FontSize, Alignment)
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Writes a pre line in the normal font's colour, the Medium font's style and the given size,
    ''' and counts it as one section line.
    ''' </summary>
    Public Sub SB_Small_Line(ByRef sb As System.Text.StringBuilder, TxtAlign As Windows.Forms.HorizontalAlignment, ByRef Text As String, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal FontSize As Single = 12)

        On Error Resume Next
        Dim htmlText As String = ""
        Dim brText As String = ""

        On Error Resume Next
        With sb
            ' Unlike most writers here, no line break is appended after the pre element.
            htmlText = "<pre Style=""color:" & HtmlFont_Normal.Color.Name & ";text-align:" & TxtAlign.ToString & ";font-size:" & FontSize.ToString & "px;Font-style:" & Font_Medium.Style.ToString & ";" & """>" & Text & "</pre>"
            brText = htmlText
            htValue.Append(brText)

            HtmlPageBreakSetting.SectionLineCounter += 1
        End With

    End Sub
    ''' <summary>
    ''' Writes two labelled values on one line. Column 1 starts after a four-space indent and column
    ''' 2 starts at character 49 unless column 1 runs longer.
    ''' </summary>
    Public Sub SB_Norm_Col2_Units(ByRef sb As System.Text.StringBuilder, Col1_Text As String, Col1_Value As Object, Col1_Unit As ValretroUnits.clsUnit, Col2_Text As String, Col2_Value As Object, Col2_Unit As ValretroUnits.clsUnit, units As String, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal FontSize As Single = 12)

        Dim MaxStrLen As Integer
        Dim Str1 As String
        Dim Str2 As String

        Dim Col1_Width As Single
        Dim Col2_Width As Single
        Dim boo As Boolean = New Boolean
        boo = False

        Try

            ' Both values are formatted and labelled with the same Units system, each through its
            ' own unit object.
            Dim Col1_strValue As String = Col1_Unit.SendStrToForm(Col1_Value, units)
            Dim Col2_strValue As String = Col2_Unit.SendStrToForm(Col2_Value, units)

            Dim Col1_UnitStr As String = Col1_Unit.UnitStr(units)
            Dim Col2_UnitStr As String = Col2_Unit.UnitStr(units)

            ' Labels are padded to 30 characters and the first column block to 49, so the second
            ' label starts at index 49 when the first block fits.
            MaxStrLen = 49
            Col1_Width = 30
            Col2_Width = 30

            Str1 = Col1_Text.PadRight(Col1_Width) & "= " & Col1_strValue & " " & Col1_UnitStr & " "
            If Len(Str1) < Col1_Width Then Str1 = Str1.PadRight(Col1_Width)
            ' And binds tighter than Or, so the equals sign is dropped only when the second label
            ' and value are both empty (VB treats empty strings as equal to Nothing) or boo is
            ' True.
            If Col2_Text = Nothing And Col2_strValue = Nothing Or boo = True Then
                Str2 = Col2_Text.PadRight(Col2_Width) & " " & Col2_strValue & " " & Col2_UnitStr
            Else
                Str2 = Col2_Text.PadRight(Col2_Width) & "= " & Col2_strValue & " " & Col2_UnitStr
            End If


            ' For a label of "Weight", a 3-character value and a 2-character unit, Str1 is 30 + 2
            ' + 3 + 1 + 2 + 1 = 39 characters; with the indent that makes 43, padded to 49.
            Dim str As String = Space(4) & Str1
            str = str.PadRight(MaxStrLen)

            Dim mtext As String = str & Str2

            Dim htmlText As String = "<pre Style=""color:" & HtmlFont_Normal.Color.Name & ";text-align:" & Windows.Forms.HorizontalAlignment.Left.ToString & ";font-size:" & FontSize.ToString & "px;Font-style:" & HtmlFont_Normal.Style.ToString & ";" & """>" & mtext & "</pre></br>"
            htValue.Append(htmlText)

            HtmlPageBreakSetting.SectionLineCounter += 1
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Appends a bare line break and counts it as a section line; does nothing when htValue is
    ''' Nothing.
    ''' </summary>
    Public Sub SB_Blank_Line(ByRef sb As System.Text.StringBuilder, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal FontSize As Single = 12)

        Dim htmlText As String = "</br>"
        If htValue IsNot Nothing Then
            htValue.Append(htmlText)

            HtmlPageBreakSetting.SectionLineCounter += 1
        End If
    End Sub

    ''' <summary>
    ''' Writes a bold, indented heading as a div with an id, so the heading can be the target of a
    ''' link. It also resets the section line count once the combined counters reach HtmlPageBreak.
    ''' </summary>
    Public Sub SB_Hdr_Line1(ByRef sb As System.Text.StringBuilder, Align As Windows.Forms.HorizontalAlignment, Line1 As String, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, _
                         Optional ByVal IsId As Boolean = True, Optional ByVal textcolor As System.Drawing.Color = Nothing, Optional ByVal TOCentry As String = "", Optional ByVal FontSize As Single = 12)
        ' A missing colour and plain black both become the configured header colour, so headings
        ' cannot be drawn in black.
        If textcolor = Nothing Then textcolor = ValretroGeneral.ColorHdr
        If textcolor = Drawing.Color.Black Then textcolor = ValretroGeneral.ColorHdr

        ' With no explicit table-of-contents entry, the heading text itself becomes the div id.
        If Len(TOCentry) = 0 Then TOCentry = Line1
        If Line1.Contains("Stiffening Rings") Then

        End If
        Dim htmlText As String = ""
        On Error Resume Next
        ' The reset fires when the combined counters reach 63. For example, 10 heading lines, a
        ' last-section mark of 0 and 55 section lines give 65, so the mark becomes 55 and the
        ' section count restarts at 0.
        If HtmlPageBreakSetting.HtmlLineCounter - HtmlPageBreakSetting.LastSectionCounter + HtmlPageBreakSetting.SectionLineCounter >= HtmlPageBreak Then
            HtmlPageBreakSetting.LastSectionCounter = HtmlPageBreakSetting.SectionLineCounter
            HtmlPageBreakSetting.SectionLineCounter = 0
        End If


        Dim BrText As String = ""
        If Len(Line1) <> Nothing Then
            ' The id is trimmed, so surrounding spaces in the entry do not end up in the anchor.
            BrText = "<div id=""" & TOCentry.Trim & """" & " Style=""color:" & textcolor.Name & ";text-align:" & Align.ToString & ";font-size:" & FontSize.ToString & "px;" & """>" & "<B>" & HTMLLeftPad & Line1 & "</B></div>"
            htValue.Append(BrText)
            ' This is the only place HtmlLineCounter grows, so it counts the headings written
            ' through this method.
            HtmlPageBreakSetting.HtmlLineCounter += 1
            HtmlPageBreakSetting.SectionLineCounter += 1
        End If
    End Sub

    ''' <summary>
    ''' Ends the current section and starts a new one titled Line1. It copies the buffered HTML into
    ''' the document, registers the title, files the buffer and line count under the previous title,
    ''' and clears the buffer.
    ''' </summary>
    Public Sub AddOutputToSelected(ByRef sb As System.Text.StringBuilder, Line1 As String, ByRef htIndex As Hashtable, ByRef ht As Hashtable,
                                    ByRef htSectionLineCount As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal IsId As Boolean = True, Optional ByVal TOCentry As String = "", Optional ByVal FontSize As Single = 12)

        ' add Html text to HashTable and pass SectionLineCounter value to ht value

        Dim sbAdd As New System.Text.StringBuilder

        Try
            ' The buffer's text is copied into a fresh builder, so clearing htValue below does not
            ' empty what is stored in ht.
            sbAdd.Append(htValue)
            sb.Append(sbAdd)
            Dim KeyId As String = ""
            Dim lastKey As String = ""
            Dim lastId As String = ""
            Dim lastTitle As String = ""
            ' KeyId points at the newest existing index entry, which is the previous section; with
            ' an empty index it is "0", the slot about to be filled.
            If htIndex.Count > 0 Then
                KeyId = (htIndex.Count - 1).ToString
            Else
                KeyId = htIndex.Count.ToString
            End If

            ' Index keys are consecutive count strings, so with keys "0" and "1" present the new
            ' title goes under "2".
            lastId = htIndex.Count.ToString
            lastTitle = Line1

            If Not htIndex.ContainsKey(lastId) Then htIndex.Add(lastId, "")
            If Not String.IsNullOrEmpty(lastId.Trim) Then
                If htIndex.ContainsKey(lastId) Then
                    htIndex.Item(lastId) = Line1
                End If
            End If

            If lastTitle IsNot Nothing Then
                If Not String.IsNullOrEmpty(lastTitle.Trim) Then
                    ' A title already in ht only triggers a message box. The index still gains an
                    ' entry naming that title, and ht and htSectionLineCount are not added to
                    ' again.
                    If Not ht.ContainsKey(lastTitle) Then
                        ht.Add(lastTitle, "")
                        htSectionLineCount.Add(lastTitle, 0)
                    Else
                        MessageBox.Show("'" & lastTitle & "' title already exists for some other section. Please provide unique title.", "Duplicate Title", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            End If

            ' On the first call the index was empty, so lastKey is the new title itself and any
            ' content written before it is filed under that title. The next call then replaces it
            ' with the section's real content.
            lastKey = htIndex.Item(KeyId)

            If lastKey IsNot Nothing Then
                If Not String.IsNullOrEmpty(lastKey.Trim) Then
                    If ht.ContainsKey(lastKey) Then
                        ' The stored value is the builder holding this section's HTML, and the
                        ' line count taken with it is then restarted for the next section.
                        ht.Item(lastKey) = sbAdd
                        htSectionLineCount.Item(lastKey) = HtmlPageBreakSetting.SectionLineCounter
                        HtmlPageBreakSetting.SectionLineCounter = 0
                    End If
                    ' The buffer is emptied only when a previous title was found; otherwise its
                    ' content keeps building up.
                    htValue.Clear()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Starts a new section titled Title1 and writes its heading, then optionally writes a second
    ''' heading line Title2 in the same section.
    ''' </summary>
    Public Sub SB_Hdr_Line2(ByRef sb As System.Text.StringBuilder, TOCentry As String, Result As String, Title1 As String, Title2 As String, CharIndex As Integer, _
                            ByRef htIndex As Hashtable, ByRef ht As Hashtable, ByRef htSectionLineCount As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal Align As Windows.Forms.HorizontalAlignment = HorizontalAlignment.Center, _
                              Optional ByVal textcolor As System.Drawing.Color = Nothing, Optional ByVal FontSize As Single = 12)

        Try
            If textcolor = Nothing Then textcolor = ValretroGeneral.ColorHdr
            If textcolor = Drawing.Color.Black Then textcolor = ValretroGeneral.ColorHdr

            If Len(Title1) <> Nothing Then Title1 = Title1
            If Len(Title2) <> Nothing Then Title2 = Title2
            ' The flush must come before the heading is written, so the heading lands in the new
            ' section's buffer and not the previous one's.
            If Len(Title1) <> Nothing Then
                AddOutputToSelected(sb, Title1, htIndex, ht, htSectionLineCount, htValue, True, "")
                SB_Hdr_Line1(sb, Align, Title1, ht, htValue, True, textcolor, "", FontSize)
            End If
            If Len(Title2) <> Nothing Then
                ' The second title goes through SB_Hdr_Line, which skips the page-break test and
                ' is called with an empty entry, so its div id is Title2 itself.
                SB_Hdr_Line(sb, Align, Title2, ht, htValue, False, textcolor, "")
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Writes a bold heading div like SB_Hdr_Line1 but does no page-break test and leaves
    ''' HtmlLineCounter unchanged.
    ''' </summary>
    Public Sub SB_Hdr_Line(ByRef sb As System.Text.StringBuilder, Align As Windows.Forms.HorizontalAlignment, Line1 As String, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, _
                           Optional ByVal IsId As Boolean = True, Optional ByVal textcolor As System.Drawing.Color = Nothing, Optional ByVal TOCentry As String = "", Optional ByVal FontSize As Single = 12)
        If textcolor = Nothing Then textcolor = ValretroGeneral.ColorHdr
        If textcolor = Drawing.Color.Black Then textcolor = ValretroGeneral.ColorHdr
        If Len(TOCentry) = 0 Then TOCentry = Line1
        On Error Resume Next

        Dim BrText As String = ""
        If Len(Line1) <> Nothing Then
            ' Here the id keeps any surrounding spaces, since TOCentry is not trimmed.
            BrText = "<div id=""" & TOCentry & """" & " Style=""color:" & textcolor.Name & ";text-align:" & Align.ToString & ";font-size:" & FontSize.ToString & "px;" & """>" & "<B>" & HTMLLeftPad & Line1 & "</B></div>"
            htValue.Append(BrText)
            HtmlPageBreakSetting.SectionLineCounter += 1
        End If
    End Sub

    ''' <summary>
    ''' Adds the Blank size to the text having column segregation
    ''' Example "                     Measure End Distance     Bolt Diameter   Nominal   Pass/Fail   Ratio" 
    ''' </summary>
    Public Sub SB_Line_Cols3(ByRef sb As System.Text.StringBuilder, Desc As String, Val1 As Single, Val2 As Single, Val3 As Single, UnitSys As ValretroUnits.clsUnit, _
                             Units As String, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal FontSize As Single = 12)

        ' All three values share one unit object and one Units system, and the unit label goes in
        ' parentheses after the description.
        Try
            Dim text As String = ""
            Dim BrText As String = ""
            Dim str As String = ""
            Dim stValue1 As String = UnitSys.SendStrToForm(Val1, Units)
            Dim stValue2 As String = UnitSys.SendStrToForm(Val2, Units)
            Dim stValue3 As String = UnitSys.SendStrToForm(Val3, Units)

            Desc = Space(4) & Desc & " " & UnitSys.UnitParenthesisStr(Units)
            ' The description block is padded to 54 characters and each value is right-aligned in
            ' 12, so the values end at characters 66, 78 and 90.
            Desc = Desc.PadRight(54) & UnitSys.SendStrToForm(Val1, Units).PadLeft(12) & UnitSys.SendStrToForm(Val2, Units).PadLeft(12) & UnitSys.SendStrToForm(Val3, Units).PadLeft(12)

            str = Desc

            Dim htmlText As String = "<pre Style=""color:" & ColorNorm.Name & ";text-align:" & Windows.Forms.HorizontalAlignment.Left.ToString & ";font-size:" & FontSize.ToString & "px;Font-style:" & HtmlFont_Normal.Style.ToString & ";" & """>" & str & "</pre>"
            BrText = htmlText & "</br>"
            htValue.Append(BrText)
            HtmlPageBreakSetting.SectionLineCounter += 1
        Catch ex As Exception
            Throw ex
        End Try


    End Sub


    ''' <summary>
    ''' Writes "description = value" with the value formatted by the unit object, then escapes angle
    ''' brackets and emits a pre line in the given colour, style and alignment.
    ''' </summary>
    Public Sub SB_Norm_Line_Units(ByRef sb As System.Text.StringBuilder, text_color As System.Drawing.Color, Desc As String, Val As Object, Unit_Sys As ValretroUnits.clsUnit, _
                                   Units As String, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal HtmlFontStyle As ValretroGeneral.HTMLFontStyle = HTMLFontStyle.Regular, _
                                   Optional ByVal FontSize As Single = 12, Optional ByVal Alignment As Windows.Forms.HorizontalAlignment = Windows.Forms.HorizontalAlignment.Left)

        Try
            Dim strValue As String = Unit_Sys.SendStrToForm(Val, Units, True)
            ' The description is padded to 75 characters before the equals sign; a longer
            ' description pushes the sign to the right instead of being cut.
            Desc = HTMLLeftPad & Desc.PadRight(75) & "= " & strValue
            ' Escaping runs on the whole built line, value included. Ampersands are not escaped,
            ' so the non-breaking-space entities of the indent keep working.
            If Desc.Contains("<") Then
                Desc = Desc.Replace("<", "&lt;")
            End If
            If Desc.Contains(">") Then
                Desc = Desc.Replace(">", "&gt;")
            End If
            Dim htmlText As String = "<pre Style=""color:" & text_color.Name & ";text-align:" & Alignment.ToString & ";font-size:" & FontSize.ToString & ";Font-style:" & HtmlFontStyle.ToString & ";" & """>" & Desc & "</pre></br>"
            htValue.Append(htmlText)
            HtmlPageBreakSetting.SectionLineCounter += 1
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Same line as the coloured overload, always drawn in the normal colour.
    ''' </summary>
    Public Sub SB_Norm_Line_Units(ByRef sb As System.Text.StringBuilder, Desc As String, Val As Object, Unit_Sys As ValretroUnits.clsUnit, _
                                  Units As String, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal HtmlFontStyle As ValretroGeneral.HTMLFontStyle = HTMLFontStyle.Regular, _
                                  Optional ByVal FontSize As Single = 12, Optional ByVal Alignment As Windows.Forms.HorizontalAlignment = Windows.Forms.HorizontalAlignment.Left)
        SB_Norm_Line_Units(sb, ValretroGeneral.ColorNorm, Desc, Val, Unit_Sys, Units, ht, htValue, HtmlFontStyle, FontSize, Alignment)
    End Sub

    ''' <summary>
    ''' Writes two description/value pairs on one line, each value forced to exactly 30 characters;
    ''' Alignment arrives here as a plain string.
    ''' </summary>
    Public Sub SB_Norm_Cols2(ByRef sb As System.Text.StringBuilder, color As System.Drawing.Color, HtmlFontStyle As ValretroGeneral.HTMLFontStyle, FontSize As Single, Alignment As String, Desc As String, Val As String, Desc2 As String, Val2 As String, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder)
        ' This local Integer hides the Len function within this method and sets the fixed value
        ' width.
        Dim Len As Integer = 30


        ' Because VB treats an empty string as equal to Nothing, both an empty and a missing value
        ' become a single space before padding.
        If Val = Nothing Then Val = " "
        If Val2 = Nothing Then Val2 = " "

        Try
            ' Values are cut or padded to the fixed width: "ABC" gains 27 spaces, and a
            ' 35-character value keeps only its first 30.
            If Val.Length > Len Then
                Val = Mid(Val, 1, Len)
            Else : Val = Val & Space(Len - Val.Length)
            End If

            If Val2.Length > Len Then
                Val2 = Mid(Val2, 1, Len)
            Else : Val2 = Val2 & Space(Len - Val2.Length)
            End If

            ' Only the values are fixed-width; the descriptions are used as given, so a longer
            ' first description shifts the second pair to the right.
            Desc = Desc & Val & "  " & Desc2 & Val2

            Dim htmlText As String = "<pre Style=""color:" & color.Name & ";text-align:" & Alignment.ToString & ";font-size:" & FontSize.ToString & ";Font-style:" & HtmlFontStyle.ToString & ";" & """>" & Desc & "</pre>"
            Dim BrText As String = htmlText & "</br>"
            htValue.Append(BrText)
            HtmlPageBreakSetting.SectionLineCounter += 1
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Writes one pre line with the font object's colour and style and the given size, and returns
    ''' the same builder it received.
    ''' </summary>
    Public Function SB_Append_String(sb As System.Text.StringBuilder, Text As String, Font As ValretroGeneral.clsHTMLFont, Alignment As Windows.Forms.HorizontalAlignment, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal FontSize As Single = 12) As System.Text.StringBuilder
        Try
            Dim htmlText As String = "<pre Style=""color:" & Font.Color.Name & ";text-align:" & Alignment.ToString & ";font-size:" & FontSize.ToString & "px;Font-style:" & Font.Style.ToString & ";" & """>" & Text & "</pre>"
            Dim BrText As String = htmlText & "</br>"
            htValue.Append(BrText)
            HtmlPageBreakSetting.SectionLineCounter += 1
            Return sb
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes a line reporting weight and centre-of-gravity elevation in header colour, then passes
    ''' the same text to AddOutputToSelected as a new section title.
    ''' </summary>
    Public Sub SB_Wt_COG(ByRef sb As System.Text.StringBuilder, Desc As String, Wt As Double, COG As Double, Units As String, _
                         ByRef htIndex As Hashtable, ByRef ht As Hashtable, ByRef htSectionLineCount As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal FontSize As Single = 12)
        Try

            Dim stWt As String = ValretroUnits.Unit_Wt.SendStrToForm(Wt, Units, True)
            Dim stCOG As String = ValretroUnits.Unit_Elev.SendStrToForm(COG, Units, True)

            ' The line is buffered before the flush, so AddOutputToSelected files it under the
            ' previous section's title, or under this title when it is the first one.
            SB_Norm_Line(sb, Windows.Forms.HorizontalAlignment.Left, Desc & " (Wt = " & stWt & ", El COG = " & stCOG & ")", ht, htValue, HtmlFontNorm, ColorHdr, HTMLFontStyle.Regular, FontSize)
            AddOutputToSelected(sb, Desc & " (Wt = " & stWt & ", El COG = " & stCOG & ")", htIndex, ht, htSectionLineCount, htValue)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Writes one result line for an output object. Unity ratios and differences show PASS or FAIL
    ''' in green or red in place of a unit, and other outputs show their units in black.
    ''' </summary>
    Public Sub PrintOutput(sb As System.Text.StringBuilder, Out As ValretroOutput.clsOutput, units As String, ByRef ht As Hashtable, ByRef htValue As System.Text.StringBuilder, Optional ByVal FontSize As Single = 12)
        Try
            Dim stVal As String = Out.GetValueFormat(units)
            Dim stUnit As String
            Dim coloUnit As Drawing.Color
            If Out.UnitType.Equals(ValretroUnits.Unit_Unity) Then
                ' Val parses the leading number of the formatted text, so "0.85" passes and "1.2"
                ' or "-0.1" fail. Text with no leading number reads as 0 and passes.
                If Val(stVal) <= 1 And Val(stVal) >= 0 Then
                    coloUnit = Drawing.Color.Green
                    stUnit = "PASS"
                Else
                    coloUnit = Drawing.Color.Red
                    stUnit = "FAIL"
                End If
            ElseIf Out.UnitType.Equals(ValretroUnits.Unit_Difference) Then
                ' For differences only the sign matters, so zero passes.
                If Val(stVal) >= 0 Then
                    coloUnit = Drawing.Color.Green
                    stUnit = "PASS"
                Else
                    coloUnit = Drawing.Color.Red
                    stUnit = "FAIL"
                End If
            Else
                ' Outputs of any other unit type show their unit string and are never marked pass
                ' or fail.
                stUnit = Out.GetUnits(units)
                coloUnit = Drawing.Color.Black
            End If

            ' The indent comes from HtmlSpace(4), five entities, followed by the parameter padded
            ' to 10 and the description padded to 62.
            Dim stDesc As String = HtmlSpace(4) & Out.Parameter.PadRight(10) & ": " & Out.Description.PadRight(62) & " = " & stVal & " " & stUnit

            ' This writer ends its line with a br tag where the others use the closing form.
            Dim htmlText As String = "<pre Style=""color:" & coloUnit.Name & ";text-align:" & Windows.Forms.HorizontalAlignment.Left.ToString & ";font-size:" & FontSize.ToString & "px;Font-style:" & HtmlFont_Normal.Style.ToString & ";" & """>" & stDesc & "</pre><br>"

            htValue.Append(htmlText)

            HtmlPageBreakSetting.SectionLineCounter += 1
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Builds the entity indent used by PrintOutput.
    ''' </summary>
    Public Function HtmlSpace(space As Integer) As String
        Dim stOut As String = ""
        ' The loop runs from 0 to space inclusive, so the result holds space + 1 entities; for
        ' example, 4 gives five "&nbsp;".
        For ii = 0 To space
            stOut &= "&nbsp;"
        Next
        Return stOut
    End Function


End Module
