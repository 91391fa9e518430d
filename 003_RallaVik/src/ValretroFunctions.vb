Imports devDept.Geometry

''' <summary>
''' General helpers shared by the modules: elevations, angles, temperatures, ArrayLists, 2-D
''' points, text and the STAAD.Pro load deck.
''' </summary>
Public Module ValretroFunctions

#Region "Numbers"

    ''' <summary>
    ''' Elevations are held as Double but entered and stored in single precision, so two
    ''' elevations match when they are equal once narrowed to Single.
    ''' </summary>
    Public Function ElevMatch(ByVal Elev1 As Single, ByVal Elev2 As Single) As Boolean
        Return Elev1 = Elev2
    End Function

    ''' <summary>Same as clsWindConversion.Interpolate: X1 at X4, X3 at X6, evaluated at X5.</summary>
    Public Function Interpolate(ByVal X1 As Single, ByVal X3 As Single, ByVal X4 As Single, ByVal X5 As Single, ByVal X6 As Single) As Single
        Return clsWindConversion.Interpolate(X1, X3, X4, X5, X6)
    End Function

    Public Function DegToRad(ByVal Deg As Double) As Double
        Return Deg * Math.PI / 180
    End Function

    Public Function Maxvalue(ByVal ParamArray Values() As Double) As Double
        Return Values.Max()
    End Function

    Public Function MaxVal(ByVal A As Double, ByVal B As Double) As Double
        Return Math.Max(A, B)
    End Function

    Public Function MinVal(ByVal A As Double, ByVal B As Double) As Double
        Return Math.Min(A, B)
    End Function

    ''' <summary>
    ''' Number from a text field of an old file. A comma is read as the decimal point, as a
    ''' file written under a comma-decimal locale holds it.
    ''' </summary>
    Public Function StrVal(ByVal Str As String) As Single
        Return CSng(Val(Replace(Str, ",", ".")))
    End Function

    ''' <summary>
    ''' Root area (in²) of a bolt of diameter Dia (in): pi/4 * (Dia - 1.299038 / n)², with n the
    ''' UNC threads per inch. A diameter between two sizes takes the larger size's thread, below
    ''' 1/4 the 1/4 thread and above 4 the 4 in thread (4 per inch).
    ''' </summary>
    Public Function BoltRootArea(ByVal Dia As Single) As Double
        Dim Sizes() As Double = {0.25, 0.3125, 0.375, 0.4375, 0.5, 0.5625, 0.625, 0.75, 0.875, 1, 1.125, 1.25, 1.375, 1.5, 1.75, 2, 2.25, 2.5, 2.75, 3, 3.25, 3.5, 3.75, 4}
        Dim Threads() As Double = {20, 18, 16, 14, 13, 12, 11, 10, 9, 8, 7, 7, 6, 6, 5, 4.5, 4.5, 4, 4, 4, 4, 4, 4, 4}
        Dim i As Integer = 0
        Do While i < Sizes.Length - 1 AndAlso Dia > Sizes(i)
            i += 1
        Loop
        Return Math.PI / 4 * (Dia - 1.299038 / Threads(i)) ^ 2
    End Function

#End Region

#Region "Temperatures"

    Public Function TemperatureConvert_FtoC(ByVal Temp_F As Double) As Double
        Return (Temp_F - 32) * 5 / 9
    End Function

    Public Function TemperatureConvert_CtoF(ByVal Temp_C As Double) As Double
        Return Temp_C * 9 / 5 + 32
    End Function

    ''' <summary>A stored temperature (Deg F) in the display units: Deg C for METRIC.</summary>
    Public Function TemperatureConvert(ByVal Temp_F As Object, ByVal Units As String) As Double
        If Units = Units_Metric Then Return TemperatureConvert_FtoC(CDbl(Temp_F))
        Return CDbl(Temp_F)
    End Function

    ''' <summary>A stored temperature (Deg F) as Unit_Temperature shows it, with its unit if Show_Units.</summary>
    Public Function TemperatureConvertString(ByVal Temp_F As Double, ByVal Units As String, ByVal Show_Units As Boolean) As String
        Return Unit_Temperature.SendStrToForm(Temp_F, Units, Show_Units)
    End Function

