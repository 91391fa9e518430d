Imports RallaVik.ValretroFileIO

Public Class KeyValueFileTests
    Private ReadOnly Path As String = IO.Path.GetTempFileName

    Private Sub Save(ParamArray Pairs() As Object)
        Using Sw As New StreamWriter(Path)
            For i = 0 To Pairs.Length - 1 Step 2
                LineIO(Nothing, Sw, RW_Write, Pairs(i), Pairs(i + 1), 0)
            Next
        End Using
    End Sub

    Private Function Load(Name As String, DefaultVal As Object) As Object
        Using Sr As New StreamReader(Path)
            Dim Value As Object = Nothing
            LineIO(Sr, Nothing, RW_Read, Name, Value, DefaultVal)
            Return Value
        End Using
    End Function

    <Fact>
    Public Sub Writes_Name_Value_Lines_And_Reads_Them_Back()
        Save("Elev", 12.5, "Desc", "Top" & vbCrLf & "ring", "Flag", True)
        Assert.Equal({"""Elev"",12.5", """Desc"",""Topring""", """Flag"",True"}, File.ReadAllLines(Path))
        Assert.Equal("12.5", Load("Elev", 0))
        Assert.Equal("Topring", Load("desc", ""))
        Assert.Equal(True, Load("Flag", False))
        Assert.Equal(0, Load("Missing", 0))
    End Sub

    <Theory>
    <InlineData("""Elev"",2.5", "de-DE", 0, "2,5")>
    <InlineData("""ELEV"",#TRUE#", "en-US", False, True)>
    <InlineData("""Elev"",""plot.dat""", "de-DE", "", "plot.dat")>
    <InlineData("""Elev"",""a,b""", "en-US", "", "a,b")>
    Public Sub Reads_Values_For_The_Callers_Culture_And_Type(Line As String, Culture As String, DefaultVal As Object, Expected As Object)
        File.WriteAllText(Path, Line)
        Dim Before = System.Threading.Thread.CurrentThread.CurrentCulture
        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(Culture)
            Assert.Equal(Expected, Load("Elev", DefaultVal))
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = Before
        End Try
    End Sub

    <Fact>
    Public Sub Strips_End_Quotes_And_Marks_Each_Inner_One()
        Assert.Equal("a" & Chr(148) & "b" & Chr(148) & "cd", StripQuotes("""a""b""cd"""))
    End Sub

    <Theory>
    <InlineData(True, "en-US")>
    <InlineData(False, "en-US")>
    <InlineData(True, "de-DE")>
    Public Sub Lists_Are_Stored_As_A_Count_And_Items(IsNumeric As Boolean, Culture As String)
        Dim List As New ArrayList From {1.5, 2, 3}
        Dim Before = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim Back As New ArrayList From {"old"}
        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(Culture)
            Using Sw As New StreamWriter(Path)
                ArrayListIO(Nothing, Sw, RW_Write, "L", List, IsNumeric)
            End Using
            Using Sr As New StreamReader(Path)
                ArrayListIO(Sr, Nothing, RW_Read, "L", Back, IsNumeric)
            End Using
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = Before
        End Try
        Assert.Equal("""L_Count"",3", File.ReadAllLines(Path)(0))
        Assert.Equal(If(IsNumeric, New Object() {1.5, 2.0, 3.0}, New Object() {"1.5", "2", "3"}), Back.ToArray)
    End Sub
End Class
