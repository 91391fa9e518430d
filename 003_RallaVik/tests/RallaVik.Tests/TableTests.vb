Imports RallaVik.ValretroTables
Imports RallaVik.ValretroUnits

Public Class TableTests
    ''' <summary>
    ''' Table builds a one-column table whose unit is looked up by name through UnitsTests.U, so
    ''' each test's Result depends only on that unit and the row values.
    ''' </summary>
    Private Shared Function Table(Name As String, ParamArray Rows() As Object) As clsTableData
        Table = New clsTableData
        Table.Cols.AddCol("Col", UnitsTests.U(Name), HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList(Rows), "ENGLISH", "ENGLISH")
    End Function

    <Fact>
    Public Sub Unity_Column_Decides_The_Table_Result()
        ' In a unity column a single row above 1 (1.2) makes the whole table FAIL, while 0.8 alone
        ' passes.
        Assert.Equal("FAIL", Table("Unit_Unity", 0.8, 1.2).Result)
        Assert.Equal("PASS", Table("Unit_Unity", 0.8).Result)
    End Sub

    ''' <summary>
    ''' Each case sits at or just past a limit. Unity passes at exactly 1.0 and fails at 1.001; a
    ''' difference passes at 0 and fails below it; a result column passes its text through; a plain
    ''' length column stays NEUTRAL even when negative.
    ''' </summary>
    <Theory>
    <InlineData("Unit_Unity", 1.0, "PASS")>
    <InlineData("Unit_Unity", 1.001, "FAIL")>
    <InlineData("Unit_Unity0", 2, "FAIL")>
    <InlineData("Unit_Difference", 0.0, "PASS")>
    <InlineData("Unit_Difference", -0.1, "FAIL")>
    <InlineData("Unit_Result", "PASS", "PASS")>
    <InlineData("Unit_Result", "FAIL", "FAIL")>
    <InlineData("Unit_Len", -5.0, "NEUTRAL")>
    Public Sub Result_Follows_Each_Check_Columns_Limit(Name As String, Row As Object, Result As String)
        ' {Row} wraps the single value in an object array that becomes the column's only row.
        Assert.Equal(Result, Table(Name, {Row}).Result)
    End Sub

    <Fact>
    Public Sub Columns_Store_Rows_In_English_And_Keep_Headers()
        ' Own is later handed to AddCol as the row list, so the test can check that the column
        ' keeps that same ArrayList.
        Dim Cols As New clsTableColCollection, Own As New ArrayList From {2.0}
        ' The 25.4 entered in METRIC is stored in English as 1.0 in, and the two-item header list
        ' gives two header lines.
        Cols.AddCol(New ArrayList From {"Bolt", "Dia"}, Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {25.4}, "METRIC", "ENGLISH")
        ' Numeric rows are converted (50.8 mm to 2.0 in), while text rows such as "n/a" are kept
        ' unchanged.
        Cols.AddCol("Dia", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {50.8, "n/a"}, "METRIC", "METRIC")
        ' This overload takes no units arguments, yet Units_Input still reads ENGLISH and the
        ' value stays 1.0.
        Cols.AddCol("Bolt", "Dia", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {1.0})
        Cols.AddCol("A", "B", "C", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, New ArrayList From {1.0}, "ENGLISH", "ENGLISH")
        Cols.AddCol("Own", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, Own)
        ' Header counts follow how the headers were passed: a list of two, one string, two
        ' strings, three strings, one string.
        Assert.Equal({2, 1, 2, 3, 1}, Cols.Cast(Of clsTableCol).Select(Function(C) C.Hdr.Count))
        Assert.Equal(1.0, CDbl(Cols(0).Row(0)), 10)
        ' Rounding to 10 places absorbs the floating error of the mm-to-inch division.
        Assert.Equal({2.0, "n/a"}, Cols(1).Row.Cast(Of Object).Select(Function(R) If(TypeOf R Is Double, Math.Round(R, 10), R)))
        Assert.Equal(1.0, Cols(2).Row(0))
        Assert.Equal("ENGLISH", Cols(2).Units_Input)
        Assert.Same(Own, Cols(4).Row)
    End Sub

    <Fact>
    Public Sub Notes_Are_Numbered_Unless_They_Start_With_A_Space()
        Dim T As New clsTableData With {.Print_Note_Numbers = True}
        ' A note that starts with a space is printed indented without a number and does not
        ' advance the count, so "second" becomes note 2.
        T.AddNote("first") : T.AddNote(" plain") : T.AddNote("second")
        Dim Text = T.RTBNotes.Text
        Assert.Contains("1. first", Text)
        Assert.Contains("    plain", Text)
        Assert.Contains("2. second", Text)
    End Sub

    <Fact>
    Public Sub Html_Notes_Leave_The_Stored_Notes_Plain()
        Dim T As New clsTableData
        T.AddNote("Fy < 36 ksi")
        ' After SBNotes builds its HTML output, the stored note still holds a literal "<" when
        ' shown in the RichTextBox.
        T.SBNotes(New StringBuilder, New Hashtable, New StringBuilder)
        Assert.Contains("Fy < 36 ksi", T.RTBNotes.Text)
    End Sub
End Class
