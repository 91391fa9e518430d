Imports RallaVik.Valretro_WindConversion

Public Class WindConversionTests
    <Fact>
    Public Sub Converts_Asce705_To_Asce710_CategoryIII_And_IV()
        Dim Wind As New clsWindConversion
        ' Converts a 100 mph ASCE 7-05 speed; with arguments 3 and 1700 the new speed is 135.27
        ' mph.
        Wind.SetAll("ASCE 7-05", 100, 3, 50, False)
        Assert.Equal(135.27, Wind.Convert_Wind_Speed(3, 1700), 2)
        Dim Report As New RallaVik.ValretroOutput.clsOutput_Collection
        ' The overload that takes units and a report writes the new speed, to one decimal, as
        ' report item 2.
        Wind.Convert_Wind_Speed(3, 1700, "ENGLISH", Report)
        Assert.StartsWith("    New     : V = 135.3 mph,", Report(2).Description)
    End Sub
End Class
