' Converts a wind speed given for one gust duration and recurrence interval into the equivalent
' speed for another, as a Windows Forms dialog. Setup_Standards fills a shared collection of
' preset wind definitions and both combo boxes. Update_Form copies the chosen presets into the
' text boxes and enables either the presets or the custom fields. Each text change in the five
' input boxes then leads to Convert, which writes the result to txtNewSpeed. The Convert_Values
' flag keeps Convert from running while several boxes are being filled at once, so it must be
' False before bulk updates and True after them. The remaining handlers print the form and open a
' web page or the mail client.
Imports System
Imports System.Globalization
Imports System.Math
Imports RallaVik.ValretroHelp
Imports RallaVik.ValretroMath
Imports RallaVik.ValretroOutput
Imports RallaVik.Valretro_WindConversion
Imports RallaVik.Valretro_Version

Public Class Conversion
    ''' <summary>
    ''' Origin definition; it is replaced at load and by Update_Form with a reference to an entry of
    ''' Wind_Col, so it is no longer a separate object.
    ''' </summary>
    Public Wind_From As New clsWindConversion
    ''' <summary>
    ''' Target definition; it supplies only the goal gust and recurrence shown in the right-hand
    ''' boxes.
    ''' </summary>
    Public Wind_To As New clsWindConversion
    ''' <summary>
    ''' Guard read by Convert and the speed box handler. While False, TextChanged events raised by
    ''' code that fills the boxes do nothing.
    ''' </summary>
    Public Convert_Values As Boolean = False
    ''' <summary>
    ''' Preset list. Its order matches the combo box items, so an index into one is an index into
    ''' the other.
    ''' </summary>
    Public Wind_Col As New clsWindConversion_Collection
    Friend Ver As New clsVersion

    Private Sub Conversion_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            'Set Culture
            System.Windows.Forms.Application.CurrentCulture = New System.Globalization.CultureInfo("EN-US")

            'Set version
            Call Ver.SetVer(1, 0, 0, 2, DateSerial(2020, 5, 21))

            'Set Caption
            Me.Text = "ValretroWind Conversion Tool v" & Ver.VerNum().ToString


            'Set inital value
            Convert_Values = False

            Setup_Standards()

            rdStandards.Checked = True

            ' Index 4 is the fifth preset added in Setup_Standards (3 seconds, 50 recurrence).
            ' Index 7 is the eighth (3 seconds, 1700 recurrence).
            Wind_From = Wind_Col.Item(4)
            Wind_To = Wind_Col.Item(7)

            cmbFrom.SelectedItem = Wind_From.Description
            cmbTo.SelectedItem = Wind_To.Description

            ' Str puts a leading space before positive numbers, giving " 100"; Val skips the space
            ' when the box is read back.
            txtOrigSpeed.Text = Str(100)
            txtOrigGust.Text = Str(Wind_From.Gust_Sec)
            txtOrigRec.Text = Str(Wind_From.Recurrence)
            txtNewGust.Text = Str(Wind_To.Gust_Sec)

            ' Turned on before the last box is set, so that assignment's TextChanged runs the
            ' first conversion and fills txtNewSpeed.
            Convert_Values = True

            txtNewRec.Text = Wind_To.Recurrence.ToString


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub btnPrintForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintForm.Click
        Dim PageSetup As New PageSetupDialog

        Try
            'Ask them which printer to use
            PageSetup.PrinterSettings = New System.Drawing.Printing.PrinterSettings
            PageSetup.PageSettings = New System.Drawing.Printing.PageSettings

            ' Printer and margins are copied only when the dialog is confirmed and the printer is
            ' valid. Otherwise PrintForm1 prints with the settings it already has.
            If PageSetup.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If PageSetup.PrinterSettings.IsValid Then
                    PrintForm1.PrinterSettings = PageSetup.PrinterSettings

                    ' Builds a new Margins object from the four values chosen in the dialog.
                    PrintForm1.PrinterSettings.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(PageSetup.PageSettings.Margins.Left, PageSetup.PageSettings.Margins.Right, PageSetup.PageSettings.Margins.Top, PageSetup.PageSettings.Margins.Bottom)
                End If

            End If
            PrintForm1.Print()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the goal gust and recurrence from the right-hand boxes. It loads the left-hand speed,
    ''' gust and recurrence into Wind_From for the call and then puts the preset values back.
    ''' </summary>
    Private Sub Convert()
        ' Wind_From is an entry of Wind_Col, so its stored values are put back after the conversion.
        Dim Std_Velocity As Double = Wind_From.Velocity
        Dim Std_Gust As Double = Wind_From.Gust_Sec
        Dim Std_Rec As Double = Wind_From.Recurrence
        Try
            ' The values saved above are still restored by Finally when this early exit is taken.
            If Convert_Values = False Then
                Exit Sub
            End If

            Dim New_Wind_Gust As Double
            Dim New_Wind_Rec As Double

            ' Val reads digits up to the first character it cannot use, so "1.2.3" gives 1.2 and
            ' an empty box gives 0.
            New_Wind_Gust = Val(txtNewGust.Text)
            New_Wind_Rec = Val(txtNewRec.Text)

            Wind_From.Velocity = Val(txtOrigSpeed.Text)
            Wind_From.Gust_Sec = Val(txtOrigGust.Text)
            Wind_From.Recurrence = Val(txtOrigRec.Text)

            ' English units and no output collection. "#.##" keeps at most two decimals, so
            ' 123.456 shows as "123.46" and 0.5 as ".5".
            txtNewSpeed.Text = Format(Wind_From.Convert_Wind_Speed(Goal_Gust_Sec:=New_Wind_Gust, Goal_Recurrence:=New_Wind_Rec, Unit_Selection:="ENGLISH", Output_Col:=Nothing), "#.##")

        Catch ex As Exception
            ' The exception is passed up to the TextChanged handler, which discards it, so on
            ' failure txtNewSpeed keeps its last text.
            Throw ex
        Finally
            Wind_From.Velocity = Std_Velocity
            Wind_From.Gust_Sec = Std_Gust
            Wind_From.Recurrence = Std_Rec
        End Try

    End Sub

    Private Sub txtOrigSpeed_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrigSpeed.TextChanged
        Try
            ' Checks the flag here as well as inside Convert, which returns early while it is
            ' False.
            If Convert_Values Then
                Convert()
            End If

        Catch

        End Try
    End Sub

    Private Sub txtOrigGust_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrigGust.TextChanged
        Try
            Call Convert()

        Catch

        End Try
    End Sub

    Private Sub txtOrigRec_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrigRec.TextChanged
        Try
            Call Convert()

        Catch

        End Try
    End Sub

    Private Sub txtNewGust_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNewGust.TextChanged
        Try
            Call Convert()

        Catch
        End Try
    End Sub

    Private Sub txtNewRec_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNewRec.TextChanged
        Try
            Call Convert()

        Catch
        End Try

    End Sub

