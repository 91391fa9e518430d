' Holds one stack baseplate's geometry, material and bolt data, and computes its weight, wind area
' and strength checks into output collections. clsBaseplate is loaded and saved either from a
' legacy sequential text file, found by keyword, or through a keyed stream reader/writer.
' Calculation_All drives the strength check. For each non-primary stress load case it takes the
' reactions at the first pinned restraint and calls Calculation. Calculation iterates the
' neutral-axis factor k through Ccval, Ctval, Zval and Jval, then sizes the plates, gussets, shell
' and welds using CC1val, CC2val, Gama1 and BoltELookup. Calculation overwrites tt1, tt2, N and
' the k/Cc lists on every call, so they reflect the last load case run, and only the controlling
' cases reach the final output.
Imports System.IO
Imports RallaVik.ValretroConversions
Imports RallaVik.ValretroFunctions
Imports RallaVik.ValretroGeneral
Imports RallaVik.ValretroGroup
Imports RallaVik.ValretroMessages
Imports RallaVik.ValretroMath
Imports RallaVik.ValretroEnums
Imports RallaVik.ValretroUnits


Public Module Baseplate_Module

    ''' <summary>
    ''' The type names are stored as text by FileIO and compared literally throughout clsBaseplate.
    ''' Editing one changes what saved files hold, and values already saved under the old text stop
    ''' matching.
    ''' </summary>
    Public Const BP_Type_None As String = "None"
    Public Const BP_Type_ChairCont As String = "Chair Continuous Plates"
    Public Const BP_Type_ChairSeg As String = "Chair Segmented Plate"
    Public Const BP_Type_Single As String = "Single Baseplate"
    Public Const BP_Type_SingleGus As String = "Single Baseplate with Gussets"

    ''' <summary>
    ''' A mutable record of one baseplate. Every input field is public and is read and written
    ''' directly by callers and by both file routines. Lengths are in inches and stresses in psi
    ''' unless a line converts them.
    ''' </summary>
    Public Class clsBaseplate

