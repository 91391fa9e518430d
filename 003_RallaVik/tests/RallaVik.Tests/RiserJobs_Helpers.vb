
' Mono 6.8 can fail to load xunit.assert's generic members when test classes run in parallel
' (TypeLoadException "Could not resolve type with token 01000010"), and message boxes need one
' thread at a time, so the assembly's tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Shared by the riser job tests (J12 to J40): report text and message-box handling.</summary>
Friend Module RiserJobs
    ''' <summary>The report as the library renders it into a RichTextBox.</summary>
    Function ReportText(Output As clsOutput_Collection) As String
        Dim Box As New RichTextBox
        Output.RTBAdd("ENGLISH", New clsTOC_Collection, Box)
        Return Box.Text
    End Function

    ''' <summary>Runs Act on this thread and closes each message box it raises; returns how many.</summary>
    Function Dismissing(Act As Action) As Integer
        Dim Closed As Integer = 0
        Dim Tick As New Timer With {.Interval = 50}
        AddHandler Tick.Tick, Sub()
                                  For Each Box As Form In Application.OpenForms.Cast(Of Form).ToList()
                                      If Box.GetType().Name.Contains("MessageBox") Then Box.Close() : Closed += 1
                                  Next
                              End Sub
        Tick.Start()
        Try
            Act()
        Finally
            Tick.Dispose()
        End Try
        Return Closed
    End Function
End Module
