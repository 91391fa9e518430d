''' <summary>
''' Appends formatted report lines to a RichTextBox, each carrying its own font, colour and
''' alignment. Most writers follow the same steps: record the current text length, append one line,
''' select exactly the appended span, set SelectionColor, SelectionFont and SelectionAlignment on
''' it, then collapse the selection to zero length. Values are turned into text through unit objects
''' (SendStrToForm, UnitStr) and laid out in fixed character columns with PadRight and PadLeft, so
''' the columns only line up in a monospaced font such as the Courier New several writers set.
''' Several writers delegate: RTB_Param_Desc_Units and the short RTB_Norm_Line_Units overload go
''' through the coloured RTB_Norm_Line_Units, RTB_Hdr_Line2 through RTB_Hdr_Line1, and
''' RTB_Blank_Line and RTB_Wt_COG through RTB_Norm_Line. FmtStr keeps its working values in
''' module-level fields that each call overwrites.
''' </summary>
Public Module ValretroRTB
#Region " Fonts "
    ''' <summary>
    ''' Most line writers prepend this; RTB_Hdr_Line1, RTB_Line_Cols3 and PrintOutput use Space(4)
    ''' directly, which gives the same four-character indent.
    ''' </summary>
    Public Const LeftPad As String = "    " ' To align text
    ''' <summary>
    ''' These keys are matched by RTB_Norm_Line's Select Case on FontName; a string that matches
    ''' none of them falls back to Font_Normal.
    ''' </summary>
    Public Const FontNorm As String = "NORMAL"
    Public Const FontNormItalic As String = "NORMAL_ITALIC"
    Public Const FontNormUnderline As String = "NORMAL_UNDERLINE"
    Public Const FontNormBold As String = "NORMAL_BOLD"
    Public Const FontHdr As String = "HEADER"
    Public Const FontTitle As String = "TITLE"
    Public Const FontMedium As String = "MEDIUM"
    Public Const FontSmall As String = "SMALL"
    Public Const FontLineHdr As String = "LINE_HEADER"
