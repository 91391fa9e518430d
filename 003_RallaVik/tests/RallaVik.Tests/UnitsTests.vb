Imports RallaVik.ValretroUnits

Public Class UnitsTests
    ''' <summary>The shared Unit_* instance of this name, for theories that name their units.</summary>
    Friend Shared Function U(Name As String) As clsUnit
        Return GetType(ValretroUnits).GetField(Name).GetValue(Nothing)
    End Function

    <Fact>
    Public Sub Converts_Shows_And_Reads_Lengths_Between_Systems()
        ' Unit_Len converts 1 in to 25.4 mm.
        Assert.Equal(25.4, Unit_Len.Conversion(1, Units_English, Units_Metric), 10)
        ' True appends the unit label; Units_None shows the English value with its label.
        Assert.Equal("25.4 mm", Unit_Len.SendStrToForm(1.0, Units_Metric, True))
        Assert.Equal(1.0, Unit_Len.GetValFromForm("25.4", Units_Metric), 10)
        ' Unit_Len_Big shows 10 ft as 3.0480 m, with four decimals and no label by default.
        Assert.Equal("3.0480", Unit_Len_Big.SendStrToForm(10, Units_Metric))
        Assert.Equal("1.0000 in", Unit_Len.SendStrToForm(1.0, Units_None, True))
    End Sub

    ''' <summary>
    ''' The round trip holds to 4 decimals: 1 lbf to 4.44823 N, 212 F to 100 C through an offset
    ''' conversion, unitless values unchanged, and 1 lb/ft² to 4.8824 kg/m².
    ''' </summary>
    <Theory>
    <InlineData("Unit_Force", 1, 4.44823)>
    <InlineData("Unit_Temperature", 212, 100)>
    <InlineData("Unit_None", 5, 5)>
    <InlineData("Unit_WtperArea", 1, 4.8824)>
    Public Sub Converts_To_Metric_And_Back(Name As String, English As Double, Metric As Double)
        Assert.Equal(Metric, U(Name).Conversion(English, Units_English, Units_Metric), 4)
        Assert.Equal(English, U(Name).Conversion(Metric, Units_Metric, Units_English), 4)
    End Sub

    ''' <summary>
    ''' English lengths show four decimals without a thousands separator, and a stored 212 F shows
    ''' as 100.00 in METRIC.
    ''' </summary>
    <Theory>
    <InlineData("Unit_Len", 12345.6, "ENGLISH", "12345.6000")>
    <InlineData("Unit_Temperature", 212, "METRIC", "100.00")>
    Public Sub Shows_Stored_Value_In_Display_Format(Name As String, Stored As Double, Units As String, Shown As String)
        Assert.Equal(Shown, U(Name).SendStrToForm(Stored, Units))
    End Sub

    ''' <summary>
    ''' Entries are read back to stored English values: "abc" yields 0 rather than an error, and
    ''' NONE is read as English.
    ''' </summary>
    <Theory>
    <InlineData("Unit_Temperature", "100", "METRIC", 212)>
    <InlineData("Unit_Len", "abc", "METRIC", 0)>
    <InlineData("Unit_Len", "2.5", "NONE", 2.5)>
    Public Sub Reads_Entry_Back_To_Stored_English(Name As String, Entry As String, Units As String, Stored As Double)
        Assert.Equal(Stored, U(Name).GetValFromForm(Entry, Units), 6)
    End Sub

    <Fact>
    Public Sub Reference_Elevation_Is_Added_On_Display_And_Removed_On_Entry()
        ' With the plant flag, SetAll makes the reference adjustment 362.5, so a stored 10 shows
        ' as 372.5.
        Dim Elev As New clsUnit("ft", "m", 1.0 / m_per_ft, "0.0##", "0.0##")
        Elev.RefElevs.SetAll(35, 0, 327.5, True)
        ' The fourth argument adds the adjustment on display, and GetValFromForm's True removes it
        ' on entry.
        Assert.Equal("372.5", Elev.SendStrToForm(10, Units_English, False, True))
        Assert.Equal(10, Elev.GetValFromForm("372.5", Units_English, True), 10)
        ' Without the flag, the same value shows unadjusted in the "0.0##" format.
        Assert.Equal("10.0", Elev.SendStrToForm(10, Units_English))
        Assert.Equal(10, Elev.GetValFromForm(Elev.SendStrToForm(10, Units_None, False, True), Units_None, True), 10)
    End Sub

    <Fact>
    Public Sub Reads_Back_What_It_Shows_Under_A_Comma_Culture()
        ' The current culture is saved and restored in Finally so that later tests, which run one
        ' at a time, keep their culture.
        Dim Before = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            ' Under de-DE's decimal comma, the string SendStrToForm produces must parse back to
            ' 2.5.
            Assert.Equal(2.5, Unit_Len.GetValFromForm(Unit_Len.SendStrToForm(2.5, Units_English), Units_English), 10)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Before
        End Try
    End Sub
End Class
