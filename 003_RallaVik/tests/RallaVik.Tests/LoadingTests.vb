Imports Bluebit.MatrixLibrary
Imports RallaVik.Valretro_FEA
Imports RallaVik.Valretro_Loading
Imports RallaVik.Valretro_LoadInfo

Public Class LoadingTests

    ''' <summary>Two joints, six entries each, with one force at Row.</summary>
    Private Shared Function Forces(ByVal Row As Integer, ByVal Value As Double) As Vector
        Dim V As New Vector : V.Resize(12) : V(Row) = Value
        Return V
    End Function

    <Fact>
    Public Sub Dead_Plus_Wind_Combination_Builds_Its_Load_Vector_Matrix_And_Table()
        Dim Primaries As New clsLoadPrimary_Collection
        Primaries.Add("Dead Load", "D", LoadType_Dead, Forces(1, -100))
        Primaries.Add("Wind 0 deg", "W", LoadType_Wind, Forces(0, 10))
        Primaries.Add("Guy Pretension", "PT", LoadType_GuyPretension, Forces(6, 0))
        Dim LF As New clsLoadFac_Collection
        LF.AddDead(1.0) : LF.AddWind(0.6)
        Dim Combos As New clsLoadCombo_Collection
        Combos.Add("DL + 0.6 W at 90", "C1", New clsConfig With {.Direction = 90}, True, True, 1, LF, Primaries, 3)

        Assert.Equal("1.0*D+0.6*W", LF.Combo_String(""))
        Assert.Equal("1.2*T+1.0*D+0.6*W", LF.Combo_String("1.2*T"))
        Assert.Equal("W", Primaries.Load_Wind().Desc_Short)
        Assert.Null(Primaries.Load_Seismic())
        Dim P As Matrix = Primaries.Matrix()
        Assert.Equal(-100, P(1, 0)) : Assert.Equal(10, P(0, 1))
        Dim C As clsLoadCombo = Combos.FindCombo(3)
        Dim V As Vector = C.LoadVector()
        Assert.Equal(6, V(0), 5) : Assert.Equal(-100, V(1), 5)
        Dim M As Matrix = Combos.Matrix()      'wind turned to 90 deg: X goes to Z
        Assert.Equal(0, M(0, 0), 5) : Assert.Equal(6, M(2, 0), 5) : Assert.Equal(-100, M(1, 0), 5)

        Dim Table As ValretroTables.clsTableData = Combos.Generate_Output(Primaries, False, New clsTOC_Collection, "ENGLISH")(0).Table
        Assert.Equal(4, Table.Cols(0).Row(0))      'numbered after the three primary loads
        Assert.Equal("0.6", Table.Cols(7).Row(0))

        Dim Info As New clsLoadInfo_Collection
        Info.Add(2, "W", "Wind 0 deg", 0, 1, -1, True)
        Info.Add(3, "PT", "Guy Pretension", 0, 2, -1, True)
        Assert.Equal("(P)Win", Info.Find(2).Desc(6))
        Assert.False(Info.Find(2).IsPretension(Primaries))
        Assert.True(Info.Find(3).IsPretension(Primaries))
    End Sub

    <Fact>
    Public Sub Combination_Factors_Hot_And_Cold_Variants_Duplicates_And_File()
        Dim LF As New clsLoadFac_Collection
        LF.AddAll(1.0, 0, 0.6, 0, 0, 0, 0, 0)
        Assert.Equal(New ArrayList From {LoadType_Dead, LoadType_Wind}, LF.List_LoadType())
        Dim Combos As New clsLoadCombo_Collection
        Combos.AddGuyorSelf("DL+W", True, False, 1.33, LF, True)
        Assert.Equal(2, Combos.Count)
        Dim Hot As clsLoadFac_Collection = Combos(0).Load_Factors, Cold As clsLoadFac_Collection = Combos(1).Load_Factors
        Assert.Equal("DL+W (Cold)", Combos(1).Desc_Long)
        Assert.Equal({1.0F, 0.0F, 1.0F}, {Hot.Get_Factor(LoadType_ThermalHot), Hot.Get_Factor(LoadType_ThermalCold), Hot.Get_Factor(LoadType_GuyPretension)})
        Assert.Equal({0.0F, 1.0F, 1.0F}, {Cold.Get_Factor(LoadType_ThermalHot), Cold.Get_Factor(LoadType_ThermalCold), Cold.Get_Factor(LoadType_GuyPretension)})
        Combos.AddGuyorSelf("DL", True, False, 1, New clsLoadFac_Collection, False)
        Assert.Equal(3, Combos.Count)

        Dim Dup As New clsLoadFac_Collection
        Dup.AddDead(1.0) : Dup.AddWind(0.6) : Dup.AddDead(1.2)
        Dup.Remove_Redundant_Entries()
        Assert.Equal("1.0*D+0.6*W", Dup.Combo_String(""))

        Dim File As String = Path.GetTempFileName()
        Using SW As New StreamWriter(File)
            Combos.FileIO(Nothing, SW, "WRITE")
        End Using
        Dim Back As New clsLoadCombo_Collection
        Using SR As New StreamReader(File)
            Back.FileIO(SR, Nothing, "READ")
        End Using
        IO.File.Delete(File)
        Assert.Equal(3, Back.Count)
        Assert.Equal("DL+W (Cold)", Back(1).Desc_Long)
        Assert.Equal(1.33F, Back(1).SF)
        Assert.Equal(Cold.Combo_String(""), Back(1).Load_Factors.Combo_String(""))
    End Sub
End Class
