' Catalog lookup classes that each read an XML table from the application folder, filter it by
' rope diameter (and by model or take-up where given), and copy the first matching row into their
' own properties. Each lookup reloads and reparses its file on every call, so no table is cached
' between lookups. Errors in the readers and lookups are shown in message boxes rather than
' thrown, which leaves the properties with whatever they held before. Typed CollectionBase lists
' hold the objects, and CalculateAdjSize turns a breaking strength and a safety factor into a
' turnbuckle size string taken from the same table.
Imports devDept.Eyeshot
Imports devDept.Geometry
Imports devDept.Eyeshot.Entities
Imports devDept.Graphics
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports RallaVik.DocColors
Imports VB = Microsoft.VisualBasic
Imports devDept.Serialization
Imports System.Xml

Partial Public Module Module_Guys

    Partial Public Class clsSpelter_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' Builds a new clsSpelter from the twenty values through its SetAll, in the same argument
        ''' order, and appends it; the arguments pass through unchanged, so any check on them
        ''' belongs to SetAll.
        ''' </summary>
        Public Sub Add(_Dia_Rope As Double, _Dia_Strand As Double, _PartNo_G416 As Integer, _PartNo_S416 As Integer, _Weight As Double, _A_Overall_Length As Double,
                       _C_Jaw_Width As Double, _D_Pin_Dia As Double, _f_End_ID As Double, _G_End_OD As Double, _H_Cone_OD As Double, _J_Cone_Length As Double,
                       _L_Jaw_Depth As Double, _M_Eye_OD As Double, _N_Jaw_Thk As Double, _Closed_PartNo As Integer, _Closed_Weight As Double, _Closed_D_Hole_ID As Double,
                       _Closed_K_Thk As Double, _Closed_L_Hole_Depth As Double)
            Dim Inst As New clsSpelter
            'Calling the function from the class
            Inst.SetAll(_Dia_Rope, _Dia_Strand, _PartNo_G416, _PartNo_S416, _Weight, _A_Overall_Length, _C_Jaw_Width, _D_Pin_Dia, _f_End_ID, _G_End_OD, _H_Cone_OD, _J_Cone_Length,
                      _L_Jaw_Depth, _M_Eye_OD, _N_Jaw_Thk, _Closed_PartNo, _Closed_Weight, _Closed_D_Hole_ID, _Closed_K_Thk, _Closed_L_Hole_Depth)

            List.Add(Inst)
        End Sub

        ''' <summary>
        ''' Appends the given instance itself, not a copy, so the caller and the collection share
        ''' one object.
        ''' </summary>
        Public Sub Add(Inst As clsSpelter)
            List.Add(Inst)
        End Sub

        Public Sub Remove(ByVal index As Integer)
            ' An index of -1, or of Count or above, only shows a dialog and leaves the list as it
            ' was, so no exception reaches the caller. Or evaluates both comparisons, which does
            ' no harm here because neither has side effects.
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        ''' <summary>
        ''' Casts the stored object back to clsSpelter; an out-of-range index throws from the
        ''' underlying list, unlike Remove, which reports it in a dialog.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As clsSpelter
            Get
                Return CType(List.Item(index), clsSpelter)
            End Get
        End Property

        ''' <summary>
        ''' Shallow copy: the new collection holds the same clsSpelter objects. Editing an item
        ''' through either collection shows in both, while adding or removing entries affects only
        ''' one.
        ''' </summary>
        Public Function Clone() As clsSpelter_Collection
            Dim TmpCln As New clsSpelter_Collection

            For Each Inst As clsSpelter In List
                TmpCln.Add(Inst)
            Next

            Return TmpCln
        End Function

    End Class

    ''' <summary>
    ''' Rope Clips
    ''' </summary>
    Public Class clsRopeClips


#Region " Private Members "

        ''' <summary>
        ''' Resolved against the application's base directory, not the working directory, so
        ''' RopeClips.xml must sit beside the executable.
        ''' </summary>
        Private RopeClipsFilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RopeClips.xml")
        Private dsRopeClipsXMLdata As DataSet
        ''' <summary>
        ''' Detached copy of the RopeClips table, replaced on every successful read; it stays
        ''' Nothing until the first read succeeds.
        ''' </summary>
        Private dtRopeClips As DataTable

        Private _Dia As Double
        Private _Num_Clips As Double
        Private _Rope_Turnback As Double
        Private _Torque As Double
        Private _PartNo As Integer
        Private _Weight As Double

#End Region

