' These routines build formatted report text inside RichTextBox controls. Each line writer appends
' text at the end of the box, selects just the span it added, sets that span's colour, font and
' alignment, and then sets the selection length to zero so later appends are unaffected. Numeric
' values are converted through a clsUnit (SendStrToForm, UnitStr) for the requested unit system
' and then padded with spaces into fixed-width columns, so the columns line up only in a
' fixed-pitch font. Unity and difference checks colour results green or red. RTBAppend merges a
' separately built box into another through RTF, and FmtStr builds fixed-width number strings
' using module-level working fields.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Math
Imports System.Drawing.Printing
Imports System.Reflection
Imports System.ComponentModel
Imports RallaVik.ValretroGeneral
Imports RallaVik.ValretroUnits
Imports RallaVik.ValretroOutput
Imports Bluebit.MatrixLibrary

Public Module ValretroRTB

    ''' <summary>
    ''' Four-space indent put before each line by RTB_Norm_Line_Units and RTB_Norm_Col2_Units.
    ''' </summary>
    Public Const LeftPad = "    "

    ''' <summary>
    ''' Font keys passed as the FontName argument of RTB_Norm_Line; RTB_Blank_Line and RTB_Wt_COG
    ''' use FontNorm.
    ''' </summary>
    Public Const FontNorm = "NORMAL"
    Public Const FontNormItalic = "NORMAL_ITALIC"
    Public Const FontNormUnderline = "NORMAL_UNDERLINE"
    Public Const FontNormBold = "NORMAL_BOLD"
    Public Const FontHdr = "HEADER"

    Public Const FontTitle = "TITLE"
    Public Const FontMedium = "MEDIUM"
    Public Const FontSmall = "SMALL"

    Public Const FontLineHdr = "LINE_HEADER"

    Public Sub RTB_Norm_Line1(ByRef rtb As RichTextBox, TxtAlign As Integer, Text As String, FontName As String,
                textcolor As Color, FontStyle As FontStyle)

        Try

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Public Sub RTB_Norm_Line2(ByRef rtb As RichTextBox, TxtAlign As Integer, Text As String)

        Try

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Public Sub RTB_Norm_Line3(ByRef rtb As RichTextBox, TxtAlign As Integer, Text As String,
        Optional FontName As String = FontNorm, Optional textcolor As Color = Nothing, Optional FontStyle As FontStyle = FontStyle.Regular)

        Try

        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Builds a "parameter = description" prefix and passes it to RTB_Norm_Line_Units, which adds
    ''' LeftPad, pads the prefix to 75 characters and appends "= value". With the defaults the
    ''' prefix is 10 + 2 + 64 = 76 characters, so the 75-character pad adds nothing and the value
    ''' follows the description column directly.
    ''' </summary>
    Public Sub RTB_Param_Desc_Units(ByRef rtb As RichTextBox, Parameter As String, Description As String, Value As Object, Unit_Sys As clsUnit, Units As String,
    Optional FontStyle As FontStyle = FontStyle.Regular, Optional FontSize As Single = 12, Optional LeftSpaces As Integer = 0, Optional Alignment As HorizontalAlignment = HorizontalAlignment.Left,
            Optional Parameter_Equal_Sign As Boolean = True, Optional Parameter_Column_Num As Integer = 10, Optional Value_Column_Num As Integer = 64)

        Try
            Dim ParamEqual As String = ""
            If Parameter_Equal_Sign = True Then
                ParamEqual = "= "
            Else
                ParamEqual = ": "
            End If

            ' With no parameter and no description the separator becomes two blanks, so the value
            ' column stays where it would be on a labelled line.
            If Parameter = "" And Description = "" Then
                ParamEqual = "  "
            End If

            Dim str As String = Space(LeftSpaces) & Parameter.PadRight(Parameter_Column_Num) & ParamEqual
            str += Description.PadRight(Value_Column_Num)

            ' Unity-type values are coloured by comparing with 1: 0.85 is green and 1.2 is red.
            ' Alignment is forced to Left in this case, whatever the caller passed.
            If Unit_Sys.Equals(Unit_Unity) Or Unit_Sys.Equals(Unit_Unity0) Then
                Dim col As Color
                If Value > 1 Then
                    col = Color.Red
                Else
                    col = Color.Green
                End If
                RTB_Norm_Line_Units(rtb, col, str, Value, Unit_Sys, Units, FontStyle, FontSize, HorizontalAlignment.Left)
            Else
                RTB_Norm_Line_Units(rtb, str, Value, Unit_Sys, Units, FontStyle, FontSize, Alignment)
            End If
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Writes two "text = value unit" pairs on one line in the Font_Normal font and colour. Each
    ''' label is padded to 30 characters and the second pair starts at character 49.
    ''' </summary>
    Public Sub RTB_Norm_Col2_Units(ByRef rtb As RichTextBox, Col1_Text As String, Col1_Value As Object, Col1_Unit As clsUnit,
                                  Col2_Text As String, Col2_Value As Object, Col2_Unit As clsUnit, units As String)
        Try
            Dim iStart As Integer = rtb.TextLength
            Dim LineNorm, LineNorm1, LineNorm2 As String
            Dim SetCol1 As Single
            Dim SetCol2 As Single
            Dim ignorecolwidth As Boolean = Nothing
            Dim col3_char_width As Integer
            Dim NewValue As String
            Dim NewValue2 As String

            ignorecolwidth = False

            NewValue = Col1_Unit.SendStrToForm(Col1_Value, units, False, False)
            NewValue2 = Col2_Unit.SendStrToForm(Col2_Value, units, False, False)

            Dim unitstr1 = Col1_Unit.UnitStr(units)
            Dim unitstr2 = Col2_Unit.UnitStr(units)

            col3_char_width = 49
            SetCol1 = 30
            SetCol2 = 30

            LineNorm1 = Col1_Text.PadRight(SetCol2) & "= " & NewValue & " " & unitstr1 & " "

            If Len(LineNorm1) < SetCol2 Then LineNorm1 = LineNorm1.PadRight(SetCol2)

            ' And binds tighter than Or, so this tests whether both the second label and its value
            ' are empty (a Nothing string compares equal to ""). Because ignorecolwidth is False,
            ' only that case drops the "= " sign.
            If Col2_Text = Nothing And NewValue2 = Nothing Or ignorecolwidth = True Then
                LineNorm2 = Col2_Text.PadRight(SetCol1) & " " & NewValue2 & " " & unitstr2
            Else
                LineNorm2 = Col2_Text.PadRight(SetCol1) & "= " & NewValue2 & " " & unitstr2
            End If

            'Then, send the output to the window where it can be edited followed by an enter:
            Dim Str As String = LeftPad & LineNorm1

            ' The indented first pair is padded to 49 characters so the second column starts at a
            ' fixed position. A first pair longer than 49 characters pushes the second column to
            ' the right.
            Str = Str.PadRight(col3_char_width)

            LineNorm = Str & LineNorm2 & vbCrLf

            rtb.AppendText(LineNorm)

            Dim iEnd As Integer = rtb.TextLength
            ' Only the text just appended is selected, so earlier lines keep their own formatting.
            rtb.Select(iStart, iEnd - iStart)
            rtb.SelectionColor = Font_Normal.Color
            rtb.SelectionFont = New Font(Font_Normal.Name, Font_Normal.Size, Font_Normal.Style)
            rtb.SelectionAlignment = HorizontalAlignment.Left
            rtb.SelectionLength = 0

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes a line whose text is two spaces, using RTB_Norm_Line with alignment 0, FontNorm and
    ''' no colour.
    ''' </summary>
    Public Sub RTB_Blank_Line(ByRef rtb As RichTextBox)
        RTB_Norm_Line(rtb, 0, "  ", FontNorm, Nothing, FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Writes Title1 and then Title2 as centred header lines through RTB_Hdr_Line1, skipping any
    ''' title that is empty.
    ''' </summary>
    Public Sub RTB_Hdr_Line2(ByRef RTBHdr As RichTextBox, TOCentry As String, Result As String, Title1 As String, Title2 As String, CharIndex As Integer,
                    Optional textcolor As Color = Nothing, Optional FontSize As Single = 12)

        Try
            If Len(Title1) <> 0 Then Title1 = Title1 ' Description

            If Len(Title2) <> 0 Then Title2 = Title2

            ' An unset colour (Color.Empty) or black is replaced by ColorHdr, so header text is
            ' never written in plain black.
            If textcolor = Nothing Or textcolor = Color.Black Then
                textcolor = ColorHdr
            End If

            If Len(Title1) <> 0 Then RTB_Hdr_Line1(RTBHdr, HorizontalAlignment.Center, Title1, textcolor, FontSize)

            If Len(Title2) <> 0 Then RTB_Hdr_Line1(RTBHdr, HorizontalAlignment.Center, Title2, textcolor, FontSize)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Writes a description, followed by the unit in parentheses, and then three values in
    ''' right-aligned columns.
    ''' </summary>
    Public Sub RTB_Line_Cols3(ByRef rtb As RichTextBox, Desc As String, Val1 As Single, Val2 As Single, Val3 As Single, UnitSys As clsUnit, Units As String)

        Try

            Dim iStart As Integer = rtb.TextLength

            Dim str1 As String = UnitSys.SendStrToForm(Val1, Units, False, False)
            Dim StrLen1 As Int16 = Len(str1)
            Dim str2 As String = UnitSys.SendStrToForm(Val2, Units, False, False)
            Dim StrLen2 As Int16 = Len(str2)
            Dim str3 As String = UnitSys.SendStrToForm(Val3, Units, False, False)
            Dim StrLen3 As Int16 = Len(str3)

            Desc = Space(4) & Desc & " " & UnitSys.UnitParenthesisStr(Units)
            ' The description is padded to 54 characters and each value is right-aligned in 12, so
            ' the value columns end at characters 66, 78 and 90. PadLeft never truncates, so a
            ' longer value shifts the columns after it.
            Desc = Desc.PadRight(54) & str1.PadLeft(12) & str2.PadLeft(12) & str3.PadLeft(12) & vbCrLf

            rtb.AppendText(Desc)

            Dim iEnd As Integer = rtb.TextLength
            rtb.Select(iStart, iEnd - iStart)
            rtb.SelectionColor = ColorNorm
            rtb.SelectionFont = New Font(Font_Normal.Name, Font_Normal.Size, Font_Normal.Style)
            rtb.SelectionAlignment = HorizontalAlignment.Left
            rtb.SelectionLength = 0

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Appends one "description = value" line in Courier New with the given colour, size, style and
    ''' alignment, then formats only the appended span.
    ''' </summary>
    Public Sub RTB_Norm_Line_Units(ByRef RTB As RichTextBox, text_color As System.Drawing.Color, Desc As String, Val As Object, Unit_Sys As clsUnit, Units As String,
                          Optional FontStyle As FontStyle = FontStyle.Regular, Optional FontSize As Single = 12, Optional Alignment As HorizontalAlignment = HorizontalAlignment.Left)

        Try
            Dim i As Integer
            If RTB.Text <> "" Then i = RTB.TextLength Else i = 0

            Dim newstr As String = Unit_Sys.SendStrToForm(Val, Units, True, False)
            ' The description is padded to 75 characters, so the "=" signs line up in the
            ' fixed-pitch font. The line ends with vbCr alone, not vbCrLf.
            Desc = LeftPad & Desc.PadRight(75) & "= " & newstr & vbCr

            RTB.AppendText(Desc)

            Dim j As Integer = RTB.TextLength
            RTB.Select(i, j - i)
            RTB.SelectionColor = text_color
            ' Courier New is fixed-pitch, which is what makes the space padding produce aligned
            ' columns.
            RTB.SelectionFont = New Font("Courier New", FontSize, FontStyle)
            RTB.SelectionAlignment = Alignment
            RTB.SelectionLength = 0

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Same as the overload above but always uses ColorNorm for the text.
    ''' </summary>
    Sub RTB_Norm_Line_Units(ByRef RTB As RichTextBox, Desc As String, Val As Object, Unit_Sys As clsUnit, Units As String,
                            Optional FontStyle As FontStyle = FontStyle.Regular, Optional FontSize As Single = 12, Optional Alignment As HorizontalAlignment = HorizontalAlignment.Left)

        RTB_Norm_Line_Units(RTB, ColorNorm, Desc, Val, Unit_Sys, Units, FontStyle, FontSize, Alignment)

    End Sub

    ''' <summary>
    ''' Writes two description/value pairs on one line. Each value is forced to exactly 30
    ''' characters, but the descriptions are not padded, so callers must supply labels of matching
    ''' width.
    ''' </summary>
    Public Sub RTB_Norm_Cols2(ByRef box As RichTextBox, color As System.Drawing.Color, FontStyle As FontStyle, FontSize As Single, Alignment As String, Desc As String, Val As String, Desc2 As String, Val2 As String)

        Try

            Dim j As Integer = box.TextLength
            Dim colwidth As Integer

            colwidth = 30

            ' Nothing values become a single space, which the step below then pads to 30
            ' characters.
            If Val = Nothing Then Val = " "
            If Val2 = Nothing Then Val2 = " "


            ' Longer values are cut to their first 30 characters; shorter ones are filled with
            ' spaces, so "12.5" becomes "12.5" followed by 26 spaces.
            If Val.Length > colwidth Then
                Val = Mid(Val, 1, colwidth)
            Else
                Val = Val & Space(colwidth - Val.Length)

            End If


            If Val2.Length > colwidth Then
                Val2 = Mid(Val2, 1, colwidth)
            Else
                Val2 = Val2 & Space(colwidth - Val2.Length)
            End If


            Desc = Desc & Val & "  " & Desc2 & Val2 & vbCr & vbLf

            box.AppendText(Desc)

            Dim z As Integer = box.TextLength

            box.Select(j, z - j)

            box.SelectionColor = color

            box.SelectionFont = New Font("Courier New", FontSize, FontStyle)

            ' CType converts the string through its integer value, so Alignment must be numeric
            ' text such as "0" for Left, "1" for Right or "2" for Center.
            box.SelectionAlignment = CType(Alignment, HorizontalAlignment)

            box.SelectionLength = 0

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Copies all of richtextbox2's formatted content, as RTF, onto the end of richtextbox1 and
    ''' returns richtextbox1 itself. When richtextbox2 is Nothing, richtextbox1 is returned
    ''' unchanged.
    ''' </summary>
    Public Function RTBAppend(ByRef richtextbox1 As RichTextBox, ByRef richtextbox2 As RichTextBox, Optional LeftSpaces As Integer = 0) As RichTextBox

        Try
            ' Append the second rich text box to the end of the first one
            If richtextbox2 Is Nothing Then Return richtextbox1

            richtextbox1.SelectionStart = richtextbox1.Text.Length
            richtextbox1.SelectionLength = 0
            richtextbox2.SelectAll()
            If LeftSpaces > 0 Then
                richtextbox2.SelectAll()
                ' SelectionIndent is in pixels, so LeftSpaces = 3 gives 24. Setting the hanging
                ' indent too keeps wrapped lines at the same indent.
                richtextbox2.SelectionIndent = LeftSpaces * 8
                richtextbox2.SelectionHangingIndent = LeftSpaces * 8
            End If

            ' Assigning SelectedRtf at the collapsed caret at the end of richtextbox1 inserts the
            ' content with its fonts and colours rather than as plain text.
            richtextbox1.SelectedRtf = richtextbox2.SelectedRtf
            ' The source box is disposed here, so callers must not use richtextbox2 after this
            ' call.
            richtextbox2.Dispose()
            Return richtextbox1
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Working fields for FmtStr. They live at module level, so every call overwrites them and they
    ''' keep their last values between calls.
    ''' </summary>
    Dim w As String
    Dim i As Integer
    Dim StrLen As Integer
    Dim ns As String
    Dim z As String
    Dim NumFmt As String


    ''' <summary>
    ''' Returns Number right-aligned in a field of bef + aft + 1 characters (bef when aft = 0). When
    ''' either count exceeds 7, scientific notation is used instead.
    ''' </summary>
    Public Function FmtStr(Number As Single, bef As Single, aft As Single) As String


        Try

            w = Nothing

            ' Builds the mask: bef - 1 "#" characters, then "0" or "0.", then aft zeros, so bef =
            ' 4 and aft = 2 give "###0.00".
            For i = 1 To bef - 1

                w = w & "#" 'If aft = 0 Then Number returns like an integer

            Next


            If aft > 0 Then

                w = w & "0."

            Else

                w = w & "0"

            End If


            If aft > 0 Then

                For i = 1 To aft

                    w = w & "0"

                Next

            End If


            ' For zero, the width is taken as the leading digit plus any point and decimals, and
            ' Format is not called.
            If Number = 0 Then

                ' For aft = 2 this gives 4, the length of "0.00".
                StrLen = If(aft > 0, aft + 2, aft + 1)

            Else

                ' For a negative number the formatted text includes the minus sign, so StrLen
                ' counts it: -12.5 with "###0.00" gives "-12.50", length 6.
                ns = Format(Number, w)

                StrLen = Len(ns)

            End If


            ' z is the tail of the mask as long as the formatted number: 12.5 gives "12.50"
            ' (length 5), so z = "#0.00".
            z = Microsoft.VisualBasic.Right(w, StrLen)


            ' In the scientific masks, "E-" shows the exponent sign only when it is negative,
            ' while "E+" always shows it.
            If aft > 7 Or bef > 7 Then

                If aft > 7 Then

                    NumFmt = "0.0#E-##"

                Else

                    NumFmt = "0.0#E+##"

                End If
                ' Negative numbers are later formatted by their absolute value, so the sign comes
                ' from this literal "-".
                If Number < 0 Then NumFmt = "-" & NumFmt

            Else

                If aft > 0 Then


                    If Number >= 0 Then

                        ' For 12.5 with bef = 4 and aft = 2, the padding is 4 + 2 + 1 - 5 = 2, so
                        ' NumFmt = "  #0.00" and the result is "  12.50", seven characters wide.
                        If bef + aft + 1 - StrLen >= 0 Then

                            NumFmt = Space(CInt(bef + aft + 1 - StrLen)) & z

                        Else

                            ' When the number is wider than the field, a fixed one-decimal mask is
                            ' used and the width is not kept.
                            NumFmt = "#######.#"

                        End If

                    Else


                        ' For -12.5 the padding is 7 - 6 = 1, giving " -##0.00" and " -12.50".
                        ' When the number overflows, bef is raised so the padding becomes zero
                        ' instead of negative.
                        If bef + aft + 1 - StrLen < 0 Then

                            bef = StrLen - aft - 1

                        End If


                        NumFmt = Space(CInt(bef + aft + 1 - StrLen)) & "-" & z

                    End If

                Else
                    If Number >= 0 Then


                        ' With aft = 0 the field is bef wide: 25 with bef = 4 gives z = "#0" and
                        ' NumFmt = "  #0", so the result is "  25".
                        If bef - StrLen < 0 Then

                            bef = StrLen

                        End If


                        NumFmt = Space(CInt(bef - StrLen)) & z

                    Else


                        ' For -25 with bef = 4: StrLen is 3 and z is "##0", so NumFmt is " -##0"
                        ' and the result is " -25".
                        If StrLen > bef Then StrLen = CInt(bef)


                        NumFmt = Space(CInt(bef - StrLen)) & "-" & z

                    End If

                End If
            End If

            ' Negatives are formatted through Abs because their masks already carry a literal "-";
            ' formatting the signed value would print the sign twice.
            If Number >= 0 Then

                Return Format(Number, NumFmt)

            Else

                Return Format(System.Math.Abs(Number), NumFmt)

            End If


        Catch ex As Exception
            Throw ex

        End Try


    End Function

    ''' <summary>
    ''' Writes Desc followed by the Wt and COG values, converted with Unit_Wt and Unit_Elev, in
    ''' parentheses in ColorHdr, through RTB_Norm_Line.
    ''' </summary>
    Public Sub RTB_Wt_COG(ByRef rtb As RichTextBox, Desc As String, Wt As Double, COG As Double, Units As String)

        Try

            Dim str1 = Unit_Wt.SendStrToForm(Wt, Units, True, False)
            Dim str2 = Unit_Elev.SendStrToForm(COG, Units, True, False)

            RTB_Norm_Line(rtb, 0, Desc & " (Wt = " & str1 & ", El COG = " & str2 & ")", FontNorm, ColorHdr, FontStyle.Regular)

        Catch ex As Exception
            Throw ex

        End Try


    End Sub


    ''' <summary>
    ''' Writes one result line from a clsOutput. For unity and difference types the unit text is
    ''' replaced by a green PASS or a red FAIL verdict; every other type shows its units in black.
    ''' </summary>
    Public Sub PrintOutput(rtb As RichTextBox, Out As clsOutput, units As String)

        Try

            Dim Desc As String
            Dim Unit As String
            Dim textcolor As Color
            Dim ValStr As String = Out.GetValueFormat(units)

            If Out.UnitType.Equals(Unit_Unity) Then
                ' Val reads only the leading numeric part of the formatted string, so "0.85" is a
                ' PASS and "1.02" is a FAIL. Unlike RTB_Param_Desc_Units, a negative unity value
                ' also fails here. Text with no leading number reads as 0 and passes.
                If Val(ValStr) <= 1 And Val(ValStr) >= 0 Then
                    textcolor = Color.Green
                    Unit = "PASS"
                Else
                    textcolor = Color.Red
                    Unit = "FAIL"
                End If
            ElseIf Out.UnitType.Equals(Unit_Difference) Then
                ' For difference types any value of 0 or more passes, so -0.1 fails.
                If Val(ValStr) >= 0 Then
                    textcolor = Color.Green
                    Unit = "PASS"
                Else
                    textcolor = Color.Red
                    Unit = "FAIL"
                End If
            Else
                Unit = Out.GetUnits(units)
                textcolor = Color.Black
            End If

            ' The parameter is padded to 10 and the description to 62, so the " = " signs and
            ' values line up in Font_Normal.
            Desc = Space(4) & Out.Parameter.PadRight(10) & ": " & Out.Description.PadRight(62) & " = " & ValStr & " " & Unit & vbCrLf

            With rtb

                Dim iStart As Integer = .TextLength
                .AppendText(Desc)

                Dim iEnd As Integer = .TextLength

                .Select(iStart, iEnd - iStart)
                .SelectionColor = textcolor
                .SelectionFont = New Font(Font_Normal.Name, Font_Normal.Size, Font_Normal.Style)
                .SelectionAlignment = HorizontalAlignment.Left
                .SelectionLength = 0

            End With

        Catch ex As Exception
            Throw ex
        End Try


    End Sub

End Module
