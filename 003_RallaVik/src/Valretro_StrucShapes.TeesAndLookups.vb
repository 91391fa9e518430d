' Builds the catalogue of tee sections and answers lookups against the shared Database collection
' of clsStrucShape entries. Setup_Tee appends fixed tee rows and then derives more tees by halving
' every I-beam already present, so it must run after the I-beam rows are loaded to pick them up.
' The list functions feed selection lists by country, by shape and by size, and Size_List(Shape)
' produces "COUNTRY_SIZE" keys in the same form that Properties matches. Properties and StrucShape
' return the matching stored entry, or the first Database entry when nothing matches, while
' StrucShape can instead build a free-standing flat bar from two dimensions.
Option Explicit On


Partial Module Valretro_StrucShapes

    Partial Class clsShapes


        ''' <summary>
        ''' Appends every tee row to Database in a fixed order, country by country, then appends a
        ''' half-depth tee for each I-beam found. Every dimension is stored in inches:
        ''' fractional-inch sizes are given directly, metric sizes are millimetres divided by
        ''' mm_per_in.
        ''' </summary>
        Public Sub Setup_Tee()
            With Database                 '(D, Bf, Tf, Tw)
                ' For example 15.88 mm divided by mm_per_in gives the depth in inches for the
                ' nominal 5/8 in bar. Both D and Bf use it, and both thicknesses use the same 3.18
                ' mm value.
                .Add("Brazilian", Shape_Tee, "T5/8x1/8", 15.88 / mm_per_in, 15.88 / mm_per_in, 3.18 / mm_per_in, 3.18 / mm_per_in)
                .Add("Brazilian", Shape_Tee, "T3/4xSERR.", 0.75, 0.75, 2.5 / mm_per_in, 2.5 / mm_per_in)
                .Add("Brazilian", Shape_Tee, "T3/4x1/8", 0.75, 0.75, 3.18 / mm_per_in, 3.18 / mm_per_in)
                .Add("Brazilian", Shape_Tee, "T7/8x1/8", 22.22 / mm_per_in, 22.22 / mm_per_in, 3.18 / mm_per_in, 3.18 / mm_per_in)
                ' Inch sizes such as 1, 1.25 and 0.25 are written as plain inch values with no
                ' conversion, so they mix with the converted millimetre rows in the same unit.
                .Add("Brazilian", Shape_Tee, "T1x1/8", 1, 1, 3.18 / mm_per_in, 3.18 / mm_per_in)
                .Add("Brazilian", Shape_Tee, "T1.1/4x1/8", 1.25, 1.25, 3.18 / mm_per_in, 3.18 / mm_per_in)
                .Add("Brazilian", Shape_Tee, "T1.1/2x1/8", 1.5, 1.5, 3.18 / mm_per_in, 3.18 / mm_per_in)
                .Add("Brazilian", Shape_Tee, "T1.1/4x3/16", 1.25, 1.25, 4.76 / mm_per_in, 4.76 / mm_per_in)
                .Add("Brazilian", Shape_Tee, "T1.1/2x3/16", 1.5, 1.5, 4.76 / mm_per_in, 4.76 / mm_per_in)
                .Add("Brazilian", Shape_Tee, "T2x3/16", 2, 2, 4.76 / mm_per_in, 4.76 / mm_per_in)
                .Add("Brazilian", Shape_Tee, "T2x1/4", 2, 2, 0.25, 0.25)

                '//Chinese - Cut Items
                .Add("Chinese", Shape_Tee, "TW50X100", 50 / mm_per_in, 100 / mm_per_in, 8 / mm_per_in, 6 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW62.5X125", 62.5 / mm_per_in, 125 / mm_per_in, 9 / mm_per_in, 6.5 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW75X150", 75 / mm_per_in, 150 / mm_per_in, 10 / mm_per_in, 7 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW87.5X175", 87.5 / mm_per_in, 175 / mm_per_in, 11 / mm_per_in, 7.5 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW100X200", 100 / mm_per_in, 200 / mm_per_in, 12 / mm_per_in, 8 / mm_per_in)
                ' Two rows can share a nominal depth (TW100X200 and TW100X204 both have D of 100
                ' mm) but differ in flange width and web; the Size string is what tells them apart
                ' in every lookup below.
                .Add("Chinese", Shape_Tee, "TW100X204", 100 / mm_per_in, 204 / mm_per_in, 12 / mm_per_in, 12 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW125X250", 125 / mm_per_in, 250 / mm_per_in, 14 / mm_per_in, 9 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW125X255", 125 / mm_per_in, 255 / mm_per_in, 14 / mm_per_in, 14 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW147X302", 147 / mm_per_in, 302 / mm_per_in, 12 / mm_per_in, 12 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW150X300", 150 / mm_per_in, 300 / mm_per_in, 15 / mm_per_in, 10 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW150X305", 150 / mm_per_in, 305 / mm_per_in, 15 / mm_per_in, 15 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW172X348", 172 / mm_per_in, 348 / mm_per_in, 16 / mm_per_in, 10 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW175X350", 175 / mm_per_in, 350 / mm_per_in, 19 / mm_per_in, 12 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW194X402", 194 / mm_per_in, 402 / mm_per_in, 15 / mm_per_in, 15 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW197X398", 197 / mm_per_in, 398 / mm_per_in, 18 / mm_per_in, 11 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW200X400", 200 / mm_per_in, 400 / mm_per_in, 21 / mm_per_in, 13 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW200X408", 200 / mm_per_in, 408 / mm_per_in, 21 / mm_per_in, 21 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW207X405", 207 / mm_per_in, 405 / mm_per_in, 28 / mm_per_in, 18 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TW214X407", 214 / mm_per_in, 407 / mm_per_in, 35 / mm_per_in, 20 / mm_per_in)

                '//Chinese - Weld Items
                .Add("Chinese", Shape_Tee, "TM74X100", 74 / mm_per_in, 100 / mm_per_in, 9 / mm_per_in, 6 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM97X150", 97 / mm_per_in, 150 / mm_per_in, 9 / mm_per_in, 6 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM122X175", 122 / mm_per_in, 175 / mm_per_in, 11 / mm_per_in, 7 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM147X200", 147 / mm_per_in, 200 / mm_per_in, 12 / mm_per_in, 8 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM170X250", 170 / mm_per_in, 250 / mm_per_in, 14 / mm_per_in, 9 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM195X300", 195 / mm_per_in, 300 / mm_per_in, 16 / mm_per_in, 10 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM220X300", 220 / mm_per_in, 300 / mm_per_in, 18 / mm_per_in, 11 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM241X300", 241 / mm_per_in, 300 / mm_per_in, 15 / mm_per_in, 11 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM244X300", 244 / mm_per_in, 300 / mm_per_in, 18 / mm_per_in, 11 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM272X300", 272 / mm_per_in, 300 / mm_per_in, 15 / mm_per_in, 11 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM275X300", 275 / mm_per_in, 300 / mm_per_in, 18 / mm_per_in, 11 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM291X300", 291 / mm_per_in, 300 / mm_per_in, 17 / mm_per_in, 12 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM294X300", 294 / mm_per_in, 300 / mm_per_in, 20 / mm_per_in, 12 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TM297X302", 297 / mm_per_in, 302 / mm_per_in, 23 / mm_per_in, 14 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN50X50", 50 / mm_per_in, 50 / mm_per_in, 7 / mm_per_in, 5 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN62.5X60", 62.5 / mm_per_in, 60 / mm_per_in, 8 / mm_per_in, 6 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN75X75", 75 / mm_per_in, 75 / mm_per_in, 7 / mm_per_in, 5 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN87.5X90", 87.5 / mm_per_in, 90 / mm_per_in, 8 / mm_per_in, 5 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN99X99", 99 / mm_per_in, 99 / mm_per_in, 7 / mm_per_in, 4.5 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN100X100", 100 / mm_per_in, 100 / mm_per_in, 8 / mm_per_in, 5.5 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN124X124", 124 / mm_per_in, 124 / mm_per_in, 8 / mm_per_in, 5 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN125X125", 125 / mm_per_in, 125 / mm_per_in, 9 / mm_per_in, 6 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN149X149", 149 / mm_per_in, 149 / mm_per_in, 8 / mm_per_in, 5.5 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN150X150", 150 / mm_per_in, 150 / mm_per_in, 9 / mm_per_in, 6.5 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN173X174", 173 / mm_per_in, 174 / mm_per_in, 9 / mm_per_in, 6 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN175X175", 175 / mm_per_in, 175 / mm_per_in, 11 / mm_per_in, 7 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN198X199", 198 / mm_per_in, 199 / mm_per_in, 11 / mm_per_in, 7 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN200X200", 200 / mm_per_in, 200 / mm_per_in, 13 / mm_per_in, 8 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN223X199", 223 / mm_per_in, 199 / mm_per_in, 12 / mm_per_in, 8 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN225X200", 225 / mm_per_in, 200 / mm_per_in, 14 / mm_per_in, 9 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN248X199", 248 / mm_per_in, 199 / mm_per_in, 14 / mm_per_in, 9 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN250X200", 250 / mm_per_in, 200 / mm_per_in, 16 / mm_per_in, 10 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN253X201", 253 / mm_per_in, 201 / mm_per_in, 19 / mm_per_in, 11 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN273X199", 273 / mm_per_in, 199 / mm_per_in, 14 / mm_per_in, 9 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN275X200", 275 / mm_per_in, 200 / mm_per_in, 16 / mm_per_in, 10 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN298X199", 298 / mm_per_in, 199 / mm_per_in, 15 / mm_per_in, 10 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN300X200", 300 / mm_per_in, 200 / mm_per_in, 17 / mm_per_in, 11 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN303X201", 303 / mm_per_in, 201 / mm_per_in, 20 / mm_per_in, 12 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN323X299", 323 / mm_per_in, 299 / mm_per_in, 15 / mm_per_in, 10 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN325X300", 325 / mm_per_in, 300 / mm_per_in, 17 / mm_per_in, 11 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN328X301", 328 / mm_per_in, 301 / mm_per_in, 20 / mm_per_in, 12 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN346X300", 346 / mm_per_in, 300 / mm_per_in, 20 / mm_per_in, 13 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN350X300", 350 / mm_per_in, 300 / mm_per_in, 24 / mm_per_in, 13 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN396X300", 396 / mm_per_in, 300 / mm_per_in, 22 / mm_per_in, 14 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN400X300", 400 / mm_per_in, 300 / mm_per_in, 26 / mm_per_in, 14 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN445X299", 445 / mm_per_in, 299 / mm_per_in, 23 / mm_per_in, 15 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN450X300", 450 / mm_per_in, 300 / mm_per_in, 28 / mm_per_in, 16 / mm_per_in)
                .Add("Chinese", Shape_Tee, "TN456X302", 456 / mm_per_in, 302 / mm_per_in, 34 / mm_per_in, 18 / mm_per_in)

                '//Indian
                .Add("Indian", Shape_Tee, "ISNT 20", 20 / mm_per_in, 20 / mm_per_in, 4 / mm_per_in, 4 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISNT 30", 30 / mm_per_in, 30 / mm_per_in, 4 / mm_per_in, 4 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISNT 40", 40 / mm_per_in, 40 / mm_per_in, 6 / mm_per_in, 6 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISNT 50", 50 / mm_per_in, 50 / mm_per_in, 6 / mm_per_in, 6 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISNT 60", 60 / mm_per_in, 60 / mm_per_in, 6 / mm_per_in, 6 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISNT 75", 75 / mm_per_in, 75 / mm_per_in, 9 / mm_per_in, 9 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISNT 100", 100 / mm_per_in, 100 / mm_per_in, 10 / mm_per_in, 10 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISNT 150", 150 / mm_per_in, 150 / mm_per_in, 10 / mm_per_in, 10 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISDT 100", 100 / mm_per_in, 50 / mm_per_in, 10 / mm_per_in, 5.8 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISDT 150", 150 / mm_per_in, 2 * 37.5 / mm_per_in, 2 * 5.8 / mm_per_in, 2 * 4 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISLT 200", 200 / mm_per_in, 2 * 82.5 / mm_per_in, 2 * 6.25 / mm_per_in, 2 * 4 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISLT 250", 250 / mm_per_in, 2 * 90 / mm_per_in, 2 * 7.05 / mm_per_in, 2 * 4.6 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISMT 50", 50 / mm_per_in, 70 / mm_per_in, 7.5 / mm_per_in, 4.5 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISMT 62.5", 62.5 / mm_per_in, 70 / mm_per_in, 8 / mm_per_in, 5 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISMT 75", 75 / mm_per_in, 75 / mm_per_in, 8 / mm_per_in, 5 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISMT 87.5", 87.5 / mm_per_in, 85 / mm_per_in, 9 / mm_per_in, 5.8 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISMT 100", 100 / mm_per_in, 100 / mm_per_in, 10.8 / mm_per_in, 5.7 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISHT 75", 75 / mm_per_in, 150 / mm_per_in, 9 / mm_per_in, 8.4 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISHT 100", 100 / mm_per_in, 200 / mm_per_in, 9 / mm_per_in, 7.8 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISHT 125", 125 / mm_per_in, 250 / mm_per_in, 9.7 / mm_per_in, 8.8 / mm_per_in)
                .Add("Indian", Shape_Tee, "ISHT 150", 150 / mm_per_in, 250 / mm_per_in, 10.6 / mm_per_in, 7.6 / mm_per_in)

                '//Japanese - Cut Items
                .Add("Japanese", Shape_Tee, "T75X75", 75 / mm_per_in, 75 / mm_per_in, 7 / mm_per_in, 5 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T50X100", 50 / mm_per_in, 100 / mm_per_in, 8 / mm_per_in, 6 / mm_per_in)
                ' The Size label is only a key and is not parsed. This row is labelled 88 but
                ' stores a depth of 87.5 mm, so the label can round while the stored value stays
                ' exact.
                .Add("Japanese", Shape_Tee, "T88X90", 87.5 / mm_per_in, 90 / mm_per_in, 8 / mm_per_in, 5 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T74X100", 74 / mm_per_in, 100 / mm_per_in, 9 / mm_per_in, 6 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T100X100", 100 / mm_per_in, 100 / mm_per_in, 8 / mm_per_in, 5.5 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T63X125", 62.5 / mm_per_in, 125 / mm_per_in, 9 / mm_per_in, 6.5 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T125X125", 125 / mm_per_in, 125 / mm_per_in, 9 / mm_per_in, 6 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T97X150", 97 / mm_per_in, 150 / mm_per_in, 9 / mm_per_in, 6 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T75X150", 75 / mm_per_in, 150 / mm_per_in, 10 / mm_per_in, 7 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T150X150", 150 / mm_per_in, 150 / mm_per_in, 9 / mm_per_in, 6.5 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T88X175", 87.5 / mm_per_in, 175 / mm_per_in, 11 / mm_per_in, 7.5 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T122X175", 122 / mm_per_in, 175 / mm_per_in, 11 / mm_per_in, 7 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T175X175", 175 / mm_per_in, 175 / mm_per_in, 11 / mm_per_in, 7 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T100X200", 100 / mm_per_in, 200 / mm_per_in, 12 / mm_per_in, 8 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T147X200", 147 / mm_per_in, 200 / mm_per_in, 12 / mm_per_in, 8 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T200X200", 200 / mm_per_in, 200 / mm_per_in, 13 / mm_per_in, 8 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T125X250", 125 / mm_per_in, 250 / mm_per_in, 14 / mm_per_in, 9 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T225X200", 225 / mm_per_in, 200 / mm_per_in, 14 / mm_per_in, 9 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T170X250", 170 / mm_per_in, 250 / mm_per_in, 14 / mm_per_in, 9 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T250X200", 250 / mm_per_in, 200 / mm_per_in, 16 / mm_per_in, 10 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T150X300", 150 / mm_per_in, 300 / mm_per_in, 15 / mm_per_in, 10 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T300X200", 300 / mm_per_in, 200 / mm_per_in, 17 / mm_per_in, 11 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T195X300", 195 / mm_per_in, 300 / mm_per_in, 16 / mm_per_in, 10 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T220X300", 220 / mm_per_in, 300 / mm_per_in, 18 / mm_per_in, 11 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T244X300", 244 / mm_per_in, 300 / mm_per_in, 18 / mm_per_in, 11 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T175X350", 175 / mm_per_in, 350 / mm_per_in, 19 / mm_per_in, 12 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T294X300", 294 / mm_per_in, 300 / mm_per_in, 20 / mm_per_in, 12 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T200X400", 200 / mm_per_in, 400 / mm_per_in, 21 / mm_per_in, 13 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T350X300", 350 / mm_per_in, 300 / mm_per_in, 24 / mm_per_in, 13 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T400X300", 400 / mm_per_in, 300 / mm_per_in, 26 / mm_per_in, 14 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T445X299", 445 / mm_per_in, 299 / mm_per_in, 23 / mm_per_in, 15 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T207X405", 207 / mm_per_in, 405 / mm_per_in, 28 / mm_per_in, 18 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T450X300", 450 / mm_per_in, 300 / mm_per_in, 28 / mm_per_in, 16 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T456X302", 456 / mm_per_in, 302 / mm_per_in, 34 / mm_per_in, 18 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T214X407", 214 / mm_per_in, 407 / mm_per_in, 35 / mm_per_in, 20 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T459X303", 459 / mm_per_in, 303 / mm_per_in, 37 / mm_per_in, 19 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T229X417", 229 / mm_per_in, 417 / mm_per_in, 50 / mm_per_in, 30 / mm_per_in)
                .Add("Japanese", Shape_Tee, "T249X432", 249 / mm_per_in, 432 / mm_per_in, 70 / mm_per_in, 45 / mm_per_in)

                ' Derives a tee from each I-beam by cutting it in half. The upper bound
                ' Database.Count - 1 is evaluated once when the For loop starts, so the tees added
                ' inside the loop are not revisited, and only I-beams loaded before this call are
                ' converted.
                Dim I As Integer
                For I = 0 To Database.Count - 1
                    ' Inside this inner With, a leading dot refers to the current entry, not to
                    ' Database. That is why the Add below names Database explicitly.
                    With .Item(I)
                        Select Case .Shape
                            Case Shape_IBeam
                                Dim Size As String = .Size
                                Size += " (Cut In Half)"
                                ' The new tee keeps the beam's country, flange width and both
                                ' thicknesses, and halves only the depth: an I-beam with D of 10
                                ' in becomes a tee with D of 5 in named "<size> (Cut In Half)".
                                Database.Add(.Country, Shape_Tee, Size, .D / 2, .Bf, .Tf, .Tw)
                        End Select
                    End With
                Next

            End With

        End Sub

        ''' <summary>
        ''' Returns the Size strings of every entry whose country matches without regard to case and
        ''' whose shape matches exactly, in Database order. An unknown country or shape gives an
        ''' empty list, not an error.
        ''' </summary>
        Function Size_List(ByVal Country As String, ByVal Shape As String) As ArrayList

            Size_List = New ArrayList

            Try
                Dim I As Integer

                For I = 0 To Database.Count - 1
                    ' Country is compared upper-cased on both sides, but Shape is compared as
                    ' given, so the caller must pass the same shape value that was stored by Add.
                    If UCase(Database.Item(I).Country) = UCase(Country) And
                        Database.Item(I).Shape = Shape Then Size_List.Add(Database.Item(I).Size)
                Next
                Exit Function

            Catch ex As Exception
                Throw (ex)
            End Try

        End Function
        ''' <summary>
        ''' Returns one key per entry of the given shape, across all countries, built as Country +
        ''' "_" + Size and upper-cased. For example "Indian" and "ISNT 20" give "INDIAN_ISNT 20",
        ''' which Properties accepts back because it also compares upper-cased.
        ''' </summary>
        Function Size_List(ByVal Shape As String) As ArrayList

            Size_List = New ArrayList

            Try
                Dim I As Integer

                For I = 0 To Database.Count - 1
                    If Database.Item(I).Shape = Shape Then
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
        ''' Collects each distinct country in the order it first appears in Database. The check
        ''' against the list built so far ignores case, so the first spelling seen is the one kept.
        ''' </summary>
        Function Country_List(Optional IsCustom As Boolean = False) As ArrayList

            Country_List = New ArrayList

            Try
                Dim I, J As Integer

                For I = 0 To Database.Count - 1
                    Dim Country As String = Database.Item(I).Country
                    Dim Exists As Boolean = False
                    ' The linear scan makes this quadratic in the number of countries. That is
                    ' acceptable because the list holds only a few distinct countries, and it
                    ' keeps first-seen order without a sort.
                    For J = 0 To Country_List.Count - 1
                        If UCase(Country_List.Item(J)) = UCase(Country) Then
                            Exists = True
                            Exit For
                        End If
                    Next
                    If Not Exists Then Country_List.Add(Country)
                Next

                ' "CUSTOM" is appended last, after the real countries, and only when the caller
                ' asks for it.
                If IsCustom Then Country_List.Add("CUSTOM")

                Exit Function

            Catch ex As Exception
                Throw (ex)
            End Try

        End Function

        ''' <summary>
        ''' Lists the distinct shapes stored for a country, matched without regard to case, in
        ''' first-seen order. The dedupe compares shape values exactly.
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

                ' Shape_Flat and "CUSTOM" are appended whether or not the country matched any
                ' entry, so even an unknown country returns these two choices.
                Shape_List.Add(Shape_Flat)
                Shape_List.Add("CUSTOM")
                Exit Function

            Catch ex As Exception
                Throw (ex)
            End Try

        End Function

        ''' <summary>
        ''' Looks up an entry by a "Country_Size" key of the form produced by Size_List(Shape),
        ''' ignoring case. It returns the stored entry itself rather than a new object.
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

                ' On no match this returns the first entry in Database rather than Nothing, so a
                ' caller cannot tell a miss apart from a real match on that first entry.
                Return (Database.Item(0))
            Catch ex As Exception
                Throw (ex)
            End Try

        End Function

        ''' <summary>
        ''' Either builds a flat bar or finds a stored entry by country and size. The flat path is
        ''' taken only when both Flat_Depth and Flat_Thk are above zero, so Flat_Depth 4 with
        ''' Flat_Thk 0 falls through to the database lookup.
        ''' </summary>
        Function StrucShape(ByVal Country As String, ByVal Size As String, Optional ByVal Flat_Depth As Double = 0, Optional ByVal Flat_Thk As Double = 0) As clsStrucShape
            Try
                If Flat_Depth > 0 And Flat_Thk > 0 Then
                    ' The flat bar is a new object that is never added to Database. It uses the
                    ' given country, Shape_Flat and an empty size string.
                    StrucShape = New clsStrucShape
                    StrucShape.SetAll(Country, Shape_Flat, "", Flat_Depth, 0, Flat_Thk, 0)
                    Return StrucShape
                Else
                    Dim I As Integer

                    ' Matching uses only country and size, both compared without regard to case,
                    ' not shape. If two shapes in one country shared a Size string, the entry
                    ' added first would always win.
                    For I = 0 To Database.Count - 1
                        Dim tmpCountry As String = Database.Item(I).Country
                        Dim tmpSize As String = Database.Item(I).Size
                        Dim tmpShape As String = Database.Item(I).Shape
                        If UCase(Country) = UCase(tmpCountry) And
                            UCase(Size) = UCase(tmpSize) Then
                            Return (Database.Item(I))
                        End If
                    Next

                    ' As in Properties, a miss returns the first Database entry instead of
                    ' signalling failure.
                    Return (Database.Item(0))
                End If
            Catch ex As Exception
                Throw (ex)
            End Try

        End Function

    End Class

End Module