#End Region

#Region "ArrayLists"

    Public Function ArrayList_Clone(ByVal AL As ArrayList) As ArrayList
        If AL Is Nothing Then Return Nothing
        Return AL.Clone()
    End Function

    Public Function Arraylist_Found_Elem(ByVal AL As ArrayList, ByVal Elem As Object) As Boolean
        Return AL.Contains(Elem)
    End Function

    Public Sub Arraylist_Add_Unique_Object(ByVal AL As ArrayList, ByVal Obj As Object)
        If Not AL.Contains(Obj) Then AL.Add(Obj)
    End Sub

    ''' <summary>A list of Count copies of Value.</summary>
    Public Function Arraylist_Create(ByVal Value As Object, ByVal Count As Integer) As ArrayList
        Return ArrayList.Repeat(Value, Count)
    End Function

    ''' <summary>Same count and equal elements in the same order.</summary>
    Public Function Arraylist_Equal(ByVal AL1 As ArrayList, ByVal AL2 As ArrayList) As Boolean
        If AL1.Count <> AL2.Count Then Return False
        For i As Integer = 0 To AL1.Count - 1
            If Not Object.Equals(AL1(i), AL2(i)) Then Return False
        Next
        Return True
    End Function

    Public Function Arraylist_Summation(ByVal AL As ArrayList) As Double
        For Each Item As Object In AL
            Arraylist_Summation += CDbl(Item)
        Next
    End Function

    ''' <summary>Largest element; with Abs_Value, the largest absolute value.</summary>
    Public Function Arraylist_Max(ByVal AL As ArrayList, ByVal Abs_Value As Boolean) As Double
        If AL.Count = 0 Then Return 0
        Arraylist_Max = If(Abs_Value, Math.Abs(CDbl(AL(0))), CDbl(AL(0)))
        For Each Item As Object In AL
            Arraylist_Max = Math.Max(Arraylist_Max, If(Abs_Value, Math.Abs(CDbl(Item)), CDbl(Item)))
        Next
    End Function

    Public Function Arraylist_Min(ByVal AL As ArrayList) As Double
        Arraylist_Min = CDbl(AL(0))
        For Each Item As Object In AL
            Arraylist_Min = Math.Min(Arraylist_Min, CDbl(Item))
        Next
    End Function

    ''' <summary>Replaces every element by its numeric value, in place.</summary>
    Public Sub Arraylist_ConvertToNum(ByVal AL As ArrayList)
        For i As Integer = 0 To AL.Count - 1
            AL(i) = Val(AL(i))
        Next
    End Sub

    ''' <summary>Entries 1 to N of a 1-based array.</summary>
    Public Function ArrayToArrayList(ByVal Arr() As Double, ByVal N As Integer) As ArrayList
        ArrayToArrayList = New ArrayList
        For i As Integer = 1 To N
            ArrayToArrayList.Add(Arr(i))
        Next
    End Function

#End Region

#Region "2-D points"

    ''' <summary>Rotates Pt about Center by Angle_Deg, counter-clockwise.</summary>
    Public Sub Rotate_Pt2D(ByVal Pt As Point2D, ByVal Center As Point2D, ByVal Angle_Deg As Double)
        Dim Rad As Double = DegToRad(Angle_Deg)
        Dim dX As Double = Pt.X - Center.X, dY As Double = Pt.Y - Center.Y
        Pt.X = Center.X + dX * Math.Cos(Rad) - dY * Math.Sin(Rad)
        Pt.Y = Center.Y + dX * Math.Sin(Rad) + dY * Math.Cos(Rad)
    End Sub

    Public Sub Rotate_Pt2D_List(ByVal Pts As List(Of Point2D), ByVal Center As Point2D, ByVal Angle_Deg As Double)
        For Each Pt As Point2D In Pts
            Rotate_Pt2D(Pt, Center, Angle_Deg)
        Next
    End Sub

    ''' <summary>Distances of the highest and the lowest point from the X axis.</summary>
    Public Function Extremes_Y_Pt2d_List(ByVal Pts As List(Of Point2D)) As ArrayList
        Dim Ys = Pts.Select(Function(P) P.Y)
        Return New ArrayList From {Math.Abs(Ys.Max()), Math.Abs(Ys.Min())}
    End Function

#End Region

#Region "Text"

    ''' <summary>Case-insensitive equality, ignoring surrounding spaces.</summary>
    Public Function MatchStr(ByVal Str1 As String, ByVal Str2 As String) As Boolean
        Return String.Equals(Trim(Str1), Trim(Str2), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Ring ID from a 0-based list position: A to Z, then AA, AB, ...</summary>
    Public Function Letter(ByVal n As Integer) As String
        If n < 26 Then Return Chr(65 + n)
        Return Letter(n \ 26 - 1) & Chr(65 + n Mod 26)
    End Function

    Public Function MultiLine(ByVal ParamArray Lines() As String) As String
        Return String.Join(vbCrLf, Lines)
    End Function

    Public Function Boolean_To_String(ByVal Value As Object) As String
        Return If(CBool(Value), "Yes", "No")
    End Function

    Public Function IsComboListValidValue(ByVal Cell As DataGridViewComboBoxCell, ByVal Value As String) As Boolean
        Return Cell.Items.Contains(Value)
    End Function

    ''' <summary>
    ''' STAAD.Pro load lines with the numbers that carry the same load merged into one list, as
    ''' "1 TO 4 7 UNI GX -1.5". A run of numbers Increment apart is written "a TO b" (with "BY"
    ''' when Increment is not 1). A number is listed once per line, so a second equal load on the
    ''' same member or joint goes on a later line. With Remarks, each line is preceded by a
    ''' STAAD comment line holding the descriptions of its loads.
    ''' </summary>
    Public Function StaadPro_Consolidate(ByVal NumList As ArrayList, ByVal LoadList As ArrayList, ByVal RmkList As ArrayList, ByVal Increment As Integer, ByVal Remarks As Boolean) As ArrayList
        StaadPro_Consolidate = New ArrayList
        Dim Done(LoadList.Count - 1) As Boolean
        For i As Integer = 0 To LoadList.Count - 1
            If Done(i) Then Continue For
            Dim Nums As New List(Of Integer), Rmks As New List(Of String)
            For j As Integer = i To LoadList.Count - 1
                If Not Done(j) AndAlso LoadList(j) = LoadList(i) AndAlso Not Nums.Contains(CInt(NumList(j))) Then
                    Done(j) = True
                    Nums.Add(CInt(NumList(j)))
                    If Not Rmks.Contains(CStr(RmkList(j))) Then Rmks.Add(CStr(RmkList(j)))
                End If
            Next
            Nums.Sort()
            Dim Line As String = ""
            Dim k As Integer = 0
            Do While k < Nums.Count
                Dim m As Integer = k
                Do While m + 1 < Nums.Count AndAlso Nums(m + 1) = Nums(m) + Increment
                    m += 1
                Loop
                Line &= Nums(k) & " "
                If m > k Then Line &= "TO " & Nums(m) & If(Increment <> 1, " BY " & Increment, "") & " "
                k = m + 1
            Loop
            If Remarks Then StaadPro_Consolidate.Add("* " & String.Join(", ", Rmks))
            StaadPro_Consolidate.Add(Line & LTrim(LoadList(i)))
        Next
    End Function

#End Region

End Module