#Region "Conversion Form"

    ''' <summary>
    ''' Every entry has velocity 1, so each preset carries only a gust seconds value and a
    ''' recurrence value. Only the first five are added with passedstandard True.
    ''' </summary>
    Private Sub Setup_Standards()
        'Setup Standards data
        Wind_Col.Clear()

        Wind_Col.Add(passedDescription:="ASCE 7-93", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(50), passedRecurrence:=CDbl(50), passedstandard:=True)

        Wind_Col.Add(passedDescription:="ASCE 7-95", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3), passedRecurrence:=CDbl(50), passedstandard:=True)

        Wind_Col.Add(passedDescription:="ASCE 7-98", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3), passedRecurrence:=CDbl(50), passedstandard:=True)

        Wind_Col.Add(passedDescription:="ASCE 7-02", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3), passedRecurrence:=CDbl(50), passedstandard:=True)

        Wind_Col.Add(passedDescription:="ASCE 7-05 (All Categories)", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3), passedRecurrence:=CDbl(50), passedstandard:=True)

        Wind_Col.Add(passedDescription:="ASCE 7-10 (Category I)", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3), passedRecurrence:=CDbl(300), passedstandard:=False)

        Wind_Col.Add(passedDescription:="ASCE 7-10 (Category II)", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3), passedRecurrence:=CDbl(700), passedstandard:=False)

        Wind_Col.Add(passedDescription:="ASCE 7-10 (Category III & IV)", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3), passedRecurrence:=CDbl(1700), passedstandard:=False)

        Wind_Col.Add(passedDescription:="ASCE 7-16 (Category I)", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3), passedRecurrence:=CDbl(300), passedstandard:=False)

        Wind_Col.Add(passedDescription:="ASCE 7-16 (Category II)", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3), passedRecurrence:=CDbl(700), passedstandard:=False)

        Wind_Col.Add(passedDescription:="ASCE 7-16 (Category III)", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3), passedRecurrence:=CDbl(1700), passedstandard:=False)

        Wind_Col.Add(passedDescription:="ASCE 7-16 (Category IV)", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3), passedRecurrence:=CDbl(3000), passedstandard:=False)

        Wind_Col.Add(passedDescription:="BS CP 3 Ch 5", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3), passedRecurrence:=CDbl(50), passedstandard:=False)

        Wind_Col.Add(passedDescription:="BS 6399 Pt 2 1997", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3600), passedRecurrence:=CDbl(50), passedstandard:=False)

        Wind_Col.Add(passedDescription:="CICIND 1999", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(600), passedRecurrence:=CDbl(50), passedstandard:=False)

        Wind_Col.Add(passedDescription:="CICIND 2010", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(600), passedRecurrence:=CDbl(50), passedstandard:=False)

        Wind_Col.Add(passedDescription:="NBCC 2010", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3600), passedRecurrence:=CDbl(50), passedstandard:=False)

        Wind_Col.Add(passedDescription:="NBCC 2015", passedVelocity:=CDbl(1), passedGust_Sec:=CDbl(3600), passedRecurrence:=CDbl(50), passedstandard:=False)

        'Set the names
        cmbFrom.Items.Clear()
        cmbTo.Items.Clear()

        ' Adds each description to both lists in collection order, so the two combo boxes have
        ' matching indices.
        For cnt = 0 To Wind_Col.Count - 1
            cmbFrom.Items.Add(Wind_Col.Item(cnt).Description)
            cmbTo.Items.Add(Wind_Col.Item(cnt).Description)
        Next cnt

    End Sub

    ''' <summary>
    ''' Called whenever a combo selection or the mode radio buttons change. It resets both
    ''' definitions from the combo texts, sets which controls can be edited, then converts once.
    ''' </summary>
    Sub Update_Form()

        'Set that it should not be converting values
        Convert_Values = False

        For cnt = 0 To Wind_Col.Count - 1
            ' A description that matches nothing, such as empty combo text, leaves that side's
            ' definition and boxes unchanged. Both sides may match the same preset.
            If cmbFrom.Text = Wind_Col.Item(cnt).Description Then
                Wind_From = Wind_Col.Item(cnt)

                txtOrigGust.Text = Str(Wind_From.Gust_Sec)
                txtOrigRec.Text = Str(Wind_From.Recurrence)
            End If

            If cmbTo.Text = Wind_Col.Item(cnt).Description Then
                Wind_To = Wind_Col.Item(cnt)

                txtNewGust.Text = Str(Wind_To.Gust_Sec)
                txtNewRec.Text = Str(Wind_To.Recurrence)

            End If
        Next cnt

        txtOrigSpeed.Enabled = True
        txtNewSpeed.Enabled = False

        ' Standards mode locks the gust and recurrence boxes to the chosen presets. Custom mode
        ' unlocks them and freezes the combo boxes, so the last preset values stay as the starting
        ' point.
        If rdStandards.Checked = True Then
            txtOrigGust.Enabled = False
            txtOrigRec.Enabled = False
            txtNewGust.Enabled = False
            txtNewRec.Enabled = False

            cmbFrom.Enabled = True
            cmbTo.Enabled = True

        Else

            txtOrigGust.Enabled = True
            txtOrigRec.Enabled = True
            txtNewGust.Enabled = True
            txtNewRec.Enabled = True

            cmbFrom.Enabled = False
            cmbTo.Enabled = False
        End If

        'Set that it should be converting values
        Convert_Values = True


        ' The flag was set just above, so this call always runs. It also leaves Convert_Values
        ' True for later edits.
        If Convert_Values Then
            Convert()
        End If

    End Sub

    Private Sub cmbFrom_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFrom.SelectedIndexChanged
        Update_Form()
    End Sub

    Private Sub cmbTo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTo.SelectedIndexChanged
        Update_Form()
    End Sub

    Private Sub rdStandards_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdStandards.CheckedChanged
        Call Update_Form()
    End Sub

    Private Sub rdCustom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdCustom.CheckedChanged
        Call Update_Form()
    End Sub

    Private Sub txtOrigSpeed_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOrigSpeed.KeyPress
        ' Lets through digits, backspace (Chr 8) and "."; any other key is dropped. More than one
        ' "." can still be typed, and Val ignores what follows the second one.
        If Not (IsNumeric(e.KeyChar)) And Not (e.KeyChar = Chr(8)) And Not e.KeyChar = "." Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtNewSpeed_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNewSpeed.KeyPress
        If Not (IsNumeric(e.KeyChar)) And Not (e.KeyChar = Chr(8)) And Not e.KeyChar = "." Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtOrigGust_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOrigGust.KeyPress
        If Not (IsNumeric(e.KeyChar)) And Not (e.KeyChar = Chr(8)) And Not e.KeyChar = "." Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtOrigRec_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOrigRec.KeyPress
        If Not (IsNumeric(e.KeyChar)) And Not (e.KeyChar = Chr(8)) And Not e.KeyChar = "." Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtNewGust_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNewGust.KeyPress
        If Not (IsNumeric(e.KeyChar)) And Not (e.KeyChar = Chr(8)) And Not e.KeyChar = "." Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtNewRec_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNewRec.KeyPress
        If Not (IsNumeric(e.KeyChar)) And Not (e.KeyChar = Chr(8)) And Not e.KeyChar = "." Then
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Other Functions"


    ''' <summary>
    ''' Builds a mailto URI from address A, subject S and body B: "mailto:A?subject=S&amp;body=B".
    ''' Without a subject the body follows "?". Returns False if the address could not be opened.
    ''' </summary>
    Public Function OpenEmail(EmailAddress As String, Optional ByVal Subject As String = "", Optional Body As String = "") As Boolean
        Dim SendTo As String
        Dim NonErrBool As Boolean = True

        SendTo = EmailAddress

        ' The prefix check is case-insensitive, so an address that already starts with "MailTo:"
        ' is not prefixed again.
        If LCase(Strings.Left(SendTo, 7)) <> "mailto:" Then SendTo = "mailto:" & SendTo

        If Subject <> "" Then SendTo += "?subject=" & Subject

        If Body <> "" Then
            ' Subject and body are appended as given, without encoding.
            SendTo += IIf(Subject = "", "?", "&") & "body=" & Body
        End If

        'Opens default email client. If unsuccessful, skip
        Try
            OpenAddress(SendTo)
        Catch
            NonErrBool = False
        End Try

        Return NonErrBool

    End Function

    ' Hands the address to the desktop's handler: on Unix to xdg-open itself, since Mono's
    ' Process.Start does not pass a URL on to it.
    Private Sub OpenAddress(Address As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' The address is put in quotes so it reaches xdg-open as a single argument.
            ' UseShellExecute False starts xdg-open directly as a program.
            System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo("xdg-open", """" & Address & """") With {.UseShellExecute = False})
        Else
            ' Elsewhere the address string is passed to Process.Start on its own to open with its
            ' registered handler.
            System.Diagnostics.Process.Start(Address)
        End If
    End Sub

    ''' <summary>
    ''' The menu item and the picture box open the same web page.
    ''' </summary>
    Private Sub WebToolStrip_Click(sender As Object, e As EventArgs) Handles WebToolStrip.Click
        OpenAddress("https://www.windtools.example/")
    End Sub

    Private Sub EmailToolStrip_Click(sender As Object, e As EventArgs) Handles EmailToolStrip.Click
        ' Opens the mail client with only a subject. The Boolean result is not used.
        OpenEmail("support@windtools.example", "Support")
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        OpenAddress("https://www.windtools.example/")
    End Sub

#End Region
End Class