#Region "Baseplate Module Variables"

        ''' <summary>
        ''' Resolved against the running application's base directory, so the XML file has to sit
        ''' next to the executable. ReadDataFromAnchorChairXML reads it from here.
        ''' </summary>
        Private AnchorChairFilePath As String = Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "AnchorChair.xml")
        ''' <summary>
        ''' Filled by ReadDataFromAnchorChairXML. Clone assigns the same DataSet and DataTable
        ''' objects to the copy rather than duplicating them.
        ''' </summary>
        Private dsAnchorChairXMLdata As DataSet
        Private dtAnchorChair As DataTable

        ''' <summary>
        ''' Holds one of the BP_Type_* strings. A value that is none of them matches no type branch
        ''' in the weight, output or calculation routines.
        ''' </summary>
        Public Type As String                                       'Baseplate types
        Public ID As Double                                         'Inside Diameter of Baseplate
        Public OD As Double                                         'Outside Diameter of Baseplate
        Public BCD As Double                                        'Bolt Circle Diameter
        Public Num_Gusset As Integer                                'Number of gussets per bolt
        Public Econc As Double                                      'Modulus of Elasticity of Concrete
        Public NBolt As Integer                                     'Number of Bolts
        Public Dbolt As Double                                      'Diameter of Bolt
        ''' <summary>
        ''' Defaults to Dbolt + 0.5 in the constructor only. It is not kept in step when Dbolt
        ''' changes later.
        ''' </summary>
        Public Dbh As Double                                        'Diameter of Bolt Hole
        Public Fc As Double                                         'Allowable Concrete bearing stress
        Public Fbolt As Double                                      'Bolt ultimate tension stress - previously it was the allowable tension stress
        Public Pu As Double                                         'Ultimate Bolt Tensile stress
        Public Pwg As Double                                        'Weld metal allowable stress
        Public At As Double                                         'Segmented Plate Width
        Public Fyc As Double                                        'Yield Stress of Cold Baseplate Material
        Public Fyh As Double                                        'Yield Stress of Hot Baseplate Material
        Public Tb As Double                                         'Thickness of Bottom Plate
        Public Tt As Double                                         'Thickness of Top Plate
        Public u As Double                                          'Poisons Ratio for Baseplate Materail
        Public Hg As Double                                         'Height of the Gusset
        Public Tg As Double                                         'Thickness of the Gusset
        Public Wg As Double                                         'Width of the Gusset
        Public TempC As Double                                      'Cold Temperature
        Public TempH As Double                                      'Hot Temperature
        Public Eh As Double                                         'Modulus of Elasticity at Hot Temp for Trunnion
        Public Ec As Double                                         'Modulus of Elasticity at Cold Temp for Trunnion
        Public Density As Double                                    'Density of the Baseplate
        Public CA As Double                                         'Corrosion allowance for the bolt
        Public Material As String                                   'Material
        Public Pw As Double                                         'Plate washer width
        Public Pl As Double                                         'Plate washer Length
        Public Pdh As Double                                        'Plate washer Bolt hole
        Public Pt As Double                                         'Plate washer thickness
        Public Fw As Double                                         'Fillet Welds
        Public Bolt_Matl As String                                  'Anchor bolt material
        ''' <summary>
        ''' A minimum bolt spacing in multiples of the bolt diameter. Calculation compares it with
        ''' the chord between neighbouring bolts divided by Dbolt.
        ''' </summary>
        Public Spacing As Double                                    'Spacing of bolts
        Public BaseplateIndex As Integer

        ''' <summary>
        ''' Receives the k value of each iteration pass in Calculation. It is cleared at the start
        ''' of each call, so it holds only the most recent load case.
        ''' </summary>
        Public List_Kval As New ArrayList
        ''' <summary>
        ''' The equivalent ring thickness of all bolts, NBolt·Ab/(π·BCD), set by Calculation for the
        ''' last load case run.
        ''' </summary>
        Public tt1 As Double
        ''' <summary>
        ''' The radial plate width (OD − ID)/2 less tt1, set by Calculation.
        ''' </summary>
        Public tt2 As Double
        ''' <summary>
        ''' The modular ratio of the shell element's modulus to Econc, set by Calculation and kept
        ''' after the call.
        ''' </summary>
        Public N As Double
        ''' <summary>
        ''' Receives the interpolated Cc of each iteration pass in Calculation. It is cleared at the
        ''' start of each call together with List_Kval.
        ''' </summary>
        Public List_Cc As New ArrayList

        ''' <summary>
        ''' Saved and loaded through FileIO after all the plate fields. Clone shares this same
        ''' collection object with the copy.
        ''' </summary>
        Public Chg_Viewport As New clsEntityChange_Collection       'Changes in viewport from, to levels 

        ''' <summary>
        ''' This flag only affects the bolt load. When it is True, Calculation uses 4·M/(N·Dbc) −
        ''' V/N even if the iteration converged.
        ''' </summary>
        Public TensionSTS As Boolean                                'True = Use algorithm in STS checklist, False = Use Brownell and Young method

        Public Elev_Adj As Double                                   'Baseplate elevation is raised/lowered by this value to make elements match up

#End Region

        ''' <summary>
        ''' Reads the baseplate block from a legacy sequential text file. It scans to the '=' line
        ''' naming "baseplate", discards the next line, then reads fields with Input in a fixed
        ''' order that must match the file layout exactly. versionnum gates fields added later.
        ''' Below 5160 Fbolt is divided by 0.33 (15000 becomes about 45455) and a message asks the
        ''' user to verify it. Spacing is read only above 5123 and is otherwise forced to 8.
        ''' TensionSTS is read only from 5154 on. When the keyword is missing (code 99), every field
        ''' keeps its current value.
        ''' </summary>
        Public Sub FileIO_v5295(ByVal filename As String, ByVal versionnum As Integer)
            Dim Filenum As Integer 'file number for windows file IO
            Try
                Dim LineStr As String
                Dim keyword As Short
                Dim BaseplateNum As Integer
                Dim index As Short
                BaseplateNum = 0
                ' FreeFile supplies an unused file number. The number is closed both on the normal
                ' path and in the Catch, so a failing read does not leave the file open.
                Filenum = FreeFile()
                FileOpen(Filenum, filename, OpenMode.Input)
                Seek(Filenum, 1)
                ' findkeyword takes the file number ByRef as a Short. It is passed through this
                ' Short copy and copied back afterwards.
                index = Filenum
                ' When this returns with code 0, the file is positioned just after the keyword
                ' line.
                Call findkeyword(index, "baseplate", keyword)
                Filenum = index
                If keyword <> 99 Then
                    ' The line following the keyword line is read and discarded before the first
                    ' value.
                    LineStr = LineInput(Filenum)
                    Dim sback As Integer
                    Input(Filenum, sback)
                    ' Codes 0 to 4 map to the five type constants. Any other code leaves Type as
                    ' it was before the read.
                    If sback = 0 Then
                        Type = BP_Type_None
                    ElseIf sback = 1 Then
                        Type = BP_Type_Single
                    ElseIf sback = 2 Then
                        Type = BP_Type_SingleGus
                    ElseIf sback = 3 Then
                        Type = BP_Type_ChairCont
                    ElseIf sback = 4 Then
                        Type = BP_Type_ChairSeg
                    End If
                    Input(Filenum, Num_Gusset)
                    Input(Filenum, OD)
                    Input(Filenum, ID)
                    Input(Filenum, BCD)
                    Input(Filenum, Dbolt)
                    Input(Filenum, NBolt)
                    Input(Filenum, Dbh)
                    Input(Filenum, Fbolt)
                    ' Older files stored an allowable stress rather than the ultimate one.
                    ' Dividing by 0.33 reverses the ASD factor that Calculation applies, e.g.
                    ' 15000 becomes about 45455 psi.
                    If versionnum < 5160 Then
                        Fbolt = Fbolt / 0.33
                        MsgBox("baseplate - the user is now required to enter the bolting ultimate tensile stress (previously allowable tensile stress).  this value has been approximated by taking the value you originally entered and multiplying by 3; however, please go to the baseplate screen and verify the value is correct.")
                    End If
                    Input(Filenum, Econc)
                    Input(Filenum, Fc)
                    Input(Filenum, Wg)
                    Input(Filenum, Hg)
                    Input(Filenum, At)
                    Input(Filenum, Tt)
                    Input(Filenum, Tb)
                    Input(Filenum, Tg)
                    Input(Filenum, u)
                    Input(Filenum, Fyc)
                    Input(Filenum, Fyh)
                    Input(Filenum, Ec)
                    Input(Filenum, Eh)
                    Input(Filenum, Density)
                    Input(Filenum, TempC)
                    Input(Filenum, TempH)
                    Input(Filenum, CA)
                    Input(Filenum, Material)
                    Input(Filenum, Pw)
                    Input(Filenum, Pl)
                    Input(Filenum, Pt)
                    Input(Filenum, Pdh)
                    Input(Filenum, Bolt_Matl)
                    Input(Filenum, Fw)
                    ' Files at or below version 5123 carry no spacing field, so the minimum
                    ' spacing falls back to 8 bolt diameters.
                    If versionnum > 5123 Then
                        Input(Filenum, Spacing)
                    Else
                        Spacing = 8
                    End If
                    ' Below 5154 there is no TensionSTS value in the file, so the field keeps
                    ' whatever the object already held.
                    If versionnum >= 5154 Then
                        Input(Filenum, TensionSTS)
                    End If
                End If
                FileClose(Filenum)
            Catch ex As System.Exception
                ' Filenum is still 0 only when FreeFile itself has not run, so a failure before
                ' opening skips the close.
                If Filenum > 0 Then FileClose(Filenum)
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Reads lines from the open file number until it finds one whose first non-blank
        ''' character, after StripQuotesEnds, is '=' and whose remaining text equals keyword,
        ''' ignoring case and surrounding blanks. On a match it returns at once with retval 0,
        ''' leaving the file positioned on the following line. Running out of lines sets retval to
        ''' 99. The loop reads before it tests EOF, so the file must not already be at its end when
        ''' this is called.
        ''' </summary>
        Public Sub findkeyword(ByRef index As Short, ByRef keyword As String, Optional ByRef retval As Short = 0)
            'Feb 07, 2008 - changed integer to short
            Static LineString As String
            ' These Static locals keep their values between calls, but each one is overwritten
            ' before it is read, so no search depends on an earlier one.
            Static Current_Pos As String
            Static line_end As Short
            Static Word As String
            Static Key_Word As String
            Try
                retval = 0
                Do
                    'Loop Through File Until Keyword is Found or EOF
                    LineString = LineInput(index)
                    Word = StripQuotesEnds(LineString)

                    'See if the Current Line/Position has the KeyWord in it.
                    Current_Pos = Left(LTrim(Word), 1)
                    If Current_Pos = "=" Then
                        ' Drops the leading '=' and trims the rest. For example, "= Baseplate "
                        ' becomes "Baseplate", which matches the keyword "baseplate".
                        Word = RTrim(LTrim(Mid(LTrim(Word), 2)))
                        line_end = Len(Word)
                        Key_Word = Right(Word, line_end)
                        If UCase(Trim(Key_Word)) = UCase(Trim(keyword)) Then
                            Exit Sub
                        End If
                    End If

                    ' Testing EOF after the comparison means a keyword on the very last line is
                    ' still found.
                    If EOF(index) Then Exit Do
                Loop
                If EOF(index) Then retval = 99
            Catch ex As System.Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Builds the path of a "ValretroStack" folder under the user's application data folder. It
        ''' only returns the path and creates nothing on disk.
        ''' </summary>
        Private ReadOnly Property getAppDataPath() As String
            Get
                Dim appDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\ValretroStack"
                Return appDataPath
            End Get
        End Property

        ''' <summary>
        ''' Sets working defaults, so a new baseplate only needs its diameters and type to be
        ''' usable. Type starts as None, which makes Wt_COG, Generate_Output, WindArea and
        ''' Calculation_All skip the plate. Dbh (1.5) and Pdh (1.125) are derived from the default
        ''' Dbolt of 1.0 here only.
        ''' </summary>
        Public Sub New()
            Type = BP_Type_None
            ID = 0
            OD = 0
            BCD = 0
            Num_Gusset = 2
            Econc = 3000000
            NBolt = 12
            Dbolt = 1.0
            Dbh = Dbolt + 0.5
            Fc = 1.0 * 1000.0#
            Fbolt = 15000
            Pu = 58000
            Pwg = 4.0
            At = 6.0
            ' Both yield stresses start at 36,000 psi. Fyh is the one Calculation uses for every
            ' plate allowable.
            Fyc = 5.0 * 7200.0#
            Fyh = 5.0 * 7200.0#
            Tb = 1.0
            Tt = 1.0
            u = 0.3
            Hg = 12.0
            Tg = 1.0 / 2.0
            Wg = 4.0
            TempC = 70.0
            TempH = 70.0
            Eh = 29300000
            Ec = 3000000
            Density = 490.0
            CA = 0
            Material = "SA-36"
            Pw = 4.0
            Pl = 4.0
            Pdh = Dbolt + 1.0 / 8.0
            Pt = 3.0 / 4.0
            Fw = 1.0 / 4.0
            Bolt_Matl = "F1554 Gr. 36"
            Spacing = 8.0
            TensionSTS = False
        End Sub

        ''' <summary>
        ''' Copies every input field into a new instance. Reference-type members (the anchor-chair
        ''' DataSet and DataTable, and Chg_Viewport) are assigned rather than duplicated, so the
        ''' original and the clone share those objects. tt1, tt2, N, List_Kval, List_Cc and Elev_Adj
        ''' are not copied, so the clone keeps the constructor's values for them.
        ''' </summary>
        Public Function Clone() As clsBaseplate

            Dim BP_Clone = New clsBaseplate

            With BP_Clone
                .AnchorChairFilePath = Me.AnchorChairFilePath
                .dsAnchorChairXMLdata = Me.dsAnchorChairXMLdata
                .dtAnchorChair = Me.dtAnchorChair
                .Type = Me.Type
                .ID = Me.ID
                .OD = Me.OD
                .BCD = Me.BCD
                .Num_Gusset = Me.Num_Gusset
                .Econc = Me.Econc
                .NBolt = Me.NBolt
                .Dbolt = Me.Dbolt
                .Dbh = Me.Dbh
                .Fc = Me.Fc
                .Fbolt = Me.Fbolt
                .Pu = Me.Pu
                .Pwg = Me.Pwg
                .At = Me.At
                .Fyc = Me.Fyc
                .Fyh = Me.Fyh
                .Tb = Me.Tb
                .Tt = Me.Tt
                .u = Me.u
                .Hg = Me.Hg
                .Tg = Me.Tg
                .Wg = Me.Wg
                .TempC = Me.TempC
                .TempH = Me.TempH
                .Eh = Me.Eh
                .Ec = Me.Ec
                .Density = Me.Density
                .CA = Me.CA
                .Material = Me.Material
                .Pw = Me.Pw
                .Pl = Me.Pl
                .Pdh = Me.Pdh
                .Pt = Me.Pt
                .Fw = Me.Fw
                .Bolt_Matl = Me.Bolt_Matl
                .Spacing = Me.Spacing
                .TensionSTS = Me.TensionSTS
                .BaseplateIndex = Me.BaseplateIndex
                .Chg_Viewport = Me.Chg_Viewport
            End With

            Return BP_Clone
        End Function

        ''' <summary>
        ''' Returns False when any of OD, BCD, Num_Gusset, Econc, NBolt, Dbolt or Dbh is exactly
        ''' zero. Negative values count as entered. ID and Tb are not tested here; IsEmpty tests
        ''' those. Calculation_All runs this before IsError and exits with Nothing when it fails.
        ''' </summary>
        Public Function Is_Data_Entered() As Boolean
            Try
                'Check to see if data has been entered for the baseplate
                'return true if data has been entered

                Dim retval As Boolean = True

                If OD = 0.0 Then retval = False
                If BCD = 0.0 Then retval = False
                If Num_Gusset = 0 Then retval = False
                If Econc = 0.0 Then retval = False
                If NBolt = 0 Then retval = False
                If Dbolt = 0.0 Then retval = False
                If Dbh = 0.0 Then retval = False

                Is_Data_Entered = retval
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Computes the baseplate dead weight and the elevation of its centre of gravity. Each part
        ''' is a volume in cubic inches times 1/1728 times a density per cubic foot, and elevations
        ''' are in feet from the underside of the bottom plate. COG is ByRef and the part moments
        ''' are added to its incoming value before dividing by the total, so a nonzero starting COG
        ''' shifts the result. The total is added to RisMasses as a dead load, to Output's weight
        ''' summary, and to a table of parts.
        ''' </summary>
        Public Sub Wt_COG _
     (ByRef Output As clsOutput_Collection, _
      ByRef Wt As Double, _
      ByRef COG As Double, _
      ByVal _Units As String, _
      ByRef RisMasses As clsRisMembJointLoad_Collection, _
      ByVal Diameters As clsDiameter_Collection, _
      ByVal Thickness As clsThickness_Collection, _
      ByRef TOC As clsTOC_Collection, _
      Optional ByVal VibDamping As String = "NONE", _
      Optional ByVal DampWashThk As Double = 0, _
      Optional ByVal DampPadThk As Double = 0, _
      Optional ByVal LevelThk As Double = 0)

            'Feb 13, 2009 - added in damping pad weights June 29, 2009 - added in damping washers added Sept 16, 2009
            'June 13, 2016 - added weight tables to output
            Try
                ' IsEmpty requires OD, ID and Tb all to be nonzero. Otherwise the Else branch
                ' zeroes both results.
                If Type <> BP_Type_None And Not IsEmpty() Then

                    ' Calculate Bottom Plate Weight and Assume Center at Center of Bottom Plate
                    Dim BotWt As Double = (Math.PI / 4 * ((OD ^ 2) - (ID ^ 2))) * Tb * (1 / 12 ^ 3) * Density

                    ' Calculate Top Plate Weight and Assume Center at Center of Top Plate
                    Dim Sk_Thk As Double = Diameters.FindDia(0.01, Thickness, False) * 12
                    Dim TopWt As Double
                    ' Only the continuous chair has a full-ring top plate. The segmented chair and
                    ' both single types get 0 here.
                    If Type = BP_Type_ChairCont Then
                        TopWt = Math.PI / 4 * ((OD ^ 2) - (Sk_Thk ^ 2)) * Tt * (1 / 12 ^ 3) * Density
                    Else
                        TopWt = 0
                    End If

                    'Calculate Gusset Weight and Center - Center of Gussets for WT.
                    Dim GusWt As Double
                    If Type = BP_Type_ChairSeg Or Type = BP_Type_ChairCont Or Type = BP_Type_SingleGus Then
                        ' Each gusset is a rectangle of radial length (OD − shell)/2 and height Hg
                        ' − Tb − Tt. For example, OD 60, shell 48, Hg 12, Tb = Tt = 1 and Tg 0.5
                        ' give 30 in³, about 8.5 lb. With 12 bolts and 2 gussets per bolt that is
                        ' about 204 lb.
                        GusWt = (((OD - Sk_Thk)) / 2 * (Hg - Tb - Tt)) * (Tg) * (1 / 12 ^ 3) * Density
                        GusWt = GusWt * NBolt * Num_Gusset
                    Else
                        GusWt = 0
                    End If

                    'Calculate Plate Washer Weight and Center
                    Dim PlatWashWt As Double
                    Dim WashWt As Double
                    ' One plate washer per bolt. The hole uses Pdh, and the density is the literal
                    ' 490 rather than the Density field.
                    If Pw > 0 And Pl > 0 And Pt > 0 Then
                        PlatWashWt = ((Pw * Pl) - (Math.PI / 4 * (Pdh ^ 2))) * (Pt) * (1 / 12 ^ 3) * 490.0 * NBolt
                        ' Damping washers share the plate-washer footprint with the literal
                        ' density 75. They count only with a damping pad and a positive washer
                        ' thickness; otherwise WashWt keeps its default of 0.
                        If VibDamping = "DampingPad" And DampWashThk > 0 Then
                            WashWt = ((Pw * Pl) - (Math.PI / 4 * (Pdh ^ 2))) * (DampWashThk) * (1 / 12 ^ 3) * 75.0 * NBolt
                        End If
                    Else
                        PlatWashWt = 0
                        WashWt = 0
                    End If

                    'Calculate Damping Pad and Leveling Plate Weight -> Enter as RvsBP (Damping Pad), at El + DampPadThk/2 (Leveling Plate) at El + LevelThk/2
                    Dim PadWt As Double
                    Dim LevWt As Double
                    ' The leveling plate is weighed only together with a damping pad, so LevelThk
                    ' on its own adds nothing.
                    If VibDamping = "DampingPad" And DampPadThk > 0 Then
                        PadWt = (Math.PI / 4 * ((OD ^ 2) - (ID ^ 2))) * (DampPadThk) * (1 / 12 ^ 3) * 75.0
                        LevWt = (Math.PI / 4 * ((OD ^ 2) - (ID ^ 2))) * (LevelThk) * (1 / 12 ^ 3) * 490.0
                    Else
                        PadWt = 0
                        LevWt = 0
                    End If

                    'Add to Output File
                    Dim _Description As New ArrayList
                    Dim _Weight As New ArrayList
                    Dim _Elevation As New ArrayList
                    _Description.Add("Bottom Plate")
                    ' The bottom plate's centroid is at mid-thickness, e.g. Tb 1 gives 1/24 ft.
                    ' Its elevation is not raised by the pad or leveling thickness.
                    Dim FirstTb As Double = Tb / 2 / 12
                    _Elevation.Add(FirstTb)
                    _Weight.Add(BotWt)
                    COG = COG + BotWt * FirstTb

                    _Description.Add("Top Plate")
                    ' The top plate's centroid sits half its thickness below the chair top Hg.
                    Dim FirstTt As Double = (Hg / 12) - (Tt / 2 / 12)
                    _Elevation.Add(FirstTt)
                    _Weight.Add(TopWt)
                    COG = COG + FirstTt * TopWt

                    _Description.Add("Gussets")
                    ' Gussets are centred midway between the top face of the bottom plate and the
                    ' underside of the top plate.
                    Dim SecTG As Double = (((Hg - Tb - Tt) / 2) + Tb) / 12
                    _Weight.Add(GusWt)
                    _Elevation.Add(SecTG)
                    COG = COG + SecTG * GusWt

                    ' The washer row is added only when it has weight. It is placed at the gusset
                    ' centroid elevation.
                    If PlatWashWt > 0 Then
                        _Description.Add("Washers")
                        Dim ThirdTWash As Double = (((Hg - Tb - Tt) / 2) + Tb) / 12
                        _Weight.Add(PlatWashWt)
                        _Elevation.Add(ThirdTWash)
                        COG = COG + PlatWashWt * ThirdTWash
                    End If


                    ' All three damping rows are added whenever the mode is "DampingPad", even
                    ' when a zero thickness gives a 0 lb row.
                    If VibDamping = "DampingPad" Then
                        _Description.Add("Damping Pad")
                        Dim FourthTPad As Double = (LevelThk + DampPadThk / 2) / 12
                        _Weight.Add(PadWt)
                        _Elevation.Add(FourthTPad)
                        COG = COG + FourthTPad * PadWt

                        _Description.Add("Leveling Plate")
                        Dim FifthTLev As Double = (LevelThk / 2) / 12
                        _Weight.Add(LevWt)
                        _Elevation.Add(FifthTLev)
                        COG = COG + LevWt * FifthTLev

                        _Description.Add("Damping Washer")
                        ' The damping washer sits on top of the chair, at Hg plus half its own
                        ' thickness.
                        Dim SixthTWash As Double = (Hg + DampWashThk / 2) / 12
                        _Weight.Add(WashWt)
                        _Elevation.Add(SixthTWash)
                        COG = COG + WashWt * SixthTWash
                    End If

                    Wt = BotWt + TopWt + GusWt + PlatWashWt + PadWt + LevWt + WashWt
                    ' Turns the summed moments into an elevation. A total weight of zero makes COG
                    ' non-finite.
                    COG = COG / Wt

                    _Description.Add("Total")
                    _Weight.Add(Wt)
                    _Elevation.Add(COG)

                    'Add baseplate weight to RisMasses
                    If Hg > 0 Then
                        RisMasses.AddJointLd("Baseplate", 0, Wt, "Dead", Wt)
                    Else
                        RisMasses.AddJointLd("Baseplate", 0, Wt, "Dead", Wt)
                    End If

                    ' This is the total that appears in the weight and COG summary keyed
                    ' "Baseplate".
                    Output.AddWtCog("Baseplate", Wt, COG, TOC)

                    Dim tbl_wt As New clsTableData
                    With tbl_wt
                        .Cols.AddCol("Description", "", Unit_String, HorizontalAlignment.Left, HorizontalAlignment.Center, _Description, , _Units)
                        .Cols.AddCol("Elevation", "COG", Unit_Elev2, HorizontalAlignment.Right, HorizontalAlignment.Center, _Elevation, , _Units)
                        .Cols.AddCol("Weight", "", Unit_Wt, HorizontalAlignment.Right, HorizontalAlignment.Center, _Weight, , _Units)
                        .SetAll("", "", "", 4, 85, Font_Normal, Font_Normal, True, True, False, True, True)
                    End With
                    Output.AddTable(tbl_wt)
                    Output.AddBlank()
                Else
                    Wt = 0
                    COG = 0
                    ' Output is ByRef, so the caller's reference becomes Nothing rather than an
                    ' empty collection.
                    Output = Nothing
                End If
            Catch ex As System.Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' True when OD, ID or Tb is zero. Only Wt_COG uses this test; Generate_Output and
        ''' Calculation_All apply their own conditions.
        ''' </summary>
        Public Function IsEmpty() As Boolean
            'March 25, 2008---updated from TRUNNION calcs---
            Dim retval As Boolean
            If OD = 0 Or ID = 0 Or Tb = 0 Then
                retval = True
            Else
                retval = False
            End If
            IsEmpty = retval
        End Function

        ''' <summary>
        ''' Echoes the baseplate inputs into a new output collection, listing only the fields that
        ''' matter for the current type. The top plate and washers appear for chair types, At only
        ''' for the segmented chair, gusset data for gusset and chair types, and gusset spacing only
        ''' with two gussets per bolt. Without positive ID and OD, or with type None, the collection
        ''' returned is empty rather than Nothing.
        ''' </summary>
        Public Function Generate_Output _
            (ByVal Units As String, _
             ByVal Diameters As clsDiameter_Collection, _
             ByVal Thickness As clsThickness_Collection) _
         As clsOutput_Collection
            Try


                Dim Output As New clsOutput_Collection
                If ID > 0 And OD > 0 And Type <> BP_Type_None Then
                    Output.AddBlank()
                    Output.AddHdr("    Baseplate", "Baseplate:", "", "NEUTRAL", HorizontalAlignment.Left, , 12, FontStyle.Bold)
                    ' FindDia is asked at elevation 0.1 here, and the result times 12 is shown in
                    ' inches.
                    Dim Dia_Shell = Diameters.FindDia(0.1, Thickness, False) * 12
                    Output.Add("Ds", "Outer Diameter of Stack at Base", Dia_Shell, , Unit_Len)
                    Output.Add("Di", "Inside Diameter of Baseplate", ID, , Unit_Len)
                    Output.Add("Dbc", "Bolt Circle Diameter", BCD, , Unit_Len)
                    Output.Add("Do", "Outside Diameter of Baseplate", OD, , Unit_Len)
                    Output.Add("Tb", "Thickness of Bottom Plate", Tb, , Unit_Len)
                    If Type = BP_Type_ChairCont Or Type = BP_Type_ChairSeg Then
                        Output.Add("Tt", "Thickness of Top Plate", Tt, , Unit_Len)
                        If Type = BP_Type_ChairSeg Then
                            Output.Add("At", "Width of Top Segmented Plate", At, , Unit_Len)
                        End If
                    End If
                    If Type = BP_Type_ChairCont Or Type = BP_Type_ChairSeg Then
                        Output.Add("Pw", "Plate Washer Width", Pw, , Unit_Len)
                        Output.Add("Pl", "Plate Washer Length", Pl, , Unit_Len)
                        Output.Add("Pt", "Plate Washer Thickness", Pt, , Unit_Len)
                        Output.Add("Pdh", "Plate Washer Bolt Hole", Pdh, , Unit_Len)
                    End If
                    Output.Add("Fw", "Fillet Welds", Fw, , Unit_Len)
                    Output.Add("Db", "Nominal Bolt Diameter", Dbolt, , Unit_Len)
                    Output.Add("Dbh", "Diameter of Bolt Hole", Dbh, , Unit_Len)
                    Output.Add("Nb", "Number of Bolts", NBolt, , Unit_Integer)
                    Output.Add("Fu", "Ultimate Bolt Tensile Stress", Fbolt, , Unit_Stress)
                    Output.Add("CA", "Total Corrosion Allowance for Bolts and Baseplate", CA, , Unit_Len)
                    Output.Add("Ec", "Modulus of Elasticity of Concrete", Econc, , Unit_Stress)
                    Output.Add("Fc", "Allowable Concrete Bearing Stress", Fc, , Unit_Stress)
                    ' This echo shows the cold values Fyc and Ec, while Calculation echoes Fyh and
                    ' the shell element's modulus.
                    Output.Add("Fy", "Yield Stress of Baseplate Material", Fyc, , Unit_Stress)
                    Output.Add("Es", "Modulus of Elasticity of Baseplate", Ec, , Unit_Stress)
                    Output.Add("Dens", "Density of Baseplate", Density, , Unit_Density)
                    Output.Add("u", "Poisons Ratio for Baseplate Material", u, , Unit_None3)
                    If Type = BP_Type_ChairCont Or Type = BP_Type_ChairSeg Or Type = BP_Type_SingleGus Then
                        Output.Add("Ngus", "Number of Gussets per Bolt", Num_Gusset, , Unit_Integer)
                        ' Only the continuous chair labels Hg as the chair height; the other
                        ' gusset types call it the gusset height.
                        If Type = BP_Type_ChairCont Then
                            Output.Add("hg", "Height of Chair", Hg, , Unit_Len)
                        Else
                            Output.Add("hg", "Height of Gusset", Hg, , Unit_Len)
                        End If
                        Output.Add("tg", "Thickness of Gusset", Tg, , Unit_Len)
                        If Num_Gusset = 2 Then
                            Output.Add("wg", "Spacing of Gussets", Wg, , Unit_Len)
                        End If
                    End If
                    Output.AddBlank()
                End If
                Generate_Output = Output
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Linearly interpolates the Cc column of a 12-row table against k. kval is ByRef and is
        ''' clamped into 0.05 to 0.6 in place, so the caller's variable can change; Calculation
        ''' reloads y before each lookup for that reason. For example, k 0.32 lies between 0.30 and
        ''' 0.35 with frac 0.4, so Cc = 1.51 + 0.4·(1.64 − 1.51) = 1.562.
        ''' </summary>
        Public Function Ccval(ByRef kval As Single) As Single
            'date: 8/1/09
            'For Table 10.5 p:247 in Brownell(Chapter 10)
            'Columns: karray = k, ccarray = Cc, ctarray = Ct, zarray = z, jarray = j
            Try
                Dim karray(12) As Single, ccarray(12) As Single, ctarray(12) As Single
                Dim zarray(12) As Single, jarray(12) As Single
                Dim idx As Short
                Dim frac As Double 'fraction in interpolation
                Dim cc As Single

                ' After this clamp, k below 0.05 uses the first row's value and k above 0.6 uses
                ' the last row's value.
                If kval < 0.05 Then kval = 0.05
                If kval > 0.6 Then kval = 0.6

                karray(1) = 0.05 : ccarray(1) = 0.6 : ctarray(1) = 3.008 : zarray(1) = 0.49 : jarray(1) = 0.76
                karray(2) = 0.1 : ccarray(2) = 0.852 : ctarray(2) = 2.887 : zarray(2) = 0.48 : jarray(2) = 0.766
                karray(3) = 0.15 : ccarray(3) = 1.049 : ctarray(3) = 2.772 : zarray(3) = 0.469 : jarray(3) = 0.771
                karray(4) = 0.2 : ccarray(4) = 1.218 : ctarray(4) = 2.661 : zarray(4) = 0.459 : jarray(4) = 0.776
                karray(5) = 0.25 : ccarray(5) = 1.37 : ctarray(5) = 2.551 : zarray(5) = 0.448 : jarray(5) = 0.779
                karray(6) = 0.3 : ccarray(6) = 1.51 : ctarray(6) = 2.442 : zarray(6) = 0.438 : jarray(6) = 0.781
                karray(7) = 0.35 : ccarray(7) = 1.64 : ctarray(7) = 2.333 : zarray(7) = 0.427 : jarray(7) = 0.783
                karray(8) = 0.4 : ccarray(8) = 1.765 : ctarray(8) = 2.224 : zarray(8) = 0.416 : jarray(8) = 0.784
                karray(9) = 0.45 : ccarray(9) = 1.884 : ctarray(9) = 2.113 : zarray(9) = 0.404 : jarray(9) = 0.785
                karray(10) = 0.5 : ccarray(10) = 2 : ctarray(10) = 2 : zarray(10) = 0.393 : jarray(10) = 0.786
                karray(11) = 0.55 : ccarray(11) = 2.113 : ctarray(11) = 1.884 : zarray(11) = 0.381 : jarray(11) = 0.785
                karray(12) = 0.6 : ccarray(12) = 2.224 : ctarray(12) = 1.765 : zarray(12) = 0.369 : jarray(12) = 0.784

                ' Both bounds are inclusive, so a k exactly on a row value (e.g. 0.5) matches the
                ' interval ending there and returns that row's Cc.
                For idx = 1 To 11
                    If kval >= karray(idx) And kval <= karray(idx + 1) Then
                        frac = (kval - karray(idx)) / (karray(idx + 1) - karray(idx))
                        cc = frac * (ccarray(idx + 1) - ccarray(idx)) + ccarray(idx)
                        Exit For
                    End If
                Next idx
                ' idx reaches 12 only when the loop ran to the end without a match. The clamp
                ' prevents that for any finite k, so only a NaN k returns 0.
                If idx = 12 Then
                    cc = 0
                End If
                Ccval = cc
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Uses the same table, clamping and inclusive intervals as Ccval, but interpolates the Ct
        ''' column, which falls as k rises. For example, k 0.32 gives 2.442 + 0.4·(2.333 − 2.442) ≈
        ''' 2.398. kval is clamped in place through ByRef.
        ''' </summary>
        Public Function Ctval(ByRef kval As Single) As Single
            'date :8/1/2009
            'value for Ct (column 3) in table 10.5 p:247
            'Columns: karray = k, ccarray = Cc, ctarray = Ct, zarray = z, jarray = j
            Dim karray(12) As Single, ccarray(12) As Single, ctarray(12) As Single
            Dim zarray(12) As Single, jarray(12) As Single
            Dim idx As Short
            Dim frac As Double
            Dim cttemp As Single

            If kval < 0.05 Then kval = 0.05
            If kval > 0.6 Then kval = 0.6

            karray(1) = 0.05 : ccarray(1) = 0.6 : ctarray(1) = 3.008 : zarray(1) = 0.49 : jarray(1) = 0.76
            karray(2) = 0.1 : ccarray(2) = 0.852 : ctarray(2) = 2.887 : zarray(2) = 0.48 : jarray(2) = 0.766
            karray(3) = 0.15 : ccarray(3) = 1.049 : ctarray(3) = 2.772 : zarray(3) = 0.469 : jarray(3) = 0.771
            karray(4) = 0.2 : ccarray(4) = 1.218 : ctarray(4) = 2.661 : zarray(4) = 0.459 : jarray(4) = 0.776
            karray(5) = 0.25 : ccarray(5) = 1.37 : ctarray(5) = 2.551 : zarray(5) = 0.448 : jarray(5) = 0.779
            karray(6) = 0.3 : ccarray(6) = 1.51 : ctarray(6) = 2.442 : zarray(6) = 0.438 : jarray(6) = 0.781
            karray(7) = 0.35 : ccarray(7) = 1.64 : ctarray(7) = 2.333 : zarray(7) = 0.427 : jarray(7) = 0.783
            karray(8) = 0.4 : ccarray(8) = 1.765 : ctarray(8) = 2.224 : zarray(8) = 0.416 : jarray(8) = 0.784
            karray(9) = 0.45 : ccarray(9) = 1.884 : ctarray(9) = 2.113 : zarray(9) = 0.404 : jarray(9) = 0.785
            karray(10) = 0.5 : ccarray(10) = 2 : ctarray(10) = 2 : zarray(10) = 0.393 : jarray(10) = 0.786
            karray(11) = 0.55 : ccarray(11) = 2.113 : ctarray(11) = 1.884 : zarray(11) = 0.381 : jarray(11) = 0.785
            karray(12) = 0.6 : ccarray(12) = 2.224 : ctarray(12) = 1.765 : zarray(12) = 0.369 : jarray(12) = 0.784
            Try
                For idx = 1 To 11
                    If kval >= karray(idx) And kval <= karray(idx + 1) Then
                        frac = (kval - karray(idx)) / (karray(idx + 1) - karray(idx))
                        cttemp = frac * (ctarray(idx + 1) - ctarray(idx)) + ctarray(idx)
                        Exit For
                    End If
                Next idx
                If idx = 12 Then
                    cttemp = 0
                End If
                Ctval = cttemp
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Same lookup as Ccval on the z column. For example, k 0.32 gives 0.438 + 0.4·(0.427 −
        ''' 0.438) ≈ 0.4336. Calculation multiplies V·BCD by this value in its bolt-side force.
        ''' </summary>
        Public Function Zval(ByRef kval As Single) As Single
            'date :8/1/2009
            'For Table 10.5 p:247
            'Columns: karray = k, ccarray = Cc, ctarray = Ct, zarray = z, jarray = j
            Dim karray(12) As Single, ccarray(12) As Single, ctarray(12) As Single
            Dim zarray(12) As Single, jarray(12) As Single
            Dim idx As Short, cttemp As Single
            Dim frac As Double

            If kval < 0.05 Then kval = 0.05
            If kval > 0.6 Then kval = 0.6

            karray(1) = 0.05 : ccarray(1) = 0.6 : ctarray(1) = 3.008 : zarray(1) = 0.49 : jarray(1) = 0.76
            karray(2) = 0.1 : ccarray(2) = 0.852 : ctarray(2) = 2.887 : zarray(2) = 0.48 : jarray(2) = 0.766
            karray(3) = 0.15 : ccarray(3) = 1.049 : ctarray(3) = 2.772 : zarray(3) = 0.469 : jarray(3) = 0.771
            karray(4) = 0.2 : ccarray(4) = 1.218 : ctarray(4) = 2.661 : zarray(4) = 0.459 : jarray(4) = 0.776
            karray(5) = 0.25 : ccarray(5) = 1.37 : ctarray(5) = 2.551 : zarray(5) = 0.448 : jarray(5) = 0.779
            karray(6) = 0.3 : ccarray(6) = 1.51 : ctarray(6) = 2.442 : zarray(6) = 0.438 : jarray(6) = 0.781
            karray(7) = 0.35 : ccarray(7) = 1.64 : ctarray(7) = 2.333 : zarray(7) = 0.427 : jarray(7) = 0.783
            karray(8) = 0.4 : ccarray(8) = 1.765 : ctarray(8) = 2.224 : zarray(8) = 0.416 : jarray(8) = 0.784
            karray(9) = 0.45 : ccarray(9) = 1.884 : ctarray(9) = 2.113 : zarray(9) = 0.404 : jarray(9) = 0.785
            karray(10) = 0.5 : ccarray(10) = 2 : ctarray(10) = 2 : zarray(10) = 0.393 : jarray(10) = 0.786
            karray(11) = 0.55 : ccarray(11) = 2.113 : ctarray(11) = 1.884 : zarray(11) = 0.381 : jarray(11) = 0.785
            karray(12) = 0.6 : ccarray(12) = 2.224 : ctarray(12) = 1.765 : zarray(12) = 0.369 : jarray(12) = 0.784

            Try
                For idx = 1 To 11
                    If kval >= karray(idx) And kval <= karray(idx + 1) Then
                        frac = (kval - karray(idx)) / (karray(idx + 1) - karray(idx))
                        cttemp = frac * (zarray(idx + 1) - zarray(idx)) + zarray(idx)
                        Exit For
                    End If
                Next idx
                If idx = 12 Then
                    cttemp = 0
                End If
                Zval = cttemp
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Same lookup as Ccval on the j column. For example, k 0.32 gives 0.781 + 0.4·(0.783 −
        ''' 0.781) = 0.7818. Calculation divides by j·BCD, and the table never yields 0 for a
        ''' matched k.
        ''' </summary>
        Public Function Jval(ByRef kval As Single) As Single
            'date: 8/1/2009
            'For Table 10.5 p:247  {Units Length**3/Length}
            'Columns: karray = k, ccarray = Cc, ctarray = Ct, zarray = z, jarray = j
            Dim karray(12) As Single, ccarray(12) As Single, ctarray(12) As Single
            Dim zarray(12) As Single, jarray(12) As Single
            Dim idx As Short, cttemp As Single
            Dim frac As Double

            If kval < 0.05 Then kval = 0.05
            If kval > 0.6 Then kval = 0.6

            karray(1) = 0.05 : ccarray(1) = 0.6 : ctarray(1) = 3.008 : zarray(1) = 0.49 : jarray(1) = 0.76
            karray(2) = 0.1 : ccarray(2) = 0.852 : ctarray(2) = 2.887 : zarray(2) = 0.48 : jarray(2) = 0.766
            karray(3) = 0.15 : ccarray(3) = 1.049 : ctarray(3) = 2.772 : zarray(3) = 0.469 : jarray(3) = 0.771
            karray(4) = 0.2 : ccarray(4) = 1.218 : ctarray(4) = 2.661 : zarray(4) = 0.459 : jarray(4) = 0.776
            karray(5) = 0.25 : ccarray(5) = 1.37 : ctarray(5) = 2.551 : zarray(5) = 0.448 : jarray(5) = 0.779
            karray(6) = 0.3 : ccarray(6) = 1.51 : ctarray(6) = 2.442 : zarray(6) = 0.438 : jarray(6) = 0.781
            karray(7) = 0.35 : ccarray(7) = 1.64 : ctarray(7) = 2.333 : zarray(7) = 0.427 : jarray(7) = 0.783
            karray(8) = 0.4 : ccarray(8) = 1.765 : ctarray(8) = 2.224 : zarray(8) = 0.416 : jarray(8) = 0.784
            karray(9) = 0.45 : ccarray(9) = 1.884 : ctarray(9) = 2.113 : zarray(9) = 0.404 : jarray(9) = 0.785
            ' Row values are identical to the other three lookups. A change to one table has to be
            ' repeated in Ccval, Ctval and Zval, because each function builds its own copy.
            karray(10) = 0.5 : ccarray(10) = 2.0 : ctarray(10) = 2.0 : zarray(10) = 0.393 : jarray(10) = 0.786
            karray(11) = 0.55 : ccarray(11) = 2.113 : ctarray(11) = 1.884 : zarray(11) = 0.381 : jarray(11) = 0.785
            karray(12) = 0.6 : ccarray(12) = 2.224 : ctarray(12) = 1.765 : zarray(12) = 0.369 : jarray(12) = 0.784

            Try
                For idx = 1 To 11
                    If kval >= karray(idx) And kval <= karray(idx + 1) Then
                        frac = (kval - karray(idx)) / (karray(idx + 1) - karray(idx))
                        cttemp = frac * (jarray(idx + 1) - jarray(idx)) + jarray(idx)
                        Exit For
                    End If
                Next idx
                If idx = 12 Then
                    cttemp = 0
                End If
                Jval = cttemp
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Interpolates the second column of a 9-point table against the ratio L/b, using half-open
        ''' intervals [x(i), x(i+1)). Elements past row 9 are unset and read as 0, so the loop's
        ''' ninth test never matches. A ratio below 0 or at or above 99999 therefore returns 0. For
        ''' example, lb 0.75 lies in [0.666, 1.0) with frac ≈ 0.2515, giving ≈ 0.0558 +
        ''' 0.2515·0.0414 ≈ 0.0662.
        ''' </summary>
        Public Function CC1val(ByRef lbratio As Single) As Single
            'Date: 08/20/2009
            'For Table 10.3 p:246
            'Thk of baseplate supported by a skirt and column 2 values 

            Dim xarray(12) As Single, yarray(12) As Single, zarray(12) As Single
            Dim cc As Single

            xarray(1) = 0 : yarray(1) = 0 : zarray(1) = 0.5
            xarray(2) = 0.333 : yarray(2) = 0.0078 : zarray(2) = 0.428
            xarray(3) = 0.5 : yarray(3) = 0.0293 : zarray(3) = 0.319
            xarray(4) = 0.666 : yarray(4) = 0.0558 : zarray(4) = 0.227
            xarray(5) = 1.0 : yarray(5) = 0.0972 : zarray(5) = 0.119
            xarray(6) = 1.5 : yarray(6) = 0.123 : zarray(6) = 0.124
            xarray(7) = 2.0 : yarray(7) = 0.131 : zarray(7) = 0.125
            xarray(8) = 3.0 : yarray(8) = 0.133 : zarray(8) = 0.125
            ' The 99999 row holds the same value as the 3.0 row, so every ratio from 3 upward
            ' returns a constant 0.133.
            xarray(9) = 99999 : yarray(9) = 0.133 : zarray(9) = 0.125

            Dim idx As Short, ccvalue As Single
            Dim frac As Double
            Try
                For idx = 1 To 9
                    If lbratio >= xarray(idx) And lbratio < xarray(idx + 1) Then
                        frac = (lbratio - xarray(idx)) / (xarray(idx + 1) - xarray(idx))
                        ccvalue = frac * (yarray(idx + 1) - yarray(idx)) + yarray(idx)
                        Exit For
                    End If
                Next idx
                cc = ccvalue
                CC1val = cc
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Same table and half-open intervals as CC1val, but interpolates the third column. For
        ''' example, lb 0.75 gives 0.227 + 0.2515·(0.119 − 0.227) ≈ 0.200. This column falls to
        ''' 0.119 at a ratio of 1 and then levels off at 0.125 from 2 upward.
        ''' </summary>
        Public Function CC2val(ByRef lbratio As Single) As Single
            'Date: 08/20/2009
            'For Table 10.3 p:246
            'Thk of baseplate supported by a skirt and column 3 values 

            Dim xarray(12) As Single, yarray(12) As Single, zarray(12) As Single
            Dim cc As Single

            xarray(1) = 0 : yarray(1) = 0 : zarray(1) = 0.5
            xarray(2) = 0.333 : yarray(2) = 0.0078 : zarray(2) = 0.428
            xarray(3) = 0.5 : yarray(3) = 0.0293 : zarray(3) = 0.319
            xarray(4) = 0.666 : yarray(4) = 0.0558 : zarray(4) = 0.227
            xarray(5) = 1.0 : yarray(5) = 0.0972 : zarray(5) = 0.119
            xarray(6) = 1.5 : yarray(6) = 0.123 : zarray(6) = 0.124
            xarray(7) = 2.0 : yarray(7) = 0.131 : zarray(7) = 0.125
            xarray(8) = 3.0 : yarray(8) = 0.133 : zarray(8) = 0.125
            xarray(9) = 99999 : yarray(9) = 0.133 : zarray(9) = 0.125

            Dim idx As Integer, ccvalue As Single
            Dim frac As Double
            Try
                For idx = 1 To 9
                    If lbratio >= xarray(idx) And lbratio < xarray(idx + 1) Then
                        frac = (lbratio - xarray(idx)) / (xarray(idx + 1) - xarray(idx))
                        ccvalue = frac * (zarray(idx + 1) - zarray(idx)) + zarray(idx)
                        Exit For
                    End If
                Next idx
                cc = ccvalue
                CC2val = cc
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Interpolates a 7-point table against b/l using half-open intervals. A ratio below 1 is
        ''' replaced by its reciprocal, and because blratio is ByRef the caller's variable is
        ''' changed to that reciprocal too. In that reversed case the function returns the second
        ''' column's interpolated value instead. For example, 1.5 gives 0.211 + 0.5·(0.125 − 0.211)
        ''' = 0.168, while 0.5 becomes 2.0 and returns 0.023. A ratio of 0 becomes infinity, matches
        ''' nothing and returns 0.
        ''' </summary>
        Public Function Gama1(ByRef blratio As Single _
        ) As Single
            'Date: 08/20/2009
            'For Table 10.2 p242
            'Thk of top supported plate chair
            'However, the b/l and l/b is only a USER INPUT.  If the user ENTERS the value of L and not B then reversal of the ratio is required.

            Dim xarray(12) As Single, yarray(12) As Single, zarray(12) As Single
            Dim gamatwo As Single
            Dim gam1val As Single

            Try
                Dim temp1 As Single, blratio1 As Single, temp2 As Single 'variables changed from integer to single
                Dim reversal As Boolean
                If blratio < 1.0 Then
                    blratio1 = 1.0 / blratio
                    blratio = blratio1
                    reversal = True
                Else
                    reversal = False
                End If
                xarray(1) = 1.0 : yarray(1) = 0.565 : zarray(1) = 0.135
                xarray(2) = 1.2 : yarray(2) = 0.35 : zarray(2) = 0.115
                xarray(3) = 1.4 : yarray(3) = 0.211 : zarray(3) = 0.085
                xarray(4) = 1.6 : yarray(4) = 0.125 : zarray(4) = 0.057
                xarray(5) = 1.8 : yarray(5) = 0.073 : zarray(5) = 0.037
                xarray(6) = 2.0 : yarray(6) = 0.042 : zarray(6) = 0.023
                ' Above 2.0 the values interpolate toward 0 at 99999, so any practical ratio of 2
                ' or more stays close to 0.042 and 0.023.
                xarray(7) = 99999 : yarray(7) = 0 : zarray(7) = 0

                Dim idx As Integer
                Dim frac As Double
                For idx = 1 To 7
                    If blratio >= xarray(idx) And blratio < xarray(idx + 1) Then
                        frac = (blratio - xarray(idx)) / (xarray(idx + 1) - xarray(idx))
                        gam1val = frac * (yarray(idx + 1) - yarray(idx)) + yarray(idx)
                        gamatwo = frac * (zarray(idx + 1) - zarray(idx)) + zarray(idx)
                        Exit For
                    End If
                Next idx
                ' Only gam1val is replaced, with the second column's value; temp1 is assigned but
                ' not used afterward.
                If reversal = True Then
                    temp1 = gam1val
                    temp2 = gamatwo
                    gam1val = temp2
                End If
                Return gam1val
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The mirror of Gama1 on the same table. It returns the third column normally and the
        ''' second column when the ratio was below 1 and was inverted in place. For example, 1.5
        ''' gives 0.085 + 0.5·(0.057 − 0.085) = 0.071, while 0.5 becomes 2.0 and returns 0.042.
        ''' </summary>
        Public Function Gama2(ByRef blratio As Single) As Single
            'Date: 08/20/2009
            'For Table 10.2 p242
            'Thk of top supported plate chair
            'However, the b/l and l/b is only a USER INPUT.  If the user ENTERS the value of L and not B then reversal of the ratio is required.

            Dim xarray(12) As Single, yarray(12) As Single, zarray(12) As Single
            Dim gam1val As Single
            Dim gam2val As Single

            Try
                Dim temp1 As Single, blratio1 As Single, temp2 As Single
                Dim reversal As Boolean
                If blratio < 1.0 Then
                    blratio1 = 1.0 / blratio
                    blratio = blratio1
                    reversal = True
                Else
                    reversal = False
                End If
                xarray(1) = 1.0 : yarray(1) = 0.565 : zarray(1) = 0.135
                xarray(2) = 1.2 : yarray(2) = 0.35 : zarray(2) = 0.115
                xarray(3) = 1.4 : yarray(3) = 0.211 : zarray(3) = 0.085
                xarray(4) = 1.6 : yarray(4) = 0.125 : zarray(4) = 0.057
                xarray(5) = 1.8 : yarray(5) = 0.073 : zarray(5) = 0.037
                xarray(6) = 2.0 : yarray(6) = 0.042 : zarray(6) = 0.023
                xarray(7) = 99999 : yarray(7) = 0 : zarray(7) = 0
                Dim idx As Integer
                Dim frac As Double
                For idx = 1 To 7
                    If blratio >= xarray(idx) And blratio < xarray(idx + 1) Then
                        frac = (blratio - xarray(idx)) / (xarray(idx + 1) - xarray(idx))
                        gam1val = frac * (yarray(idx + 1) - yarray(idx)) + yarray(idx)
                        gam2val = frac * (zarray(idx + 1) - zarray(idx)) + zarray(idx)
                        Exit For
                    End If
                Next idx
                If reversal = True Then
                    temp1 = gam1val
                    temp2 = gam2val
                    gam2val = temp1
                End If
                Return gam2val
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' A step lookup, not an interpolation. A diameter between two tabulated sizes takes the e
        ''' of the larger size, so 1.1 falls in (1.0, 1.125] and returns 29/32 = 0.90625. Diameters
        ''' at or below 1/2 return 7/16. Above 3, the last e is scaled in proportion, so 4 gives
        ''' 2.3125·4/3 ≈ 3.083. Dia is ByRef but is not modified; a NaN diameter matches no branch
        ''' and returns 0.
        ''' </summary>
        Public Function BoltELookup(ByRef Dia As Single) As Single
            'Date: 08/20/2009
            'To find the value of e for diameter of the anchor bolt from Table 10.4 p:246
            'The third column consists of the Minimum real flange thickness while the values in 
            'the first column are also entered by the user. These values are in units inches.

            Dim diamArray(17) As Single, eArray(17) As Single
            Try
                Dim idx As Integer

                diamArray(1) = 1.0 / 2
                eArray(1) = 7.0 / 16
                diamArray(2) = 5.0 / 8
                eArray(2) = 17.0 / 32
                diamArray(3) = 3.0 / 4
                eArray(3) = 5.0 / 8
                diamArray(4) = 7.0 / 8
                ' VB's / operator divides in floating point even for integer literals, so 23 / 32
                ' is 0.71875, not 0.
                eArray(4) = 23 / 32
                diamArray(5) = 1.0
                eArray(5) = 13 / 16
                diamArray(6) = 1 + (1 / 8)
                eArray(6) = 29.0 / 32
                diamArray(7) = 1 + (1 / 4)
                eArray(7) = 1.0
                diamArray(8) = 1 + (3 / 8)
                eArray(8) = 1 + (3 / 32)
                diamArray(9) = 1 + (1 / 2)
                eArray(9) = 1 + (3 / 16)
                diamArray(10) = 1 + (5 / 8)
                eArray(10) = 1 + (9 / 32)
                diamArray(11) = 1 + (3 / 4)
                eArray(11) = 1 + (3 / 8)
                diamArray(12) = 1 + (7 / 8)
                eArray(12) = 1 + (15 / 32)
                diamArray(13) = 2
                eArray(13) = 1 + (9 / 16)
                diamArray(14) = 2 + (1 / 4)
                eArray(14) = 1 + (3 / 4)
                diamArray(15) = 2 + (1 / 2)
                eArray(15) = 1 + (15 / 16)
                diamArray(16) = 2 + (3 / 4)
                eArray(16) = 2 + (1 / 8)
                diamArray(17) = 3
                eArray(17) = 2 + (5 / 16)

                'Exception: is dia less than 1/2"?
                If Dia <= diamArray(1) Then
                    BoltELookup = eArray(1)
                    Exit Function
                End If
                'if dia is above 3.0 then scale the last value
                If Dia > diamArray(17) Then
                    BoltELookup = eArray(17) * Dia / diamArray(17)
                    Exit Function
                End If
                'search through all other diamvalues
                For idx = 1 To 16
                    If Dia > diamArray(idx) And Dia <= diamArray(idx + 1) Then
                        BoltELookup = eArray(idx + 1)
                        Exit Function
                    End If
                Next idx
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Runs Calculation for every non-primary load case whose combination is flagged for
        ''' stress, using the reactions at the first pinned restraint. Afterwards it emits only the
        ''' load numbers the worst-case collection reports. Each emitted case gets a header, the
        ''' list of components it controls, its table-of-contents entries and that case's full
        ''' Calculation output. It returns Nothing when Is_Data_Entered fails, when IsError rejects
        ''' the data, or when the type is None.
        ''' </summary>
        Public Function Calculation_All _
        (ByVal FEA As Valretro_RisFEA.clsRisFEA, _
         ByVal LoadCombos As Valretro_Loading.clsLoadCombo_Collection, _
         ByVal ASD As Boolean, _
         ByRef TOC As clsTOC_Collection, _
         ByVal Units As String) _
            As clsOutput_Collection
            'Date: 08/20/2009
            'Calculation for the following scenarios:
            '    Baseplate without any gusset supports.
            '    Baseplate with reinforced gussets.
            '    Baseplate with segmented chair.
            '    Baseplate with continuous chair.
            'per Brownell & Young, Eqns 10.26 - 10.40

            Dim BPWorstCase As Valretro_WorstCase.clsWorstCase_Collection
            Dim Bolt_Tens_Load As Single
            Dim Bolt_Shear_Load As Single
            Dim Bending_Stress As Single
            Dim IsHot As Boolean
            Dim IsCorroded As Boolean
            Dim Index As Integer
            Try
                ' Exit Function leaves the return value unassigned, so the caller receives
                ' Nothing. IsError also shows its message box before returning True.
                If Not Is_Data_Entered() Then Exit Function
                If IsError() Then Exit Function

                Calculation_All = New clsOutput_Collection
                BPWorstCase = New Valretro_WorstCase.clsWorstCase_Collection

                IsHot = FEA.Config.Hot
                IsCorroded = FEA.Config.Corroded

                If Type = BP_Type_None Then Return Nothing

                ' Element 0 is read directly, so a model without a pinned restraint throws here.
                ' Find_RisElem repeats the same lookup.
                Dim pinned_restraint As ArrayList = FEA.Restraints.FindPinned
                Dim pinned_restraint_Inst As Integer = CInt(pinned_restraint(0))
                Dim RisElem As clsRisElem = Find_RisElem(FEA)

                Dim SubOutput As New List(Of clsOutput_Collection)
                Dim SubTOC As New List(Of clsTOC_Collection)
                Dim _LCNs As New ArrayList
                Dim _Titles As New ArrayList

                For LoadIndex As Integer = 0 To FEA.LoadInfo.Count - 1
                    Dim Load As Valretro_LoadInfo.clsLoadInfo = FEA.LoadInfo(LoadIndex)
                    Dim Combo As Valretro_Loading.clsLoadCombo = LoadCombos.FindCombo(Load.LoadNum)
                    Dim Include_In_Stress As Boolean
                    ' A load number with no matching combination is treated as excluded from
                    ' stress checks.
                    If Combo Is Nothing Then
                        Include_In_Stress = False
                    Else
                        If Combo.Stress = True Then
                            Include_In_Stress = True
                        Else
                            Include_In_Stress = False
                        End If
                    End If

                    If Load.PrimaryLoad = False And Include_In_Stress Then            'Do Not Do Calculation for Primary Loads
                        Dim Rx As Valretro_FEA.clsReactions = FEA.Reactions.Find_Reactions(pinned_restraint_Inst, Load.LoadNum, 0)
                        With Rx
                            ' The resultant of the two horizontal reaction moments is what
                            ' Calculation receives as its overturning moment OTM. For example, Mx
                            ' 3000 and Mz 4000 give 5000. The horizontal force resultant is what
                            ' Calculation receives as the shear S.
                            Bolt_Shear_Load = ((.Mx ^ 2 + .Mz ^ 2) ^ 0.5)
                            Bolt_Tens_Load = ((.Fx ^ 2 + .Fz ^ 2) ^ 0.5)
                            Bending_Stress = -.Fy                                  'negative Fy gives a positive value for compression
                        End With

                        ' A case with neither moment nor vertical load is skipped, so horizontal
                        ' shear alone never triggers a check.
                        If Bolt_Shear_Load <> 0 Or Bending_Stress <> 0 Then
                            Dim LCN_TOC As New clsTOC_Collection
                            Dim Str_Title1 As String = ""
                            ' Str_Title1 is passed as the BPResult argument, so it comes back as
                            ' "PASS" or "FAIL". That text is later shown in the fourth header
                            ' field.
                            Dim Baseplate_Output As clsOutput_Collection = Calculation(RisElem, ASD, Bolt_Shear_Load, Bending_Stress, Bolt_Tens_Load, Load.LoadNum, FEA.Config, BPWorstCase, Str_Title1, Units, LCN_TOC)
                            SubOutput.Add(Baseplate_Output)
                            ' _LCNs, SubOutput, SubTOC and _Titles are appended together, so one
                            ' index addresses the same load case in all four lists.
                            _LCNs.Add(Load.LoadNum)
                            SubTOC.Add(LCN_TOC)
                            _Titles.Add(Str_Title1)
                        End If
                    End If
                Next LoadIndex

                'Add worst case table
                Dim _AllLoads As ArrayList = BPWorstCase.List_LoadNum
                ' Each load number the worst-case collection lists is matched back to its position
                ' in _LCNs, so its saved output, TOC entries and result text can be reused without
                ' rerunning Calculation.
                For WC_Index As Integer = 0 To _AllLoads.Count - 1
                    Dim WC_LoadNum As Integer = CInt(_AllLoads(WC_Index))
                    For LCN_Index As Integer = 0 To _LCNs.Count - 1
                        If _LCNs(LCN_Index) = WC_LoadNum Then
                            Index = LCN_Index
                            Exit For
                        End If
                    Next LCN_Index
                    Dim controlling_parts As String = BPWorstCase.Controlling(WC_LoadNum)
                    Dim Load As Valretro_LoadInfo.clsLoadInfo = FEA.LoadInfo.Find(WC_LoadNum)
                    Dim Str_Title1 As String = "Baseplate Analysis, Worst Case Load # " & Str(WC_LoadNum) & " - " & Load.LoadDesc_Long
                    Dim Str_Title2 As String = "Based Upon 'Process Equipment Design' by Brownell & Young"
                    Calculation_All.AddHdr("Baseplate, Load # " & Str(WC_LoadNum), Str_Title1, Str_Title2, CStr(_Titles(Index)), HorizontalAlignment.Center)
                    Calculation_All.AddBlank()
                    Calculation_All.AddLine("The following components are Controlled by this Load Case:")
                    Calculation_All.AddLine(controlling_parts)
                    ' The chosen case's TOC entries are appended to the caller's TOC in worst-case
                    ' order.
                    TOC.Add(SubTOC(Index))
                    Calculation_All.Add(SubOutput(Index))
                Next WC_Index
                Return Calculation_All
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns the riser element whose bottom elevation equals the Y coordinate of the joint at
        ''' the first pinned restraint. Calculation_All calls this once and uses the element's
        ''' diameter, thickness, modulus and yield for every load case.
        ''' </summary>
        Public Function Find_RisElem(ByVal FEA As Valretro_RisFEA.clsRisFEA) As Riser_Elements.clsRisElem

            Try

                Dim pinned_restraint As ArrayList = FEA.Restraints.FindPinned
                Dim pinned_restraint_Inst As Integer = CInt(pinned_restraint(0))

                Dim Joint As Valretro_FEA.clsJoint = FEA.Joints.FindInst(pinned_restraint_Inst)
                Dim keyElev As Double = Joint.Y
                Find_RisElem = FEA.RisElems.FindElem_ElBot(keyElev)

            Catch ex As System.Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Checks one load case. It echoes the inputs, derives the bolt ring thickness tt1 and the
        ''' remaining plate width tt2, then iterates k, bolt stress fs and concrete stress fc for up
        ''' to 50 passes. From the settled pass it takes peak bearing Tmax and bolt load Tens_Rqd,
        ''' falling back to closed-form formulas when the iteration is rejected. These feed the
        ''' type-specific plate, gusset, shell and weld thicknesses, each sent to BPWorstCase and
        ''' printed with its unity ratio. OTM is in inch-pounds, V and S in pounds; RisElem.OD is in
        ''' feet and is multiplied by 12.
        ''' </summary>
        Public Function Calculation(ByVal RisElem As Riser_Elements.clsRisElem, _
                                    ByVal ASD As Boolean, _
                                    ByVal OTM As Double, _
                                    ByVal V As Double, _
                                    ByVal S As Double, _
                                    ByVal LoadNum As Integer, _
                                    ByVal Config As Valretro_FEA.clsConfig, _
                                    ByRef BPWorstCase As Valretro_WorstCase.clsWorstCase_Collection, _
                                    ByRef BPResult As String, _
                                    ByVal Units As String, _
                                    ByRef TOC As clsTOC_Collection) As clsOutput_Collection
            'Date: 08/03/2009
            'Calculation for the following scenarios:
            '    Baseplate without any gusset supports.
            '    Baseplate with reinforced gussets.
            '    Baseplate with segmented chair.
            '    Baseplate with continuous chair.
            'per Brownell & Young, Eqns 10.26 - 10.40

            Dim j As Double                 'Allowable weak axis bending stress
            Dim FbS As Double               'Allowable strong axis bending stress
            Dim fbs_shell As Double         'Allowable bending stress of shell
            Dim y As Double
            Dim i As Integer
            Dim Input_fs() As Double        'bolt stress
            Dim Input_fc() As Double        'concrete stress
            Dim Input_Iter() As Double
            Dim Input_k() As Double
            Dim Input_Cc() As Double
            Dim Input_Ct() As Double
            Dim Input_j() As Double
            Dim Input_z() As Double
            Dim Input_Ft() As Double        'bolt tension force
            Dim Input_Comp() As Double      'concrete compression force
            Dim List_Iteration As New ArrayList
            Dim List_Ct As New ArrayList
            Dim List_z As New ArrayList
            Dim List_j As New ArrayList
            Dim List_fc As New ArrayList
            Dim List_fs As New ArrayList
            Dim List_Tens As New ArrayList
            Dim List_Comp As New ArrayList
            Dim ConvChange As Double
            Dim ConvLastRow As Integer
            Dim ConvergenceGood As Boolean
            Dim ConvergencePass As Boolean
            Dim Tmax As Double
            Dim Tens_Rqd As Double
            Dim Allow_Tens_Load As Double
            Dim Weld_Stress_Result As String
            Dim L1 As Double
            Dim tb1 As Double
            Dim a As Double
            Dim tb2 As Double
            Dim tb3 As Double
            Dim Zw As Double
            Dim sratio As Double
            Dim W2 As Double
            Dim tt4 As Double
            Dim ftens_check As Double
            Dim ts As Double
            Dim weld_ratio As Double
            Dim CC1 As Double
            Dim CC2 As Double
            Dim mx As Double
            Dim my As Double
            Dim mmax As Double
            Dim Bs As Double
            Dim BS1 As Double
            Dim BS2 As Double
            Dim bl_ratio As Double
            Dim lb As Double
            Dim G1 As Double
            Dim JCurrent As Double
            Dim M As Double
            Dim AW1 As Double
            Dim L As Double

            Try

                Calculation = New clsOutput_Collection

                'November 19, 2009
                Dim IsHot As Boolean = Config.Hot
                Dim IsCorroded As Boolean = Config.Corroded
                Dim direction As Double = Config.Direction

                'Add in Input data to output
                Calculation.AddBlank()
                ' OTM/12/1000 converts inch-pounds to kip-feet, so 1,200,000 is shown as 100.
                Calculation.Add("M", "Moment on Baseplate", OTM / 12 / 1000, "ENGLISH", Unit_Moment_Big)
                Calculation.Add("V", "Vertical Load on Baseplate (+ is compression / - is tension)", V / 1000, "ENGLISH", Unit_Force_Big)
                Calculation.Add("S", "Shear Load on Baseplate", S / 1000, "ENGLISH", Unit_Force_Big)
                Calculation.AddBlank()

                Dim diashell As Double = RisElem.OD
                Calculation.Add("Ds", "Outer Diameter of Stack at Base", diashell * 12, "ENGLISH", Unit_Len)
                Calculation.Add("Di", "Inside Diameter of Baseplate", ID, "ENGLISH", Unit_Len)
                Calculation.Add("Dbc", "Bolt Circle Diameter", BCD, "ENGLISH", Unit_Len)
                Calculation.Add("Do", "Outside Diameter of Baseplate", OD, "ENGLISH", Unit_Len)
                Calculation.Add("Tb", "Thickness of Bottom Plate", Tb, "ENGLISH", Unit_Len)
                If Type = BP_Type_ChairSeg Or Type = BP_Type_ChairCont Then
                    Calculation.Add("Tt", "Thickness of Top Plate", Tt, "ENGLISH", Unit_Len)
                    If Type = BP_Type_ChairSeg Then
                        Calculation.Add("At", "Width of Top Segmented Plate", At, "ENGLISH", Unit_Len)
                    End If
                End If
                If Type = BP_Type_ChairCont Or Type = BP_Type_ChairSeg Then
                    Calculation.Add("Pw", "Plate Washer Width", Pw, "ENGLISH", Unit_Len)
                    Calculation.Add("Pl", "Plate Washer Length", Pl, "ENGLISH", Unit_Len)
                    Calculation.Add("Pt", "Plate Washer Thickness", Pt, "ENGLISH", Unit_Len)
                    Calculation.Add("Pdh", "Plate Washer Bolt Hole", Pdh, "ENGLISH", Unit_Len)
                End If
                Calculation.AddBlank()
                Calculation.Add("Fw", "Fillet Welds", Fw, "ENGLISH", Unit_Len)
                Calculation.Add("Db", "Nominal Bolt Diameter", Dbolt, "ENGLISH", Unit_Len)
                Calculation.Add("Dbh", "Diameter of Bolt Hole", Dbh, "ENGLISH", Unit_Len)
                Calculation.Add("Nb", "Number of Bolts", NBolt, "ENGLISH", Unit_Integer)
                Calculation.Add("Fu", "Ultimate Bolt Tensile Stress", Fbolt, "ENGLISH", Unit_Stress)
                Dim ten_stress_bolt As Double = 0
                ' The allowable bolt stress is 0.33·Fu under ASD and 0.5·Fu under LRFD, so Fu
                ' 58,000 gives 19,140 or 29,000. This value also seeds the iteration's first fs
                ' and sets the allowable bolt load.
                If ASD Then
                    ten_stress_bolt = Fbolt * 0.33
                Else
                    ten_stress_bolt = Fbolt * 0.5
                End If
                If ASD Then
                    Calculation.Add("Ften", "Allowable Bolt Tensile Stress:  (ASD) 0.33*Fu", ten_stress_bolt / 1000,
                                    "ENGLISH", Unit_Stress_Big)
                Else
                    Calculation.Add("Ften", "Allowable Bolt Tensile Stress: (LRFD) 0.5*Fu", ten_stress_bolt / 1000,
                                    "ENGLISH", Unit_Stress_Big)
                End If


                Calculation.Add("CA", "Corrosion Allowance for Bolts,Baseplate and Skirt", CA, "ENGLISH", Unit_Len)

                Calculation.AddBlank()

                Calculation.Add("Ec", "Modulus of Elasticity of Concrete", Econc, "ENGLISH", Unit_Stress)
                Calculation.Add("Fc", "Allowable Concrete Bearing Stress", Fc, "ENGLISH", Unit_Stress)

                Calculation.AddBlank()

                ' The shell values come from the element at the support. The thickness is reduced
                ' by its corrosion when Config.Corroded is set, and the modulus and yield are
                ' taken at the Config.Hot condition.
                Dim th_shell As Double = RisElem.Thk - RisElem.Corrosion(Config.Corroded)
                Dim E_i As Double = RisElem.E(Config.Hot)
                Dim Fy_shell As Double = RisElem.Fy(Config.Hot)
                ' With a shell modulus of 29,300,000 and Econc of 3,000,000, n ≈ 9.77. The value
                ' stays in the field N after the call.
                N = E_i / Econc               '11/9/2011 made module level variable for use in STS
                Calculation.Add("Fy", "Yield Stress of Baseplate Material", Fyh / 1000, "ENGLISH", Unit_Stress_Big)
                Calculation.Add("Es", "Modulus of Elasticity of Baseplate", E_i / 1000, "ENGLISH", Unit_Stress_Big)
                Calculation.Add("Dens", "Density of Baseplate", Density, "ENGLISH", Unit_Density)
                Calculation.Add("u", "Poisons Ratio for Baseplate Material", u, "ENGLISH", Unit_None)
                Calculation.Add("Fys", "Yield Stress of Shell Material", Fy_shell / 1000, "ENGLISH", Unit_Stress_Big)

                ' All plate allowables derive from Fyh regardless of temperature: 1.35/0.9 of
                ' yield under LRFD and 0.9/0.6 under ASD. For example, Fyh 36,000 under ASD gives
                ' j = 32,400 and FbS = 21,600. j is the allowable used in every plate thickness
                ' formula below.
                If Not ASD Then
                    j = 1.35 * Fyh
                    FbS = 0.9 * Fyh
                    fbs_shell = 1.35 * Fy_shell
                    Calculation.Add("Fb", "Allowable weak axis bending stress: 1.35*Fy", j / 1000, "ENGLISH", Unit_Stress_Big)
                    Calculation.Add("Fbs", "Allowable strong axis bending stress: 0.9*Fy", FbS / 1000, "ENGLISH", Unit_Stress_Big)
                    Calculation.Add("Fb_shell", "Allowable weak axis bending stress of Shell: 1.35*Fys", fbs_shell / 1000, "ENGLISH", Unit_Stress_Big)
                Else
                    j = 0.9 * Fyh
                    FbS = 0.6 * Fyh
                    fbs_shell = 0.9 * Fy_shell
                    Calculation.Add("Fb", "Allowable weak axis bending stress: 0.9*Fy", j / 1000, "ENGLISH", Unit_Stress_Big)
                    Calculation.Add("Fbs", "Allowable strong axis bending stress: 0.6*Fy", FbS / 1000, "ENGLISH", Unit_Stress_Big)
                    Calculation.Add("Fb_shell", "Allowable weak axis bending stress of Shell: 0.9*Fys", fbs_shell / 1000, "ENGLISH", Unit_Stress_Big)
                End If

                If Type = BP_Type_ChairCont Or Type = BP_Type_ChairSeg Then
                    Calculation.AddBlank()
                    Calculation.Add("Ngus", "Number of Gussets per Bolt", Num_Gusset, "ENGLISH", Unit_Integer)
                    If Type = BP_Type_ChairCont Or Type = BP_Type_ChairSeg Then
                        Calculation.Add("hg", "Height of Chair", Hg, "ENGLISH", Unit_Len)
                    Else
                        Calculation.Add("hg", "Height of Gusset", Hg, "ENGLISH", Unit_Len)
                    End If
                    Calculation.Add("tg", "Thickness of Gusset", Tg, "ENGLISH", Unit_Len)
                    If Num_Gusset = 2 Then
                        Calculation.Add("wg", "Spacing of Gussets", Wg, "ENGLISH", Unit_Len)
                    End If

                End If


                '*************************************************************
                Dim D1 As Single = CSng(Dbolt - CA)
                Dim BoltE As Double = BoltRootArea(D1)
                ' Spreads the bolt area around the bolt circle as an equivalent ring. For example,
                ' 12 bolts of 0.551 in² on BCD 54 give 6.612/169.6 ≈ 0.039 in, and tt2 is the
                ' remainder of the radial width tt3.
                tt1 = NBolt * BoltE / (Math.PI * BCD)
                Dim tt3 As Double = (OD - ID) / 2
                tt2 = tt3 - tt1
                Calculation.AddBlank()
                Calculation.Add("n", "Es / Ec", N, "ENGLISH", Unit_None3)
                Calculation.Add("Ab", "Root Area of Bolt less Corrosion", BoltE, "ENGLISH", Unit_Len_2)
                Calculation.Add("tt1", "Nb * Ab / (3.14159 * Dbc)", tt1, "ENGLISH", Unit_Len)
                Calculation.Add("tt2", "tt3 - tt1", tt2, "ENGLISH", Unit_Len)
                Calculation.Add("tt3", "(Do - Di) / 2", tt3, "ENGLISH", Unit_Len)

                ' The arrays hold rows 0 to 50. Row 0 is the seed, so the loop can run at most 50
                ' passes without leaving the bounds.
                Const iter As Integer = 50
                ReDim Input_fs(iter)
                ReDim Input_fc(iter)
                ReDim Input_Iter(iter)
                ReDim Input_k(iter)
                ReDim Input_Cc(iter)
                ReDim Input_Ct(iter)
                ReDim Input_j(iter)
                ReDim Input_z(iter)
                ReDim Input_Ft(iter)
                ReDim Input_Comp(iter)

                ' The first pass starts from the allowable bolt stress and the allowable concrete
                ' stress.
                Input_fs(0) = ten_stress_bolt
                Input_fc(0) = Fc
                i = 0

                ' Only these two lists are fields and survive the call. The other iteration lists
                ' are local to this call.
                List_Cc.Clear()
                List_Kval.Clear()
                Do
                    'Equation 10.3
                    i = i + 1
                    Input_Iter(i) = i
                    ' Computes the neutral-axis factor from the previous pass's stresses. With fs
                    ' 19,140, fc 1,000 and n 9.77, fs/(n·fc) ≈ 1.959, so k ≈ 0.338. y is reloaded
                    ' before each lookup because every lookup clamps its ByRef argument in place.
                    Input_k(i) = 1 / (1 + Input_fs(i - 1) / (N * Input_fc(i - 1)))
                    y = Input_k(i)
                    Input_Cc(i) = Ccval(y)
                    y = Input_k(i)
                    Input_Ct(i) = Ctval(y)
                    y = Input_k(i)
                    Input_z(i) = Zval(y)
                    y = Input_k(i)
                    Input_j(i) = Jval(y)
                    ' Ft turns negative when V·z·BCD exceeds OTM. That makes fs negative and ends
                    ' the loop once ten passes have run.
                    Input_Ft(i) = (OTM - V * Input_z(i) * BCD) / (Input_j(i) * BCD)                    'Eqn 10.24 Brownell
                    Input_Comp(i) = Input_Ft(i) + V                                                     'Eqn 10.27 Brownell
                    Input_fs(i) = Input_Ft(i) / (tt1 * (BCD / 2) * Input_Ct(i))                         'Eqn 10.9 in the book
                    ' Concrete stress divides the compression force by the transformed ring (tt2 +
                    ' n·tt1) over half the bolt circle, scaled by Cc.
                    Input_fc(i) = Input_Comp(i) / ((tt2 + N * tt1) * (BCD / 2) * Input_Cc(i))           'Eqn 10.18 in the book
                    List_Iteration.Add(i)
                    List_Kval.Add(Input_k(i))
                    List_Cc.Add(Input_Cc(i))
                    List_Ct.Add(Input_Ct(i))
                    List_z.Add(Input_z(i))
                    List_j.Add(Input_j(i))
                    List_Tens.Add(Input_Ft(i) / 1000)
                    List_Comp.Add(Input_Comp(i) / 1000)
                    List_fs.Add(Input_fs(i) / 1000)
                    List_fc.Add(Input_fc(i) / 1000)
                    ' The relative change of bolt stress between passes. An fs of exactly zero
                    ' makes this infinite or NaN.
                    ConvChange = Math.Abs(Input_fs(i) - Input_fs(i - 1)) / Input_fs(i)
                Loop Until i >= 10 And ConvChange <= 0.02 Or i = 50 Or i >= 10 And Input_fs(i) < 0
                ConvLastRow = i

                ' A final change above 10% or a negative fs rejects the iteration, so a change
                ' between 2% and 10% at pass 50 is still accepted. ConvergencePass only chooses
                ' which explanation is printed: True means the iteration did not settle, False
                ' means no bolt tension was predicted.
                If ConvChange > 0.1 Or Input_fs(ConvLastRow) < 0 Then
                    ConvergenceGood = False
                    If Input_fs(ConvLastRow) < 0 Then
                        ConvergencePass = False
                    Else
                        ConvergencePass = True
                    End If
                Else
                    ConvergenceGood = True
                    ConvergencePass = True
                End If

                If ConvergenceGood Then
                    ' Uses the pass before the last. For example, fc 800, k 0.34, BCD 54 and tt3
                    ' 10 give 2k·BCD = 36.72, so Tmax = 800·46.72/36.72 ≈ 1018 psi.
                    Tmax = Input_fc(ConvLastRow - 1) * (2 * Input_k(ConvLastRow - 1) * BCD + tt3) / (2 * Input_k(ConvLastRow - 1) * BCD)
                Else
                    ' The fallback spreads moment and vertical load over the annulus. For example,
                    ' OTM 1.2e6, BCD 54, OD 60, ID 40 and V 20,000 give 4.8e6/91,609 ≈ 52.4 plus
                    ' 20,000/1,696.5 ≈ 11.8, so Tmax ≈ 64.2 psi.
                    Tmax = 4 * OTM / (Math.PI * BCD ^ 2 * (OD - ID) * 0.5) + V / (Math.PI * BCD * (OD - ID) * 0.5)
                End If

                If ConvergenceGood And Not TensionSTS Then
                    Tens_Rqd = Input_fs(ConvLastRow - 1) * BoltE 'uses convergence method
                Else
                    ' For example, OTM 1.2e6, 12 bolts, BCD 54 and V 20,000 give 4.8e6/648 ≈ 7,407
                    ' minus 1,667, so about 5,741 lb per bolt.
                    Tens_Rqd = 4 * OTM / (NBolt * BCD) - V / NBolt 'simple method of calculation, 7/20/2018 simplification error corrected
                End If
                If Tens_Rqd < 0 Then
                    Tens_Rqd = 0 'a negative tensile load is not possible, must mean the bolts aren't loaded in tension
                End If

                ' For example, 19,140 psi on 0.551 in² allows about 10,546 lb per bolt.
                Allow_Tens_Load = ten_stress_bolt * BoltE

                ' Only indices 1 to 6 are filled, and only for the single-with-gussets type. Other
                ' types leave zeros.
                Dim y_gus(10) As Double
                Dim w_gus(10) As Double
                Dim tg_z_tens(10) As Double
                Dim tg_z_comp(10) As Double
                Dim tg_C(10) As Double

                'Begin Calculations for BaseplateType Single(different from single with gussets)
                If Type = BP_Type_Single Then
                    ' L1 is the plate's projection beyond the shell, with the shell diameter
                    ' converted from feet to inches.
                    L1 = (OD - diashell * 12) / 2
                    tb1 = L1 * ((3 * Tmax / j) ^ 0.5) + CA
                    a = (BCD - diashell * 12) / 2
                    ' The 0.3333 exponent takes a near cube root. The larger of the compression
                    ' thickness tb1 and the tension thickness tb2 becomes the required thickness.
                    tb2 = (Tens_Rqd * a * NBolt * 12 / (Math.PI * diashell * 12 * j)) ^ 0.3333 + CA
                    If tb1 > tb2 Then
                        tb3 = tb1
                    Else
                        tb3 = tb2
                    End If
                    ' The section modulus is that of a fillet-weld ring around the shell. sratio
                    ' converts OTM to kip-inches over it, giving ksi, and is compared with 21
                    ' (ASD) or 31.5 (LRFD).
                    Zw = Math.PI * (12 * diashell) ^ 2 / 4 * 0.707 * Fw

                    sratio = OTM / 1000 / Zw
                    If ASD Then
                        W2 = 21
                    Else
                        W2 = 31.5
                    End If
                    weld_ratio = sratio / W2
                    If weld_ratio <= 1 Then
                        Weld_Stress_Result = "PASS"
                    Else
                        Weld_Stress_Result = "FAIL"
                        BPResult = "FAIL"
                    End If

                Else

                    'BEGIN the BaseplateTypes that use gussets
                    If Type = BP_Type_SingleGus Or Type = BP_Type_ChairCont Or Type = BP_Type_ChairSeg Then

                        ' With two gussets per bolt, the wider of the gusset spacing Wg and the
                        ' gap between gusset pairs governs. For example, BCD 54, 12 bolts and Wg 4
                        ' give BS2 = (169.65 − 48)/12 ≈ 10.14, so Bs = 10.14.
                        If Num_Gusset = 1 Then
                            Bs = Math.PI * BCD / NBolt 'bolt spacing
                        Else
                            BS1 = Wg
                            BS2 = (Math.PI * BCD - NBolt * Wg) / NBolt
                            If BS1 > BS2 Then
                                Bs = BS1
                            Else
                                Bs = BS2
                            End If
                        End If

                        L1 = (OD - diashell * 12) / 2
                        ' This ratio selects the plate coefficients, e.g. L1 6 and Bs 10.14 give
                        ' about 0.59. CC1val and CC2val return 0 for a negative ratio.
                        lb = L1 / Bs
                        CC1 = CC1val(lb)
                        CC2 = CC2val(lb)
                        mx = CC1 * Tmax * (Bs ^ 2)                       'Eqn 10.28
                        my = CC2 * Tmax * (L1 ^ 2)                       'Eqn 10.29
                        'Problems Occur when mx and my are Negatives
                        If Math.Abs(mx) > Math.Abs(my) Then
                            mmax = Math.Abs(mx)
                        Else
                            mmax = Math.Abs(my)
                        End If
                        ' The required thickness comes from bending of a unit strip under the
                        ' larger moment, plus corrosion.
                        tb3 = (6 * mmax / j) ^ 0.5 + CA
                        ftens_check = 0

                        If Type = BP_Type_SingleGus Then
                            ' Six stations down the gusset, measured from its top. Station 5 is
                            ' one inch above the base.
                            y_gus(1) = 0       'y is a distance from the top of a gusset (where hg at base in TBL 10.1)
                            y_gus(2) = Hg / 4
                            y_gus(3) = Hg / 2
                            y_gus(4) = (Hg * 3) / 4
                            y_gus(5) = Hg - 1
                            y_gus(6) = Hg
                            ftens_check = 0
                            For i = 1 To 6
                                ' The gusset width rises linearly from 1 at y = 0 to L1 at y = Hg
                                ' − 1, and slightly beyond at y = Hg. An Hg of 1 divides by zero
                                ' here.
                                w_gus(i) = (L1 - 1) / (Hg - 1) * y_gus(i) + 1  'w==b in TBL 10.1
                                tg_z_tens(i) = 6 * Tens_Rqd / Num_Gusset * ((BCD - diashell * 12) / 2) * y_gus(i) / (w_gus(i) ^ 2 * (0.6 * Fyh) * Hg) + CA  'z is the arm
                                ' At y = 0 only the direct compression term and CA remain, so the
                                ' top station governs when bending is small.
                                tg_z_comp(i) = 6 * Tmax * Wg * (L1 / 2) * y_gus(i) / (0.6 * Fyh * Hg * w_gus(i) ^ 2) + Tmax * Wg / (L1 * (0.6 * Fyh)) + CA

                                If tg_z_tens(i) > tg_z_comp(i) Then
                                    tg_C(i) = tg_z_tens(i)
                                Else
                                    tg_C(i) = tg_z_comp(i)
                                End If
                                ' ftens_check ends as the largest required gusset thickness over
                                ' the six stations, and is compared with Tg.
                                If tg_C(i) > ftens_check Then ftens_check = tg_C(i)
                            Next i

                            ' The shell thickness required by the gusset load. It is compared with
                            ' the corroded shell thickness th_shell.
                            ts = (1.5 * Tens_Rqd / Num_Gusset * (OD - diashell * 12) / 2 / (Math.PI * j * Hg)) ^ 0.5
                        End If

                        If Type = BP_Type_ChairCont Or Type = BP_Type_ChairSeg Then
                            ' Gama1 receives bl_ratio ByRef, so a ratio below 1 comes back as its
                            ' reciprocal. That inverted value is what the output prints as b/l.
                            Dim Bm As Double = Bs
                            Dim Es As Double = (OD - diashell * 12) / 2
                            bl_ratio = Bm / Es
                            G1 = Gama1(bl_ratio)
                            L = (OD - BCD) / 2

                            Dim E_bolt As Double = BoltELookup(Dbolt)
                            ' e comes from the nominal, uncorroded bolt diameter. The log argument
                            ' 2·Es·sin(π·L/Es)/(π·e) must be positive, or Math.Log returns NaN or
                            ' −Infinity.
                            JCurrent = Tens_Rqd / (4 * Math.PI) * ((1 + u) * Math.Log(2 * Es * Math.Sin(Math.PI * L / Es) / (Math.PI * E_bolt)) + 1) - G1 * Tens_Rqd / (4 * Math.PI)

                            ' Taking the magnitude keeps the square root in tt4 real when G1's
                            ' term outweighs the first term.
                            JCurrent = Math.Abs(JCurrent)                                                                 'update 11/24/15

                            tt4 = (6 * JCurrent / j) ^ 0.5 + CA

                            If ASD Then
                                ftens_check = (1 / Num_Gusset) * Tens_Rqd / (18000 * Es) + CA '18000 comes from TBL 10.3 j = lb ratio,
                            Else
                                ftens_check = (1 / Num_Gusset) * Tens_Rqd / (27000 * Es) + CA
                            End If

                            ' The continuous chair uses the full bolt pitch as the loaded length,
                            ' while the segmented chair uses twice the segment width At.
                            If Type = BP_Type_ChairCont Then
                                M = Math.PI * BCD / NBolt
                            Else
                                M = 2 * At
                            End If
                            Dim Bm_P As Double = (BCD - diashell * 12) / 2
                            'KS 9/6/17 - 1.76 comes from equation 10.35 in Brownell's textbook
                            ts = 1.76 * ((Tens_Rqd * Bm_P / (M * Hg * fbs_shell)) ^ (2 / 3)) * ((diashell * 12 / 2) ^ (1 / 3))
                            ' The weld area counts two fillet lines of length M, and sratio
                            ' divides the bolt load in kips by it.
                            AW1 = M * 0.707 * Fw * 2 'Weld area for Chair with segments or continuous
                            sratio = Tens_Rqd / 1000 / AW1
                            If ASD Then
                                W2 = 21
                            Else
                                W2 = 31.5
                            End If
                            weld_ratio = sratio / W2
                            If weld_ratio <= 1 Then
                                Weld_Stress_Result = "PASS"
                            Else
                                Weld_Stress_Result = "FAIL"
                                BPResult = "FAIL"
                            End If
                        End If

                    End If
                End If
                'Bolt Area Minimum Spacing
                Dim aloc_rad As Double = (Math.PI * 2) / NBolt
                ' The chord between neighbouring bolts divided by the bolt diameter. For example,
                ' 12 bolts on BCD 54 with Db 1 give 54·sin 15° ≈ 13.98, which exceeds the default
                ' minimum of 8.
                Dim SpacingMin As Double = 2 * (BCD / 2) * (Math.Sin(aloc_rad / 2)) / Dbolt
                Dim Spacing_Result As String

                If SpacingMin < Spacing Then
                    Spacing_Result = "FAIL"
                    BPResult = "FAIL"
                Else
                    BPResult = "PASS"
                End If

                BPResult = "PASS"

                'UNITY ANALYSIS and Worst Case Output
                If BPWorstCase IsNot Nothing Then

                    ' Each check below marks BPResult "FAIL" when required exceeds provided. It
                    ' also records the pair in BPWorstCase with the load number, the hot and
                    ' corroded flags and the direction, so the collection can name the controlling
                    ' load per component.
                    If tb3 / Tb > 1 Then BPResult = "FAIL"
                    BPWorstCase.AddMinDim("Bottom Plate", Tb, tb3, Unit_Len, LoadNum, IsHot, IsCorroded, CInt(direction))

                    ' Bolt spacing does not depend on load, so it is recorded only when this load
                    ' is currently the worst for the bottom plate.
                    If BPWorstCase.FindWorst_LoadNum("Bottom Plate") = LoadNum Then
                        If SpacingMin < Spacing Then BPResult = "FAIL"
                        BPWorstCase.AddMinDim("Bolt Spacing", SpacingMin, Spacing, Unit_None2, LoadNum, IsHot, IsCorroded, CInt(direction))
                    End If

                    ' For types without a top plate, gussets or shell check, tt4, ftens_check or
                    ' ts stay 0, so those entries record a requirement of 0.
                    If tt4 / Tt > 1 Then BPResult = "FAIL"
                    BPWorstCase.AddMinDim("Top Plate", Tt, tt4, Unit_Len, LoadNum, IsHot, IsCorroded, CInt(direction))

                    If ftens_check / Tg > 1 Then BPResult = "FAIL"
                    BPWorstCase.AddMinDim("Gusset", Tg, ftens_check, Unit_Len, LoadNum, IsHot, IsCorroded, CInt(direction))
                    If ts / th_shell > 1 Then BPResult = "FAIL"
                    BPWorstCase.AddMinDim("Shell", th_shell, ts, Unit_Len, LoadNum, IsHot, IsCorroded, CInt(direction))
                    If Tens_Rqd / Allow_Tens_Load > 1 Then BPResult = "FAIL"
                    BPWorstCase.AddMaxForce("Bolts", Tens_Rqd, Allow_Tens_Load, Unit_Force, LoadNum, IsHot, IsCorroded, CInt(direction))
                    If Tmax / Fc > 1 Then BPResult = "FAIL"
                    BPWorstCase.AddMaxStress("Bearing", Tmax, Fc, Unit_Stress, LoadNum, IsHot, IsCorroded, CInt(direction))
                    ' weld_ratio stays 0 for the single-with-gussets type, which has no weld
                    ' check.
                    If weld_ratio > 1 Then BPResult = "FAIL"
                    BPWorstCase.AddMaxStress("Weld", weld_ratio, 1.0, Unit_None2, LoadNum, IsHot, IsCorroded, CInt(direction))
                End If

                'Begin Table
                Dim tbl As New clsTableData
                With tbl
                    ' Every pass of the iteration is listed with forces in kips and stresses in
                    ' ksi, so the reader can see whether and where it settled.
                    .Cols.AddCol("Iteration", "", Unit_Integer, HorizontalAlignment.Left, HorizontalAlignment.Center, List_Iteration, , Units)
                    .Cols.AddCol("k", "", Unit_None3, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Kval, , Units)
                    .Cols.AddCol("Cc", "", Unit_None3, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Cc, , Units)
                    .Cols.AddCol("Ct", "", Unit_None3, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Ct, , Units)
                    .Cols.AddCol("z", "", Unit_None3, HorizontalAlignment.Right, HorizontalAlignment.Center, List_z, , Units)
                    .Cols.AddCol("j", "", Unit_None3, HorizontalAlignment.Right, HorizontalAlignment.Center, List_j, , Units)
                    .Cols.AddCol("fc", "", Unit_Stress_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, List_fc, , Units)
                    .Cols.AddCol("fs", "", Unit_Stress_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, List_fs, , Units)
                    .Cols.AddCol("Ft", "", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Tens, , Units)
                    .Cols.AddCol("Fc", "", Unit_Force_Big, HorizontalAlignment.Right, HorizontalAlignment.Center, List_Comp, , Units)

                    .SetAll("    ", "", "", 4, 85, Font_Normal, Font_Normal, True, False, False, True, False)

                    .AddNote("k = 1/(1+(fs/n*fc))            [Eqn 10.3]  Ft =(OTM-V*z*Dbc)/(j*Dbc) [Eqn 10.24]")
                    .AddNote("fc = Fc/(tt2+n*tt1)*(Dbc/2)*Cc [Eqn 10.18] Fc = Ft + V               [Eqn 10.27]")
                    .AddNote("fs = Ft/(tt1*(Dbc/2)*Ct)       [Eqn 10.9]  ")
                End With

                Calculation.AddTable(tbl)
                Calculation.AddBlank()

                ' Unsettled iterations get the first explanation, while negative bolt stress gets
                ' the second; a converged run prints neither.
                If Not ConvergenceGood And ConvergencePass Then
                    With Calculation
                        .AddLine("The above table shows that convergence was not obtained using this method, usually this")
                        .AddLine("occurs when there are special circumstances with loads and/or geometry.  Therefore ")
                        .AddLine("simplified formulas will be utilized for bolt tension and compressive stress, which may")
                        .AddLine("give significantly different results than the Brownell and Young method; however, the ")
                        .AddLine("results are generally conservative.")
                        .AddBlank()
                    End With
                ElseIf Not ConvergenceGood And Not ConvergencePass Then
                    With Calculation
                        .AddLine("Based upon the above table,t he Brownell and young method is predicting that the bolt")
                        .AddLine("may not see any tension, which means that the Brownell and Young method is not applicable")
                        .AddLine("for this situation.  Therefore simplified formulas will be utilized for bolt tension ")
                        .AddLine("and compressive stress, which are generally conservative.  Please note that using the")
                        .AddLine("simplified method may indicate that tension does exist in the bolts.")
                        .AddBlank()
                    End With
                End If

                Calculation.AddLine("CONCRETE COMPRESSIVE STRESS:")


                If ConvergenceGood Then
                    ' The printed formula matches the Tmax branch taken above, so the two If
                    ' conditions must stay identical.
                    Calculation.Add("fcmax", "fc*(2*k*Dbc+tt3)/(2*k*Dbc) [Eqn 10.30]", Tmax, "ENGLISH", Unit_Stress)
                Else
                    Calculation.Add("fcmax", "4*M / (PI*Dbc*2*(Do-Di)*0.5) ", Tmax, "ENGLISH", Unit_Stress)
                End If
                Calculation.Add("Fc", "Allowable Concrete Bearing Stress", Fc, "ENGLISH", Unit_Stress)
                Calculation.Add("Ratio", "Unity Ration fcmax / Fc", Tmax / Fc, "ENGLISH", Unit_Unity)
                Calculation.AddBlank()

                Calculation.AddLine("BOLT LOADING:")
                ' Like the fcmax label, this label must follow the same condition that chose
                ' Tens_Rqd.
                If ConvergenceGood And Not TensionSTS Then
                    Calculation.Add("Pbolt", "Max Bolt Load - fs * Abolt", Tens_Rqd, "ENGLISH", Unit_Force)
                Else
                    Calculation.Add("Pbolt", "Max Bolt Load - 4*M/(N*Dbc) - V / N", Tens_Rqd, "ENGLISH", Unit_Force)
                End If

                Calculation.Add("Pallow", "Allowable Bolt Load - Abolt * Ften", Allow_Tens_Load, "ENGLISH", Unit_Force)
                Calculation.Add("Ratio", "Unity Ratio Pbolt / Pallow", Tens_Rqd / Allow_Tens_Load, "ENGLISH", Unit_Unity)
                If Type = BP_Type_Single Then
                    Calculation.AddBlank()
                    Calculation.AddLine("BOTTOM PLATE:")
                    Calculation.Add("L", "(Do - Ds) / 2", L1, "ENGLISH", Unit_Len)
                    Calculation.Add("tb1", "Thk for Comp: L*(3*fcmax/Fb)^0.5+CA  [Eqn 10.32a]", tb1, "ENGLISH", Unit_Len)
                    Calculation.Add("a", "(Dbc - Ds) / 2", a, "ENGLISH", Unit_Len)
                    Calculation.Add("tb2", "Thk for Tens: (Pbolt*a*N*12/(PI*Ds*Fb))^0.333+CA", tb2, "ENGLISH", Unit_Len)
                    Calculation.Add("tb", "Required Baseplate Thickness (Max of tb1 or tb2)", tb3, "ENGLISH", Unit_Len)
                    Calculation.Add("Ratio", "Unity Ratio tb / Tb", tb3 / Tb, "ENGLISH", Unit_Unity)

                    Calculation.AddBlank()
                    Calculation.AddLine("WELD STRESS:")
                    Calculation.Add("Zw", "Weld Section Modulus: (3.14159 * OD^2 / 4)*0.707*Fw", Zw, "ENGLISH", Unit_Len_3)
                    Calculation.Add("fw", "Weld Stress: OTM / Zw", sratio, "ENGLISH", Unit_Stress_Big)
                    If ASD Then
                        Calculation.Add("Fw", "Allowable Weld Stress: 0.3*70 Ksi [482 MPa]", W2, "ENGLISH", Unit_Stress_Big)
                    Else
                        Calculation.Add("Fw", "Allowable Weld Stress: 0.45*70 Ksi [482 MPa]", W2, "ENGLISH", Unit_Stress_Big)
                    End If
                    Calculation.Add("Ratio", "Unity Ratio fw / Fw", sratio / W2, "ENGLISH", Unit_Unity)
                    Calculation.AddBlank()


                ElseIf Type = BP_Type_SingleGus Or Type = BP_Type_ChairCont Or Type = BP_Type_ChairSeg Then
                    Calculation.AddBlank()
                    Calculation.AddLine("BOTTOM PLATE:")
                    ' BS1 and BS2 are set only for two gussets per bolt. With one gusset per bolt,
                    ' only the bolt pitch is shown.
                    If Num_Gusset = 1 Then
                        Calculation.Add("b", "3.14159 * Dbc / Nbolt", Bs, "ENGLISH", Unit_Len)
                    Else
                        Calculation.Add("b1", "Gusset Spacing @ Bolts: Wg", BS1, "ENGLISH", Unit_Len)
                        Calculation.Add("b2", "Gusset Spacing outside of Bolts: (PI*Dbc - Nbolt*Wg)/Nbolt", BS2, "ENGLISH", Unit_Len)
                        Calculation.Add("b", "Max(b1, b2)", Bs, "ENGLISH", Unit_Len)
                    End If
                    Calculation.Add("L", "Radial Dist from OD of shell to baseplate:  (Do - Ds) / 2", L1, "ENGLISH", Unit_Len)

                    Calculation.Add("lb", "Ratio Used in Table 10.3: L / b", lb, "ENGLISH", Unit_None4)
                    Calculation.Add("cc1", "Value from Table 10.3", CC1, "ENGLISH", Unit_None4)
                    Calculation.Add("cc2", "Value from Table 10.3", CC2, "ENGLISH", Unit_None4)
                    Calculation.Add("Mx", "cc1 * fcmax * b^2 {Units Force*Length/Length}", mx / 1000, "ENGLISH", Unit_Force_Big)
                    Calculation.Add("My", "cc2 * fcmax * L^2 {Units Force*Length/Length}", my / 1000, "ENGLISH", Unit_Force_Big)
                    Calculation.Add("Mmax", "Maximum of Mx or My {Units Force*Length/Length}", mmax / 1000, "ENGLISH", Unit_Force_Big)
                    Calculation.Add("tb", "Required Baseplate Thickness (6*Mmax/Fb)^.5+CA", tb3, "ENGLISH", Unit_Len)
                    Calculation.Add("Ratio", "Unity Ratio tb / Tb", tb3 / Tb, "ENGLISH", Unit_Unity)
                    ' The six filled stations of each array become the columns of the gusset
                    ' table.
                    Dim List_y_gus As ArrayList = ArrayToArrayList(y_gus, 6)
                    Dim List_w_gus As ArrayList = ArrayToArrayList(w_gus, 6)
                    Dim List_tg_z_tens As ArrayList = ArrayToArrayList(tg_z_tens, 6)
                    Dim List_tg_z_comp As ArrayList = ArrayToArrayList(tg_z_comp, 6)
                    Dim List_tg_req As ArrayList = ArrayToArrayList(tg_C, 6)

                    If Type = BP_Type_SingleGus Then
                        Calculation.AddLine("GUSSET ANALYSIS:")

                        Dim Table As New clsTableData
                        With Table
                            .Cols.AddCol("y", "", Unit_Len, HorizontalAlignment.Left, HorizontalAlignment.Center, List_y_gus, , Units)
                            .Cols.AddCol("w", "", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, List_w_gus, , Units)
                            .Cols.AddCol("tg_tens", "", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, List_tg_z_tens, , Units)
                            .Cols.AddCol("tg_comp", "", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, List_tg_z_comp, , Units)
                            .Cols.AddCol("tg", "", Unit_Len, HorizontalAlignment.Right, HorizontalAlignment.Center, List_tg_req, , Units)

                            .SetAll("    ", "", "", 4, 85, Font_Normal, Font_Normal, True, False, False, True, True)
                            .AddNote("  y - Distance from Top of Gusset downwared")
                            .AddNote("  tg(Tens) = 6 * Pbolt / Ngus * ((Dbc - Ds) / 2) * Y / (W ^ 2 * Fbs * hg)+CA")
                            .AddNote("  tg(Comp) = 6 * Fc * wg * (L/2) * y / (Fbs * hg * W^2) + Fc * wg / (L*Fbs)+CA")
                            .AddNote("  tg (max) = Maximum of tg(Tens) or tg(Comp)")

                        End With
                        Calculation.AddTable(Table)
                        Calculation.AddBlank()
                        Calculation.Add("Tg", "Required Thickness of Gussets", ftens_check, "ENGLISH", Unit_Len)
                        Calculation.Add("Ratio", "Unity Ratio Tg / tg", ftens_check / Tg, "ENGLISH", Unit_Unity)
                        Calculation.AddBlank()
                        Calculation.Add("ts", "1.5*Pbolt/Ngus*(D0-Ds)/2)/(PI()*Fb*hg))^0.5", ts, "ENGLISH", Unit_Len)
                        Calculation.Add("Ts", "Corroded Thickness of Skirt", th_shell, "ENGLISH", Unit_Len)
                        Calculation.Add("Ratio", "Unity Ratio ts_reqd / Ts ", ts / th_shell, "ENGLISH", Unit_Unity)


                    End If

                    If Type = BP_Type_ChairCont Or Type = BP_Type_ChairSeg Then

                        Calculation.AddBlank()
                        Calculation.AddLine("TOP PLATE:")
                        Calculation.Add("bl", "b / l", bl_ratio, "ENGLISH", Unit_None3)
                        Calculation.Add("G1", "Value from Table 10.6", G1, "ENGLISH", Unit_None3)
                        Calculation.Add("at", "(Do - Dbc) / 2", L, "ENGLISH", Unit_Len)
                        ' BoltELookup is called again here with CSng(Dbolt), which gives the same
                        ' e used for JCurrent.
                        Calculation.Add("E", "Dist to Bolt ctr to Flat", BoltELookup(CSng(Dbolt)), "ENGLISH", Unit_Len)
                        ' JCurrent is in inch-pounds; /12/1000 shows it in kip-feet.
                        Calculation.Add("My", "Moment on Baseplate per Eqn 10.40", JCurrent / 12 / 1000, "ENGLISH", Unit_Moment_Big)
                        Calculation.Add("tt", "Reqd Top Plt Thk: (6*My/fb)^0.5+CA", tt4, "ENGLISH", Unit_Len)
                        Calculation.Add("Ratio", "Unity Ratio tt / Tt", tt4 / Tt, "ENGLISH", Unit_Unity)
                        Calculation.AddBlank()
                        Calculation.AddLine("GUSSETS:")
                        If Not ASD Then
                            Calculation.Add("tg", "Reqd Gusset Thk:  (1/Ngus)*Pbolt/(27000*L)+CA", ftens_check, "ENGLISH", Unit_Len)

                        Else
                            Calculation.Add("tg", "Reqd Gusset Thk:  (1/Ngus)*Pbolt/(18000*L)+CA", ftens_check, "ENGLISH", Unit_Len)

                        End If


                        Calculation.Add("Ratio", "Unity Ratio tg / Tg", ftens_check / Tg, "ENGLISH", Unit_Unity)
                        Calculation.AddBlank()
                        Calculation.AddLine("SHELL LOCAL STRESS:")

                        If Type = BP_Type_ChairCont Then
                            Calculation.Add("m", "PI * Dbc / Nbolt", M, "ENGLISH", Unit_Len)
                        Else
                            Calculation.Add("m", "2 * At", M, "ENGLISH", Unit_Len)
                            Calculation.Add("a", "Radial Dist to Bolts:  (Dbc-Ds)/2", (BCD - diashell * 12) / 2, "ENGLISH", Unit_Len)
                        End If
                        Calculation.Add("Fb_shell", "Allowable bending stress of shell", fbs_shell / 1000, "ENGLISH", Unit_Stress_Big)

                        Calculation.Add("ts", "1.76*(Pbolt*a/(m*hg*Fb_shell))^0.6667 * [Ds/2]^0.333", ts, "ENGLISH", Unit_Len)
                        Calculation.Add("Ts", "Corroded Thickness of Skirt", th_shell, "ENGLISH", Unit_Len)
                        Calculation.Add("Ratio", "Unity Ratio ts / Ts", ts / th_shell, "ENGLISH", Unit_Unity)
                        Calculation.AddBlank()
                        Calculation.AddLine("WELD STRESS:")
                        Calculation.Add("Aw", "Weld Area: 0.707*m*2*Fw", AW1, "ENGLISH", Unit_Len_2)
                        Calculation.Add("fw", "Weld Stress: Pbolt / Aw", sratio, "ENGLISH", Unit_Stress_Big)
                        If ASD Then
                            Calculation.Add("Fw", "Allowable Weld Stress: 0.3*70 Ksi [482 MPa]", W2, "ENGLISH", Unit_Stress_Big)
                        Else
                            Calculation.Add("Fw", "Allowable Weld Stress: 0.45*70 Ksi [482 MPa]", W2, "ENGLISH", Unit_Stress_Big)
                        End If
                        Calculation.Add("Ratio", "Unity Ratio fw / Fw", sratio / W2, "ENGLISH", Unit_Unity)


                    End If
                    Calculation.AddBlank()
                End If

                Calculation.AddLine("ANCHOR BOLT SPACING:")
                ' 2π/NBolt converted back to degrees, e.g. 30 for 12 bolts.
                Calculation.Add("Angle", "Angle between bolts:  360/Nbolt", aloc_rad * 180 / Math.PI, "ENGLISH", Unit_Deg)
                Dim actual As String = Unit_None3.SendStrToForm(SpacingMin, Units) + "x Bolt Dia"
                Calculation.Add("Actual", "Actual Spacing: 2*(Dbc/2)*Sin(Angle/2) / Db", actual, "ENGLISH", Unit_String)
                Dim minimum As String = Unit_None3.SendStrToForm(Spacing, Units) + "x Bolt Dia"
                Calculation.Add("Minimum", "Minimum required spacing ", minimum, "ENGLISH", Unit_String)
                ' A ratio above 1 means the actual spacing is below the required minimum.
                Calculation.Add("Ratio", "Minimum / Actual", Spacing / SpacingMin, "ENGLISH", Unit_Unity)
                Calculation.AddBlank()

            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

