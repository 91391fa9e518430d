Option Explicit On


Partial Module Valretro_StrucShapes

    Partial Class clsShapes


        ''' <summary>
        ''' Appends tees to Database, then derives a tee from every I-beam already in Database.
        ''' I-beams must be loaded before this runs, or no cut tees are made. Each call appends all
        ''' entries again, so calling it twice duplicates them.
        ''' </summary>
        Public Sub Setup_Tee()
            ' All entries store lengths in inches in the order (D, Bf, Tf, Tw), so millimetre
            ' figures are divided by 25.4. For example, 50 / 25.4 gives about 1.969 in.
            With Database                 '(D, Bf, Tf, Tw)
                ' A fractional size such as 5/8 in is entered through its millimetre value: 15.88
                ' / 25.4 gives about 0.625 in.
                .Add("Brazilian", Shape_Tee, "T5/8x1/8", 15.88 / 25.4, 15.88 / 25.4, 3.18 / 25.4, 3.18 / 25.4)
                .Add("Brazilian", Shape_Tee, "T3/4xSERR.", 0.75, 0.75, 2.5 / 25.4, 2.5 / 25.4)
                .Add("Brazilian", Shape_Tee, "T3/4x1/8", 0.75, 0.75, 3.18 / 25.4, 3.18 / 25.4)
                .Add("Brazilian", Shape_Tee, "T7/8x1/8", 22.22 / 25.4, 22.22 / 25.4, 3.18 / 25.4, 3.18 / 25.4)
                .Add("Brazilian", Shape_Tee, "T1x1/8", 1, 1, 3.18 / 25.4, 3.18 / 25.4)
                .Add("Brazilian", Shape_Tee, "T1.1/4x1/8", 1.25, 1.25, 3.18 / 25.4, 3.18 / 25.4)
                .Add("Brazilian", Shape_Tee, "T1.1/2x1/8", 1.5, 1.5, 3.18 / 25.4, 3.18 / 25.4)
                .Add("Brazilian", Shape_Tee, "T1.1/4x3/16", 1.25, 1.25, 4.76 / 25.4, 4.76 / 25.4)
                .Add("Brazilian", Shape_Tee, "T1.1/2x3/16", 1.5, 1.5, 4.76 / 25.4, 4.76 / 25.4)
                .Add("Brazilian", Shape_Tee, "T2x3/16", 2, 2, 4.76 / 25.4, 4.76 / 25.4)
                .Add("Brazilian", Shape_Tee, "T2x1/4", 2, 2, 0.25, 0.25)

                '//Chinese - Cut Items
                .Add("Chinese", Shape_Tee, "TW50X100", 50 / 25.4, 100 / 25.4, 8 / 25.4, 6 / 25.4)
                .Add("Chinese", Shape_Tee, "TW62.5X125", 62.5 / 25.4, 125 / 25.4, 9 / 25.4, 6.5 / 25.4)
                .Add("Chinese", Shape_Tee, "TW75X150", 75 / 25.4, 150 / 25.4, 10 / 25.4, 7 / 25.4)
                .Add("Chinese", Shape_Tee, "TW87.5X175", 87.5 / 25.4, 175 / 25.4, 11 / 25.4, 7.5 / 25.4)
                .Add("Chinese", Shape_Tee, "TW100X200", 100 / 25.4, 200 / 25.4, 12 / 25.4, 8 / 25.4)
                .Add("Chinese", Shape_Tee, "TW100X204", 100 / 25.4, 204 / 25.4, 12 / 25.4, 12 / 25.4)
                .Add("Chinese", Shape_Tee, "TW125X250", 125 / 25.4, 250 / 25.4, 14 / 25.4, 9 / 25.4)
                .Add("Chinese", Shape_Tee, "TW125X255", 125 / 25.4, 255 / 25.4, 14 / 25.4, 14 / 25.4)
                .Add("Chinese", Shape_Tee, "TW147X302", 147 / 25.4, 302 / 25.4, 12 / 25.4, 12 / 25.4)
                .Add("Chinese", Shape_Tee, "TW150X300", 150 / 25.4, 300 / 25.4, 15 / 25.4, 10 / 25.4)
                .Add("Chinese", Shape_Tee, "TW150X305", 150 / 25.4, 305 / 25.4, 15 / 25.4, 15 / 25.4)
                .Add("Chinese", Shape_Tee, "TW172X348", 172 / 25.4, 348 / 25.4, 16 / 25.4, 10 / 25.4)
                .Add("Chinese", Shape_Tee, "TW175X350", 175 / 25.4, 350 / 25.4, 19 / 25.4, 12 / 25.4)
                .Add("Chinese", Shape_Tee, "TW194X402", 194 / 25.4, 402 / 25.4, 15 / 25.4, 15 / 25.4)
                .Add("Chinese", Shape_Tee, "TW197X398", 197 / 25.4, 398 / 25.4, 18 / 25.4, 11 / 25.4)
                .Add("Chinese", Shape_Tee, "TW200X400", 200 / 25.4, 400 / 25.4, 21 / 25.4, 13 / 25.4)
                .Add("Chinese", Shape_Tee, "TW200X408", 200 / 25.4, 408 / 25.4, 21 / 25.4, 21 / 25.4)
                .Add("Chinese", Shape_Tee, "TW207X405", 207 / 25.4, 405 / 25.4, 28 / 25.4, 18 / 25.4)
                .Add("Chinese", Shape_Tee, "TW214X407", 214 / 25.4, 407 / 25.4, 35 / 25.4, 20 / 25.4)

                '//Chinese - Weld Items
                .Add("Chinese", Shape_Tee, "TM74X100", 74 / 25.4, 100 / 25.4, 9 / 25.4, 6 / 25.4)
                .Add("Chinese", Shape_Tee, "TM97X150", 97 / 25.4, 150 / 25.4, 9 / 25.4, 6 / 25.4)
                .Add("Chinese", Shape_Tee, "TM122X175", 122 / 25.4, 175 / 25.4, 11 / 25.4, 7 / 25.4)
                .Add("Chinese", Shape_Tee, "TM147X200", 147 / 25.4, 200 / 25.4, 12 / 25.4, 8 / 25.4)
                .Add("Chinese", Shape_Tee, "TM170X250", 170 / 25.4, 250 / 25.4, 14 / 25.4, 9 / 25.4)
                .Add("Chinese", Shape_Tee, "TM195X300", 195 / 25.4, 300 / 25.4, 16 / 25.4, 10 / 25.4)
                .Add("Chinese", Shape_Tee, "TM220X300", 220 / 25.4, 300 / 25.4, 18 / 25.4, 11 / 25.4)
                .Add("Chinese", Shape_Tee, "TM241X300", 241 / 25.4, 300 / 25.4, 15 / 25.4, 11 / 25.4)
                .Add("Chinese", Shape_Tee, "TM244X300", 244 / 25.4, 300 / 25.4, 18 / 25.4, 11 / 25.4)
                .Add("Chinese", Shape_Tee, "TM272X300", 272 / 25.4, 300 / 25.4, 15 / 25.4, 11 / 25.4)
                .Add("Chinese", Shape_Tee, "TM275X300", 275 / 25.4, 300 / 25.4, 18 / 25.4, 11 / 25.4)
                .Add("Chinese", Shape_Tee, "TM291X300", 291 / 25.4, 300 / 25.4, 17 / 25.4, 12 / 25.4)
                .Add("Chinese", Shape_Tee, "TM294X300", 294 / 25.4, 300 / 25.4, 20 / 25.4, 12 / 25.4)
                .Add("Chinese", Shape_Tee, "TM297X302", 297 / 25.4, 302 / 25.4, 23 / 25.4, 14 / 25.4)
                .Add("Chinese", Shape_Tee, "TN50X50", 50 / 25.4, 50 / 25.4, 7 / 25.4, 5 / 25.4)
                .Add("Chinese", Shape_Tee, "TN62.5X60", 62.5 / 25.4, 60 / 25.4, 8 / 25.4, 6 / 25.4)
                .Add("Chinese", Shape_Tee, "TN75X75", 75 / 25.4, 75 / 25.4, 7 / 25.4, 5 / 25.4)
                .Add("Chinese", Shape_Tee, "TN87.5X90", 87.5 / 25.4, 90 / 25.4, 8 / 25.4, 5 / 25.4)
                .Add("Chinese", Shape_Tee, "TN99X99", 99 / 25.4, 99 / 25.4, 7 / 25.4, 4.5 / 25.4)
                .Add("Chinese", Shape_Tee, "TN100X100", 100 / 25.4, 100 / 25.4, 8 / 25.4, 5.5 / 25.4)
                .Add("Chinese", Shape_Tee, "TN124X124", 124 / 25.4, 124 / 25.4, 8 / 25.4, 5 / 25.4)
                .Add("Chinese", Shape_Tee, "TN125X125", 125 / 25.4, 125 / 25.4, 9 / 25.4, 6 / 25.4)
                .Add("Chinese", Shape_Tee, "TN149X149", 149 / 25.4, 149 / 25.4, 8 / 25.4, 5.5 / 25.4)
                .Add("Chinese", Shape_Tee, "TN150X150", 150 / 25.4, 150 / 25.4, 9 / 25.4, 6.5 / 25.4)
                .Add("Chinese", Shape_Tee, "TN173X174", 173 / 25.4, 174 / 25.4, 9 / 25.4, 6 / 25.4)
                .Add("Chinese", Shape_Tee, "TN175X175", 175 / 25.4, 175 / 25.4, 11 / 25.4, 7 / 25.4)
                .Add("Chinese", Shape_Tee, "TN198X199", 198 / 25.4, 199 / 25.4, 11 / 25.4, 7 / 25.4)
                .Add("Chinese", Shape_Tee, "TN200X200", 200 / 25.4, 200 / 25.4, 13 / 25.4, 8 / 25.4)
                .Add("Chinese", Shape_Tee, "TN223X199", 223 / 25.4, 199 / 25.4, 12 / 25.4, 8 / 25.4)
                .Add("Chinese", Shape_Tee, "TN225X200", 225 / 25.4, 200 / 25.4, 14 / 25.4, 9 / 25.4)
                .Add("Chinese", Shape_Tee, "TN248X199", 248 / 25.4, 199 / 25.4, 14 / 25.4, 9 / 25.4)
                .Add("Chinese", Shape_Tee, "TN250X200", 250 / 25.4, 200 / 25.4, 16 / 25.4, 10 / 25.4)
                .Add("Chinese", Shape_Tee, "TN253X201", 253 / 25.4, 201 / 25.4, 19 / 25.4, 11 / 25.4)
                .Add("Chinese", Shape_Tee, "TN273X199", 273 / 25.4, 199 / 25.4, 14 / 25.4, 9 / 25.4)
                .Add("Chinese", Shape_Tee, "TN275X200", 275 / 25.4, 200 / 25.4, 16 / 25.4, 10 / 25.4)
                .Add("Chinese", Shape_Tee, "TN298X199", 298 / 25.4, 199 / 25.4, 15 / 25.4, 10 / 25.4)
                .Add("Chinese", Shape_Tee, "TN300X200", 300 / 25.4, 200 / 25.4, 17 / 25.4, 11 / 25.4)
                .Add("Chinese", Shape_Tee, "TN303X201", 303 / 25.4, 201 / 25.4, 20 / 25.4, 12 / 25.4)
                .Add("Chinese", Shape_Tee, "TN323X299", 323 / 25.4, 299 / 25.4, 15 / 25.4, 10 / 25.4)
                .Add("Chinese", Shape_Tee, "TN325X300", 325 / 25.4, 300 / 25.4, 17 / 25.4, 11 / 25.4)
                .Add("Chinese", Shape_Tee, "TN328X301", 328 / 25.4, 301 / 25.4, 20 / 25.4, 12 / 25.4)
                .Add("Chinese", Shape_Tee, "TN346X300", 346 / 25.4, 300 / 25.4, 20 / 25.4, 13 / 25.4)
                .Add("Chinese", Shape_Tee, "TN350X300", 350 / 25.4, 300 / 25.4, 24 / 25.4, 13 / 25.4)
                .Add("Chinese", Shape_Tee, "TN396X300", 396 / 25.4, 300 / 25.4, 22 / 25.4, 14 / 25.4)
                .Add("Chinese", Shape_Tee, "TN400X300", 400 / 25.4, 300 / 25.4, 26 / 25.4, 14 / 25.4)
                .Add("Chinese", Shape_Tee, "TN445X299", 445 / 25.4, 299 / 25.4, 23 / 25.4, 15 / 25.4)
                .Add("Chinese", Shape_Tee, "TN450X300", 450 / 25.4, 300 / 25.4, 28 / 25.4, 16 / 25.4)
                .Add("Chinese", Shape_Tee, "TN456X302", 456 / 25.4, 302 / 25.4, 34 / 25.4, 18 / 25.4)

                '//Indian
                .Add("Indian", Shape_Tee, "ISNT 20", 20 / 25.4, 20 / 25.4, 4 / 25.4, 4 / 25.4)
                .Add("Indian", Shape_Tee, "ISNT 30", 30 / 25.4, 30 / 25.4, 4 / 25.4, 4 / 25.4)
                .Add("Indian", Shape_Tee, "ISNT 40", 40 / 25.4, 40 / 25.4, 6 / 25.4, 6 / 25.4)
                .Add("Indian", Shape_Tee, "ISNT 50", 50 / 25.4, 50 / 25.4, 6 / 25.4, 6 / 25.4)
                .Add("Indian", Shape_Tee, "ISNT 60", 60 / 25.4, 60 / 25.4, 6 / 25.4, 6 / 25.4)
                .Add("Indian", Shape_Tee, "ISNT 75", 75 / 25.4, 75 / 25.4, 9 / 25.4, 9 / 25.4)
                .Add("Indian", Shape_Tee, "ISNT 100", 100 / 25.4, 100 / 25.4, 10 / 25.4, 10 / 25.4)
                .Add("Indian", Shape_Tee, "ISNT 150", 150 / 25.4, 150 / 25.4, 10 / 25.4, 10 / 25.4)
                .Add("Indian", Shape_Tee, "ISDT 100", 100 / 25.4, 50 / 25.4, 10 / 25.4, 5.8 / 25.4)
                ' These three rows store twice the millimetre figure written. For example, 2 *
                ' 37.5 / 25.4 gives 75 mm, about 2.953 in, for Bf.
                .Add("Indian", Shape_Tee, "ISDT 150", 150 / 25.4, 2 * 37.5 / 25.4, 2 * 5.8 / 25.4, 2 * 4 / 25.4)
                .Add("Indian", Shape_Tee, "ISLT 200", 200 / 25.4, 2 * 82.5 / 25.4, 2 * 6.25 / 25.4, 2 * 4 / 25.4)
                .Add("Indian", Shape_Tee, "ISLT 250", 250 / 25.4, 2 * 90 / 25.4, 2 * 7.05 / 25.4, 2 * 4.6 / 25.4)
                .Add("Indian", Shape_Tee, "ISMT 50", 50 / 25.4, 70 / 25.4, 7.5 / 25.4, 4.5 / 25.4)
                .Add("Indian", Shape_Tee, "ISMT 62.5", 62.5 / 25.4, 70 / 25.4, 8 / 25.4, 5 / 25.4)
                .Add("Indian", Shape_Tee, "ISMT 75", 75 / 25.4, 75 / 25.4, 8 / 25.4, 5 / 25.4)
                .Add("Indian", Shape_Tee, "ISMT 87.5", 87.5 / 25.4, 85 / 25.4, 9 / 25.4, 5.8 / 25.4)
                .Add("Indian", Shape_Tee, "ISMT 100", 100 / 25.4, 100 / 25.4, 10.8 / 25.4, 5.7 / 25.4)
                .Add("Indian", Shape_Tee, "ISHT 75", 75 / 25.4, 150 / 25.4, 9 / 25.4, 8.4 / 25.4)
                .Add("Indian", Shape_Tee, "ISHT 100", 100 / 25.4, 200 / 25.4, 9 / 25.4, 7.8 / 25.4)
                .Add("Indian", Shape_Tee, "ISHT 125", 125 / 25.4, 250 / 25.4, 9.7 / 25.4, 8.8 / 25.4)
                .Add("Indian", Shape_Tee, "ISHT 150", 150 / 25.4, 250 / 25.4, 10.6 / 25.4, 7.6 / 25.4)

                '//Japanese - Cut Items
                .Add("Japanese", Shape_Tee, "T75X75", 75 / 25.4, 75 / 25.4, 7 / 25.4, 5 / 25.4)
                .Add("Japanese", Shape_Tee, "T50X100", 50 / 25.4, 100 / 25.4, 8 / 25.4, 6 / 25.4)
                .Add("Japanese", Shape_Tee, "T88X90", 87.5 / 25.4, 90 / 25.4, 8 / 25.4, 5 / 25.4)
                .Add("Japanese", Shape_Tee, "T74X100", 74 / 25.4, 100 / 25.4, 9 / 25.4, 6 / 25.4)
                .Add("Japanese", Shape_Tee, "T100X100", 100 / 25.4, 100 / 25.4, 8 / 25.4, 5.5 / 25.4)
                .Add("Japanese", Shape_Tee, "T63X125", 62.5 / 25.4, 125 / 25.4, 9 / 25.4, 6.5 / 25.4)
                .Add("Japanese", Shape_Tee, "T125X125", 125 / 25.4, 125 / 25.4, 9 / 25.4, 6 / 25.4)
                .Add("Japanese", Shape_Tee, "T97X150", 97 / 25.4, 150 / 25.4, 9 / 25.4, 6 / 25.4)
                .Add("Japanese", Shape_Tee, "T75X150", 75 / 25.4, 150 / 25.4, 10 / 25.4, 7 / 25.4)
                .Add("Japanese", Shape_Tee, "T150X150", 150 / 25.4, 150 / 25.4, 9 / 25.4, 6.5 / 25.4)
                .Add("Japanese", Shape_Tee, "T88X175", 87.5 / 25.4, 175 / 25.4, 11 / 25.4, 7.5 / 25.4)
                .Add("Japanese", Shape_Tee, "T122X175", 122 / 25.4, 175 / 25.4, 11 / 25.4, 7 / 25.4)
                .Add("Japanese", Shape_Tee, "T175X175", 175 / 25.4, 175 / 25.4, 11 / 25.4, 7 / 25.4)
                .Add("Japanese", Shape_Tee, "T100X200", 100 / 25.4, 200 / 25.4, 12 / 25.4, 8 / 25.4)
                .Add("Japanese", Shape_Tee, "T147X200", 147 / 25.4, 200 / 25.4, 12 / 25.4, 8 / 25.4)
                .Add("Japanese", Shape_Tee, "T200X200", 200 / 25.4, 200 / 25.4, 13 / 25.4, 8 / 25.4)
                .Add("Japanese", Shape_Tee, "T125X250", 125 / 25.4, 250 / 25.4, 14 / 25.4, 9 / 25.4)
                .Add("Japanese", Shape_Tee, "T225X200", 225 / 25.4, 200 / 25.4, 14 / 25.4, 9 / 25.4)
                .Add("Japanese", Shape_Tee, "T170X250", 170 / 25.4, 250 / 25.4, 14 / 25.4, 9 / 25.4)
                .Add("Japanese", Shape_Tee, "T250X200", 250 / 25.4, 200 / 25.4, 16 / 25.4, 10 / 25.4)
                .Add("Japanese", Shape_Tee, "T150X300", 150 / 25.4, 300 / 25.4, 15 / 25.4, 10 / 25.4)
                .Add("Japanese", Shape_Tee, "T300X200", 300 / 25.4, 200 / 25.4, 17 / 25.4, 11 / 25.4)
                .Add("Japanese", Shape_Tee, "T195X300", 195 / 25.4, 300 / 25.4, 16 / 25.4, 10 / 25.4)
                .Add("Japanese", Shape_Tee, "T220X300", 220 / 25.4, 300 / 25.4, 18 / 25.4, 11 / 25.4)
                .Add("Japanese", Shape_Tee, "T244X300", 244 / 25.4, 300 / 25.4, 18 / 25.4, 11 / 25.4)
                .Add("Japanese", Shape_Tee, "T175X350", 175 / 25.4, 350 / 25.4, 19 / 25.4, 12 / 25.4)
                .Add("Japanese", Shape_Tee, "T294X300", 294 / 25.4, 300 / 25.4, 20 / 25.4, 12 / 25.4)
                .Add("Japanese", Shape_Tee, "T200X400", 200 / 25.4, 400 / 25.4, 21 / 25.4, 13 / 25.4)
                .Add("Japanese", Shape_Tee, "T350X300", 350 / 25.4, 300 / 25.4, 24 / 25.4, 13 / 25.4)
                .Add("Japanese", Shape_Tee, "T400X300", 400 / 25.4, 300 / 25.4, 26 / 25.4, 14 / 25.4)
                .Add("Japanese", Shape_Tee, "T445X299", 445 / 25.4, 299 / 25.4, 23 / 25.4, 15 / 25.4)
                .Add("Japanese", Shape_Tee, "T207X405", 207 / 25.4, 405 / 25.4, 28 / 25.4, 18 / 25.4)
                .Add("Japanese", Shape_Tee, "T450X300", 450 / 25.4, 300 / 25.4, 28 / 25.4, 16 / 25.4)
                .Add("Japanese", Shape_Tee, "T456X302", 456 / 25.4, 302 / 25.4, 34 / 25.4, 18 / 25.4)
                .Add("Japanese", Shape_Tee, "T214X407", 214 / 25.4, 407 / 25.4, 35 / 25.4, 20 / 25.4)
                .Add("Japanese", Shape_Tee, "T459X303", 459 / 25.4, 303 / 25.4, 37 / 25.4, 19 / 25.4)
                .Add("Japanese", Shape_Tee, "T229X417", 229 / 25.4, 417 / 25.4, 50 / 25.4, 30 / 25.4)
                .Add("Japanese", Shape_Tee, "T249X432", 249 / 25.4, 432 / 25.4, 70 / 25.4, 45 / 25.4)

                Dim I As Integer
                ' VB evaluates the upper bound once, when the loop starts. Tees appended inside
                ' the loop lie past that bound, so they are not revisited.
                For I = 0 To Database.Count - 1
                    ' Inside the outer With Database block, .Item refers to Database.Item.
                    With .Item(I)
                        Select Case .Shape
                            Case Shape_IBeam
                                Dim Size As String = .Size
                                ' The suffix keeps the tee's size distinct from its parent beam's
                                ' size. Otherwise a lookup by country and size would return the
                                ' beam, which comes first in Database.
                                Size += " (Cut In Half)"
                                ' Only the depth is halved, with flange width and both thicknesses
                                ' kept. For example, a beam with D = 12 gives a tee with D = 6.
                                Database.Add(.Country, Shape_Tee, Size, .D / 2, .Bf, .Tf, .Tw)
                        End Select
                    End With
                Next

            End With

        End Sub

        ''' <summary>
        ''' Returns sizes in Database order. Country is matched ignoring case, but Shape must match
        ''' exactly. If nothing matches, the list is empty.
        ''' </summary>
        Function Size_List(ByVal Country As String, ByVal Shape As String) As ArrayList

            Size_List = New ArrayList

            Try
                Dim I As Integer

                For I = 0 To Database.Count - 1
                    If UCase(Database.Item(I).Country) = UCase(Country) And
                        Database.Item(I).Shape = Shape Then Size_List.Add(Database.Item(I).Size)
                Next
                Exit Function

            Catch ex As Exception
                Throw (ex)
            End Try

        End Function
        ''' <summary>
        ''' Returns keys for every country in the form COUNTRY_SIZE, upper-cased. Properties accepts
        ''' this same form.
        ''' </summary>
        Function Size_List(ByVal Shape As String) As ArrayList

            Size_List = New ArrayList

            Try
                Dim I As Integer

                For I = 0 To Database.Count - 1
                    If Database.Item(I).Shape = Shape Then
                        ' The underscore joins country and size exactly as Properties rebuilds its
                        ' key, so the two must stay in step.
                        Dim Name As String = Database.Item(I).Country + "_" + Database.Item(I).Size
                        Name = UCase(Name)
                        Size_List.Add(Name)
                    End If

                Next
                Exit Function

            Catch ex As Exception
                Throw (ex)
            End Try

        End Function

        ''' <summary>
        ''' Returns each country once, in the order it first appears in Database. IsCustom adds the
        ''' "CUSTOM" entry after all real countries.
        ''' </summary>
        Function Country_List(Optional IsCustom As Boolean = False) As ArrayList

            Country_List = New ArrayList

            Try
                Dim I, J As Integer

                For I = 0 To Database.Count - 1
                    Dim Country As String = Database.Item(I).Country
                    Dim Exists As Boolean = False
                    For J = 0 To Country_List.Count - 1
                        ' Because the comparison ignores case, countries differing only in case
                        ' collapse into one entry, and the first spelling seen is kept.
                        If UCase(Country_List.Item(J)) = UCase(Country) Then
                            Exists = True
                            Exit For
                        End If
                    Next
                    If Not Exists Then Country_List.Add(Country)
                Next

                If IsCustom Then Country_List.Add("CUSTOM")

                Exit Function

            Catch ex As Exception
                Throw (ex)
            End Try

        End Function

        ''' <summary>
        ''' Returns the distinct shapes found for Country, matched ignoring case, in Database order.
        ''' Shape values themselves are compared exactly.
        ''' </summary>
        Function Shape_List(ByVal Country As String) As ArrayList

            Shape_List = New ArrayList

            Try
                Dim I, J As Integer

                For I = 0 To Database.Count - 1
                    Dim TempCountry As String = UCase(Database.Item(I).Country)
                    If UCase(Country) = UCase(TempCountry) Then
                        Dim Shape As String = Database.Item(I).Shape
                        Dim Exists As Boolean = False
                        For J = 0 To Shape_List.Count - 1
                            If Shape_List.Item(J) = Shape Then
                                Exists = True
                                Exit For
                            End If
                        Next
                        If Not Exists Then Shape_List.Add(Shape)
                    End If

                Next

                ' Flat and "CUSTOM" are always appended, even for a country with no entries. They
                ' are added even if Database already supplied a flat shape.
                Shape_List.Add(Shape_Flat)
                Shape_List.Add("CUSTOM")
                Exit Function

            Catch ex As Exception
                Throw (ex)
            End Try

        End Function

        ''' <summary>
        ''' Looks up a shape by its "Country_Size" key, ignoring case. The first match in Database
        ''' order is returned.
        ''' </summary>
        Function Properties(ByVal Country_Size As String) As clsStrucShape
            Try
                Dim I As Integer

                For I = 0 To Database.Count - 1
                    Dim Name As String = (Database.Item(I).Country + "_" + Database.Item(I).Size)
                    If UCase(Country_Size) = UCase(Name) Then
                        Return (Database.Item(I))
                    End If
                Next

                ' If no key matches, the first entry in Database is returned rather than Nothing,
                ' so a miss looks like a valid section.
                Return (Database.Item(0))
            Catch ex As Exception
                Throw (ex)
            End Try

        End Function

        ''' <summary>
        ''' When both Flat_Depth and Flat_Thk are positive, a new flat shape is built and is not
        ''' added to Database. Otherwise the shape is looked up by country and size.
        ''' </summary>
        Function StrucShape(ByVal Country As String, ByVal Size As String, Optional ByVal Flat_Depth As Double = 0, Optional ByVal Flat_Thk As Double = 0) As clsStrucShape
            Try
                ' If either value is zero or negative, the flat branch is skipped and Size is used
                ' for the lookup instead.
                If Flat_Depth > 0 And Flat_Thk > 0 Then
                    StrucShape = New clsStrucShape
                    ' The flat shape is given an empty size and zero for both Bf and Tw. Only its
                    ' depth and thickness carry values.
                    StrucShape.SetAll(Country, Shape_Flat, "", Flat_Depth, 0, Flat_Thk, 0)
                    Return StrucShape
                Else
                    Dim I As Integer

                    For I = 0 To Database.Count - 1
                        Dim tmpCountry As String = Database.Item(I).Country
                        Dim tmpSize As String = Database.Item(I).Size
                        Dim tmpShape As String = Database.Item(I).Shape
                        ' The shape is not compared, so if one country lists the same size under
                        ' two shapes, the earlier entry in Database wins.
                        If UCase(Country) = UCase(tmpCountry) And
                            UCase(Size) = UCase(tmpSize) Then
                            Return (Database.Item(I))
                        End If
                    Next

                    ' As in Properties, a miss returns the first entry in Database instead of
                    ' Nothing.
                    Return (Database.Item(0))
                End If
            Catch ex As Exception
                Throw (ex)
            End Try

        End Function

    End Class

End Module
