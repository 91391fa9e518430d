Imports RallaVik.Module_Guys
Imports RallaVik.ValretroOutput

Public Class GuyHardwareTests

    <Fact>
    Public Sub Hardware_Selection_Cable_Lengths_And_Report()
        Dim Sys As clsGuySys = GuySystem({0.0, 120.0, 240.0}, {60.0, 60.0, 60.0}, True)
        Dim G As clsGuySet = Sys.GuySets(0)
        Model(Sys, New clsGuyTension_Collection)   ' the deadman and dummy joints the lengths run between
        ' 58.3 kip strand: ASD needs 58.3 / 3 = 19.4 kip, the 1-1/2 in turnbuckle (21.4 kip), and a
        ' shackle of 58.3 * 1000 / 3 = 19,433 lb, the 12 ton one (24,000 lb).
        Dim AdjSize As String = New clsTurnbuckle().CalculateAdjSize(G.BS, Sys.Settings, True)
        Assert.Equal("1.5X18", AdjSize)
        Assert.Equal("2X24", New clsTurnbuckle().CalculateAdjSize(G.BS, Sys.Settings))
        Dim ShackleSize As String = New clsShackle().CalculateShackleSize(G.BS, "", True)
        Assert.Equal("G-2130/S-2130 12", ShackleSize)

        G.Hardware.SetAll(GuyTerm_Spelter, GW_Turnbuckle, GuyTerm_RopeClips, AdjSize, GW_JawJaw)
        G.Hardware.ShackleSize = ShackleSize
        ' Spelter socket for 3/4 in strand at the lug; with clips at the deadman the turnbuckle's jaw
        ' sets the deadman pin (4 clips, 18 in turnback for 3/4 in); 1-1/2 x 18 jaw-jaw turnbuckle.
        With G.Hardware
            Assert.Equal({1.75, 1.75, 3.5}, {.GuyLug_PinDia, .GuyLug_JawWidth, .GuyLug_JawDepth})
            Assert.Equal({1.5, 2.12, 3.06}, {.DM_PinDia, .DM_JawWidth, .DM_Jawdepth})
            Assert.Equal({4.0, 18, 130}, {.DM_NumClips, .DM_Turnback, .DM_Torque})
            Assert.Equal({21.4, 38}, {.Adj_Capacity, .Adj_HalfLen})
            Assert.Equal({24000.0, 1.38}, {.Shackle.Capacity, .Shackle.Pin_size})
            Assert.Equal(1.375, .TakeUp.D_Pin_Dia)
            Assert.Equal(3.75, .Thimble.B_Inside_Length)
        End With

        ' Pin to pin: the chord plus the sag term 8 d^2 / (3 L), d = w L^2 cos(angle) / (8 T) in inches.
        Dim Chord As Double = G.Guy_Length(0)
        Dim Sag As Double = 12 * 1.155 * (Chord / 12) ^ 2 * Math.Cos(G.AngIdeal(0)) / (8 * 5830)
        Assert.Equal(Chord + 8 * Sag ^ 2 / (3 * Chord), G.Len_PinToPin(0), 6)
        ' Purchased (ft): pin to pin less the turnbuckle half length, plus the clip turnback and extra.
        Dim Purchased As Double = G.Len_Purchased(0, Sys.Settings)
        Assert.Equal((G.Len_PinToPin(0) - 38 + 18) / 12 + Sys.Settings.Clips_Extra, Purchased, 9)

        Dim Report As clsOutput_Collection = Sys.Generate_Output(10, 60, "ENGLISH")
        Dim Tables = Report.Cast(Of clsOutput).Where(Function(o) o.Table IsNot Nothing).ToList
        Assert.Equal(5, Tables.Count)
        Assert.Equal(Purchased, Tables(4).Table.Cols(8).Row(0), 9)
        G.GuyLug.SetSingle(0.5, 0.5, 4, 2.5, 3, 2, 1.9, 0, 0, 0.375, 1)
        Assert.Contains("80.0 4.0000 2.5000 3.0000 1.0000 1.9000 0.5000 0.5000 2.0000 0.0000 0.0000 0.3750", Sys.Lug_RTB_Out("ENGLISH", New clsTOC_Collection).Text)
    End Sub

    <Fact>
    Public Sub Lookups_Past_The_Largest_Catalogue_Size()
        ' Turnbuckle: the row with the largest working load, flagged.
        Dim TB As New clsTurnbuckle
        Assert.Equal("2.75X24", TB.CalculateAdjSize(1000, New clsSettings_Guy, True))
        Assert.True(TB.Isturnbuckle)
        ' Shackle: none.
        Assert.Equal(" ", New clsShackle().CalculateShackleSize(1000, "", True))
        ' Spelter and take-up: the earlier look-up stands.
        Dim Sp As New clsSpelter
        Sp.GetSpelterData(1, "Rope")
        Sp.GetSpelterData(3, "Rope")
        Assert.Equal({1.0, 2.0}, {Sp.Dia_Rope, Sp.D_Pin_Dia})
        Dim TU As New clsTakeUp
        TU.GetTakeUpData(1, "Strand")
        TU.GetTakeUpData(1.25, "Strand")
        Assert.Equal(105, TU.Capacity)
    End Sub

    ' A catalogue row without a strand size ("none", which the reader allows for) stays out of a
    ' strand look-up.
    <Fact>
    Public Sub Strand_Lookup_Passes_Over_A_Row_Without_A_Strand_Size()
        Dim Catalogue = IO.Path.GetTempFileName()
        File.WriteAllText(Catalogue, File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Spelter.xml")).Replace("Dia_Strand=""0.25""", "Dia_Strand=""none"""))
        Dim Sp As New clsSpelter
        GetType(clsSpelter).GetField("SpelterFilePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Sp, Catalogue)
        Assert.Empty(Dialogs.Closed(Sub() Sp.GetSpelterData(0.2, "Strand")))
        File.Delete(Catalogue)
        Assert.Equal({0.5, 0.375}, {Sp.Dia_Rope, Sp.Dia_Strand})
    End Sub

End Class
