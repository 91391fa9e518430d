Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Translators
Imports devDept.Geometry
Imports devDept.Graphics
Imports Bluebit.MatrixLibrary
Imports System.EventArgs
Imports System.Reflection
Imports System.Drawing
Imports System.ComponentModel
Imports System.Math
Imports System.Windows.Forms

Partial Public Module Module_Guys
    Partial Public Class clsTakeUp

        ''' <summary>
        ''' Amount of eye-bolt capacity (GBS) 
        ''' </summary>
        Public Property Capacity() As Integer
            Get
                Return _Capacity
            End Get
            Set(ByVal value As Integer)
                _Capacity = value
            End Set
        End Property


        ''' <summary>
        ''' Datatable to contain all take-up information
        ''' </summary>
        Public Property DtTakeUp() As DataTable
            Get
                Return _dtTakeUp
            End Get
            Set(ByVal value As DataTable)
                _dtTakeUp = value
            End Set
        End Property


        ''' <summary>
        ''' Set All information about dimensions of a take-up
        ''' </summary>

        Public Sub SetAll(_Dia_Strand As Double, _Dia_Rope As Double, _Take_Up As Integer, _PartNo As Integer, _A_Overall_Length As Double, _B_Guy_Hole_Dia As Double, _C_Rod_Spacing As Double, _D_Rod_Dia As Double, _D_Pin_Dia As Double, _E_Rod_Travel_Length As Double, _H_Jaw_Spacing As Double, _J_Carriage_Length As Double, _K_Karriage_Depth As Double, _P_Eye_Depth As Double, _R_Jaw_Depth As Double, _T_Eye_Edge_Dist As Double, _V_Jaw_Thk As Double, _Y_Carriage_Width As Double, _Half_Len As Double, _Capacity As Integer)

            ' The parameters share their names with the private fields and hide them, so
            ' assignments must go through the properties. Writing to _Dia_Strand here would only
            ' change the parameter.
            Dia_Strand = _Dia_Strand
            Dia_Rope = _Dia_Rope
            Take_Up = _Take_Up
            PartNo = _PartNo
            A_Overall_Length = _A_Overall_Length
            B_Guy_Hole_Dia = _B_Guy_Hole_Dia
            C_Rod_Spacing = _C_Rod_Spacing
            D_Rod_Dia = _D_Rod_Dia
            D_Pin_Dia = _D_Pin_Dia
            E_Rod_Travel_Length = _E_Rod_Travel_Length
            H_Jaw_Spacing = _H_Jaw_Spacing
            J_Carriage_Length = _J_Carriage_Length
            K_Karriage_Depth = _K_Karriage_Depth
            P_Eye_Depth = _P_Eye_Depth
            R_Jaw_Depth = _R_Jaw_Depth
            T_Eye_Edge_Dist = _T_Eye_Edge_Dist
            V_Jaw_Thk = _V_Jaw_Thk
            Y_Carriage_Width = _Y_Carriage_Width
            Half_Len = _Half_Len
            Capacity = _Capacity
        End Sub

        Public Sub ReadDataFromTakeUpXML()
            Try
                dsTakeUpXMLdata = New DataSet
                dsTakeUpXMLdata.ReadXml(TakeUpFilePath)
                ' Copy detaches the table from the DataSet. If the file has no TakeUp table,
                ' Tables returns Nothing, Copy throws, and the exception is shown rather than
                ' rethrown.
                DtTakeUp = dsTakeUpXMLdata.Tables("TakeUp").Copy
            Catch ex As Exception
                ' A failed read leaves DtTakeUp holding its previous table, which may be Nothing
                ' on the first call.
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        Public Sub GetTakeUpData(Dia As Double, GuyWireType As String)

            Try
                ' The XML file is re-read on every call, so edits to the file take effect on the
                ' next lookup.
                ReadDataFromTakeUpXML()
                Dim strSelectCriteria As String
                Dim strSortCriteria As String
                Dim strDia = Dia.ToString()
                ' DataTable filter expressions need a period as the decimal separator, so a comma
                ' from the current culture is replaced before the value is put into the
                ' expression.
                strDia = strDia.Replace(",", ".")

                ' The wire type is matched without regard to case. Any value other than Rope or
                ' Strand falls back to Rope.
                If GuyWireType.ToLower.Equals("Rope".ToLower) Then
                    ' Columns read from XML without a schema hold text, so the value is converted
                    ' to Decimal to compare numbers instead of strings, where "10" would sort
                    ' before "9".
                    strSelectCriteria = "Convert(Dia_Rope, 'System.Decimal') >=" & strDia
                    strSortCriteria = "Dia_Rope ASC"
                ElseIf GuyWireType.ToLower.Equals("Strand".ToLower) Then
                    strSelectCriteria = "Convert(Dia_Strand, 'System.Decimal') >=" & strDia
                    strSortCriteria = "Dia_Strand ASC"
                Else 'Default is Rope
                    strSelectCriteria = "Convert(Dia_Rope, 'System.Decimal') >=" & strDia
                    strSortCriteria = "Dia_Rope ASC"
                End If

                Dim RowsTakeUp As DataRow()
                ' Rows are sorted by ascending diameter, so the first row is the smallest take-up
                ' whose diameter is at least the requested one.
                RowsTakeUp = DtTakeUp.Select(strSelectCriteria, strSortCriteria)

                ' If no row is large enough, every property keeps its previous value and no error
                ' is raised.
                If RowsTakeUp.Length > 0 Then
                    Me.Dia_Strand = Convert.ToDouble(RowsTakeUp(0)("Dia_Strand"))
                    Me.Dia_Rope = Convert.ToDouble(RowsTakeUp(0)("Dia_Rope"))
                    Me.Take_Up = Convert.ToInt32(RowsTakeUp(0)("Take_Up"))
                    Me.PartNo = Convert.ToInt32(RowsTakeUp(0)("PartNo"))
                    Me.A_Overall_Length = Convert.ToDouble(RowsTakeUp(0)("A_Overall_Length"))
                    Me.B_Guy_Hole_Dia = Convert.ToDouble(RowsTakeUp(0)("B_Guy_Hole_Dia"))
                    Me.C_Rod_Spacing = Convert.ToDouble(RowsTakeUp(0)("C_Rod_Spacing"))
                    Me.D_Rod_Dia = Convert.ToDouble(RowsTakeUp(0)("D_Rod_Dia"))
                    Me.D_Pin_Dia = Convert.ToDouble(RowsTakeUp(0)("D_Pin_Dia"))
                    Me.E_Rod_Travel_Length = Convert.ToDouble(RowsTakeUp(0)("E_Rod_Travel_Length"))
                    Me.H_Jaw_Spacing = Convert.ToDouble(RowsTakeUp(0)("H_Jaw_Spacing"))
                    Me.J_Carriage_Length = Convert.ToDouble(RowsTakeUp(0)("J_Carriage_Length"))
                    Me.K_Karriage_Depth = Convert.ToDouble(RowsTakeUp(0)("K_Karriage_Depth"))
                    Me.P_Eye_Depth = Convert.ToDouble(RowsTakeUp(0)("P_Eye_Depth"))
                    Me.R_Jaw_Depth = Convert.ToDouble(RowsTakeUp(0)("R_Jaw_Depth"))
                    Me.T_Eye_Edge_Dist = Convert.ToDouble(RowsTakeUp(0)("T_Eye_Edge_Dist"))
                    Me.V_Jaw_Thk = Convert.ToDouble(RowsTakeUp(0)("V_Jaw_Thk"))
                    Me.Y_Carriage_Width = Convert.ToDouble(RowsTakeUp(0)("Y_Carriage_Width"))
                    Me.Half_Len = Convert.ToDouble(RowsTakeUp(0)("Half_Len"))
                    Me.Capacity = Convert.ToInt32(RowsTakeUp(0)("Capacity"))
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        End Sub

    End Class


    Public Class clsTakeUp_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' This field is not touched by any shown member of the collection, including Clone.
        ''' </summary>
        Public Elev_Adj As Double

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Add a new geometry Data of a take-up Object using the values from the parameters
        ''' </summary>
        Public Overloads Sub Add(_Dia_Strand As Double, _Dia_Rope As Double, _Take_Up As Integer, _PartNo As Integer, _A_Overall_Length As Double, _B_Guy_Hole_Dia As Double, _C_Rod_Spacing As Double, _D_Rod_Dia As Double, _D_Pin_Dia As Double, _E_Rod_Travel_Length As Double, _H_Jaw_Spacing As Double, _J_Carriage_Length As Double, _K_Karriage_Depth As Double, _P_Eye_Depth As Double, _R_Jaw_Depth As Double, _T_Eye_Edge_Dist As Double, _V_Jaw_Thk As Double, _Y_Carriage_Width As Double, _Half_Len As Double, _Capacity As Integer)
            ' A new instance is created for each call, so items added this way are never shared
            ' with other collections.
            Dim Inst As New clsTakeUp
            Inst.SetAll(_Dia_Strand, _Dia_Rope, _Take_Up, _PartNo, _A_Overall_Length, _B_Guy_Hole_Dia, _C_Rod_Spacing, _D_Rod_Dia, _D_Pin_Dia, _E_Rod_Travel_Length, _H_Jaw_Spacing, _J_Carriage_Length, _K_Karriage_Depth, _P_Eye_Depth, _R_Jaw_Depth, _T_Eye_Edge_Dist, _V_Jaw_Thk, _Y_Carriage_Width, _Half_Len, _Capacity)
            List.Add(Inst)
        End Sub

        ''' <summary>
        ''' Insert an instance of take-up Object into the collection as last element of collection
        ''' </summary>
        ''' <param name="Inst">Instance of a take-up Object</param>
        Public Overloads Sub Add(Inst As clsTakeUp)
            List.Add(Inst)
        End Sub

        ''' <summary>
        ''' Remove an instance of take-up Object from the collection at a specific index position 
        ''' </summary>
        ''' <param name="index">Index of an element to be deleted from collection</param>
        Public Sub Remove(index As Integer)
            ' An out-of-range index shows a message instead of throwing, and the collection is
            ' left unchanged.
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        ''' <summary>
        ''' Return a take-up Object from the collection at a specific index 
        ''' </summary>
        ''' <param name="index">Index of an element to be Returned from collection</param>
        Default Public ReadOnly Property Item(index As Integer) As clsTakeUp
            Get
                ' DirectCast throws if the stored element is not a clsTakeUp, and List throws for
                ' an index out of range.
                Return DirectCast(List(index), clsTakeUp)
            End Get
        End Property

        ''' <summary>
        ''' Clone and copy the take-up collection into a new instance 
        ''' </summary>
        ''' <returns>Return a new instance of the take-up collection with required geometry data </returns>
        Public Function Clone() As clsTakeUp_Collection

            Dim instMany As New clsTakeUp_Collection
            ' This is a shallow copy. The new collection holds the same clsTakeUp instances, so
            ' changing an item through either collection changes it in both. Elev_Adj is not
            ' copied.
            For Each instInMany As clsTakeUp In List
                instMany.Add(instInMany)
            Next

            Return instMany

        End Function

    End Class

    ''' <summary>
    ''' Class contains shackle dinamension and related information about a parameters 
    ''' </summary>


    Partial Public Class clsShackle
        ''' <summary>
        ''' The file is looked up next to the application's base directory, not the working
        ''' directory.
        ''' </summary>
        Dim ShackleFilePath As String = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "Shackle.xml")
        Dim dsShackleXMLdata As DataSet
        Public dtShackle As DataTable

        Private _Capacity As Integer
        Private _Model As String
        Private _Size As Double
        Private _Description As String
        Private _Jaw_Width As Double
        Private _Inside_Dia As Double
        Private _Inside_Depth As Double
        Private _shackle_dia As Double
        Private _boss_size As Double
        Private _fillet_rad As Double
        Private _pin_shoulder_dia As Double
        Private _pin_shoulder As Double
        Private _pin_length As Double
        Private _pin_holesize As Double
        Private _pin_size As Double
        Private _pinhead_fillet As Double
        Private _clevis_pin_length As Double

        ''' <summary>
        ''' Capacity amount
        ''' </summary>
        Public Property Capacity() As Integer
            Get
                Return _Capacity
            End Get
            Set
                _Capacity = Value
            End Set
        End Property

        ''' <summary>
        ''' Model Number (name)
        ''' </summary>
        Public Property Model As String
            Get
                Return _Model
            End Get
            Set(value As String)
                _Model = value
            End Set
        End Property

        ''' <summary>
        ''' Shackle Nominal diameter (in)
        ''' </summary>
        Public Property Size As Double
            Get
                Return _Size
            End Get
            Set(value As Double)
                _Size = value
            End Set
        End Property

        ''' <summary>
        ''' Shackle Description
        ''' </summary>
        Public Property Description As String
            Get
                Return _Description
            End Get
            Set(value As String)
                _Description = value
            End Set
        End Property

        ''' <summary>
        ''' Jaw Width (in)
        ''' </summary>
        Public Property Jaw_Width As Double
            Get
                Return _Jaw_Width
            End Get
            Set(value As Double)
                _Jaw_Width = value
            End Set
        End Property

        ''' <summary>
        ''' Inside Diameter (in)
        ''' </summary>
        Public Property Inside_Dia As Double
            Get
                Return _Inside_Dia
            End Get
            Set(value As Double)
                _Inside_Dia = value
            End Set
        End Property

        ''' <summary>
        ''' Inside Depth (in)
        ''' </summary>
        Public Property Inside_Depth As Double
            Get
                Return _Inside_Depth
            End Get
            Set(value As Double)
                _Inside_Depth = value
            End Set
        End Property


        ''' <summary>
        ''' Shackle Dia (A) (in)
        ''' </summary>
        Public Property Shackle_dia As Double
            Get
                Return _shackle_dia
            End Get
            Set(value As Double)
                _shackle_dia = value
            End Set
        End Property

        ''' <summary>
        ''' Boss size (B) (in)
        ''' </summary>
        Public Property Boss_size As Double
            Get
                Return _boss_size
            End Get
            Set(value As Double)
                _boss_size = value
            End Set
        End Property


        ''' <summary>
        ''' Fillet rad. (C) (in)
        ''' </summary>
        Public Property Fillet_rad As Double
            Get
                Return _fillet_rad
            End Get
            Set(value As Double)
                _fillet_rad = value
            End Set
        End Property

        ''' <summary>
        ''' Pin shoulder diameter (Di) (in)
        ''' </summary>
        Public Property Pin_shoulder_dia As Double
            Get
                Return _pin_shoulder_dia
            End Get
            Set(value As Double)
                _pin_shoulder_dia = value
            End Set
        End Property

        ''' <summary>
        ''' Pin Shoulder (E) (in)
        ''' </summary>
        Public Property Pin_shoulder As Double
            Get
                Return _pin_shoulder
            End Get
            Set(value As Double)
                _pin_shoulder = value
            End Set
        End Property

        ''' <summary>
        ''' Pin Length (F), (A+F) “B”= Gauge (in)
        ''' </summary>
        Public Property Pin_length As Double
            Get
                Return _pin_length
            End Get
            Set(value As Double)
                _pin_length = value
            End Set
        End Property

        ''' <summary>
        ''' Pin Hole size (G) (in)
        ''' </summary>
        Public Property Pin_holesize As Double
            Get
                Return _pin_holesize
            End Get
            Set(value As Double)
                _pin_holesize = value
            End Set
        End Property

        ''' <summary>
        ''' Pin Diameter (Dp) (in)
        ''' </summary>
        Public Property Pin_size As Double
            Get
                Return _pin_size
            End Get
            Set(value As Double)
                _pin_size = value
            End Set
        End Property

        ''' <summary>
        ''' PinHead Fillet
        ''' </summary>
        Public Property Pinhead_fillet As Double
            Get
                Return _pinhead_fillet
            End Get
            Set(value As Double)
                _pinhead_fillet = value
            End Set
        End Property

        ''' <summary>
        ''' A+2F
        ''' </summary>
        Public Property Clevis_pin_length As Double
            Get
                Return _clevis_pin_length
            End Get
            Set(value As Double)
                _clevis_pin_length = value
            End Set
        End Property

        ''' <summary>
        ''' Set all shackle dimensions and parameters 
        ''' </summary>
        ''' <param name="_Capacity">Amount of capacity in US ton </param>
        ''' <param name="_Model">Shackle Model </param>
        ''' <param name="_Size">Size</param>
        ''' <param name="_Description">Description </param>
        ''' <param name="_Jaw_Width">Jaw Width </param>
        ''' <param name="_Inside_Dia">Inside Diameter </param>
        ''' <param name="_Inside_Depth">Inside Depth </param>
        ''' <param name="_shackle_dia">Shackle Diameter </param>
        ''' <param name="_boss_size">Boss Size </param>
        ''' <param name="_fillet_rad">Fillet Radios </param>
        ''' <param name="_pin_shoulder_dia">Pin shoulder Diameter </param>
        ''' <param name="_pin_shoulder">Pin Shoulder </param>
        ''' <param name="_pin_length">Pin Length </param>
        ''' <param name="_pin_holesize">Pin Holesize </param>
        ''' <param name="_pin_size">Pin Size </param>
        ''' <param name="_pinhead_fillet">PinHead fillet </param>
        ''' <param name="_clevis_pin_length">Clevis pin length </param>
        Public Sub SetAll(_Capacity As Integer, _Model As String, _Size As Double, _Description As String, _Jaw_Width As Double, _Inside_Dia As Double, _Inside_Depth As Double, _shackle_dia As Double, _boss_size As Double, _fillet_rad As Double, _pin_shoulder_dia As Double, _pin_shoulder As Double, _pin_length As Double, _pin_holesize As Double, _pin_size As Double, _pinhead_fillet As Double, _clevis_pin_length As Double)
            ' The values are assigned through the properties, so any logic added to a setter also
            ' runs here.
            Me.Capacity = _Capacity
            Me.Model = _Model
            Me.Size = _Size
            Me.Description = _Description
            Me.Jaw_Width = _Jaw_Width
            Me.Inside_Dia = _Inside_Dia
            Me.Inside_Depth = _Inside_Depth
            Me.Shackle_dia = _shackle_dia
            Me.Boss_size = _boss_size
            Me.Fillet_rad = _fillet_rad
            Me.Pin_shoulder_dia = _pin_shoulder_dia
            Me.Pin_shoulder = _pin_shoulder
            Me.Pin_length = _pin_length
            Me.Pin_holesize = _pin_holesize
            Me.Pin_size = _pin_size
            Me.Pinhead_fillet = _pinhead_fillet
            Me.Clevis_pin_length = _clevis_pin_length
        End Sub

        ''' <summary>
        ''' Read shackle information in XML and Return DataTable 
        ''' </summary>
        Public Sub ReadDataFromShackleXML()

            Try
                dsShackleXMLdata = New DataSet
                dsShackleXMLdata.ReadXml(ShackleFilePath)
                ' As with the take-up data, a missing Shackle table makes Copy throw. The error
                ' ends up in the message box and dtShackle keeps its previous value, or becomes
                ' an empty table if it had none.
                dtShackle = dsShackleXMLdata.Tables("Shackle").Copy
            Catch ex As Exception
                If dtShackle Is Nothing Then dtShackle = New DataTable("Shackle")
                MessageBox.Show(ex.Message)
            End Try


        End Sub


        ''' <summary>
        ''' Get Shackle information using value and model numbers as Parameters 
        ''' </summary>
        ''' <param name="Capacity_tons">Shackle Capacity (ton)</param>
        ''' <param name="ModelNo">Shackle Model Number (G-2130/S-2130*)</param>
        Public Sub GetShackleData(Capacity_tons As Double, Optional ModelNo As String = "G-2130/S-2130")
            Try
                ReadDataFromShackleXML()
                Dim strSelectCriteria As String
                ' Example: 25 tons * 2000 = 50000 lbs. The Capacity column is in lbs, and the
                ' match is exact, so a tonnage that does not appear in the table selects nothing.
                Dim Capacity_lbs As Double = Capacity_tons * 2000

                ' Apostrophes in the model are doubled so that the filter's quoted string literal
                ' stays well formed.
                strSelectCriteria = "Convert(Capacity, 'System.Decimal') =" & Capacity_lbs.ToString & " And Model='" & Replace(ModelNo, "'", "''") & "'"
                'Select data from Datatable
                Dim RowShackle As DataRow()
                RowShackle = dtShackle.Select(strSelectCriteria)
                ' When nothing matches, the properties keep whatever they held before, so a caller
                ' cannot tell a failed lookup apart from an earlier successful one.
                If RowShackle.Length > 0 Then
                    ' Capacity is stored in lbs as read from the table, not in tons.
                    Me.Capacity = Convert.ToInt32(RowShackle(0)("Capacity"))
                    Me.Model = RowShackle(0)("Model").ToString.Trim
                    Me.Size = Convert.ToDouble(RowShackle(0)("Size"))
                    Me.Description = RowShackle(0)("Description").ToString.Trim
                    Me.Jaw_Width = Convert.ToDouble(RowShackle(0)("Jaw_Width"))
                    Me.Inside_Dia = Convert.ToDouble(RowShackle(0)("Inside_Dia"))
                    Me.Inside_Depth = Convert.ToDouble(RowShackle(0)("Inside_Depth"))
                    Me.Shackle_dia = Convert.ToDouble(RowShackle(0)("Shackle_dia"))
                    Me.Boss_size = Convert.ToDouble(RowShackle(0)("Boss_size"))
                    Me.Fillet_rad = Convert.ToDouble(RowShackle(0)("Fillet_rad"))
                    Me.Pin_shoulder_dia = Convert.ToDouble(RowShackle(0)("Pin_shoulder_dia"))
                    Me.Pin_shoulder = Convert.ToDouble(RowShackle(0)("Pin_shoulder"))
                    Me.Pin_length = Convert.ToDouble(RowShackle(0)("Pin_length"))
                    Me.Pin_holesize = Convert.ToDouble(RowShackle(0)("Pin_holesize"))
                    Me.Pin_size = Convert.ToDouble(RowShackle(0)("Pin_size"))
                    Me.Pinhead_fillet = Convert.ToDouble(RowShackle(0)("Pinhead_fillet"))
                    Me.Clevis_pin_length = Convert.ToDouble(RowShackle(0)("Clevis_pin_length"))
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Find and Return all of different model names using datatable  
        ''' </summary>
        ''' <returns>Arraylist Array</returns>
        Public Function ModelNums() As ArrayList
            Dim ModelNames As New ArrayList()
            ' The table is loaded only if it was never read or is empty. Later calls reuse it.
            If dtShackle Is Nothing OrElse dtShackle.Rows.Count = 0 Then ReadDataFromShackleXML()
            Dim IsNamed As Boolean

            For idx As Integer = 0 To dtShackle.Rows.Count - 1
                Dim instShckl As New clsShackle
                ' Dividing by 2000 here is reversed by the multiply in GetShackleData, which gets
                ' back the row's lbs value, so each row finds its own match. Model is trimmed by
                ' that lookup.
                instShckl.GetShackleData(Convert.ToDouble(dtShackle.Rows(idx)("Capacity")) / 2000, dtShackle.Rows(idx)("Model").ToString)
                IsNamed = False
                For i As Integer = 0 To ModelNames.Count - 1
                    ' Names are kept in the order they first appear, and repeats are dropped.
                    If ModelNames(i) = instShckl.Model Then
                        IsNamed = True
                        Exit For
                    End If
                Next
                If Not IsNamed Then
                    ModelNames.Add(instShckl.Model)
                End If
            Next
            Return ModelNames
        End Function

        ''' <summary>
        ''' Find and Return all of capacity amount on shackle with same amount of model number as a parameter
        ''' </summary>
        ''' <param name="Model">Shackle model Number (e.g  G-2130-S\213*)</param>
        ''' <returns>Arraylist Aray</returns>
        Public Function Capacities(Model As String) As ArrayList
            Dim Paces As New ArrayList()
            If dtShackle Is Nothing OrElse dtShackle.Rows.Count = 0 Then ReadDataFromShackleXML()
            Dim IsIncluded As Boolean
            For idx As Integer = 0 To dtShackle.Rows.Count - 1
                Dim instShckl As New clsShackle
                ' As in ModelNums, each row is looked up again to get the trimmed model and the
                ' capacity.
                instShckl.GetShackleData(Convert.ToDouble(dtShackle.Rows(idx)("Capacity")) / 2000, dtShackle.Rows(idx)("Model").ToString)
                IsIncluded = False
                ' Only rows whose trimmed model equals Model contribute. The capacities returned
                ' are in lbs, distinct, and in table order.
                If instShckl.Model = Model Then
                    For i As Integer = 0 To Paces.Count - 1
                        If Paces(i) = instShckl.Capacity Then
                            IsIncluded = True
                            Exit For
                        End If
                    Next
                    If Not IsIncluded Then
                        Paces.Add(instShckl.Capacity)
                    End If
                End If
            Next
            Return Paces
        End Function

        ''' <summary>
        ''' Calculate a Suitable Shackle size based on a Predefined conditions. 
        ''' </summary>
        ''' <param name="BS">Double, Breaking strength (or SWL*3)</param>
        ''' <param name="selectedShackleSize">String, User requested size</param>
        ''' <param name="ASD">Boolean, whether use ASD (3.0) safety factor or LRFD 2.0 (by default)</param>
        ''' <returns>String, Suitable shackle size</returns>
        Public Function CalculateShackleSize(BS As Double, selectedShackleSize As String, Optional ASD As Boolean = False) As String
            Dim suitableModelCapacity As String = " "
            Dim Model As String = " "
            Dim dblCapacity As Double = 0
            Dim requestedCapacity_lbs As Double

            ' A zero or negative breaking strength is replaced by 784 before the safety factor is
            ' applied, so this method never searches with a non-positive requirement.
            If BS <= 0 Then
                BS = 784
            End If
            'Load LRFD or ASD result
            If ASD Then
                ' Example for ASD: BS = 90 gives 90 * 1000 / 3 = 30000 lbs, compared directly
                ' against the table's Capacity column.
                requestedCapacity_lbs = BS * 1000 / 3 ' Safety Facto for ASD
            Else
                ' Example for LRFD: BS = 90 gives 90 * 1000 / 2 = 45000 lbs, so LRFD asks for a
                ' larger shackle than ASD for the same BS.
                requestedCapacity_lbs = BS * 1000 / 2 ' Safety Facto for LRFD
            End If
            'Load Shackle Data
            ReadDataFromShackleXML()
            ' Make a copy of Datatable
            Dim NewDt1 As DataTable = dtShackle.Copy
            ' The first row in file order with enough capacity wins, and no sort is applied, so
            ' the XML rows must be listed in ascending capacity or a larger shackle than needed
            ' can be returned.
            For Each dr As DataRow In NewDt1.Rows
                ' A Capacity value that does not parse leaves dblCapacity at 0, so that row is
                ' skipped because the requirement is always positive.
                Double.TryParse(dr("Capacity").ToString, dblCapacity)
                If dblCapacity >= requestedCapacity_lbs Then
                    ' The result is the model, a space, then the capacity in tons. For example,
                    ' Capacity 50000 gives "G-2130/S-2130 25". If no row qualifies, the
                    ' single-space initial value is returned.
                    suitableModelCapacity = dr("Model").ToString + " " + (Convert.ToDouble(dr("Capacity").ToString) / 2000).ToString
                    Exit For
                End If
            Next
            Return suitableModelCapacity
        End Function

    End Class

End Module
