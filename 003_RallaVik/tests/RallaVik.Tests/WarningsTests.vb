Imports RallaVik.Valretro_CheckOutput
Imports RallaVik.Valretro_DesignTips
Imports RallaVik.Valretro_Warnings

Public Class WarningsTests
    <Fact>
    Public Sub Warnings_Errors_Design_Tips_And_Check_Values_File()
        Dim W As New clsWarning_Collection
        ' False adds a warning and True an error; IsError turns true only once an error is
        ' present.
        W.Add("Flange", "Check the gasket seating.", False)
        Assert.False(W.IsError())
        W.Add("Baseplate", "Bottom plate too thin.", True)
        W.Add("Baseplate 2", "Bottom plate too thin.", False)     'same message: dropped
        Assert.Equal(2, W.Count)
        Assert.True(W.IsError())
        ' Two kept entries yield four items: the warning in goldenrod first, the error in red at
        ' index 2, and a blank line last.
        Dim Out As clsOutput_Collection = W.Generate_Output(Windows.Forms.HorizontalAlignment.Left)
        Assert.Equal(4, Out.Count)
        Assert.Equal(Color.Goldenrod, Out(0).TextColor)
        Assert.Equal(Color.Red, Out(2).TextColor)
        Assert.Equal(OutputType_BlankLine, Out(3).OutputType)

        Dim Tips As New clsDesignTip_Collection
        Tips.Add(10, FontStyle.Bold, Color.Blue, "Add a stiffening ring.")
        Assert.Equal("Add a stiffening ring.", Tips(0).Line)

        Dim Check As New clsCheckOutput_Collection
        Check.Add("x", 1.234567)
        ' Names pair with values by position, so "extra" has no value and is not written, leaving
        ' three lines in the file.
        Check.AddLists("Ring", New ArrayList From {"Ls", "Leff", "extra"}, New ArrayList From {12.0, 0.005})
        ' The temporary file is deleted as soon as its lines are read.
        Dim File As String = Path.GetTempFileName()
        Using SW As New StreamWriter(File)
            ' WRITE quotes each variable with the "P|" prefix, plus the list name for list
            ' entries. 1.234567 is written to four decimals and 12.0 as 12.
            Check.FileIO("P", Nothing, SW, "WRITE")
        End Using
        Dim Lines() As String = IO.File.ReadAllLines(File)
        IO.File.Delete(File)
        Assert.Equal({"""P|x"",1.2346", """P|Ring|Ls"",12", """P|Ring|Leff"",0.005"}, Lines)
    End Sub
End Class
