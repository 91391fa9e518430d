Imports Bluebit.MatrixLibrary
Imports RallaVik.Riser_Elements
Imports RallaVik.Riser_Diameters
Imports RallaVik.Riser_Thickness
Imports RallaVik.ValretroOutput
Imports RallaVik.Valretro_FEA
Imports RallaVik.Valretro_RisFEA
Imports RallaVik.Valretro_Loading

''' <summary>
''' A riser 40 ft high on four members, fixed at its base and solved by the library's own FE code:
''' 3 ft OD x 1/4 in from 40 to 30 ft, a 1/2 in cone down to 4 ft OD at 20 ft, then 4 ft OD x 1/2 in
''' to the base (SA-36, E 29,000 ksi, allowable 20 ksi). Load 1 puts H (lb, along X) and P (lb,
''' down) at the top and is combination 1, a stress case; load 2 doubles H but is not a stress case.
''' </summary>
Friend Module RiserFixture
    ReadOnly Elev() As Double = {40, 30, 20, 10}, OD() As Double = {3, 3.5, 4, 4}, Thk() As Double = {0.25, 0.5, 0.5, 0.5}

    Function Riser(ByVal H As Double, ByVal P As Double) As clsRisFEA
        Dim FEA As New clsRisFEA
        For i As Integer = 0 To 3
            FEA.RisElems.Add(Elev(i), OD(i), Thk(i), 0, 490, 36000, 36000, 29000000.0, 29000000.0, 0.0000065, 0.0000065,
                             20000, 20000, 70, 70, 70, 0, 1, 1, OD(i), Nothing, "SA-36", "OD")
            FEA.Joints.Add(i + 1, 0, Elev(i) * 12, 0, 0, "")
        Next
        FEA.Joints.Add(5, 0, 0, 0, 0, "Base")
        For i As Integer = 0 To 3
            FEA.Members.Add(i + 1, i + 1, i + 2, "", FEA.Joints)
            Dim R As clsRisElem = FEA.RisElems(i)
            With FEA.Members(i)
                .Ax = R.Area(False) : .Iy = R.MomOfInertia(False) : .Iz = .Iy : .J = R.PolarMomofInertia(False) : .E = R.EC
                .AEOL = .Ax * .E / .Length : .GIOL = .E / 2.6 * .J / .Length
            End With
        Next
        FEA.Restraints.Add(5, True, True, True, True, True, True, "Base")
        Dim Loads As New Matrix(30, 2)
        Loads(0, 0) = H : Loads(1, 0) = -P : Loads(0, 1) = 2 * H : Loads(1, 1) = -P
        FEA.Loads = Loads
        FEA.LoadInfo.Add(1, "D+W", "Dead + Wind", 0, 0, 0, False)
        FEA.LoadInfo.Add(2, "D+2W", "Dead + 2 Wind", 0, 0, 1, False)
        FEA.Solve_Linear()
        ' Solve_Linear gives the support's push on the riser; the component checks read the
        ' riser's push on its support (-Fy is compression), which Flip_All_Signs gives.
        FEA.Flip_All_Signs(FEA.Reactions)
        Return FEA
    End Function

    Function Combos(ByVal ASD As Boolean) As clsLoadCombo_Collection
        Combos = New clsLoadCombo_Collection With {.ASD = ASD}
        Combos.Add(New clsLoadCombo With {.Number = 1, .Stress = True, .Config = New clsConfig})
        Combos.Add(New clsLoadCombo With {.Number = 2, .Stress = False, .Config = New clsConfig})
    End Function

    Function Diameters(ByRef Thickness As clsThickness_Collection) As clsDiameter_Collection
        Diameters = New clsDiameter_Collection
        Thickness = New clsThickness_Collection
        For i As Integer = 0 To 3
            Diameters.Add(Elev(i), {3, 3, 4, 4}(i))
            Thickness.Add(Elev(i), Thk(i))
        Next
    End Function

    ''' <summary>
    ''' The value (Col 1) or second or third column of the first report item whose description
    ''' starts with Desc.
    ''' </summary>
    Function Fig(ByVal O As clsOutput_Collection, ByVal Desc As String, Optional ByVal Col As Integer = 1) As Double
        For i As Integer = 0 To O.Count - 1
            Dim It As clsOutput = O.Item(i)
            If It.Description IsNot Nothing AndAlso It.Description.StartsWith(Desc) Then Return CDbl({It.Value, It.Value2, It.Value3}(Col - 1))
        Next
        Throw New ArgumentException(Desc)
    End Function

    Function Has(ByVal O As clsOutput_Collection, ByVal Line As String) As Boolean
        Return Enumerable.Range(0, O.Count).Any(Function(i) O.Item(i).Description = Line)
    End Function
End Module
