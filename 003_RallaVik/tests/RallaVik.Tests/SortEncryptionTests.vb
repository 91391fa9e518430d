Imports devDept.Geometry

Public Class SortEncryptionTests
    ''' <summary>
    ''' Groups a flat argument list into XYZ triples; integer division drops any incomplete last
    ''' triple.
    ''' </summary>
    Private Shared Function Pts(ParamArray XYZ As Double()) As List(Of Point3D)
        Return Enumerable.Range(0, XYZ.Length \ 3).Select(Function(i) New Point3D(XYZ(3 * i), XYZ(3 * i + 1), XYZ(3 * i + 2))).ToList()
    End Function

    Private Shared Function Flat(P As IEnumerable(Of Point3D)) As Double()
        Return P.SelectMany(Function(Q) {Q.X, Q.Y, Q.Z}).ToArray()
    End Function

    <Fact>
    Public Sub Sorting_Lists_And_Points()
        Dim Nums As New ArrayList From {3, 1, 2}, Words As New ArrayList From {"b", "a"}
        ' The same comparer orders both integers and strings.
        Nums.Sort(New clsCompareArrayList_Ascending)
        Words.Sort(New clsCompareArrayList_Ascending)
        Assert.Equal(New Object() {1, 2, 3}, Nums.ToArray())
        Assert.Equal(New Object() {"a", "b"}, Words.ToArray())
        Nums.Sort(New clsCompareArrayList_Descending)
        Assert.Equal(New Object() {3, 2, 1}, Nums.ToArray())
        Dim Mid = Mid_Point(Pts(0, 0, 0, 2, 2, 2))
        Assert.Equal({1.0, 1, 1}, {Mid.X, Mid.Y, Mid.Z})
    End Sub

    ' Keys in order, ascending unless marked; the comparers read X, Y or Z late-bound.
    <Fact>
    Public Sub Point_Orders()
        Dim P = Pts(1, 2, 0, 0, 5, 1, 1, 1, 3)
        ' X first: (0,5,1) leads, then the two X = 1 points ordered by Y, 1 before 2.
        Assert.Equal({0.0, 5, 1, 1, 1, 3, 1, 2, 0}, Flat(Sort_Point3DList_by_XYZ(P)))
        Assert.Equal({1.0, 1, 3, 1, 2, 0, 0, 5, 1}, Flat(Sort_Point3DList_by_YXZ(P)))
        ' Y descending: 5, then 2, then 1.
        Assert.Equal({0.0, 5, 1, 1, 2, 0, 1, 1, 3}, Flat(Sort_Point3DList_by_YXZ_Descending(P)))
        ' X descending puts both X = 1 points first, ordered by descending Y (2 then 1), and
        ' (0,5,1) comes last.
        Assert.Equal({1.0, 2, 0, 1, 1, 3, 0, 5, 1}, Flat(Sort_Point3DList_by_XYZ_DescDescAsc(P)))
        Assert.Equal({1.0, 2, 0, 0, 5, 1, 1, 1, 3}, Flat(Sort_Point3DList_by_ZXY(P)))
        Dim L As New ArrayList(P)
        ' With distinct Z values 0, 1 and 3 this matches the ZXY order above.
        L.Sort(New clsComparePtsZval_Ascending)
        Assert.Equal({1.0, 2, 0, 0, 5, 1, 1, 1, 3}, Flat(L.Cast(Of Point3D)))
    End Sub

    ' Angles are measured from the direction about the mid point; clockwise keeps the first point
    ' and reverses the rest.
    <Theory>
    <InlineData(False, New Double() {1, 0, 0, 0, 1, 0, -1, 0, 0, 0, -1, 0})>
    <InlineData(True, New Double() {1, 0, 0, 0, -1, 0, -1, 0, 0, 0, 1, 0})>
    Public Sub Clockwise_Order_Around_The_Mid_Point(Clockwise As Boolean, Expected As Double())
        Dim Square = Pts(0, -1, 0, -1, 0, 0, 0, 1, 0, 1, 0, 0)
        ' The direction (1,0,0) from the mid point (0,0,0) makes (1,0,0) first; counterclockwise
        ' then goes on to (0,1,0), clockwise to (0,−1,0).
        Assert.Equal(Expected, Flat(Sort_Point3dList_Clockwise(Square, New Vector3D(1, 0, 0), Clockwise)))
    End Sub

    <Fact>
    Public Sub Clockwise_Sort_Of_One_Point_Or_None()
        ' A single point comes back as it is, and an empty list stays empty.
        Assert.Equal({1.0, 2, 3}, Flat(Sort_Point3dList_Clockwise(Pts(1, 2, 3), New Vector3D(1, 0, 0), True)))
        Assert.Empty(Sort_Point3dList_Clockwise(Pts(), New Vector3D(1, 0, 0), False))
    End Sub

    <Fact>
    Public Sub Integration_Strings_Round_Trip()
        Dim Sealed = IntegrationEncryption.Encrypt("Stack=100;Units=ENGLISH")
        Assert.NotEqual("Stack=100;Units=ENGLISH", Sealed)
        ' This throws unless the sealed text is valid Base64.
        Convert.FromBase64String(Sealed)
        Assert.Equal("Stack=100;Units=ENGLISH", IntegrationEncryption.Decrypt(Sealed))
    End Sub

    <Fact>
    Public Sub Integration_Strings_Keep_Non_ASCII_Text()
        ' Characters outside ASCII survive Encrypt and Decrypt unchanged.
        Dim Accented = "Site=Malm" & ChrW(&HF6) & ";Dia=" & ChrW(&HD8) & "40"
        Assert.Equal(Accented, IntegrationEncryption.Decrypt(IntegrationEncryption.Encrypt(Accented)))
    End Sub
End Class