#Region " Public Properties "

        Public Property Dia() As Double
            Get
                Return _Dia
            End Get
            Set(ByVal Value As Double)
                _Dia = Value
            End Set
        End Property

        Public Property Num_Clips() As Double
            Get
                Return _Num_Clips
            End Get
            Set(ByVal Value As Double)
                _Num_Clips = Value
            End Set
        End Property

        Public Property Rope_Turnback() As Double
            Get
                Return _Rope_Turnback
            End Get
            Set(ByVal Value As Double)
                _Rope_Turnback = Value
            End Set
        End Property

        Public Property Torque() As Double
            Get
                Return _Torque
            End Get
            Set(ByVal Value As Double)
                _Torque = Value
            End Set
        End Property

        Public Property PartNo() As Integer
            Get
                Return _PartNo
            End Get
            Set(ByVal Value As Integer)
                _PartNo = Value
            End Set
        End Property

        Public Property Weight() As Double
            Get
                Return _Weight
            End Get
            Set(value As Double)
                _Weight = value
            End Set
        End Property


#End Region

        ''' <summary>
        ''' Assigns through the properties; clsRopeClips_Collection.Add uses it to fill a new entry
        ''' in one call.
        ''' </summary>
        Public Sub SetAll(_Dia As Double, _Num_Clips As Double, _Rope_Turnback As Double, _Torque As Double, _PartNo As Integer, _Weight As Double)
            Dia = _Dia
            Num_Clips = _Num_Clips
            Rope_Turnback = _Rope_Turnback
            Torque = _Torque
            PartNo = _PartNo
            Weight = _Weight
        End Sub

        ''' <summary>
        ''' Rereads the whole file on each call. If the file is missing or has no RopeClips table,
        ''' Tables returns Nothing or ReadXml throws, the error is shown, and dtRopeClips keeps its
        ''' previous table.
        ''' </summary>
        Public Sub ReadDataFromRopeClipsXML()
            Try
                dsRopeClipsXMLdata = New DataSet()
                dsRopeClipsXMLdata.ReadXml(RopeClipsFilePath)
                dtRopeClips = dsRopeClipsXMLdata.Tables("RopeClips").Copy()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Copies the first row whose Dia equals the argument into this instance. Dia itself is
        ''' never written, and when no row matches, every property keeps its earlier value.
        ''' </summary>
        Public Sub GetRopeClipsData(Dia As Double)
            Try
                ReadDataFromRopeClipsXML()
                Dim Fltr As String

                ' Dia.ToString follows the current culture, so a comma decimal separator is
                ' swapped for the dot that the DataTable expression parser needs: 0.375 printed as
                ' 0,375 becomes 0.375.
                Dim StrDia As String = Dia.ToString
                StrDia = StrDia.Replace(",", ".")
                ' Converting the column to Decimal makes the test numeric even when the column was
                ' read as text, so a stored 0.3750 still equals 0.375.
                Fltr = "Convert(Dia, 'System.Decimal') =" & StrDia
                ' If the read failed on a first call, dtRopeClips is Nothing, Select throws, and
                ' the catch below shows a second dialog.
                Dim dr As DataRow() = dtRopeClips.Select(Fltr)

                ' Only the first match is used when the file repeats a diameter.
                If dr.Length > 0 Then
                    Num_Clips = Convert.ToDouble(dr(0)("Num_Clips"))
                    Rope_Turnback = Convert.ToDouble(dr(0)("Rope_Turnback"))
                    Torque = Convert.ToDouble(dr(0)("Torque"))
                    PartNo = Convert.ToInt32(dr(0)("PartNo"))
                    Weight = Convert.ToDouble(dr(0)("Weight"))
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Same list pattern as clsSpelter_Collection, typed to clsRopeClips; Clone shares item objects
    ''' in the same way.
    ''' </summary>
    Public Class clsRopeClips_Collection
        Inherits CollectionBase

        ' Elevation Adjust
        Public Elev_Adj As Double

        ''' <summary>
        ''' Builds the entry through clsRopeClips.SetAll with the arguments in the same order, then
        ''' appends it.
        ''' </summary>
        Public Sub Add(_Dia As Double, _Num_Clips As Double, _Rope_Turnback As Double, _Torque As Double, _PartNo As Integer, _Weight As Double)
            Dim Inst As New clsRopeClips
            'Calling the function from the class
            Inst.SetAll(_Dia, _Num_Clips, _Rope_Turnback, _Torque, _PartNo, _Weight)

            List.Add(Inst)
        End Sub

        Public Sub Add(Inst As clsRopeClips)
            List.Add(Inst)
        End Sub

        ''' <summary>
        ''' Out-of-range indexes only raise a dialog, as in the other collections.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As clsRopeClips
            Get
                Return CType(List.Item(index), clsRopeClips)
            End Get
        End Property

        ''' <summary>
        ''' The copy shares the clsRopeClips objects, and Elev_Adj is not carried over: the new
        ''' collection starts with 0.
        ''' </summary>
        Public Function Clone() As clsRopeClips_Collection
            Dim TmpCln As New clsRopeClips_Collection

            For Each Inst As clsRopeClips In List
                TmpCln.Add(Inst)
            Next

            Return TmpCln
        End Function
    End Class

    Public Class clsThimble

#Region " Private Members "


        ''' <summary>
        ''' Looked up in the application base directory, so Thimble.xml must be deployed beside the
        ''' executable.
        ''' </summary>
        Private ThimbleFilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Thimble.xml")
        Private dsThimbleXMLdata As DataSet
        Private dtThimble As DataTable


        Private _Dia As Double
        Private _Model As String
        Private _PartNo As Integer
        Private _Weight As Double
        Private _A_Length As Double
        Private _B_Inside_Length As Double
        Private _D_Inside_Dia As Double

#End Region

#Region " Public Properties "

        Public Property Dia() As Double
            Get
                Return _Dia
            End Get
            Set(ByVal Value As Double)
                _Dia = Value
            End Set
        End Property

        Public Property PartNo() As Integer
            Get
                Return _PartNo
            End Get
            Set(ByVal Value As Integer)
                _PartNo = Value
            End Set
        End Property

        Public Property Weight() As Double
            Get
                Return _Weight
            End Get
            Set(ByVal Value As Double)
                _Weight = Value
            End Set
        End Property

        Public Property Model() As String
            Get
                Return _Model
            End Get
            Set(ByVal Value As String)
                _Model = Value
            End Set
        End Property

        Public Property A_Length() As Double
            Get
                Return _A_Length
            End Get
            Set(ByVal Value As Double)
                _A_Length = Value
            End Set
        End Property

        Public Property B_Inside_Length() As Double
            Get
                Return _B_Inside_Length
            End Get
            Set(ByVal Value As Double)
                _B_Inside_Length = Value
            End Set
        End Property

        Public Property D_Inside_Dia() As Double
            Get
                Return _D_Inside_Dia
            End Get
            Set(ByVal Value As Double)
                _D_Inside_Dia = Value
            End Set
        End Property


#End Region

        ''' <summary>
        ''' Assigns all seven values through the properties; clsThimble_Collection.Add relies on it.
        ''' </summary>
        Public Sub SetAll(_Dia As Double, _Model As String, _PartNo As Integer, _Weight As Double, _A_Length As Double, _B_Inside_Length As Double, _D_Inside_Dia As Double)
            Me.Dia = _Dia
            Me.Model = _Model
            Me.PartNo = _PartNo
            Me.Weight = _Weight
            Me.A_Length = _A_Length
            Me.B_Inside_Length = _B_Inside_Length
            Me.D_Inside_Dia = _D_Inside_Dia

        End Sub

        ''' <summary>
        ''' Rereads the file each call. A missing file or missing Thimble table is reported in a
        ''' dialog, and dtThimble keeps its previous value, or Nothing on a first call.
        ''' </summary>
        Public Sub ReadDataFromThimbleXML()
            Try
                dsThimbleXMLdata = New DataSet()
                dsThimbleXMLdata.ReadXml(ThimbleFilePath)
                dtThimble = dsThimbleXMLdata.Tables("Thimble").Copy()

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Unlike the other lookups, it matches diameter and model together; with no model given it
        ''' searches for G-414 only.
        ''' </summary>
        Public Sub GetThimbleData(Dia As Double, Optional _ModelNo As String = "G-414")
            Try
                ReadDataFromThimbleXML()
                Dim Fltr As String
                ' Invariant formatting keeps the decimal point a dot in every culture. Doubling
                ' single quotes stops a model name with an apostrophe from closing the string
                ' literal early: A'B is written as 'A''B'.
                Fltr = "Convert(Dia, 'System.Decimal') =" & Dia.ToString(System.Globalization.CultureInfo.InvariantCulture) & " And Model='" & Replace(_ModelNo, "'", "''") & "'"
                Dim dr As DataRow() = dtThimble.Select(Fltr)

                If dr.Length > 0 Then
                    ' Model is overwritten with the stored text, trimmed of surrounding spaces.
                    ' Dia is not written, and with no match all properties stay as they were.
                    Me.Model = dr(0)("Model").ToString.Trim
                    Me.PartNo = Convert.ToInt32(dr(0)("PartNo"))
                    Me.Weight = Convert.ToDouble(dr(0)("Weight"))
                    Me.A_Length = Convert.ToDouble(dr(0)("A_Length"))
                    Me.B_Inside_Length = Convert.ToDouble(dr(0)("B_Inside_Length"))
                    Me.D_Inside_Dia = Convert.ToDouble(dr(0)("D_Inside_Dia"))
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' this function is used to get the index of article.
        ''' </summary>
        ''' <param name="Dia">parameter is used as a fix value to get the index of particular article according to that diameter</param>
        ''' <returns>Int as a Index of particular Thimble</returns>
        Public Function GetThimbleRowNo(Dia As Double) As Int32
            ' Nothing for an Int32 is 0, so an absent diameter or a failed read returns 0, the
            ' same as a match on the first row.
            GetThimbleRowNo = Nothing
            Try
                ReadDataFromThimbleXML()
                Dim TotalRows As Int32 = dtThimble.Rows.Count

                ' Row numbers are positions in the copied table, in file order, counting from 0,
                ' and the first equal diameter wins.
                For iRow = 0 To TotalRows - 1
                    ' Exact floating-point equality: the stored value must convert to the same
                    ' Double, so 0.375 matches 0.375 but not 0.3750001. A row whose Dia cannot
                    ' convert throws into the catch, and the result stays 0.
                    Dim rowDia As Double = Convert.ToDouble(dtThimble.Rows(iRow).Item("Dia"))
                    If rowDia = Dia Then
                        GetThimbleRowNo = iRow
                        Exit For
                    End If
                Next

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Same list pattern as the other collections, typed to clsThimble.
    ''' </summary>
    Public Class clsThimble_Collection
        Inherits CollectionBase

        ' Elevation Adjust
        Public Elev_Adj As Double

        ''' <summary>
        ''' Builds the entry through clsThimble.SetAll, then appends it.
        ''' </summary>
        Public Sub Add(_Dia As Double, _Model As String, _PartNo As Integer, _Weight As Double, _A_Length As Double, _B_Inside_Length As Double, _D_Inside_Dia As Double)
            Dim Inst As New clsThimble
            'Calling the function from the class
            Inst.SetAll(_Dia, _Model, _PartNo, _Weight, _A_Length, _B_Inside_Length, _D_Inside_Dia)

            List.Add(Inst)
        End Sub

        Public Sub Add(Inst As clsThimble)
            List.Add(Inst)
        End Sub

        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As clsThimble
            Get
                Return CType(List.Item(index), clsThimble)
            End Get
        End Property

        ''' <summary>
        ''' The copy shares the clsThimble objects and starts with Elev_Adj at 0.
        ''' </summary>
        Public Function Clone() As clsThimble_Collection
            Dim TmpCln As New clsThimble_Collection

            For Each Inst As clsThimble In List
                TmpCln.Add(Inst)
            Next

            Return TmpCln
        End Function
    End Class