#End Region
#Region " Normal Font (Verdana - 9) "
    Public Sub RTB_Norm_Line1(ByRef rtb As RichTextBox, ByVal TxtAlign As Integer, ByVal Text As String, ByVal FontName As String, ByVal textcolor As Color, ByVal FontStyle As FontStyle)

    End Sub
    Public Sub RTB_Norm_Line2(ByRef rtb As RichTextBox, ByVal TxtAlign As Integer, ByVal Text As String)

    End Sub
    Public Sub RTB_Norm_Line3(ByRef rtb As RichTextBox, ByVal TxtAlign As Integer, ByVal Text As String, Optional ByVal FontName As String = "NORMAL", Optional ByVal textcolor As Color = Nothing, Optional ByVal FontStyle As FontStyle = FontStyle.Regular)

    End Sub

    ''' <param name="TxtAlign">0 = Nothing, 1 = Right, 2 = Center</param>
    Public Sub RTB_Norm_Line(ByRef rtb As RichTextBox, ByVal TxtAlign As Integer, ByVal Text As String, Optional ByVal FontName As String = FontNorm, Optional ByVal textcolor As Color = Nothing, Optional ByVal FontStyle As FontStyle = FontStyle.Regular)
        ' Maps the FontName key to one of the shared clsFont settings, e.g. FontHdr gives
        ' Font_Header, while an unknown key such as "BOLD" gives Font_Normal.
        Dim Fnt As clsFont
        Select Case FontName
            Case FontNorm : Fnt = Font_Normal
            Case FontHdr : Fnt = Font_Header
            Case FontTitle : Fnt = Font_Title
            Case FontMedium : Fnt = Font_Medium
            Case FontSmall : Fnt = Font_Small
            Case FontLineHdr : Fnt = Font_Line_Header
            Case FontNormBold : Fnt = Font_Normal_Bold
            Case FontNormItalic : Fnt = Font_Normal_Italic
            Case FontNormUnderline : Fnt = Font_Normal_Underline
            Case Else : Fnt = Font_Normal
        End Select
        ' On Error Resume Next
        With rtb
            ' Pos and Pos2 bracket exactly the text just appended, including its line break, so
            ' the formatting below touches only this line and earlier lines keep theirs.
            Dim Pos As Integer = .TextLength
            .AppendText(LeftPad & Text & vbCrLf)
            Dim Pos2 As Integer = .TextLength
            .Select(Pos, Pos2 - Pos)
            ' An omitted colour (Nothing, the empty Color) and Black both leave SelectionColor
            ' unset, so black cannot be forced through this parameter; any other colour is
            ' applied.
            If textcolor = Nothing Or textcolor = Color.Black Then ' user is not defining the text color - use default color
            Else
                .SelectionColor = textcolor
            End If
            .SelectionFont = New Font(Fnt.Name, Fnt.Size, Fnt.Style)
            ' Zero leaves the paragraph alignment as it is; other values are cast to
            ' HorizontalAlignment, where 1 is Right and 2 is Center.
            If TxtAlign = 0 Then
            Else
                .SelectionAlignment = TxtAlign
            End If
            ' Leaves the caret at the end with no selection, so the next append or selection does
            ' not act on this line.
            .SelectionLength = 0
        End With
    End Sub

    ''' <param name="Alignment">Left, Right or Center</param>
    Public Sub RTB_Param_Desc_Units(ByRef rtb As RichTextBox, ByVal Parameter As String, ByVal Description As String, ByVal Value As Object, ByVal Unit_Sys As clsUnit, ByVal Units As String, Optional ByVal FontStyle As FontStyle = FontStyle.Regular, Optional ByVal FontSize As Single = 12, Optional ByVal LeftSpaces As Integer = 0, Optional ByVal Alignment As HorizontalAlignment = HorizontalAlignment.Left, Optional ByVal Parameter_Equal_Sign As Boolean = True, Optional ByVal Parameter_Column_Num As Integer = 10, Optional ByVal Value_Column_Num As Integer = 64)
        Try
            Dim EqualSign As String = ""
            ' Both separators are two characters wide, so choosing one over the other does not
            ' shift the description column.
            If Parameter_Equal_Sign Then
                EqualSign = "= "
            Else
                EqualSign = ": "
            End If

            ' With no parameter and no description the separator becomes two spaces: the columns
            ' keep their offsets but no sign is printed.
            If Parameter = "" And Description = "" Then
                EqualSign = "  "
            End If

            ' Example: LeftSpaces 2, Parameter "Fy" and the default widths 10 and 64 give 2 + 10 +
            ' 2 = 14 characters, then the description padded to 64, so 78 characters in all.
            ' PadRight never truncates, so a longer parameter or description pushes the later
            ' columns right. RTB_Norm_Line_Units then prefixes LeftPad and adds its own "= "
            ' before the value.
            Dim Str1 As String = Space(LeftSpaces) & Parameter.PadRight(Parameter_Column_Num) & EqualSign
            Str1 = Str1 & Description.PadRight(Value_Column_Num)
            ' Values of either unity unit are coloured by size: above 1 is red, 1 or less is
            ' green, e.g. 1.0 is green and 1.2 is red. This branch always aligns left and ignores
            ' the Alignment argument.
            If Unit_Sys.Equals(Unit_Unity) Or Unit_Sys.Equals(Unit_Unity0) Then
                Dim txtcolor As Color
                If Value > 1 Then txtcolor = Color.Red Else txtcolor = Color.Green
                RTB_Norm_Line_Units(rtb, txtcolor, Str1, Value, Unit_Sys, Units, FontStyle, FontSize, HorizontalAlignment.Left)
            Else
                ' Other units go through the overload without a colour, which uses ColorNorm.
                RTB_Norm_Line_Units(rtb, Str1, Value, Unit_Sys, Units, FontStyle, FontSize, Alignment)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region " RTB_Small (Verdana - 10) "
    ''' <summary>
    ''' Uses Font_Medium's name, size and style but Font_Normal's colour. TxtAlign is cast straight
    ''' to HorizontalAlignment, so 0 forces Left here, whereas RTB_Norm_Line treats 0 as leaving the
    ''' alignment unchanged.
    ''' </summary>
    Public Sub RTB_Small_Line(ByRef rtb As RichTextBox, ByVal TxtAlign As Integer, ByRef Text As String)
        ' On Error Resume Next
        With rtb
            Dim Pos As Integer = .TextLength
            .AppendText(LeftPad & Text & vbCrLf)
            Dim Pos2 As Integer = .TextLength
            .Select(Pos, Pos2 - Pos)
            .SelectionColor = Font_Normal.Color
            .SelectionFont = New Font(Font_Medium.Name, Font_Medium.Size, Font_Medium.Style)
            .SelectionAlignment = TxtAlign
            .SelectionLength = 0
        End With
    End Sub
    ''' <summary>
    ''' Writes two "label = value unit" pairs on one line, the second column starting at a fixed
    ''' offset, all in Font_Normal and left aligned.
    ''' </summary>
    Public Sub RTB_Norm_Col2_Units(ByRef rtb As RichTextBox, ByVal Col1_Text As String, ByVal Col1_Value As Object, ByVal Col1_Unit As clsUnit, ByVal Col2_Text As String, ByVal Col2_Value As Object, ByVal Col2_Unit As clsUnit, ByVal units As String)
        Try
            Dim Pos As Integer = rtb.TextLength
            Dim TotalLen As Integer
            Dim Line As String
            Dim Col2 As String
            Dim Col1_Width, Col2_Width As Single
            ' Blank is always False here, so the separator chosen below depends only on Col2_Text
            ' and Value2.
            Dim Blank As Boolean = Nothing : Blank = False
            ' Both values are converted with the same units key; Str1 and Str2 hold the matching
            ' unit labels.
            Dim Value1 As String = Col1_Unit.SendStrToForm(Col1_Value, units, False, False)
            Dim Value2 As String = Col2_Unit.SendStrToForm(Col2_Value, units, False, False)
            Dim Str1 As String = Col1_Unit.UnitStr(units)
            Dim Str2 As String = Col2_Unit.UnitStr(units)

            ' The second column begins at character 49. Example: "Span", "12.5" and "ft" give 30 +
            ' 2 + 4 + 1 + 2 + 1 = 40 characters, 44 after LeftPad, then padded to 49. A first
            ' column longer than 49 is not cut, so it shifts the second column right.
            TotalLen = 48 + 1
            Col1_Width = 30
            Col2_Width = 30
            Line = Col1_Text.PadRight(Col1_Width) & "= " & Value1 & " " & Str1 & " "
            If Len(Line) < Col1_Width Then
                Line = Line.PadRight(Col1_Width)
            End If
            ' And binds tighter than Or, so this reads (both empty) Or Blank; an empty string
            ' compares equal to Nothing here. An empty second column is printed without the "= ".
            If Col2_Text = Nothing And Value2 = Nothing Or Blank Then
                Col2 = Col2_Text.PadRight(Col2_Width) & " " & Value2 & " " & Str2
            Else
                Col2 = Col2_Text.PadRight(Col2_Width) & "= " & Value2 & " " & Str2
            End If
            Dim OutputStr As String = LeftPad & Line
            OutputStr = OutputStr.PadRight(TotalLen)
            Dim FullStr As String = OutputStr & Col2 & vbCrLf
            rtb.AppendText(FullStr)
            Dim Pos2 As Integer = rtb.TextLength
            rtb.Select(Pos, Pos2 - Pos)
            rtb.SelectionColor = Font_Normal.Color
            rtb.SelectionFont = New Font(Font_Normal.Name, Font_Normal.Size, Font_Normal.Style)
            rtb.SelectionAlignment = HorizontalAlignment.Left
            rtb.SelectionLength = 0
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region " RTB_Title (Verdana - 12 - bold, dark blue) "
    ''' <summary>
    ''' Writes LeftPad plus two spaces in the default Font_Normal, so a blank line has the normal
    ''' line height.
    ''' </summary>
    Public Sub RTB_Blank_Line(ByRef rtb As RichTextBox)
        RTB_Norm_Line(rtb, 0, "  ") ' use default font settings
    End Sub
    ''' <summary>
    ''' An empty Line1 writes nothing. Only left-aligned headers get the four-space indent, so
    ''' centred and right-aligned headers are not offset. An omitted or black colour becomes
    ''' ColorHdr, and the font is always bold Courier New at FontSize.
    ''' </summary>
    Public Sub RTB_Hdr_Line1(ByRef rtb As RichTextBox, ByVal Align As HorizontalAlignment, ByVal Line1 As String, Optional ByVal textcolor As Color = Nothing, Optional ByVal FontSize As Single = 12)
        ' On Error Resume Next
        If Len(Line1) = 0 Then Exit Sub
        With rtb
            Dim Pos As Integer = .TextLength
            Dim Str1 As String = ""
            If Align = HorizontalAlignment.Left Then Str1 = Space(4)

            .AppendText(Str1 & Line1 & vbCrLf)
            Dim Pos2 As Integer = .TextLength
            .Select(Pos, Pos2 - Pos)

            If textcolor = Nothing Or textcolor = Color.Black Then ' user is not defining the text color - use default color
                .SelectionColor = ColorHdr
            Else
                .SelectionColor = textcolor
            End If
            .SelectionFont = New Font("Courier New", FontSize, FontStyle.Bold)
            .SelectionAlignment = Align
            .SelectionLength = 0
        End With
    End Sub
    ''' <summary>
    ''' Writes Title1 and then Title2 as centred headers through RTB_Hdr_Line1, skipping either one
    ''' when it is empty.
    ''' </summary>
    Public Sub RTB_Hdr_Line2(ByRef RTBHdr As RichTextBox, ByVal TOCentry As String, ByVal Result As String, ByVal Title1 As String, ByVal Title2 As String, Optional ByVal CharIndex As Integer = 0, Optional ByVal textcolor As Color = Nothing, Optional ByVal FontSize As Single = 12)
        Try
            ' write title
            If Len(Title1) <> 0 Then Title1 = Title1
            If Len(Title2) <> 0 Then Title2 = Title2
            ' Resolves the default colour once here, so both title lines get the same ColorHdr.
            If textcolor = Nothing Or textcolor = Color.Black Then ' user is not defining the text color - use default color
                textcolor = ColorHdr
            End If
            If Len(Title1) <> 0 Then RTB_Hdr_Line1(RTBHdr, HorizontalAlignment.Center, Title1, textcolor, FontSize)
            If Len(Title2) <> 0 Then RTB_Hdr_Line1(RTBHdr, HorizontalAlignment.Center, Title2, textcolor, FontSize)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Writes a description with its unit in parentheses, padded to 54 characters, then three
    ''' values right-aligned in 12-character fields, so the numbers end at columns 66, 78 and 90. A
    ''' description longer than 54 characters shifts all three values right.
    ''' </summary>
    Public Sub RTB_Line_Cols3(ByRef rtb As RichTextBox, ByVal Desc As String, ByVal Val1 As Single, ByVal Val2 As Single, ByVal Val3 As Single, ByVal UnitSys As clsUnit, ByVal Units As String)
        Try
            Dim Pos As Integer = rtb.TextLength
            Dim sVal1 As String = UnitSys.SendStrToForm(Val1, Units, False, False)
            Dim iLenVal1 As Int16
            Dim sVal2 As String = UnitSys.SendStrToForm(Val2, Units, False, False)
            Dim iLenVal2 As Int16
            Dim sVal3 As String = UnitSys.SendStrToForm(Val3, Units, False, False)
            iLenVal1 = Len(sVal1)
            iLenVal2 = Len(sVal2)
            Dim iLenVal3 As Int16 = Len(sVal3)
            Desc = Space(4) & Desc & " " & UnitSys.UnitParenthesisStr(Units)
            Desc = Desc.PadRight(54) & sVal1.PadLeft(12) & sVal2.PadLeft(12) & sVal3.PadLeft(12) & vbCrLf

            rtb.AppendText(Desc)
            Dim Pos2 As Integer = rtb.TextLength
            rtb.Select(Pos, Pos2 - Pos)
            rtb.SelectionColor = ColorNorm
            rtb.SelectionFont = New Font(Font_Normal.Name, Font_Normal.Size, Font_Normal.Style)
            rtb.SelectionAlignment = HorizontalAlignment.Left
            rtb.SelectionLength = 0
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub RTB_Norm_Line_Units(ByRef RTB As RichTextBox, ByVal text_color As Color, ByVal Desc As String, ByVal Val As Object, ByVal Unit_Sys As clsUnit, ByVal Units As String, Optional ByVal FontStyle As FontStyle = FontStyle.Regular, Optional ByVal FontSize As Single = 12, Optional ByVal Alignment As HorizontalAlignment = HorizontalAlignment.Left)
        Try
            Dim Pos As Integer 'position in text field
            ' Both branches give the same offset, because an empty box has a TextLength of 0.
            If RTB.Text <> "" Then
                Pos = RTB.TextLength
            Else
                Pos = 0
            End If
            Dim Value As String = Unit_Sys.SendStrToForm(Val, Units, True, False)
            ' After the four-space LeftPad the description is padded to 75, so for short
            ' descriptions "= " starts at character 80. A longer description is not cut and moves
            ' the value right.
            Desc = LeftPad & Desc.PadRight(75) & "= " & Value & vbCrLf
            RTB.AppendText(Desc)
            Dim Pos2 As Integer = RTB.TextLength
            RTB.Select(Pos, Pos2 - Pos)
            RTB.SelectionColor = text_color
            RTB.SelectionFont = New Font("Courier New", FontSize, FontStyle)
            RTB.SelectionAlignment = Alignment
            RTB.SelectionLength = 0
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Same as the coloured overload, but always uses ColorNorm.
    ''' </summary>
    Public Sub RTB_Norm_Line_Units(ByRef RTB As RichTextBox, ByVal Desc As String, ByVal Val As Object, ByVal Unit_Sys As clsUnit, ByVal Units As String, Optional ByVal FontStyle As FontStyle = FontStyle.Regular, Optional ByVal FontSize As Single = 12, Optional ByVal Alignment As HorizontalAlignment = HorizontalAlignment.Left)
        RTB_Norm_Line_Units(RTB, ColorNorm, Desc, Val, Unit_Sys, Units, FontStyle, FontSize, Alignment)
    End Sub
    ''' <summary>
    ''' Desc and Desc2 are written as given, so the caller supplies their widths; only the two
    ''' values are forced to a fixed width.
    ''' </summary>
    Public Sub RTB_Norm_Cols2(ByRef box As RichTextBox, ByVal color As Color, ByVal FontStyle As FontStyle, ByVal FontSize As Single, ByVal Alignment As String, ByVal Desc As String, ByVal Val As String, ByVal Desc2 As String, ByVal Val2 As String)
        Try
            Dim Pos As Integer = box.TextLength
            Dim nLength As Integer = 30

            ' Nothing or an empty value becomes one space. Each value is then made exactly 30
            ' characters: longer text is cut with Mid, shorter is padded, e.g. "ABC" gains 27
            ' spaces.
            If Val = Nothing Then Val = " "
            If Val2 = Nothing Then Val2 = " "
            If Val.Length > nLength Then Val = Mid(Val, 1, nLength) Else Val = Val & Space(nLength - Val.Length)
            If Val2.Length > nLength Then Val2 = Mid(Val2, 1, nLength) Else Val2 = Val2 & Space(nLength - Val2.Length)
            Desc &= Val & "  " & Desc2 & Val2 & vbCrLf
            box.AppendText(Desc)
            Dim Pos2 As Integer = box.TextLength
            box.Select(Pos, Pos2 - Pos)
            box.SelectionColor = color
            box.SelectionFont = New Font("Courier New", FontSize, FontStyle)
            ' Alignment is text converted with CInt, so it must be numeric, such as "0", "1" or
            ' "2" (Left, Right, Center). Text such as "Left" throws InvalidCastException, which is
            ' rethrown.
            box.SelectionAlignment = CInt(Alignment)
            box.SelectionLength = 0
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Appends Text exactly as given, with no indent or line break, so the caller adds any vbCrLf.
    ''' Name, size, style and colour come from the clsFont, and the same box is returned so calls
    ''' can be chained.
    ''' </summary>
    Public Function RTB_Append_String(ByVal RTB As RichTextBox, ByVal Text As String, ByVal Font As clsFont, Optional ByVal Alignment As HorizontalAlignment = HorizontalAlignment.Left) As RichTextBox
        RTB_Append_String = RTB
        ' On Error Resume Next
        Dim Pos As Integer
        If RTB.Text = "" Then
            Pos = 0
        Else
            Pos = RTB.TextLength
        End If
        RTB.AppendText(Text)
        Dim Pos2 As Integer = RTB.TextLength
        RTB.Select(Pos, Pos2 - Pos)
        RTB.SelectionColor = Font.Color
        RTB.SelectionFont = New Font(Font.Name, Font.Size, Font.Style)
        RTB.SelectionAlignment = Alignment
        RTB.SelectionLength = 0
        Return RTB
    End Function
    ''' <summary>
    ''' Copies the formatted content of richtextbox2 to the end of richtextbox1 as RTF, then
    ''' disposes richtextbox2, so the caller must not use it afterwards. A Nothing richtextbox2
    ''' returns richtextbox1 unchanged.
    ''' </summary>
    Public Function RTBAppend(ByRef richtextbox1 As RichTextBox, ByRef richtextbox2 As RichTextBox, Optional ByVal LeftSpaces As Integer = 0) As RichTextBox
        Try

            If richtextbox2 Is Nothing Then Return richtextbox1
            ' Puts the caret at the end with an empty selection, so setting SelectedRtf inserts
            ' rather than replaces existing text.
            richtextbox1.SelectionStart = richtextbox1.Text.Length
            richtextbox1.SelectionLength = 0

            richtextbox2.SelectAll()
            If LeftSpaces > 0 Then
                richtextbox2.SelectAll()
                ' Indents every copied paragraph by 8 pixels per space, e.g. LeftSpaces 3 gives
                ' 24. The hanging indent is set too, and since it is relative to the first line,
                ' wrapped lines move further in.
                richtextbox2.SelectionIndent = LeftSpaces * 8
                richtextbox2.SelectionHangingIndent = LeftSpaces * 8
            End If
            richtextbox1.SelectedRtf = richtextbox2.SelectedRtf
            richtextbox2.Dispose()

            Return richtextbox1
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region " Format Strings "
    ''' <summary>
    ''' Scratch state used only by FmtStr and overwritten on each call.
    ''' </summary>
    Private fmtPattern, nn As String
    Private ffirstloop As Integer
    Private lnstrfmt As Integer
    Private fmt1, fmt As String

    ''' <summary>Display 7 significant figures. (Bef=total significant number, aft=significant after decimals)</summary>
    Public Function FmtStr(ByVal Number As Single, Optional ByVal bef As Single = 7, Optional ByVal aft As Single = 0) As String
        Try
            Dim nLength As Integer
            ' total number of integer, and floating point
            fmtPattern = Nothing
            ' bef = integer number, aft = anf of the floating point number
            ' reset variable before loop
            nLength = bef - 1
            ' one first sign. always needed
            ' if aft > 0 then add a floating point
            For ffirstloop = 1 To nLength
                fmtPattern = fmtPattern & "#"
            Next ffirstloop

            If aft > 0 Then
                fmtPattern = fmtPattern & "0."
            Else
                fmtPattern = fmtPattern & "0"
            End If
            If aft > 0 Then
                ' for any number after the floating point ff
                For ffirstloop = 1 To aft
                    fmtPattern = fmtPattern & "0"
                Next ffirstloop
            End If

            ' number paramiters
            If Number = 0 Then
                ' length zero + sign
                If aft > 0 Then lnstrfmt = aft + 2 Else lnstrfmt = aft + 1
            Else
                ' The length of the formatted number decides how many pattern characters and
                ' leading spaces are kept. Zero skips this and keeps its leading digit, the point and aft zeros.
                nn = Format(Number, fmtPattern)
                lnstrfmt = Len(nn) ' need the length to find 0 spaces
            End If

            ' Keeps the rightmost pattern characters, as many as the formatted number has; the
            ' digit positions dropped on the left are replaced by literal spaces below, which
            ' right-align the number in the field.
            fmt1 = Right(fmtPattern, lnstrfmt)

            ' The default of 7 is not above 7, so scientific notation only appears when the caller
            ' passes a larger bef or aft.
            If aft > 7 Or bef > 7 Then
                If aft > 7 Then
                    fmt = "0.0#E-##"
                Else
                    fmt = "0.0#E+##"
                End If
                If Number < 0 Then fmt = "-" & fmt
            ElseIf aft > 0 Then
                ' The field width is bef + aft + 1. Example: 12.5 with bef 7 and aft 2 has the
                ' pattern "######0.00" and formats as "12.50", length 5. fmt1 is "#0.00", and 10 −
                ' 5 = 5 spaces give "     12.50".
                If Number >= 0 Then
                    If bef + aft + 1 - lnstrfmt >= 0 Then
                        fmt = Space(bef + aft + 1 - lnstrfmt) + fmt1
                    Else
                        ' A number too long for the field, e.g. 12345678.9 (10 characters against
                        ' 9 for bef 7 and aft 1), switches to a plain pattern with no padding.
                        fmt = "#######.#"
                    End If
                Else
                    ' For negatives the length already counts the minus sign; an overlong number
                    ' widens bef so the space count is zero rather than negative. Example: −3.5
                    ' with bef 7 and aft 1 gives 5 spaces, "-" and "#0.0", so "     -3.5".
                    If bef + aft + 1 - lnstrfmt < 0 Then bef = lnstrfmt - aft - 1
                    fmt = Space(bef + aft + 1 - lnstrfmt) & "-" & fmt1
                End If
            Else
                If Number >= 0 Then
                    ' Integer example: 42 with bef 7 gives 5 spaces and "#0", so "     42". A
                    ' number longer than bef gets no padding.
                    If bef - lnstrfmt < 0 Then bef = lnstrfmt
                    fmt = Space(bef - lnstrfmt) & fmt1
                Else
                    If lnstrfmt > bef Then lnstrfmt = bef
                    fmt = Space(bef - lnstrfmt) & "-" & fmt1
                End If
            End If
            ' Negatives are formatted as absolute values because the minus sign is already a
            ' literal in fmt; formatting the signed number would print it twice.
            If Number >= 0 Then
                Return Format(Number, fmt)
            Else
                Return Format(Math.Abs(Number), fmt)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes "Desc (Wt = w, El COG = e)" as one normal-font line in ColorHdr, converting weight
    ''' with Unit_Wt and elevation with Unit_Elev.
    ''' </summary>
    Public Sub RTB_Wt_COG(ByRef rtb As RichTextBox, ByVal Desc As String, ByVal Wt As Double, ByVal COG As Double, ByVal Units As String)
        Try
            Dim sWt As String = Unit_Wt.SendStrToForm(Wt, Units, True, False)
            Dim sCOG As String = Unit_Elev.SendStrToForm(COG, Units, True, False)
            RTB_Norm_Line(rtb, 0, Desc & " (Wt = " & sWt & ", El COG = " & sCOG & ")", FontNorm, ColorHdr, FontStyle.Regular)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region 'Format Strings
    Public Sub PrintOutput(ByVal rtb As RichTextBox, ByVal Out As clsOutput, ByVal units As String)
        Try
            Dim Str1, SysUnits As String
            Dim lineColor As Color

            Dim sValue As String = Out.GetValueFormat(units)
            ' For unity outputs, values from 0 to 1 inclusive pass in green, and anything else,
            ' including negatives, fails in red. Difference outputs pass at zero or above. Val
            ' reads only the leading number, so non-numeric text counts as 0 and passes. In both
            ' cases PASS or FAIL replaces the unit label.
            If Out.UnitType.Equals(Unit_Unity) Then
                If (Val(sValue) <= 1) And (Val(sValue) >= 0) Then
                    lineColor = Color.Green
                    SysUnits = "PASS"
                Else
                    lineColor = Color.Red
                    SysUnits = "FAIL"
                End If
            ElseIf Out.UnitType.Equals(Unit_Difference) Then
                If (Val(sValue) >= 0) Then
                    lineColor = Color.Green
                    SysUnits = "PASS"
                Else
                    lineColor = Color.Red
                    SysUnits = "FAIL"
                End If
            Else
                SysUnits = Out.GetUnits(units)
                lineColor = Color.Black
            End If
            ' The parameter is padded to 10 and the description to 62, so for short texts the
            ' value starts at character 82 (4 + 10 + 2 + 62 + 3 characters precede it). Longer
            ' texts are not cut.
            Str1 = Space(4) & Out.Parameter.PadRight(10) & ": " & Out.Description.PadRight(62) & " = " & sValue & " " & SysUnits & vbCrLf

            With rtb
                Dim Pos As Integer = .TextLength
                .AppendText(Str1)
                Dim Pos2 As Integer = .TextLength
                .Select(Pos, Pos2 - Pos)
                .SelectionColor = lineColor
                .SelectionFont = New Font(Font_Normal.Name, Font_Normal.Size, Font_Normal.Style)
                .SelectionAlignment = HorizontalAlignment.Left
                .SelectionLength = 0
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Module