#Region "File IO"


        'June 24, 2009 - modified for EYESHOT
        Public Sub FileIO(ByVal Variable As String, ByVal objSR As StreamReader, ByVal objSW As StreamWriter, ByVal ReadOrWrite As String, Optional ByVal Extract As Boolean = False, Optional ByVal TopEl As Double = 0, Optional ByVal BotEl As Double = 0)

            ' Reads or writes every baseplate field through LineIO. Each field uses its own key,
            ' formed from Variable plus a suffix, together with a default value, and ReadOrWrite
            ' selects the direction. Adding a field therefore means adding one LineIO call here.
            ' With Extract set and a chair top Hg/12 below BotEl, Type is forced to None before
            ' the I/O, so the object is changed as well as what gets written.
            Try

                'Change type of baseplate to none if extract options is selected
                If Extract = True Then
                    If Hg / 12 < BotEl Then Type = BP_Type_None
                End If
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPType", Type, BP_Type_None)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPGus", Num_Gusset, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPDo", OD, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPDi", ID, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPDbc", BCD, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPDbolt", Dbolt, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPNBolt", NBolt, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPDbh", Dbh, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPFbolt", Fbolt, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPCA", CA, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPDEconc", Econc, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPFc", Fc, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPWg", Wg, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPHg", Hg, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPAt", At, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPTt", Tt, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPTb", Tb, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPTg", Tg, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPu", u, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPFyc", Fyc, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPFyh", Fyh, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPEc", Ec, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPEh", Eh, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPDens", Density, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPTempC", TempC, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPTemph", TempH, 0)
                ' An unset material name is replaced with "A-36" before reading or writing.
                If Material = Nothing Then Material = "A-36"
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPMatl", Material, "")
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPPw", Pw, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPPl", Pl, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPPt", Pt, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPPdh", Pdh, 0)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPBoltMatl", Bolt_Matl, "")
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPFw", Fw, 0)
                ' The defaults passed here are 8 diameters for spacing and False for TensionSTS,
                ' matching what the legacy reader uses when those fields are absent.
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPSpacing", Spacing, 8)
                LineIO(objSR, objSW, ReadOrWrite, Variable & "_BPTensionSTS", TensionSTS, False)

                ' Baseplate Changes to Viewport
                Chg_Viewport.FileIO(Variable, objSR, objSW, ReadOrWrite)

            Catch ex As System.Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Reloads the whole XML file on every call and keeps a detached copy of its "AnchorChair"
        ''' table. A missing file makes ReadXml throw. A file without that table makes Tables()
        ''' return Nothing, so the Copy call throws.
        ''' </summary>
        Public Sub ReadDataFromAnchorChairXML()
            'Feb 16, 2018, April 11, 2018
            Try
                dsAnchorChairXMLdata = New DataSet
                dsAnchorChairXMLdata.ReadXml(AnchorChairFilePath)
                dtAnchorChair = dsAnchorChairXMLdata.Tables("AnchorChair").Copy()

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Reloads the anchor-chair XML, then selects the rows whose Dia_bolt, converted to
        ''' decimal, equals the given diameter exactly. For example, 1.25 builds the filter
        ''' "Convert(Dia_bolt, 'System.Decimal') =1.25".
        ''' </summary>
        Public Sub GetAnchorChairData(ByVal Dia_bolt As Double)
            'Feb 22, 2018
            Try
                ReadDataFromAnchorChairXML()
                Dim filter As String
                filter = "Convert(Dia_bolt, 'System.Decimal') =" & Dia_bolt.ToString

                Dim dRows() As DataRow
                dRows = dtAnchorChair.Select(filter)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Scans the riser elements for one whose elevation lies within ±1% of the chair top Hg/12.
        ''' For that element and every element after it in collection order, it adds the plate's
        ''' extra projected area to WindAreas.Attach, but only for non-single types with the chair
        ''' top above RefElevs.Encl_Elev. Each call adds again, so calling this twice doubles the
        ''' attachment area. The returned collection only reports the values used.
        ''' </summary>
        Public Function WindArea(ByRef RisElems As Riser_Elements.clsRisElem_Collection, _
                                 ByVal RefElevs As Valretro_RefElevs.clsRefElevs, _
                                 ByVal Units As String) As clsOutput_Collection
            'Dec 22, 2008
            'This routine actually modifies the WindArea.Attach variables of the corresponding elements.
            'In the days of Dos, the element routine could actually directly call the volume routine
            'for windarea calculation, so the windarea calculation needed extra output.  This needed to
            'be the same in windows; yet since in windows, the calculation of windarea cannot be called
            'from the element variables, the baseplate windarea must "kluge" into the other element windarea.
            Try
                WindArea = New clsOutput_Collection


                If Type <> BP_Type_None And OD > 0 Then

                    Dim diatop As Double = RisElems.ODBot * 12
                    Dim UpperElement_OD As Double
                    Dim WindAreas As New clsWindArea
                    Dim Wind_Area = 0.0
                    For i As Integer = 0 To RisElems.Count - 1
                        Dim Element = RisElems(i)
                        Dim Elevation As Double = Element.Elev
                        Dim BotofElem As Double = RisElems.ElBot(Element)
                        ' For example, Hg 12 gives a chair top at 1 ft, so elements with an
                        ' elevation between 0.99 and 1.01 ft match.
                        If Elevation < 1.01 * Hg / 12 And Elevation > 0.99 * Hg / 12 Then

                            For j As Integer = i To RisElems.Count - 1
                                Dim UpperElement = RisElems(j)
                                WindAreas = UpperElement.WindAreas
                                Elevation = UpperElement.Elev
                                BotofElem = RisElems.ElBot(UpperElement)
                                UpperElement_OD = RisElems(j).OD
                                If Type <> BP_Type_Single Then      'for trunnion w/ baseplate
                                    If Hg / 12 > RefElevs.Encl_Elev Then

                                        ' The plate's diameter in feet with the platform
                                        ' coefficient, less the element's own diameter with the
                                        ' riser coefficient. For example, 1.2·60/12 − 0.7·4 = 6 −
                                        ' 2.8 = 3.2.
                                        Wind_Area = WindAreas.Cf_LandP * OD / 12 - WindAreas.Cf_Riser * UpperElement_OD
                                        WindAreas.Attach = WindAreas.Attach + Wind_Area

                                    End If
                                End If
                            Next j
                        End If
                    Next i
                    WindArea.AddBlank()
                    WindArea.AddHdr("    Baseplate", "Wind Area: Baseplate", "", , , Color.Blue)
                    WindArea.AddBlank()
                    ' OD is shown in feet here, while the other baseplate outputs show it in
                    ' inches.
                    WindArea.Add("OD", "Outer diameter of baseplate", OD / 12, "ENGLISH", Unit_Len_Big)
                    ' UpperElement_OD, the two coefficients and Wind_Area hold the last element
                    ' scanned. All are zero when no element matched.
                    WindArea.Add("StackOD", "Outer Diameter of Stack", UpperElement_OD, "ENGLISH", Unit_Len_Big)
                    WindArea.Add("Cf_Riser", "Force Coefficient of Riser", WindAreas.Cf_Riser, "ENGLISH", Unit_None)
                    WindArea.Add("Cf_LandP", "Force Coefficient of Ladders and Platforms", WindAreas.Cf_LandP, "ENGLISH", Unit_None)
                    WindArea.Add("Wind Area", "OD * Cf_LandP - StackOD * Cf_Riser", Wind_Area, "ENGLISH", Unit_WindArea)
                    WindArea.AddLine("The Baseplate wind area is included in the 'Attachment' category.")

                    WindArea.AddBlank()
                End If
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Validates the geometry before analysis and returns True when it finds any problem. It
        ''' collects every failing check, not just the first, and shows them all in one message box
        ''' with a heading and a closing line. Type None returns False at once with no message.
        ''' </summary>
        Public Function IsError() As Boolean
            Dim retval As Boolean = False

            Dim ErrorMsg As New ArrayList
            Try
                If Type = BP_Type_None Then Return False

                ErrorMsg.Add("Baseplate Error Checking:")

                ' Requires OD > BCD > ID strictly, so equal diameters are rejected too.
                If OD <= BCD Then
                    ErrorMsg.Add("The OD is Smaller than the BCD, which is not logical.")
                    retval = True
                End If
                If BCD <= ID Then
                    ErrorMsg.Add("The BCD is Smaller than the ID, which is not logical.")
                    retval = True
                End If
                If Dbh <= 0 Then
                    ErrorMsg.Add("The bolt hole is less than zero, this only works for invisible bolts!")
                    retval = True
                End If

                Select Case Type
                    Case BP_Type_ChairCont, BP_Type_ChairSeg, BP_Type_SingleGus

                        ' Gusset spacing is only checked with two gussets per bolt, because Wg is
                        ' only used in that layout.
                        If Num_Gusset = 2 And Wg <= Dbh Then
                            ErrorMsg.Add("The gussets spacing is less than the Bolt hole diameter, that's impossible.")
                            retval = True
                        End If
                        If Tg <= 0 Then
                            ErrorMsg.Add("The gusset has no thickness.")
                            retval = True
                        End If

                End Select

                If Tb <= 0 Then
                    ErrorMsg.Add("The Bottom plate has no thickness")
                    retval = True
                End If
                Select Case Type
                    Case BP_Type_ChairCont, BP_Type_ChairSeg

                        If Tt <= 0 Then
                            ErrorMsg.Add("The Top plate has no thickness.")
                            retval = True
                        End If

                End Select
                ' The messages are joined with line breaks, heading first and the closing line
                ' last, and shown in a single box.
                If retval = True Then
                    ErrorMsg.Add("No baseplate analysis will be performed")
                    Dim Str_Message As String = ""
                    For i As Integer = 0 To ErrorMsg.Count - 1
                        If i = 0 Then
                            Str_Message = ErrorMsg(i)
                        Else
                            Str_Message = Str_Message + vbNewLine + ErrorMsg(i)
                        End If
                    Next i
                    MsgBox(Str_Message)
                End If
                Return retval
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function

#End Region


    End Class
End Module
