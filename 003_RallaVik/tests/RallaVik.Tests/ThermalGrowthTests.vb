''' <summary>
''' Checks how CalcThermalExpansion turns each element's hot and cold temperatures into vertical
''' growth, measured from the one support that restrains Y. The shared Stack rebuilds a fresh
''' two-element collection for every test: an upper element topping at 40 ft (hot 300, cold 20) over
''' one topping at 20 ft with its default temperatures. The install temperature is 70 throughout.
''' The second test shows that a second Y restraint stops the calculation with one message box and
''' no report.
''' </summary>
Public Class ThermalGrowthTests
    Private Shared Function Stack() As clsRisElem_Collection
        Dim Top = RiserElementTests.Elem(40, 4)
        Top.TempH = 300 : Top.TempC = 20
        Stack = New clsRisElem_Collection
        Stack.Add(Top)
        Stack.Add(RiserElementTests.Elem(20, 4))
    End Function

    ' Each element grows by alpha * (T - Tinstall) * length * 12 of every segment from the Y
    ' restraint up to it: 6.5E-6 * 430 * 240 = 0.6708 in for the lower 20 ft at 500 F.
    <Theory>
    <InlineData(0, 0.0000065 * 230 * 240 + 0.0000065 * 430 * 240, 0.0000065 * 430 * 240)>
    <InlineData(20, 0.0000065 * 230 * 240, 0)>
    Public Sub Growth_Accumulates_Above_The_Y_Restraint(RestraintEl As Double, Top As Double, Lower As Double)
        ' With the restraint at 0 both elements grow; at 20 the lower element gets 0 and the upper
        ' one only its own 230 F rise.
        Dim Elems = Stack(), Supports As New clsSupport_Collection
        Supports.Add("Base", RestraintEl, 1, 1, 1, 1, 1, 1)
        Dim Report = Elems.CalcThermalExpansion(Supports, 70, "ENGLISH", New clsTOC_Collection)
        Assert.Equal(Top, Elems(0).Expansion_Hot, 9)
        Assert.Equal(Lower, Elems(1).Expansion_Hot, 9)
        Assert.Equal(0.0000063 * -50 * 240, Elems(0).Expansion_Cold, 9)    ' colder than install: down
        Assert.Contains("Thermal Expansion", ReportText(Report))
    End Sub

    <Fact>
    Public Sub Two_Y_Restraints_Are_Refused()
        Dim Elems = Stack(), Supports As New clsSupport_Collection
        ' Expansion_Hot is preset so the test can show that the refused calculation still resets
        ' it to 0.
        Elems(0).Expansion_Hot = 5
        Supports.Add("Base", 0, 1, 1, 1, 1, 1, 1)
        ' The guide repeats the base's first two restraint flags, so two supports now claim the Y
        ' direction.
        Supports.Add("Guide", 30, 1, 1, 0, 0, 0, 0)
        Dim Report As clsOutput_Collection = Nothing
        ' Dialogs.Closed dismisses the one message box raised, which lets the call return Nothing.
        Assert.Single(Dialogs.Closed(Sub() Report = Elems.CalcThermalExpansion(Supports, 70, "ENGLISH", New clsTOC_Collection)))
        Assert.Null(Report)
        Assert.Equal(0, Elems(0).Expansion_Hot)
    End Sub
End Class
