' Holds a tower's guy sets and the guy system that owns them, and reads or writes both as named
' key lines through LineIO. clsGuySys.FileIO writes guys per set and the symmetry flag, then
' passes the same reader and writer to the guy set collection, the DM sets and the settings, so
' that call order fixes the order in the file. Each guy set writes its own fields and then hands
' the stream to its hardware and lug objects. The Extract path writes only the guy sets inside an
' elevation band, with elevations measured from the band bottom.
Option Explicit On
Imports RallaVik.MecaraEnums
Imports RallaVik.MathFunctions
Imports RallaVik.ValretroFileIO
Imports Bluebit.MatrixLibrary
Partial Public Module Module_Guys

    Partial Public Class clsGuySet_Collection
        Inherits CollectionBase

        ''' <summary>
        ''' One sequence of LineIO calls serves both reading and writing, so the key order here is
        ''' the file layout. ReadOrWrite is compared with the exact upper-case strings "WRITE" and
        ''' "READ". TopEl and BotEl filter only when Extract is True, but they are always passed on
        ''' to Hardware and GuyLug.
        ''' </summary>
        Public Sub FileIO(ByVal Variable As String, ByVal objSR As System.IO.StreamReader, ByVal objSW As System.IO.StreamWriter, _
                                   ByVal ReadOrWrite As String, ByVal Extract As Boolean, ByVal TopEl As Double, ByVal BotEl As Double)

            If Extract = False Then

                'Read/Write Guy Sets Info
                Dim NumGuySets As Integer = 0
                ' On read, NumGuySets stays 0 here and the _Guy_Num line supplies the count. On
                ' write it is the current list size.
                If ReadOrWrite = "WRITE" Then NumGuySets = List.Count
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_Guy_Num", NumGuySets, 0)

                If NumGuySets > 0 Then

                    Dim i As Integer
                    For i = 0 To NumGuySets - 1

                        Dim objGuyPt As New clsGuySet
                        ' On write the new object is replaced by the stored set. On read the empty
                        ' set is filled by the calls below and appended at the end of the loop.
                        If ReadOrWrite = "WRITE" Then objGuyPt = List.Item(i) Else 'CollectionBase list of objects

                        ' Key prefix per set: with Variable "T1" and i = 2, keys read like
                        ' T1_GUYSET_2_Guy_Elev.
                        Dim V As String = Variable & "_GUYSET_" & Trim(CStr(i))
                        With objGuyPt
                            Dim ID As String = LTrim(RTrim(Str(i)))
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Elev", .Elev, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_DM_Num", .DM_Num, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Orien_Num", .Orien_Num, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Dia", .Dia, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Type", .Type_Guy, Guy_Type_EXIWRC)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Pretension", .Pretension, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_BS", .BS, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Modulus", .Modulus, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Area", .Area, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Wt", .Wt, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_DM_Offset_Elev", .DM_Offset_Elev, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_DM_Offset_Rad", .DM_Offset_Rad, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Eff", .Eff, 0)
                            ' These three keys also append the index, so for i = 2 the key is
                            ' T1_GUYSET_2_Guy_StkEff2. Str(2) gives " 2", which the trims reduce
                            ' to "2".
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_StkEff" & ID, .StkEff, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_DemEff" & ID, .DeMEff, 0)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_GuysPerSet" & ID, .GuysPerSet, 3)
                            LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Lug_Type", .Lug_Type, "NONE")  'Must occur before lug object

                            ' Hardware and lug keys use the same prefix V, so each set's block in
                            ' the file ends with them.
                            .Hardware.FileIO(V, objSR, objSW, ReadOrWrite, Extract, TopEl, BotEl)
                            .GuyLug.FileIO(V, objSR, objSW, ReadOrWrite, Extract, TopEl, BotEl)

                            ' Val turns each field's value into a number, and text with no leading
                            ' number gives 0. DM_Num and Orien_Num then go through CInt, which
                            ' rounds halves to even.
                            .Elev = Val(.Elev)
                            .DM_Num = CInt(Val(.DM_Num))
                            .Orien_Num = CInt(Val(.Orien_Num))
                            .Dia = Val(.Dia)
                            .Pretension = Val(.Pretension)
                            .BS = Val(.BS)
                            .Modulus = Val(.Modulus)
                            .Area = Val(.Area)
                            .Wt = Val(.Wt)
                            .DM_Offset_Elev = Val(.DM_Offset_Elev)
                            .DM_Offset_Rad = Val(.DM_Offset_Rad)

                        End With

                        ' Only a read appends the filled set. A write leaves the list unchanged.
                        If ReadOrWrite = "READ" Then List.Add(objGuyPt)

                    Next
                End If
            Else

                'Extract to Arraylist and set Guy numbers as a negative number to avoid conflict with instructions for this group
                Dim ObjGuys As New clsGuySet_Collection
                Dim i As Integer
                ' A set is kept when BotEl < Elev <= TopEl. With BotEl 100 and TopEl 200, sets at
                ' 100, 150 and 200 keep only 150 and 200, so a set exactly on a band bottom
                ' belongs to the band below.
                For i = 0 To List.Count - 1
                    Dim objGuy As clsGuySet = List.Item(i)
                    If objGuy.Elev <= TopEl And objGuy.Elev > BotEl Then
                        ObjGuys.Add(objGuy)
                    End If
                Next

                ' The count written is the filtered count, and keys are renumbered from 0 within
                ' the band instead of using the original list indexes.
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_Guy_Num", ObjGuys.Count, 0)

                For i = 0 To ObjGuys.Count - 1

                    Dim V As String = Variable & "_GUYSET_" & Trim(CStr(i))
                    Dim objGuy As clsGuySet = ObjGuys.Item(i)
                    Dim ID As String = LTrim(RTrim(Str(i)))
                    With objGuy
                        ' Elevation is written relative to the band bottom, so Elev 150 with BotEl
                        ' 100 is written as 50. The expression is a temporary, so the stored set
                        ' keeps its absolute elevation.
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Elev", .Elev - BotEl, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_DM_Num", .DM_Num, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Orien_Num", .Orien_Num, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Dia", .Dia, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Type", .Type_Guy, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Pretension", .Pretension, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_BS", .BS, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Modulus", .Modulus, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Area", .Area, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Wt", .Wt, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_DM_Offset_Elev", .DM_Offset_Elev, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_DM_Offset_Rad", .DM_Offset_Rad, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Eff", .Eff, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_StkEff" & ID, .StkEff, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_DemEff" & ID, .DeMEff, 0)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_GuysPerSet" & ID, .GuysPerSet, 3)
                        LineIO(objSR, objSW, ReadOrWrite, V & "_Guy_Lug_Type", .Lug_Type, "NONE")  'Must occur before lug object

                        ' Extract is passed down so that hardware and lug follow the same band
                        ' mode.
                        .Hardware.FileIO(V, objSR, objSW, ReadOrWrite, Extract, TopEl, BotEl)
                        .GuyLug.FileIO(V, objSR, objSW, ReadOrWrite, Extract, TopEl, BotEl)
                    End With

                Next
            End If 'extract/insert

        End Sub

        ''' <summary>
        ''' Builds a new collection from clones of each guy set, in the same order.
        ''' </summary>
        Public Function Clone() As clsGuySet_Collection
            Clone = New clsGuySet_Collection
            For Each objGuySet As clsGuySet In List
                Dim temp As clsGuySet = objGuySet.Clone
                Clone.Add(temp.Clone)
            Next
        End Function
        ''' <summary>
        ''' Elevations are returned in list order, unsorted.
        ''' </summary>
        Public Function Arraylist_Elev() As ArrayList
            Arraylist_Elev = New ArrayList
            For Each objGuySet As clsGuySet In List
                Arraylist_Elev.Add(objGuySet.Elev)
            Next
        End Function
        ''' <summary>
        ''' Only the first guy set's hardware is checked, and an empty GuyTerm counts as not
        ''' entered. List.Item(0) throws ArgumentOutOfRangeException on an empty collection, so
        ''' callers need at least one set.
        ''' </summary>
        Public Function Hardware_Entered() As Boolean

            Dim objGuySet As clsGuySet = List.Item(0)
            Dim objHdwr As clsGuyHardware = objGuySet.Hardware
            If objHdwr.GuyTerm = "" Then Return False Else Return True

        End Function
        Public Sub Clear_Arraylist()

            For Each objGuy As clsGuySet In List
                objGuy.Clear_Arraylists()
            Next

        End Sub
        ''' <summary>
        ''' Each set gets its list position i along with the shared members and tensions, so that
        ''' numbering follows the collection's order.
        ''' </summary>
        Public Sub Set_Guy_Memb_Props(ByRef Members As Valretro_FEA.clsMemb_Collection, ByVal LoadNum As Integer, _
                                      ByRef Tensions As clsGuyTension_Collection)

            For i As Integer = 0 To List.Count - 1
                Dim objGuy As clsGuySet = List.Item(i)
                objGuy.Set_Guy_Memb_Props(Members, LoadNum, Tensions, i)
            Next

        End Sub
        ''' <summary>
        ''' Same walk as Set_Guy_Memb_Props, but for the dummy members, again passing each set's
        ''' list position.
        ''' </summary>
        Public Sub Set_Dummy_Memb_Props(ByRef Members As Valretro_FEA.clsMemb_Collection, ByVal LoadNum As Integer, _
                                   ByRef Tensions As clsGuyTension_Collection)

            For i As Integer = 0 To List.Count - 1
                Dim objGuy As clsGuySet = List.Item(i)
                objGuy.Set_Dummy_Memb_Props(Members, LoadNum, Tensions, i)
            Next

        End Sub
        ''' <summary>
        ''' Inserting shifts every later set up one place, which changes their file key numbers and
        ''' the index given to the member property calls.
        ''' </summary>
        Public Sub Insert(ByVal index As Integer, ByVal guyInst As clsGuySet)
            List.Insert(index, guyInst)
        End Sub
    End Class

    Partial Public Class clsGuySys

        Private _GuySetNo As Integer
        Private _GuysPerSet As Integer
        ''' <summary>
        ''' SetAll and Clone replace these collections as a whole instead of editing them in place.
        ''' </summary>
        Public GuySets As New clsGuySet_Collection
        Public DMSets As New clsDMSet_Collection
        Public Elev_Adj As Double
        ''' <summary>
        ''' Because this field is public, assigning it directly skips the copying to each guy set
        ''' that the Settings property does.
        ''' </summary>
        Public _Settings As New clsSettings_Guy

        ''' <summary>
        ''' The setter copies the value only to the guy sets present at that moment. Sets added
        ''' later keep their own value.
        ''' </summary>
        Public Property GuysPerSet As Integer
            Get
                Return _GuysPerSet
            End Get
            Set(value As Integer)
                _GuysPerSet = value
                For Each guySet As clsGuySet In GuySets
                    guySet.GuysPerSet = value
                Next
            End Set
        End Property

        Public Property GuySetNo As Integer
            Get
                Return _GuySetNo
            End Get
            Set(value As Integer)
                _GuySetNo = value
            End Set
        End Property

        ''' <summary>
        ''' The setter gives every current guy set this same settings object, not a copy.
        ''' </summary>
        Public Property Settings As clsSettings_Guy
            Get
                Return _Settings
            End Get
            Set(value As clsSettings_Guy)
                _Settings = value
                For Each guySet As clsGuySet In GuySets
                    guySet.Settings = value
                Next
            End Set
        End Property

        ''' <summary>
        ''' GuysPerSet is assigned before GuySets is replaced, so the new sets keep their own
        ''' GuysPerSet values and do not receive this one.
        ''' </summary>
        Public Sub SetAll(_Guys_Per_Set As Integer, _Symmetrical As Boolean,
                          _GuySet As clsGuySet_Collection, _DMSet As clsDMSet_Collection)

            GuysPerSet = _Guys_Per_Set
            Symmetrical = _Symmetrical
            GuySets = _GuySet.Clone()
            DMSets = _DMSet.Clone()
        End Sub

        ''' <summary>
        ''' File order is guys per set, symmetry, guy sets, DM sets, then settings. Reading needs
        ''' this same order.
        ''' </summary>
        Public Sub FileIO(ByVal Variable As String, ByVal objSR As System.IO.StreamReader, ByVal objSW As System.IO.StreamWriter, _
                           ByVal ReadOrWrite As String, ByVal Extract As Boolean, ByVal TopEl As Double, ByVal BotEl As Double)

            'Read/Write Guy Sets Info
            LineIO(objSR, objSW, ReadOrWrite, Variable & "_Guy_Guys_Per_Set", GuysPerSet, 3)
            LineIO(objSR, objSW, ReadOrWrite, Variable & "_Guy_Symmetrical", Symmetrical, True)
            GuySets.FileIO(Variable, objSR, objSW, ReadOrWrite, Extract, TopEl, BotEl)
            DMSets.FileIO(Variable, objSR, objSW, ReadOrWrite, Extract, TopEl, BotEl)
            ' Settings are written without the Extract, TopEl or BotEl arguments, so a band
            ' extract still carries the full settings.
            Settings.FILEIO(objSR, objSW, ReadOrWrite)

        End Sub
        ''' <summary>
        ''' Settings is assigned through the property, so the cloned settings reach every cloned guy
        ''' set. GuysPerSet is set before GuySets, so its setter reaches none of them.
        ''' </summary>
        Public Function Clone() As clsGuySys
            Clone = New clsGuySys
            With Clone
                .GuysPerSet = Me.GuysPerSet
                .Symmetrical = Me.Symmetrical
                .GuySets = Me.GuySets.Clone
                .DMSets = Me.DMSets.Clone
                .Elev_Adj = Me.Elev_Adj
                .Settings = Me.Settings.Clone
            End With
            Return Clone
        End Function

        Public Function Arraylist_Elev() As ArrayList


            Arraylist_Elev = New ArrayList



            Return Arraylist_Elev

        End Function

        ''' <summary>
        ''' Counts guy sets, not individual guys.
        ''' </summary>
        Public Function NumGuys() As Integer

            Return GuySets.Count

        End Function

        Public Function NumDM() As Integer

            Return DMSets.Count

        End Function

    End Class

End Module
