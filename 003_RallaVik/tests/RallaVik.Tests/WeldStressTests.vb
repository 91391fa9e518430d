Public Class WeldStressTests
    Private Shared Function Loads(Fx As Double, Fy As Double, Fz As Double, Mx As Double, Mz As Double) As clsPtLoad
        Loads = New clsPtLoad
        Loads.SetAll(1, "Lug", Nothing, Fx, Fy, Fz, Mx, 0, Mz)
    End Function

    ' Lines of welds: length, strong and weak moduli, polar modulus. L (b 2, d 4) from first
    ' principles: Ix = d³(4b + d)/(12(b + d)) = 32/3 over 8/3 to the far end, Iy = 2 over 5/3.
    <Theory>
    <InlineData("SingleVertical", New Double() {6}, 6, 6, 0, 18)>
    <InlineData("DoubleVertical", New Double() {6, 4}, 12, 12, 24, 84)>
    <InlineData("Rectangle", New Double() {4, 6}, 20, 36, 24 + 16 / 3, 1000 / 6)>
    <InlineData("Circle", New Double() {4}, 4 * Math.PI, 4 * Math.PI, 4 * Math.PI, 16 * Math.PI)>
    <InlineData("L", New Double() {2, 4}, 6, 4, 1.2, 32 / 3 + 2)>
    <InlineData("T_FlgSingle_WebDouble", New Double() {2, 4}, 10, 64 / 9, 8 / 3, 1000 / 12 - 57.6)>
    Public Sub Line_Moduli(Shape As String, Sizes As Double(), Length As Double, Strong As Double, Weak As Double, Polar As Double)
        Dim V As clsLineModulusValues = CallByName(New clsLineModulus, Shape, CallType.Method, Sizes.Cast(Of Object).Concat({"ENGLISH"}).ToArray())
        Assert.Equal({Length, Strong, Weak, Polar}.Select(Function(X) Math.Round(X, 9)), {V.Length, V.Section_Modulus_Strong, V.Section_Modulus_Weak, V.Polar_Modulus}.Select(Function(X) Math.Round(X, 9)))
    End Sub

    ' Metric sizes give the moduli over 100, the polar one too.
    <Theory>
    <InlineData("C", New Double() {2, 4})>
    <InlineData("n", New Double() {2, 4})>
    <InlineData("I_FlgDoubleTop_FlgDoubleBot_WebDouble", New Double() {2, 4, 0.5, 0.25})>
    Public Sub Metric_Moduli_Are_Scaled_Alike(Shape As String, Sizes As Double())
        Dim English As clsLineModulusValues = CallByName(New clsLineModulus, Shape, CallType.Method, Sizes.Cast(Of Object).Concat({"ENGLISH"}).ToArray())
        Dim Metric As clsLineModulusValues = CallByName(New clsLineModulus, Shape, CallType.Method, Sizes.Cast(Of Object).Concat({"METRIC"}).ToArray())
        Assert.Equal(English.Section_Modulus_Strong / 100, Metric.Section_Modulus_Strong, 9)
        Assert.Equal(English.Polar_Modulus / 100, Metric.Polar_Modulus, 9)
    End Sub

    ' DoubleVertical(6, 4) with a 1/4 leg: Aw = 12 * 0.707 * 0.25 = Szw (strong 12), Sxw = 2 Aw
    ' (weak 24). fy = Fy/Aw + Mz/Szw + Mx/Sxw; with e = 2, Mz loses e Fx and Mx becomes Fz e.
    <Theory>
    <InlineData(0, 1 + 1)>
    <InlineData(2, 1 + 0.5 / 2)>
    Public Sub Weld_Stress_From_The_Line_Modulus(e As Double, fyTimesAw As Double)
        Dim LM = New clsLineModulus().DoubleVertical(6, 4, "ENGLISH")
        LM.DefinePropAxis("Z", "X", "Y")
        Dim Weld As New clsWeldStress, Aw = 12 * 0.707 * 0.25
        Dim Report = Weld.Weld_Stress("Weld", "Lug weld", 0.25, 70000, Loads(0.5, 1, 0.25, 0, 1), LM, 0.5, 0.375, 1.5, e, 0, "ENGLISH")
        Assert.Equal(Math.Sqrt(0.5 ^ 2 + fyTimesAw ^ 2 + 0.25 ^ 2) / Aw, Weld.StressTot, 9)
        Assert.Equal(0.6 * 70 / (1.2 * 1.5), Weld.StressAllow, 9)
        Assert.Equal(0.25 / 0.375, Weld.Unity_Ratio, 9)                  ' weld leg over thinner part
        Assert.Equal("PASS", Report(0).Result)
    End Sub

    ' L (b 2, d 4) twisted about its polar axis X: Sxw = J 0.707 tw / r, J = 38/3 and r = 5^0.5.
    <Fact>
    Public Sub Torsion_Loads_An_L_Weld_Through_Its_Torsion_Radius()
        Dim LM = New clsLineModulus().L(2, 4, "ENGLISH")
        LM.DefinePropAxis("Z", "Y", "X")
        Dim Weld As New clsWeldStress
        Weld.Weld_Stress("Weld", "Lug weld", 0.25, 70000, Loads(0, 0, 0, 1, 0), LM, 0.5, 0.375, 1.5, 0, 0, "ENGLISH", "Z", "Y", "X")
        Assert.Equal(Math.Sqrt(5) / (38 / 3 * 0.707 * 0.25), Weld.StressTot, 9)
    End Sub

    ' Bednar: S1 = 1.17 sqrt(R t) f1 / t² with f1 = Ml / Zl = 24 / 12 (R 30, t 0.5).
    <Fact>
    Public Sub Bednar_Local_Shell_Stress()
        Dim LM = New clsLineModulus().DoubleVertical(6, 4, "ENGLISH")
        LM.DefinePropAxis("X", "Z", "Y")
        Dim Local As New clsBednarLocalStress, Stress As Double, Worst As New clsWorstCase_Collection
        Dim Report = Local.Local_Stress_Line("Local", "Shell at lug", Stress, 50, New clsOutput_Collection, Loads(0, 0, 0, 24, 0), LM, 0.5, 30, "1", "ENGLISH", 0, Worst)
        Assert.Equal(1.17 * Math.Sqrt(15) * 2 / 0.25, Stress, 9)          ' 36.25
        Assert.Equal(Stress / 50, Local.Unity_Ratio, 9)
        Assert.Equal(1, Worst.Count)
        Assert.Equal("PASS", Report(0).Result)
    End Sub
End Class