#Region " TurnBuckle "

    Public Class clsTurnbuckle


#Region " Private Members "

        ''' <summary>
        ''' Resolved against the application base directory, like the other catalog files.
        ''' </summary>
        Private TurnbuckleFilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Turnbuckle.xml")
        Private dsTurnbuckleXMLdata As DataSet
        ''' <summary>
        ''' Backing field of DtTurnbuckle. Every lookup and CalculateAdjSize reload it from file
        ''' first, so a table a caller assigns through the property is overwritten on the next
        ''' lookup.
        ''' </summary>
        Private _dtTurnbuckle As DataTable
        Private _Dia As Double
        Private _Take_Up As Double
        Private _Work_Load As Double
        Private _Weight As Double
        Private _B_Jaw_Width As Double
        Private _G_Jaw_Depth As Double
        Private _S_Eye_ID As Double
        Private _OO_Pin_Dia As Double
        Private _Half_Len_JawJaw As Double
        Private _U_Eye_Round_Dia As Double
        Private _Weight_JawEye As Double
        Private _Half_Len_JawEye As Double
#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Set to True only by the fallback in CalculateAdjSize; nothing in this class sets it back
        ''' to False, so one fallback keeps it True for later calls on the same object.
        ''' </summary>
        Private _Isturnbuckle As Boolean
        Public Property Isturnbuckle() As Boolean
            Get
                Return _Isturnbuckle
            End Get
            Set(ByVal Value As Boolean)
                _Isturnbuckle = Value
            End Set
        End Property

        Public Property Dia() As Double
            Get
                Return _Dia
            End Get
            Set(ByVal value As Double)
                _Dia = value
            End Set
        End Property

        Public Property Take_Up() As Double
            Get
                Return _Take_Up
            End Get
            Set(ByVal value As Double)
                _Take_Up = value
            End Set
        End Property

        Public Property Work_Load() As Double
            Get
                Return _Work_Load
            End Get
            Set(ByVal value As Double)
                _Work_Load = value
            End Set
        End Property

        Public Property Weight() As Double
            Get
                Return _Weight
            End Get
            Set(ByVal value As Double)
                _Weight = value
            End Set
        End Property

        Public Property B_Jaw_Width() As Double
            Get
                Return _B_Jaw_Width
            End Get
            Set(ByVal value As Double)
                _B_Jaw_Width = value
            End Set
        End Property

        Public Property G_Jaw_Depth() As Double
            Get
                Return _G_Jaw_Depth
            End Get
            Set(ByVal value As Double)
                _G_Jaw_Depth = value
            End Set
        End Property

        Public Property S_Eye_ID() As Double
            Get
                Return _S_Eye_ID
            End Get
            Set(ByVal value As Double)
                _S_Eye_ID = value
            End Set
        End Property

        Public Property OO_Pin_Dia() As Double
            Get
                Return _OO_Pin_Dia
            End Get
            Set(ByVal value As Double)
                _OO_Pin_Dia = value
            End Set
        End Property

        Public Property Half_Len_JawJaw() As Double
            Get
                Return _Half_Len_JawJaw
            End Get
            Set(ByVal value As Double)
                _Half_Len_JawJaw = value
            End Set
        End Property

        Public Property U_Eye_Round_Dia() As Double
            Get
                Return _U_Eye_Round_Dia
            End Get
            Set(ByVal value As Double)
                _U_Eye_Round_Dia = value
            End Set
        End Property

        Public Property Weight_JawEye() As Double
            Get
                Return _Weight_JawEye
            End Get
            Set(ByVal value As Double)
                _Weight_JawEye = value
            End Set
        End Property

        Public Property Half_Len_JawEye() As Double
            Get
                Return _Half_Len_JawEye
            End Get
            Set(ByVal value As Double)
                _Half_Len_JawEye = value
            End Set
        End Property


        ''' <summary>
        ''' Public view of the table last loaded from Turnbuckle.xml; it is Nothing until a read
        ''' succeeds.
        ''' </summary>
        Public Property DtTurnbuckle() As DataTable
            Get
                Return _dtTurnbuckle
            End Get
            Set(ByVal Value As DataTable)
                _dtTurnbuckle = Value
            End Set
        End Property


