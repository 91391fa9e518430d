Imports System.Reflection

''' <summary>
''' Each test drives the real window through Start.Main on the test thread, so it blocks until the
''' form closes. RunProgram's timer is what lets a job run inside that message loop.
''' </summary>
Public Class ConversionTests

    ' Starts the program as its Sub Main does, runs the job on its window once it shows, then
    ' clicks Close, which ends the program.
    Private Shared Sub RunProgram(job As Action(Of Conversion))
        ' Holds the job's exception so it can be thrown after Main returns. Catching it inside the
        ' handler lets the form still be closed.
        Dim failure As Exception = Nothing
        ' A Windows Forms timer ticks on the UI thread only once Application.Run is pumping
        ' messages, so the job runs after the form exists.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' Stopped first so the job runs once, even if it takes longer than
                               ' the interval.
                               t.Stop()
                               ' Single fails unless exactly one Conversion form is open.
                               Dim f = Application.OpenForms.OfType(Of Conversion).Single
                               Try
                                   job(f)
                               Catch ex As Exception
                                   failure = ex
                               End Try
                               ' Close is clicked even after a failure, because that is what makes
                               ' Main return; without it the test would never finish.
                               f.btnClose.PerformClick()
                           End Sub
        t.Start()
        Start.Main()
        ' The original exception becomes the inner exception, so its stack trace is kept.
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ' Types into a box as the keyboard does, one WM_CHAR message a key.
    Private Shared Sub Type(box As TextBox, keys As String)
        ' WndProc is protected, so it is reached through reflection. Passing the message through
        ' it runs the box's own key handling, including any KeyPress filtering, as real typing
        ' would.
        Dim wndProc = GetType(TextBox).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each c In keys
            ' The character code goes in wParam. Reading box.Handle creates the window handle if
            ' it does not exist yet.
            wndProc.Invoke(box, {Message.Create(box.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero)})
        Next
    End Sub

    ' Closes each other window that shows (a modal dialog would block the job) and lists them.
    Private Shared Function WatchWindows(main As Form, seen As List(Of Form)) As Timer
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               ' The main form and hidden windows are skipped. ToList copies the
                               ' list first, because closing a window changes
                               ' Application.OpenForms during the loop.
                               For Each w In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot main AndAlso o.Visible).ToList
                                   ' A window is recorded once, even if it is still open on a
                                   ' later tick.
                                   If Not seen.Contains(w) Then seen.Add(w)
                                   w.Close()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    <Fact>
    Public Sub Converts_between_standards_on_start_and_on_each_change()
        RunProgram(Sub(f)
                       Assert.Equal("ASCE 7-05 (All Categories)", f.cmbFrom.Text)
                       Assert.Equal("ASCE 7-10 (Category III & IV)", f.cmbTo.Text)
                       ' The result is already filled in on start, before any input.
                       Assert.Equal("135.27", f.txtNewSpeed.Text)
                       ' Changing the target standard recomputes the result with no button click.
                       f.cmbTo.SelectedItem = "ASCE 7-10 (Category II)"
                       Assert.Equal("126.4", f.txtNewSpeed.Text)
                       ' Cleared first because Type adds characters at the caret to whatever text
                       ' is there.
                       f.txtOrigSpeed.Clear()
                       Type(f.txtOrigSpeed, "90")
                       Assert.Equal("113.76", f.txtNewSpeed.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Converts_on_a_custom_basis_typed_by_hand()
        RunProgram(Sub(f)
                       ' Custom mode enables the gust box and disables the target standard list.
                       f.rdCustom.PerformClick()
                       Assert.True(f.txtNewGust.Enabled)
                       Assert.False(f.cmbTo.Enabled)
                       f.txtNewGust.Clear()
                       Type(f.txtNewGust, "3600")
                       f.txtNewRec.Clear()
                       Type(f.txtNewRec, "50")
                       Assert.Equal("66.17", f.txtNewSpeed.Text)
                       ' A basis typed by hand leaves the standard it started from as it was.
                       f.txtOrigGust.Clear()
                       Type(f.txtOrigGust, "60")
                       ' Going back to standards shows the starting gust text " 3" again, leading
                       ' space included, and the starting result, so the hand-typed 60 was not
                       ' kept.
                       f.rdStandards.PerformClick()
                       Assert.Equal(" 3", f.txtOrigGust.Text)
                       Assert.Equal("135.27", f.txtNewSpeed.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Boxes_take_only_digits_backspace_and_point()
        RunProgram(Sub(f)
                       f.txtOrigSpeed.Clear()
                       ' Letters, minus and comma are dropped, and the final backspace removes the
                       ' 7, which leaves 12.5.
                       Type(f.txtOrigSpeed, "1a2-,.57" & Chr(8))
                       Assert.Equal("12.5", f.txtOrigSpeed.Text)
                       Assert.Equal("16.91", f.txtNewSpeed.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Print_form_asks_for_the_page_setup_then_previews_the_form()
        RunProgram(Sub(f)
                       Dim seen As New List(Of Form)
                       ' Print opens modal dialogs, which run their own message loop, so the
                       ' watcher's ticks still close them. End Using disposes the timer and stops
                       ' the watching.
                       Using WatchWindows(f, seen)
                           f.btnPrintForm.PerformClick()
                       End Using
                       ' Windows are added to seen in the order they appeared, so Page Setup comes
                       ' before the preview.
                       Assert.Equal("Page Setup", seen(0).Text)
                       ' The preview's document, printed again as the preview prints it, gives one
                       ' page, and the form is drawn on it.
                       Dim preview = Assert.IsType(Of PrintPreviewDialog)(seen(1))
                       ' A PreviewPrintController renders pages to images instead of a printer, so
                       ' the page can be inspected.
                       Dim pages As New Printing.PreviewPrintController
                       preview.Document.PrintController = pages
                       preview.Document.Print()
                       Using page As New Bitmap(pages.GetPreviewPageInfo().Single.Image)
                           ' The page counts as drawn on if any pixel differs from the top-left
                           ' one; a blank page would be one colour throughout.
                           Assert.True(Enumerable.Range(0, page.Height).Any(Function(y) Enumerable.Range(0, page.Width).Any(Function(x) page.GetPixel(x, y) <> page.GetPixel(0, 0))))
                       End Using
                   End Sub)
    End Sub

    <Fact>
    Public Sub Website_and_email_links_go_to_xdg_open_and_the_program_keeps_running()
        Using xdgOpen As New RecordingXdgOpen
            RunProgram(Sub(f)
                           f.WebToolStrip.PerformClick()
                           ' Records are read by position, so the click order fixes the indexes:
                           ' website menu, picture box, then email.
                           Assert.Equal("https://www.windtools.example/", xdgOpen.Opened(1))
                           ' OnClick is protected; calling it raises the picture box's Click as a
                           ' mouse click would.
                           GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.PictureBox1, {EventArgs.Empty})
                           Assert.Equal("https://www.windtools.example/", xdgOpen.Opened(2))
                           f.EmailToolStrip.PerformClick()
                           Assert.Equal("mailto:support@windtools.example?subject=Support", xdgOpen.Opened(3))
                           Assert.True(f.Visible)
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Close_ends_the_program()
        Dim shown As Conversion = Nothing
        ' The job only captures the form; the checks run after Main has returned.
        RunProgram(Sub(f) shown = f)
        Assert.True(shown.IsDisposed)
        Assert.Empty(Application.OpenForms)
    End Sub

    <Fact>
    Public Sub Empty_speed_box_blanks_the_result_without_an_error_dialog()
        RunProgram(Sub(f)
                       Dim seen As New List(Of Form)
                       Using WatchWindows(f, seen)
                           ' Selecting all and then pressing backspace empties the box in one
                           ' keystroke.
                           f.txtOrigSpeed.SelectAll()
                           Type(f.txtOrigSpeed, Chr(8))
                           ' Lets any error dialog show before the watcher is disposed.
                           Application.DoEvents()
                       End Using
                       Assert.Equal("", f.txtOrigSpeed.Text)
                       Assert.Equal("", f.txtNewSpeed.Text)
                       Assert.Empty(seen)
                   End Sub)
    End Sub

    ' Stands in the desktop's handler of addresses: an xdg-open first on PATH that records what
    ' it is handed, a line each, opening nothing.
    Private NotInheritable Class RecordingXdgOpen
        Implements IDisposable
        ''' <summary>
        ''' PATH is read when the object is built, before the constructor changes it, so Dispose can
        ''' restore it.
        ''' </summary>
        Private ReadOnly SavedPath As String = Environment.GetEnvironmentVariable("PATH")
        ''' <summary>
        ''' A fresh folder per instance keeps separate runs from sharing one record file.
        ''' </summary>
        Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "dalsatro-xdg-open-" & Guid.NewGuid.ToString("N"))

        Public Sub New()
            Directory.CreateDirectory(Folder)
            ' The script appends its first argument as one line to the file "opened" in the same
            ' folder.
            File.WriteAllText(Path.Combine(Folder, "xdg-open"), "#!/bin/sh" & vbLf & "printf '%s\n' ""$1"" >> """ & Path.Combine(Folder, "opened") & """" & vbLf)
            ' Waiting for chmod ensures the script is executable before PATH points at it.
            Diagnostics.Process.Start("chmod", "+x " & Path.Combine(Folder, "xdg-open")).WaitForExit()
            ' Prepending puts this folder ahead of every other entry, and processes the program
            ' starts inherit this PATH.
            Environment.SetEnvironmentVariable("PATH", Folder & Path.PathSeparator & SavedPath)
        End Sub

        ' The n-th address handed over, waiting a few seconds for it.
        Public Function Opened(n As Integer) As String
            Dim record = Path.Combine(Folder, "opened")
            For i = 1 To 50
                ' Returns as soon as at least n lines are recorded.
                If File.Exists(record) AndAlso File.ReadAllLines(record).Length >= n Then Return File.ReadAllLines(record)(n - 1)
                Threading.Thread.Sleep(100)
            Next
            ' After 50 tries of 100 ms, about five seconds, Nothing is returned, and the caller's
            ' Assert.Equal then fails.
            Return Nothing
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Environment.SetEnvironmentVariable("PATH", SavedPath)
            ' The recursive delete removes both the script and the record file.
            Directory.Delete(Folder, True)
        End Sub
    End Class
End Class
