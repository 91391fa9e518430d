' Holds the guy wire check settings as an editable grid of inputs, reads edited values back from
' that grid, saves and loads them by key in a settings file, and copies them into a new instance.
' UserInput_Setup builds the input collection and stores it in UserInput. UserInput_GetFromForm
' reads from that stored collection, so Setup must run before GetFromForm. The grid keys used in
' Setup must match the keys looked up in GetFromForm. The file keys in FILEIO are a separate set
' of names, each prefixed with "SETTINGS_GUY_".
Imports System.IO
Imports System.Windows.Forms
Imports RallaVik.ValretroConversion
Imports RallaVik.ValretroInput
Imports RallaVik.ValretroUnits

Partial Public Module Module_Guys

    Partial Public Class clsSettings_Guy

        ''' <summary>
        ''' Each row is created with the field's current value, so the grid opens showing what the
        ''' instance already holds. The leading TITLE row has an empty key and carries only a
        ''' heading and description. The units parameter is accepted but not read in this body.
        ''' </summary>
        Public Function UserInput_Setup(Units As String) As clsUserInputCollection
            UserInput_Setup = New clsUserInputCollection
            With UserInput_Setup
                .Add("", "Guy Wire Settings", "", "ENGLISH", Unit_None3, "TITLE", "These are the default values used in the guy wire checks.")
                Dim Desc1 As String = MultiLine("Enter the amount of clearance that is required as minimum between the hole and pin.",
                            "For example, if a value of 0.125 in [3 mm] were entered, and the pin is 1 in [25 mm], ",
                            "then the hole must be at a minimum 1 + 0.125 = 1.125 in [28.5 mm] in diameter ")
                ' The key "Hole_Min" is the name GetValFromDGV looks up later, so any rename must
                ' be made in both places. In the description's example, a 0.125 in clearance with
                ' a 1 in pin requires a hole of at least 1.125 in.
                .Add("Hole_Min", "Minimum amount that hole must be larger than pin", Hole_Min, "ENGLISH", Unit_Len, "DOUBLE", Desc1)
                Dim Desc2 As String = MultiLine("Enter the maximum amount of clearance that is allowed between the hole and pin.",
                            "For example, if a value of 0.25 in [6 mm] were entered, and the pin is 1 in [25 mm], ",
                            "then the hole can not be larger than 1 + 0.25 = 1.25 in [31.8 mm] in diameter ")
                .Add("Hole_Max", "Maximum amount that hole can be larger than pin", Hole_Max, "ENGLISH", Unit_Len, "DOUBLE", Desc2)
                ''jaw
                Dim Desc3 As String = MultiLine("Enter the amount of clearance that is required as minimum between the inside of the .",
                        "clevis jaw and the outside of the plate(s).",
                        "For example, if a value of 0.125 in [3 mm] were entered, if the total lug thickness",
                        "is 1 in [25.4 mm], then the inside width of clevis jaw must be larger than or equal",
                        "to 1 + 0.125 = 1.125 in [28.5 mm]")
                ' Jaw clearances are measured against the total lug thickness. With a 0.125 in
                ' minimum and a 0.5 in maximum on a 1 in lug, the inside jaw width must fall
                ' between 1.125 in and 1.5 in.
                .Add("Jaw_Min", "Minimum amount of clearance between Clevis Jaw and Plate(s)", Jaw_Min, "ENGLISH", Unit_Len, "DOUBLE", Desc3)
                Dim Desc4 As String = MultiLine("Enter the maximum amount of clearance that is allowed between the inside of the .",
                            "clevis jaw and the outside of the plate(s).",
                            "For example, if a value of 0.5 in [12 mm] were entered, if the total lug thickness",
                            "is 1 in [25.4 mm], then the inside width of clevis jaw must not be larger than ",
                            "1 + 0.5 = 1.5 in [37 mm]")
                .Add("Jaw_Max", "Maximum amount of clearance between Clevis Jaw and Plate(s)", Jaw_Max, "ENGLISH", Unit_Len, "DOUBLE", Desc4)
                Dim Desc5 As String = MultiLine("Enter the minimum amount of inside clearance that is allowed between the ",
                            "Clevis Crotch and the Lug Radius.  For example, this could be on a spelter",
                            "socket attached to a guy lug.",
                            "For example, if a value of 0.25 in [6 mm] were entered and the lug radius",
                            "was 3 in [75 mm], then the inside depth from the center of the spelter pin ",
                            "to the crotch would need to be at least 3 + 0.25 = 3.25 in [82.6 mm]")
                ' The grid key is "Inside_Clear", which differs from the field name
                ' Inside_Clearance and from the file key INSIDE_CLEARANCE. All three must be kept
                ' in step separately.
                .Add("Inside_Clear", "Minimum clearance between Clevis Crotch and Lug Radius", Inside_Clearance, "ENGLISH", Unit_Len, "DOUBLE", Desc5)
                Dim Desc6 As String = MultiLine("Enter the safety factor desired for the guy wires for an Allowable Stress Design (ASD).",
                "This safety factor is applied after the cable breaking strength has been reduced to",
                "account for galvanizing (10% reduction) and also after any applicable end connection",
                "efficiency has been incorporated (wire rope clips = 80% end efficiency).  ",
                "Most codes recommend a value of 3.0 be used.")
                ' Both safety factors use the unitless category, so unit conversion should leave
                ' them unchanged.
                .Add("SF_ASD", "Guy Wire Safety Factor for ASD Design", Guy_SF_ASD, "ENGLISH", Unit_None3, "DOUBLE", Desc6)
                Dim Desc7 As String = MultiLine("Enter the safety factor desired for the guy wires for a Strength or Limit States design.",
                "This safety factor is applied after the cable breaking strength has been reduced to",
                "account for galvanizing (10% reduction) and also after any applicable end connection",
                "efficiency has been incorporated (wire rope clips = 80% end efficiency).  ",
                "Most codes recommend a value of 3.0 be used for ASD, and since a limit states design.",
                "uses load factors that are approximately 1.5 times larger than for an ASD design, a ",
                "value of 3/1.5 = 2 is recommended for a strength/limit states design.")
                ' The description's 3/1.5 = 2 rule matches the value 2 that FILEIO pairs with
                ' GUY_SF_STRENGTH, while ASD is paired with 3.
                .Add("SF_Strength", "Guy Wire Safety Factor for Strength/Limit States design", Guy_SF_Strength, "ENGLISH", Unit_None3, "DOUBLE", Desc7)
                Dim Desc8 As String = MultiLine("The amount of extra rope that is to be added to the 'Purchased Length' each time wire ",
                "rope clips are used.  This amount will be added to the ideal amount after sag, turnback",
                "and a half open Turnbackl/Takeup have been considered.")
                ' This is the only entry using Unit_Len_Big rather than Unit_Len, so it is
                ' displayed and converted in the larger length unit.
                .Add("Clips_Extra", "Amount of extra cable to be added when Rope Clips are utilized", Clips_Extra, "ENGLISH", Unit_Len_Big, "DOUBLE", Desc8)
            End With
            ' The collection is stored in UserInput as well as returned, because
            ' UserInput_GetFromForm reads from UserInput rather than from any passed-in
            ' collection.
            UserInput = UserInput_Setup
        End Function

        ''' <summary>
        ''' Overwrites all eight fields with values found by key in the grid, passing Units to each
        ''' lookup. UserInput must already hold a collection built by UserInput_Setup.
        ''' </summary>
        Sub UserInput_GetFromForm(dgv As DataGridView, Units As String)
            With Me
                .Hole_Min = UserInput.GetValFromDGV("Hole_Min", Units, dgv)
                .Hole_Max = UserInput.GetValFromDGV("Hole_Max", Units, dgv)
                .Jaw_Min = UserInput.GetValFromDGV("Jaw_Min", Units, dgv)
                .Jaw_Max = UserInput.GetValFromDGV("Jaw_Max", Units, dgv)
                .Inside_Clearance = UserInput.GetValFromDGV("Inside_Clear", Units, dgv)
                .Guy_SF_ASD = UserInput.GetValFromDGV("SF_ASD", Units, dgv)
                .Guy_SF_Strength = UserInput.GetValFromDGV("SF_Strength", Units, dgv)
                .Clips_Extra = UserInput.GetValFromDGV("Clips_Extra", Units, dgv)
            End With
        End Sub

        ''' <summary>
        ''' A single list of calls serves both loading and saving, with READORWRITE choosing the
        ''' direction, so the two stay symmetric. A new setting needs one line here. Each call pairs
        ''' a field with a literal: 0.125, 0.5, 0.125, 0.5, 0.25, 3, 2 and 2.
        ''' </summary>
        Public Sub FILEIO(OBJSR As StreamReader, OBJSW As StreamWriter, READORWRITE As String)

            ' Every key this method reads or writes begins with this prefix.
            Dim SUBSET As String = "SETTINGS_GUY_"

            ValretroFileIO.LineIO(OBJSR, OBJSW, READORWRITE, SUBSET & "HOLE_MIN", Hole_Min, 0.125)
            ValretroFileIO.LineIO(OBJSR, OBJSW, READORWRITE, SUBSET & "HOLE_MAX", Hole_Max, 0.5)
            ValretroFileIO.LineIO(OBJSR, OBJSW, READORWRITE, SUBSET & "JAW_MIN", Jaw_Min, 0.125)
            ValretroFileIO.LineIO(OBJSR, OBJSW, READORWRITE, SUBSET & "JAW_MAX", Jaw_Max, 0.5)
            ValretroFileIO.LineIO(OBJSR, OBJSW, READORWRITE, SUBSET & "INSIDE_CLEARANCE", Inside_Clearance, 0.25)
            ValretroFileIO.LineIO(OBJSR, OBJSW, READORWRITE, SUBSET & "GUY_SF_ASD", Guy_SF_ASD, 3)
            ValretroFileIO.LineIO(OBJSR, OBJSW, READORWRITE, SUBSET & "GUY_SF_STRENGTH", Guy_SF_Strength, 2)
            ValretroFileIO.LineIO(OBJSR, OBJSW, READORWRITE, SUBSET & "CLIPS_EXTRA", Clips_Extra, 2)

        End Sub

        ''' <summary>
        ''' Copies the eight setting fields one by one into a fresh instance. UserInput is not
        ''' copied, so call UserInput_Setup on the clone before calling UserInput_GetFromForm on it.
        ''' </summary>
        Public Function Clone() As clsSettings_Guy
            Clone = New clsSettings_Guy
            With Clone
                .Hole_Min = Me.Hole_Min
                .Hole_Max = Me.Hole_Max
                .Jaw_Min = Me.Jaw_Min
                .Jaw_Max = Me.Jaw_Max
                .Inside_Clearance = Me.Inside_Clearance
                .Guy_SF_ASD = Me.Guy_SF_ASD
                .Guy_SF_Strength = Me.Guy_SF_Strength
                .Clips_Extra = Me.Clips_Extra
            End With
        End Function

    End Class

End Module