#End Region

        ''' <summary>
        ''' _Take_Up is Integer although the Take_Up property is Double, so callers must round
        ''' first; clsTurnbuckle_Collection.Add does this with CInt.
        ''' </summary>
        Public Sub SetAll(_Dia As Double, _Take_Up As Integer, _Work_Load As Double, _Weight As Double, _B_Jaw_Width As Double, _G_Jaw_Depth As Double, _S_Eye_ID As Double, _OO_Pin_Dia As Double, _Half_Len_JawJaw As Double, _U_Eye_Round_Dia As Double, _Weight_JawEye As Double, _Half_Len_JawEye As Double)
            Me.Dia = _Dia
            Me.Take_Up = _Take_Up
            Me.Work_Load = _Work_Load
            Me.Weight = _Weight
            Me.B_Jaw_Width = _B_Jaw_Width
            Me.G_Jaw_Depth = _G_Jaw_Depth
            Me.S_Eye_ID = _S_Eye_ID
            Me.OO_Pin_Dia = _OO_Pin_Dia
            Me.Half_Len_JawJaw = _Half_Len_JawJaw
            Me.U_Eye_Round_Dia = _U_Eye_Round_Dia
            Me.Weight_JawEye = _Weight_JawEye
            Me.Half_Len_JawEye = _Half_Len_JawEye

        End Sub

        ''' <summary>
        ''' The table name comes from the GW_Turnbuckle value. If no table has that name, Tables
        ''' returns Nothing, Copy throws into the catch, and DtTurnbuckle keeps its previous table.
        ''' </summary>
        Public Sub ReadDataFromTurnbuckleXML()
            Try
                dsTurnbuckleXMLdata = New DataSet()
                dsTurnbuckleXMLdata.ReadXml(TurnbuckleFilePath)
                DtTurnbuckle = dsTurnbuckleXMLdata.Tables(GW_Turnbuckle).Copy()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Diameter-only lookup: the first row with an equal Dia is used whatever its take-up. Dia
        ''' is not written, and with no match every property keeps its value.
        ''' </summary>
        Public Sub GetTurnbuckleData(Dia As Double)
            Try
                ReadDataFromTurnbuckleXML()
                Dim Fltr As String

                ' Invariant formatting gives the dot separator the filter expression needs in any
                ' culture.
                Fltr = "Convert(Dia, 'System.Decimal') =" & Dia.ToString(System.Globalization.CultureInfo.InvariantCulture)
                Dim dr As DataRow() = DtTurnbuckle.Select(Fltr)

                If dr.Length > 0 Then
                    ' For a numeric value, Convert.ToInt32 rounds halves to even, so 2.5 gives 2
                    ' and 3.5 gives 4. Text must be a whole number, or the lookup stops in the
                    ' catch after the earlier properties are written.
                    Me.Take_Up = Convert.ToInt32(dr(0)("Take_Up"))
                    Me.Work_Load = Convert.ToDouble(dr(0)("Work_Load"))
                    Me.Weight = Convert.ToDouble(dr(0)("Weight"))
                    Me.B_Jaw_Width = Convert.ToDouble(dr(0)("B_Jaw_Width"))
                    Me.G_Jaw_Depth = Convert.ToDouble(dr(0)("G_Jaw_Depth"))
                    Me.S_Eye_ID = Convert.ToDouble(dr(0)("S_Eye_ID"))
                    Me.OO_Pin_Dia = Convert.ToDouble(dr(0)("OO_Pin_Dia"))
                    Me.Half_Len_JawJaw = Convert.ToDouble(dr(0)("Half_Len_JawJaw"))
                    Me.U_Eye_Round_Dia = Convert.ToDouble(dr(0)("U_Eye_Round_Dia"))
                    Me.Weight_JawEye = Convert.ToDouble(dr(0)("Weight_JawEye"))
                    Me.Half_Len_JawEye = Convert.ToDouble(dr(0)("Half_Len_JawEye"))

                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Matches diameter and take-up together by scanning rows, not by a filter expression, and
        ''' compares the values Val produces.
        ''' </summary>
        Public Sub GetTurnbuckleData(Dia As Double, TakeUp As Integer)
            Try
                ReadDataFromTurnbuckleXML()
                Dim DtselectTurnbuckle As DataTable = DtTurnbuckle.Copy
                For Each dr As DataRow In DtselectTurnbuckle.Rows
                    ' Val reads the text with a dot as decimal separator whatever the culture, and
                    ' stops at the first character it cannot use, so text that does not start with
                    ' a number gives 0.
                    Dim Tmp_Dia As Double = Val(dr("Dia"))
                    Dim Tmp_Take_Up As Double = Val(dr("Take_Up"))
                    ' And evaluates both comparisons. TakeUp is widened to Double, so 12 matches a
                    ' stored 12 or 12.0, but the diameter must equal the stored one exactly.
                    If Tmp_Dia = Dia And Tmp_Take_Up = TakeUp Then
                        ' This assigns the ByVal parameter, not the Dia property, so Me.Dia stays
                        ' as it was.
                        Dia = Val(dr("Dia"))
                        Me.Take_Up = Val(dr("Take_Up"))
                        Me.Work_Load = Val(dr("Work_Load"))
                        Me.Weight = Val(dr("Weight"))
                        Me.B_Jaw_Width = Val(dr("B_Jaw_Width"))
                        Me.G_Jaw_Depth = Val(dr("G_Jaw_Depth"))
                        Me.S_Eye_ID = Val(dr("S_Eye_ID"))
                        Me.OO_Pin_Dia = Val(dr("OO_Pin_Dia"))
                        Me.Half_Len_JawJaw = Val(dr("Half_Len_JawJaw"))
                        Me.U_Eye_Round_Dia = Val(dr("U_Eye_Round_Dia"))
                        Me.Weight_JawEye = Val(dr("Weight_JawEye"))
                        Me.Half_Len_JawEye = Val(dr("Half_Len_JawEye"))
                        ' Only the first row with both values equal is used; with no match, all
                        ' properties keep their earlier values.
                        Exit For
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Returns a size string taken from the turnbuckle table, or a single space when the table
        ''' has no rows. Unlike the lookups it has no Try, so if DtTurnbuckle is still Nothing after
        ''' the read, Copy throws to the caller.
        ''' </summary>
        Public Function CalculateAdjSize(BS As Double, GuySettings As clsSettings_Guy, Optional ASD As Boolean = False) As String
            ' Guy Working Capacity(1 Guy)
            ' W = BS / SF(Guys)

            ' Adjust Size(if any size Not found)
            ' 1 Guy = 784 kN (176, 238 lb)
            ' Tmp_Size_1 = 784 / (1X1) = 784
            ' Tmp_Size_2 = 784 / (1X2) = 1568

            ' Size available =  12Tx12T = 1575 > 1568  <----- Selected By program
            ' Adjusted size = 1575*2 
            Dim AdjSize As String = " "
            Dim WorkLoad As Double
            ' A zero or negative strength is replaced by 784 before dividing.
            If BS <= 0 Then BS = 784.0
            Dim GuyWorkingCapacity_Tmp As Double = 0
            ' Divides by the ASD or the strength safety factor from GuySettings: BS = 784 with a
            ' factor of 2 needs a working load of 392. A factor of 0 gives positive infinity,
            ' which no finite Work_Load reaches, so the fallback runs.
            If ASD = True Then
                GuyWorkingCapacity_Tmp = BS / GuySettings.Guy_SF_ASD
            Else

                GuyWorkingCapacity_Tmp = BS / GuySettings.Guy_SF_Strength
            End If
            ReadDataFromTurnbuckleXML()
            Dim DtselectTurnbuckle As DataTable = DtTurnbuckle.Copy
            ' Rows are scanned in file order and the first adequate one wins, so the result is the
            ' smallest adequate size only if the file lists rows by rising load.
            For Each dr As DataRow In DtselectTurnbuckle.Rows
                ' A Work_Load that TryParse rejects, under the current culture, counts as 0 and
                ' never qualifies unless the requirement is 0 or less.
                Double.TryParse(dr("Work_Load").ToString, WorkLoad)
                If WorkLoad >= GuyWorkingCapacity_Tmp Then
                    ' The result joins the stored Dia and Take_Up texts with X; Dia 12 and Take_Up
                    ' 12 give 12X12.
                    AdjSize = dr("Dia").ToString & "X" & dr("Take_Up").ToString
                    Exit For
                End If
            Next

            ' AdjSize starts as a single space, and it still equals that only when no row covered
            ' the load.
            If (AdjSize = " " Or AdjSize Is Nothing) Then
                Dim Max As Double = 0
                Dim rows() As DataRow = Nothing
                For Each dr As DataRow In DtselectTurnbuckle.Rows
                    Double.TryParse(dr("Work_Load").ToString, WorkLoad)
                    ' The first row always seeds Max, and a later row replaces it only with a
                    ' strictly greater load, so on ties the earlier row stays.
                    If rows Is Nothing OrElse WorkLoad > Max Then
                        Max = WorkLoad
                        rows = {dr}
                    End If
                Next
                If rows IsNot Nothing AndAlso rows.Length > 0 Then
                    AdjSize = rows(0)("Dia").ToString & "X" & rows(0)("Take_Up").ToString
                    ' Marks that the returned row's Work_Load falls short of the requirement,
                    ' since no row met it in the first pass.
                    Isturnbuckle = True
                End If
            End If
            Return AdjSize
        End Function
    End Class

    ''' <summary>
    ''' Same list pattern as the other collections, typed to clsTurnbuckle.
    ''' </summary>
    Public Class clsTurnbuckle_Collection
        Inherits CollectionBase

        ' Elevation Adjust
        Public Elev_Adj As Double

        ''' <summary>
        ''' _Take_Up arrives as Double and CInt rounds it, halves to even, so 2.5 becomes 2 and 3.5
        ''' becomes 4; values outside the Int32 range throw OverflowException.
        ''' </summary>
        Public Sub Add(_Dia As Double, _Take_Up As Double, _Work_Load As Double, _Weight As Double,
                       _B_Jaw_Width As Double, _G_Jaw_Depth As Double, _S_Eye_ID As Double,
                       _OO_Pin_Dia As Double, _Half_Len_JawJaw As Double, _U_Eye_Round_Dia As Double,
                       _Weight_JawEye As Double, _Half_Len_JawEye As Double)
            Dim Inst As New clsTurnbuckle
            ' Calling the function from the class
            Inst.SetAll(_Dia, CInt(_Take_Up), _Work_Load, _Weight, _B_Jaw_Width, _G_Jaw_Depth, _S_Eye_ID, _OO_Pin_Dia, _Half_Len_JawJaw, _U_Eye_Round_Dia, _Weight_JawEye, _Half_Len_JawEye)

            List.Add(Inst)
        End Sub

        Public Sub Add(Inst As clsTurnbuckle)
            List.Add(Inst)
        End Sub

        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                MessageBox.Show("Index Not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As clsTurnbuckle
            Get
                Return CType(List.Item(index), clsTurnbuckle)
            End Get
        End Property

        ''' <summary>
        ''' The copy shares the clsTurnbuckle objects and starts with Elev_Adj at 0.
        ''' </summary>
        Public Function Clone() As clsTurnbuckle_Collection
            Dim TmpCln As New clsTurnbuckle_Collection

            For Each Inst As clsTurnbuckle In List
                TmpCln.Add(Inst)
            Next

            Return TmpCln
        End Function
    End Class
#End Region

#Region "Take UP"

    Partial Public Class clsTakeUp


#Region "Private fields"

        ''' <summary>
        ''' Resolved against the application base directory, like the other catalog files.
        ''' </summary>
        Private TakeUpFilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TakeUp.xml")
        Private dsTakeUpXMLdata As DataSet
        Private _dtTakeUp As DataTable

        Private _Dia_Strand As Double
        Private _Dia_Rope As Double
        ''' <summary>
        ''' Integer here, while clsTurnbuckle keeps Take_Up as a Double.
        ''' </summary>
        Private _Take_Up As Integer
        Private _PartNo As Integer
        Private _A_Overall_Length As Double
        Private _B_Guy_Hole_Dia As Double
        Private _C_Rod_Spacing As Double
        Private _D_Rod_Dia As Double
        Private _D_Pin_Dia As Double
        Private _E_Rod_Travel_Length As Double
        Private _H_Jaw_Spacing As Double
        Private _J_Carriage_Length As Double
        Private _K_Karriage_Depth As Double
        Private _P_Eye_Depth As Double
        Private _R_Jaw_Depth As Double
        Private _T_Eye_Edge_Dist As Double
        Private _V_Jaw_Thk As Double
        Private _Y_Carriage_Width As Double
        Private _Half_Len As Double
        Private _Capacity As Integer
#End Region


#Region "Public Properties"

        Public Property Dia_Strand() As Double
            Get
                Return _Dia_Strand
            End Get
            Set(ByVal Value As Double)
                _Dia_Strand = Value
            End Set
        End Property
        Public Property Dia_Rope() As Double
            Get
                Return _Dia_Rope
            End Get
            Set(ByVal Value As Double)
                _Dia_Rope = Value
            End Set
        End Property
        Public Property Take_Up() As Integer
            Get
                Return _Take_Up
            End Get
            Set(ByVal Value As Integer)
                _Take_Up = Value
            End Set
        End Property
        Public Property PartNo() As Integer
            Get
                Return _PartNo
            End Get
            Set(ByVal Value As Integer)
                _PartNo = Value
            End Set
        End Property
        Public Property A_Overall_Length() As Double
            Get
                Return _A_Overall_Length
            End Get
            Set(ByVal Value As Double)
                _A_Overall_Length = Value
            End Set
        End Property
        Public Property B_Guy_Hole_Dia() As Double
            Get
                Return _B_Guy_Hole_Dia
            End Get
            Set(ByVal Value As Double)
                _B_Guy_Hole_Dia = Value
            End Set
        End Property
        Public Property C_Rod_Spacing() As Double
            Get
                Return _C_Rod_Spacing
            End Get
            Set(ByVal Value As Double)
                _C_Rod_Spacing = Value
            End Set
        End Property
        Public Property D_Rod_Dia() As Double
            Get
                Return _D_Rod_Dia
            End Get
            Set(ByVal Value As Double)
                _D_Rod_Dia = Value
            End Set
        End Property
        Public Property D_Pin_Dia() As Double
            Get
                Return _D_Pin_Dia
            End Get
            Set(ByVal Value As Double)
                _D_Pin_Dia = Value
            End Set
        End Property
        Public Property E_Rod_Travel_Length() As Double
            Get
                Return _E_Rod_Travel_Length
            End Get
            Set(ByVal Value As Double)
                _E_Rod_Travel_Length = Value
            End Set
        End Property
        Public Property H_Jaw_Spacing() As Double
            Get
                Return _H_Jaw_Spacing
            End Get
            Set(ByVal Value As Double)
                _H_Jaw_Spacing = Value
            End Set
        End Property
        Public Property J_Carriage_Length() As Double
            Get
                Return _J_Carriage_Length
            End Get
            Set(ByVal Value As Double)
                _J_Carriage_Length = Value
            End Set
        End Property
        Public Property K_Karriage_Depth() As Double
            Get
                Return _K_Karriage_Depth
            End Get
            Set(ByVal Value As Double)
                _K_Karriage_Depth = Value
            End Set
        End Property
        Public Property P_Eye_Depth() As Double
            Get
                Return _P_Eye_Depth
            End Get
            Set(ByVal Value As Double)
                _P_Eye_Depth = Value
            End Set
        End Property
        Public Property R_Jaw_Depth() As Double
            Get
                Return _R_Jaw_Depth
            End Get
            Set(ByVal Value As Double)
                _R_Jaw_Depth = Value
            End Set
        End Property
        Public Property T_Eye_Edge_Dist() As Double
            Get
                Return _T_Eye_Edge_Dist
            End Get
            Set(ByVal Value As Double)
                _T_Eye_Edge_Dist = Value
            End Set
        End Property
        Public Property V_Jaw_Thk() As Double
            Get
                Return _V_Jaw_Thk
            End Get
            Set(ByVal Value As Double)
                _V_Jaw_Thk = Value
            End Set
        End Property
        Public Property Y_Carriage_Width() As Double
            Get
                Return _Y_Carriage_Width
            End Get
            Set(ByVal Value As Double)
                _Y_Carriage_Width = Value
            End Set
        End Property
        Public Property Half_Len() As Double
            Get
                Return _Half_Len
            End Get
            Set(ByVal Value As Double)
                _Half_Len = Value
            End Set
        End Property

#End Region


    End Class

#End Region


End Module
