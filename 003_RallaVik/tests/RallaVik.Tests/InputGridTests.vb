Imports RallaVik.Module_Guys
Imports RallaVik.ValretroInput
Imports RallaVik.ValretroUnits

Public Class InputGridTests
    Private ReadOnly Grid As New DataGridView

    Private Function Row(Param As String) As DataGridViewRow
        Return Grid.Rows.Cast(Of DataGridViewRow).First(Function(R) CStr(R.Cells(0).Value) = Param)
    End Function

    <Fact>
    Public Sub Grid_Shows_Display_Units_And_Reads_Back_The_Stored_Value()
        Dim UI As New clsUserInputCollection
        UI.Add("L", "Length", 1.0, "ENGLISH", Unit_Len, "DOUBLE", "tip")
        UI.Datagrid_Initialize(Grid)
        UI.Datagrid_Load(Grid, "METRIC")
        Assert.Equal({"L", "Length", "25.4", "mm"}, Row("L").Cells.Cast(Of DataGridViewCell).Select(Function(C) C.Value))
        Row("L").Cells(2).Value = "50.8"
        Assert.Equal(2.0, CDbl(UI.GetValFromDGV("L", "METRIC", Grid)), 10)
        Assert.Equal(2.0, CDbl(UI.FindUI("L").ValueInput), 10)
        UI.SetValToDGV("L", 0.5, "METRIC", Grid)
        Assert.Equal("12.7", Row("L").Cells(2).Value)
        Assert.Null(UI.GetValFromDGV("Missing", "METRIC", Grid))
    End Sub

    <Theory>
    <InlineData("ENGLISH", "0.1100", "0.2000", 0.2)>
    <InlineData("METRIC", "2.8", "5.08", 0.2)>
    Public Sub Guy_Settings_Go_Through_The_Grid_In_Either_System(Units As String, Shown As String, Typed As String, Stored As Double)
        Dim S As New clsSettings_Guy
        S.UserInput_Setup(Units).Datagrid_Initialize(Grid)
        S.UserInput.Datagrid_Load(Grid, Units)
        Assert.True(Grid.Rows(0).ReadOnly)
        Assert.Equal("Guy Wire Settings", Grid.Rows(0).Cells(1).Value)
        Assert.Equal(Shown, Row("Hole_Min").Cells(2).Value)
        Assert.Equal("3.000", Row("SF_ASD").Cells(2).Value)
        Row("Hole_Min").Cells(2).Value = Typed
        S.UserInput_GetFromForm(Grid, Units)
        Assert.Equal(Stored, S.Hole_Min, 10)
        Assert.Equal(3.0, S.Guy_SF_ASD)
    End Sub

    <Fact>
    Public Sub Dropdowns_Checkboxes_And_Read_Only_Rows_Get_Their_Cells()
        Dim UI As New clsUserInputCollection
        UI.AddDropDown("Matl", "Material", "A-516", New ArrayList From {"A-36", "A-516"}, "tip")
        UI.AddDropDown("Bolt", "Bolt grade", "none", New ArrayList From {"A307", "A325"}, "tip")
        UI.AddCheckbox("Hot", "Hot case", True, "tip")
        UI.Add("F", "Force", 1000, "ENGLISH", Unit_Force, "DOUBLE", "tip", Read_Only:=True)
        UI.Datagrid_Initialize(Grid)
        UI.Datagrid_Load(Grid, "ENGLISH")
        Assert.IsType(Of DataGridViewComboBoxCell)(Row("Matl").Cells(2))
        Assert.Equal("A-516", Row("Matl").Cells(2).Value)
        Assert.Equal("A307", Row("Bolt").Cells(2).Value)
        Assert.IsType(Of DataGridViewCheckBoxCell)(Row("Hot").Cells(2))
        Assert.Equal(True, Row("Hot").Cells(2).Value)
        Assert.True(Row("F").ReadOnly)
        Assert.Equal(Color.LightGray.ToArgb, Row("F").Cells(2).Style.BackColor.ToArgb)
    End Sub

    <Fact>
    Public Sub Output_Lists_Entries_Without_Titles()
        Dim UI = New clsSettings_Guy().UserInput_Setup("ENGLISH")
        Dim Out = UI.Output("METRIC")
        Assert.Equal(8, Out.Count)
        Assert.Equal("Hole_Min", Out(0).Parameter)
        Assert.Equal(2.794, CDbl(Out(0).GetValue("METRIC")), 10)
        Dim Two = UI.Output("METRIC", Use2Columns:=True)
        Assert.Equal(4, Two.Count)
        Assert.StartsWith("Hole_Min    : Minimum amount", Two(0).Description)
    End Sub

    <Fact>
    Public Sub Lug_Output_Leaves_Out_The_Rows_Of_An_Unused_Stiffener_And_Repad()
        Dim UI As New clsUserInputCollection
        UI.AddDropDown("isStiff", "Stiffener", "FALSE", New ArrayList From {"TRUE", "FALSE"}, "tip")
        UI.AddDropDown("isRepad", "Repad", "FALSE", New ArrayList From {"TRUE", "FALSE"}, "tip")
        For Each Param In {"TS", "RT", "L"}
            UI.Add(Param, Param, 1.0, "ENGLISH", Unit_Len, "DOUBLE", "tip")
        Next
        Dim Out = UI.Output("ENGLISH", ProjectName:="MECALUG")
        Assert.Equal({"isStiff", "isRepad", "L"}, Out.Cast(Of RallaVik.ValretroOutput.clsOutput).Select(Function(O) O.Parameter))
    End Sub
End Class
