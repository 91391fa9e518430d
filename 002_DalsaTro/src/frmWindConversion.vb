' Converts a wind speed measured under one design standard's gust duration and recurrence to
' another standard's, and shows the result live on a form. Setup_Standards fills a collection and
' both combo boxes in the same order. Update_Form copies the chosen standards' gust and recurrence
' values into the text boxes and locks or unlocks inputs by mode. Convert reads every box and asks
' the source object for the converted speed. The shared Convert_Values flag gates Convert, so text
' written by the code itself does not start conversions halfway through an update.
Imports RallaVik.Valretro_WindConversion
Imports RallaVik.Valretro_Version


Public Class frmWindConversion

    ''' <summary>
    ''' Source and target standards; Load and Update_Form replace these instances with entries taken
    ''' from Wind_Col.
    ''' </summary>
    Public Wind_From As New clsWindConversion
    Public Wind_To As New clsWindConversion
    ''' <summary>
    ''' Gate checked by Convert: while False, TextChanged events raised by code filling the boxes do
    ''' nothing.
    ''' </summary>
    Public Convert_Values As Boolean = False
    Public Wind_Col As New clsWindConversion_Collection

    Friend Ver As New clsVersion

    Private Sub frmWindConvert_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Fixing the culture makes Format and ToString write '.' as the decimal separator,
            ' matching Val and the key filters.
            Application.CurrentCulture = New System.Globalization.CultureInfo("EN-US")

            Ver.SetVer(1, 0, 0, 1, DateSerial(2019, 4, 7))

            Me.Text = "ValretroWind Conversion v" & Ver.VerNum.ToString
            lblVersion.Text = "Version " & Ver.VerNum().ToString

            Convert_Values = False
            Setup_Standards()

            rdStandards.Checked = True

            ' Index 4 is the fifth and index 7 the eighth entry added by Setup_Standards, the
            ' default pair.
            Wind_From = Wind_Col.Item(4)
            Wind_To = Wind_Col.Item(7)

            ' Changing the selection raises SelectedIndexChanged, so Update_Form runs here and
            ' leaves Convert_Values True; cmbTo has no text yet, so that first call matches only
            ' Wind_From.
            cmbFrom.SelectedItem = Wind_From.Description
            cmbTo.SelectedItem = Wind_To.Description

            ' Str puts a leading space before positive numbers, e.g. ' 100'; Val ignores it when
            ' the box is read back.
            txtOrigSpeed.Text = Str(100)
            txtOrigGust.Text = Str(Wind_From.Gust_Sec)
            txtOrigRec.Text = Str(Wind_From.Recurrence)

            txtNewGust.Text = Str(Wind_To.Gust_Sec)

            ' With the flag on, the next assignment fires txtNewRec_TextChanged and so produces a
            ' conversion.
            Convert_Values = True
            txtNewRec.Text = Wind_To.Recurrence.ToString
        Catch ex As Exception

        End Try

    End Sub


    Private Sub btnPrintForm_Click(sender As Object, e As EventArgs) Handles btnPrintForm.Click
        Dim dlgPageSetupDialog1 As New PageSetupDialog
        Try

            dlgPageSetupDialog1.PrinterSettings = New System.Drawing.Printing.PrinterSettings
            dlgPageSetupDialog1.PageSettings = New System.Drawing.Printing.PageSettings

            If dlgPageSetupDialog1.ShowDialog = DialogResult.OK Then
                'Apply selected page settings from the dialog to the PrintDocument ( as well as the printer
                If dlgPageSetupDialog1.PrinterSettings.IsValid Then
                    PrintForm1.PrinterSettings = dlgPageSetupDialog1.PrinterSettings
                    ' The margins are copied field by field into the default page settings of the
                    ' printer settings just taken from the dialog.
                    PrintForm1.PrinterSettings.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(dlgPageSetupDialog1.PageSettings.Margins.Left, dlgPageSetupDialog1.PageSettings.Margins.Right, dlgPageSetupDialog1.PageSettings.Margins.Top, dlgPageSetupDialog1.PageSettings.Margins.Bottom)

                End If
            End If

            ' Printing happens whether or not the dialog was accepted; on cancel PrintForm1 keeps
            ' its earlier settings.
            PrintForm1.Print()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try


    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Dispose()
    End Sub

    Private Sub Convert()
        ' Saved before Try so Finally can restore them on every exit, including the early Exit
        ' Sub.
        Dim Old_Velocity As Double = Wind_From.Velocity
        Dim Old_Gust As Double = Wind_From.Gust_Sec
        Dim Old_Rec As Double = Wind_From.Recurrence
        Try

            Dim Gust As Double
            Dim Rec As Double

            If Convert_Values = False Then Exit Sub

            ' Val reads the leading number and gives 0 for empty text; e.g. '12.5.3' reads as
            ' 12.5.
            Gust = Val(txtNewGust.Text)
            Rec = Val(txtNewRec.Text)
            ' The source object's values are overwritten only for the call below, which computes
            ' from them.
            Wind_From.Velocity = Val(txtOrigSpeed.Text)
            Wind_From.Gust_Sec = Val(txtOrigGust.Text)
            Wind_From.Recurrence = Val(txtOrigRec.Text)

            ' Format '#.##' rounds to two decimals, e.g. 123.456 shows as '123.46'.
            txtNewSpeed.Text = Format(Wind_From.Convert_Wind_Speed(Gust, Rec, "ENGLISH", Nothing), "#.##")
        Catch ex As Exception
            ' Errors reach the TextChanged handlers, which discard them, so txtNewSpeed then keeps
            ' its last value.
            Throw ex
        Finally
            ' The standard in the collection keeps its own values after the conversion.
            Wind_From.Velocity = Old_Velocity
            Wind_From.Gust_Sec = Old_Gust
            Wind_From.Recurrence = Old_Rec
        End Try

    End Sub

    Private Sub txtOrigSpeed_TextChanged(sender As Object, e As EventArgs) Handles txtOrigSpeed.TextChanged
        Try
            If Convert_Values Then Convert()

        Catch ex As Exception
        End Try

    End Sub

    Private Sub txtOrigGust_TextChanged(sender As Object, e As EventArgs) Handles txtOrigGust.TextChanged
        Try
            ' Convert itself returns early while Convert_Values is False.
            Convert()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub txtOrigRec_TextChanged(sender As Object, e As EventArgs) Handles txtOrigRec.TextChanged
        Try
            Convert()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub txtNewGust_TextChanged(sender As Object, e As EventArgs) Handles txtNewGust.TextChanged
        Try
            Convert()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub txtNewRec_TextChanged(sender As Object, e As EventArgs) Handles txtNewRec.TextChanged
        Try
            Convert()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Setup_Standards()
        ' Clearing first keeps a repeat call from duplicating entries.
        Wind_Col.Clear()

        Wind_Col.Add("ASCE 7-93", 1, 50, 50, True)
        Wind_Col.Add("ASCE 7-95", 1, 3, 50, True)
        Wind_Col.Add("ASCE 7-98", 1, 3, 50, True)
        Wind_Col.Add("ASCE 7-02", 1, 3, 50, True)
        Wind_Col.Add("ASCE 7-05 (All Categories)", 1, 3, 50, True)
        Wind_Col.Add("ASCE 7-10 (Category I)", 1, 3, 300, False)
        Wind_Col.Add("ASCE 7-10 (Category II)", 1, 3, 700, False)
        Wind_Col.Add("ASCE 7-10 (Category III & IV)", 1, 3, 1700, False)

        Wind_Col.Add("ASCE 7-16 (Category I)", 1, 3, 300, False)
        Wind_Col.Add("ASCE 7-16 (Category II)", 1, 3, 700, False)
        Wind_Col.Add("ASCE 7-16 (Category III)", 1, 3, 1700, False)
        Wind_Col.Add("ASCE 7-16 (Category IV)", 1, 3, 3000, False)

        Wind_Col.Add("BS CP 3 Ch 5", 1, 3, 50, False)
        Wind_Col.Add("BS 6399 Pt 2 1997", 1, 3600, 50, False)
        Wind_Col.Add("CICIND 1999", 1, 600, 50, False)
        Wind_Col.Add("CICIND 2010", 1, 600, 50, False)
        Wind_Col.Add("NBCC 2010", 1, 3600, 50, False)
        Wind_Col.Add("NBCC 2015", 1, 3600, 50, False)


        cmbFrom.Items.Clear()
        cmbTo.Items.Clear()


        ' Both combos get the descriptions in collection order, so a combo index equals the
        ' collection index for all 18 entries added above.
        For I = 0 To Wind_Col.Count - 1
            cmbFrom.Items.Add(Wind_Col.Item(I).Description)
            cmbTo.Items.Add(Wind_Col.Item(I).Description)
        Next

    End Sub

    Public Sub Update_Form()
        ' Turned off while the boxes are refilled, so each Text assignment below does not run
        ' Convert.
        Convert_Values = False
        For I = 0 To Wind_Col.Count - 1

            ' Matching is by description text; when a combo's text matches nothing, the previous
            ' Wind_From or Wind_To stays.
            If cmbFrom.Text = Wind_Col.Item(I).Description Then
                Wind_From = Wind_Col.Item(I)
                txtOrigGust.Text = Str(Wind_From.Gust_Sec)
                txtOrigRec.Text = Str(Wind_From.Recurrence)
            End If
            If cmbTo.Text = Wind_Col.Item(I).Description Then
                Wind_To = Wind_Col.Item(I)
                txtNewGust.Text = Str(Wind_To.Gust_Sec)
                txtNewRec.Text = Str(Wind_To.Recurrence)
            End If
        Next

        txtOrigSpeed.Enabled = True
        txtNewSpeed.Enabled = False
        ' Standards mode takes values only from the combos; custom mode freezes the combos and
        ' lets the user type gust and recurrence, starting from the last selected standards.
        If rdStandards.Checked Then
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

        Convert_Values = True

        ' A single conversion runs once all boxes hold consistent values.
        If Convert_Values = True Then Convert()

    End Sub

    Private Sub cmbFrom_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFrom.SelectedIndexChanged
        Update_Form()
    End Sub

    Private Sub cmbTo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTo.SelectedIndexChanged
        Update_Form()
    End Sub

    ''' <summary>
    ''' Switching between the two radio buttons raises CheckedChanged on both, so Update_Form runs
    ''' twice.
    ''' </summary>
    Private Sub rdStandards_CheckedChanged(sender As Object, e As EventArgs) Handles rdStandards.CheckedChanged
        Update_Form()
    End Sub

    Private Sub rdCustom_CheckedChanged(sender As Object, e As EventArgs) Handles rdCustom.CheckedChanged
        Update_Form()
    End Sub

    Private Sub txtOrigSpeed_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtOrigSpeed.KeyPress
        ' Only digits, backspace and '.' get through; a minus sign or letter is dropped, and
        ' repeated dots pass, with Val stopping at the second.
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = Chr(8) And Not CStr(e.KeyChar) = "." Then
            e.Handled = True
            Exit Sub
        End If

    End Sub

    Private Sub txtNewSpeed_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNewSpeed.KeyPress
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = Chr(8) And Not CStr(e.KeyChar) = "." Then
            e.Handled = True
            Exit Sub
        End If

    End Sub

    Private Sub txtOrigGust_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtOrigGust.KeyPress
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = Chr(8) And Not CStr(e.KeyChar) = "." Then
            e.Handled = True
            Exit Sub
        End If

    End Sub

    Private Sub txtOrigRec_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtOrigRec.KeyPress
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = Chr(8) And Not CStr(e.KeyChar) = "." Then
            e.Handled = True
            Exit Sub
        End If

    End Sub

    Private Sub txtNewGust_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNewGust.KeyPress
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = Chr(8) And Not CStr(e.KeyChar) = "." Then
            e.Handled = True
            Exit Sub
        End If

    End Sub

    Private Sub txtNewRec_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNewRec.KeyPress
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = Chr(8) And Not CStr(e.KeyChar) = "." Then
            e.Handled = True
            Exit Sub
        End If

    End Sub

    Private Sub Picture2_Click(sender As Object, e As EventArgs) Handles Picture2.Click
        ' The shell opens the address with the default browser.
        System.Diagnostics.Process.Start("https://www.mecaenterprises.com/")

    End Sub

    Private Sub LLWebsite_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LLWebsite.LinkClicked
        System.Diagnostics.Process.Start("https://www.mecaenterprises.com/")

    End Sub

    Private Sub LLEmail_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LLEmail.LinkClicked
        OpenEmail("support@mecaenterprises.com", "Support", "")
    End Sub
    ''' <summary>
    ''' Builds a mailto link and hands it to the shell; returns False when starting it throws.
    ''' </summary>
    Public Function OpenEmail(ByVal EmailAddress As String,
        Optional ByVal Subject As String = "",
        Optional ByVal Body As String = "") As Boolean

        Dim retval As Boolean = True
        Dim link As String = EmailAddress

        ' The prefix test ignores case, so an address already starting with 'MailTo:' is not
        ' prefixed again.
        If LCase(Microsoft.VisualBasic.Left(link, 7)) <> "mailto:" Then
            link = "mailto:" & link
        End If

        If Subject <> "" Then
            link &= "?subject=" & Subject
        End If

        If Body <> "" Then
            ' The first query parameter takes '?' and later ones '&': subject 'Support' with body
            ' 'Hi' gives 'mailto:x?subject=Support&body=Hi'.
            link &= IIf(Subject = "", "?", "&")
            link &= "body=" & Body
        End If
        Try
            System.Diagnostics.Process.Start(link)
        Catch
            retval = False
        End Try

        Return retval

    End Function

End Class
