''' <summary>
''' Material properties at temperature from built-in tables, in the form of ASME Section II,
''' Part D, Table Y-1: yield strength in ksi against temperature in Deg F.
''' </summary>
Public Module Valretro_Material

    Public Class RetrieveMaterialProperties

        ''' <summary>Yield stress (ksi) at the temperature, times the factor.</summary>
        Public ReadOnly Property YieldStress As Double

        ''' <summary>
        ''' Names are matched ignoring case, dashes and spaces, so "A-36" and "SA-36" are the
        ''' same. The table is interpolated linearly in temperature; its first value holds for
        ''' every lower temperature, and a temperature past its last one is refused.
        ''' </summary>
        Public Sub New(ByVal Material As String, ByVal Temperature As Double, ByVal Factor As Double)
            Dim Temps() As Double, Sy() As Double
            Select Case UCase(Replace(Replace(Material, "-", ""), " ", ""))
                Case "A36", "SA36"
                    ' Carbon steel plate, min. yield 36 ksi (ASME carbon-steel yield trend).
                    Temps = {100, 200, 300, 400, 500, 600, 650, 700}
                    Sy = {36.0, 32.8, 31.9, 30.9, 29.1, 26.6, 26.2, 25.5}
                Case Else
                    Throw New ArgumentException("No yield stress table for material " & Material)
            End Select
            If Temperature > Temps(Temps.Length - 1) Then
                Throw New ArgumentException("Yield stress of " & Material & " is tabulated up to " & Temps(Temps.Length - 1) & " Deg F")
            End If
            Dim T As Double = Math.Max(Temperature, Temps(0))
            Dim i As Integer = 1
            Do While T > Temps(i)
                i += 1
            Loop
            YieldStress = Factor * (Sy(i - 1) + (T - Temps(i - 1)) * (Sy(i) - Sy(i - 1)) / (Temps(i) - Temps(i - 1)))
        End Sub

    End Class

End Module
