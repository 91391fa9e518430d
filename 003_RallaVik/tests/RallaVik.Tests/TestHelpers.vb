
' Mono 6.8 can fail to load xunit.assert's generic members when test classes run in parallel
' (TypeLoadException "Could not resolve type with token 01000010"), and message boxes need one
' thread at a time, so the assembly's tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Shared by the riser tests: the report text and its values.</summary>
Friend Module RiserReport
    ''' <summary>The report as the library renders it into a RichTextBox.</summary>
    Function ReportText(Output As clsOutput_Collection) As String
        Dim Box As New RichTextBox
        Output.RTBAdd("ENGLISH", New clsTOC_Collection, Box)
        Return Box.Text
    End Function

    ''' <summary>The value of the first report item with this parameter name.</summary>
    Function Value(Output As clsOutput_Collection, Param As String) As Double
        Return CDbl(Output.Cast(Of clsOutput).First(Function(O) O.Parameter = Param).Value)
    End Function
End Module

''' <summary>Closes the message boxes an action raises (a timer tick runs inside their modal loop).</summary>
Friend Module Dialogs
    Function Closed(Action As Action) As List(Of String)
        Dim Captions As New List(Of String)
        Using T As New Timer With {.Interval = 100}
            AddHandler T.Tick, Sub()
                                   For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                       Captions.Add(F.Text) : F.Close()
                                   Next
                               End Sub
            T.Start()
            Action()
        End Using
        Return Captions
    End Function
End Module
