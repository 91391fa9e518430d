' Fills the shape database with channel sections for sixteen country groups, one Add call per
' section. Every call carries a country label, the Shape_Channel kind, a designation string and
' four Double values, in that order. Values are in inches: sections named in millimetres appear as
' those millimetres divided by 25.4, so PFC75 gives 75 / 25.4 = 2.952756. All calls sit in a
' single With block on Database and run top to bottom in the order written, and the effect of each
' row depends only on what Add does with it.
Option Strict On
Option Explicit On
Option Infer Off

Partial Public Module Valretro_StrucShapes

    Partial Public Class clsShapes

        ''' <summary>
        ''' Calls Add once per channel section, with no loops, branches or checks of its own, so any
        ''' validation, sorting or handling of repeated designations happens inside Add. Nothing
        ''' here stops a second call. Each call replays every Add from the first American row, so
        ''' whether repeat calls duplicate entries depends on Add. There is no Try block, so an
        ''' exception from any Add leaves this sub at that row and the rows below it are never
        ''' added.
        ''' </summary>
        Public Sub Setup_Channels()
            ' The With statement evaluates Database once, and every dotted .Add down to End With
            ' goes to that same object. Rows therefore reach Add strictly in source order: all
            ' American rows first and the Spanish rows last, with each country group kept
            ' contiguous.
            With Database
                ' Option Strict On forbids implicit narrowing, so every numeric argument is
                ' written as a Double literal. Plain decimals such as 1.41 are Double by default,
                ' and the # suffix makes whole numbers like 3.0# Double as well. The leading
                ' number of each designation matches the first value (C3 gives 3.0), and the
                ' number after X appears in none of the four arguments. Only this group passes the
                ' Country_American field as its country; every later group passes a string
                ' literal.
                .Add(Country_American, Shape_Channel, "C3X4.1", 3.0#, 1.41, 0.27, 0.17)
                .Add(Country_American, Shape_Channel, "C3X5", 3.0#, 1.5, 0.27, 0.26)
                .Add(Country_American, Shape_Channel, "C3X6", 3.0#, 1.6, 0.27, 0.36)
                .Add(Country_American, Shape_Channel, "C4X5.4", 4.0#, 1.58, 0.3, 0.18)
                .Add(Country_American, Shape_Channel, "C4X7.25", 4.0#, 1.72, 0.3, 0.32)
                .Add(Country_American, Shape_Channel, "C5X6.7", 5.0#, 1.75, 0.32, 0.19)
                .Add(Country_American, Shape_Channel, "C5X9", 5.0#, 1.89, 0.32, 0.33)
                .Add(Country_American, Shape_Channel, "C6X8.2", 6.0#, 1.92, 0.34, 0.2)
                .Add(Country_American, Shape_Channel, "C6X10.5", 6.0#, 2.03, 0.34, 0.31)
                .Add(Country_American, Shape_Channel, "C6X13", 6.0#, 2.16, 0.34, 0.44)
                .Add(Country_American, Shape_Channel, "C7X9.8", 7.0#, 2.09, 0.37, 0.21)
                .Add(Country_American, Shape_Channel, "C7X12.25", 7.0#, 2.19, 0.37, 0.31)
                .Add(Country_American, Shape_Channel, "C7X14", 7.0#, 2.3, 0.37, 0.42)
                .Add(Country_American, Shape_Channel, "C8X11.5", 8.0#, 2.26, 0.39, 0.22)
                .Add(Country_American, Shape_Channel, "C8X13.75", 8.0#, 2.34, 0.39, 0.3)
                .Add(Country_American, Shape_Channel, "C8X18.75", 8.0#, 2.53, 0.39, 0.49)
                .Add(Country_American, Shape_Channel, "C9X13.4", 9.0#, 2.43, 0.41, 0.23)
                .Add(Country_American, Shape_Channel, "C9X15", 9.0#, 2.48, 0.41, 0.28)
                .Add(Country_American, Shape_Channel, "C9X20", 9.0#, 2.65, 0.41, 0.45)
                ' Within one depth the third value stays fixed while the fourth rises with the
                ' number after X. Across C10X15.3, C10X20, C10X25 and C10X30 the third is 0.44
                ' each time, while the fourth goes 0.24, 0.38, 0.53, 0.67 and the second goes 2.6,
                ' 2.74, 2.89, 3.03. The 15-inch and 12-inch groups follow the same pattern.
                .Add(Country_American, Shape_Channel, "C10X15.3", 10.0#, 2.6, 0.44, 0.24)
                .Add(Country_American, Shape_Channel, "C10X20", 10.0#, 2.74, 0.44, 0.38)
                .Add(Country_American, Shape_Channel, "C10X25", 10.0#, 2.89, 0.44, 0.53)
                .Add(Country_American, Shape_Channel, "C10X30", 10.0#, 3.03, 0.44, 0.67)
                .Add(Country_American, Shape_Channel, "C12X20.7", 12.0#, 2.94, 0.5, 0.28)
                .Add(Country_American, Shape_Channel, "C12X25", 12.0#, 3.05, 0.5, 0.39)
                .Add(Country_American, Shape_Channel, "C12X30", 12.0#, 3.17, 0.5, 0.51)
                .Add(Country_American, Shape_Channel, "C15X33.9", 15.0#, 3.4, 0.65, 0.4)
                .Add(Country_American, Shape_Channel, "C15X40", 15.0#, 3.52, 0.65, 0.52)
                .Add(Country_American, Shape_Channel, "C15X50", 15.0#, 3.72, 0.65, 0.72)
                .Add(Country_American, Shape_Channel, "MC6X12", 6.0#, 2.5, 0.38, 0.31)
                .Add(Country_American, Shape_Channel, "MC6X15.1", 6.0#, 2.94, 0.47, 0.32)
                .Add(Country_American, Shape_Channel, "MC6X15.3", 6.0#, 3.5, 0.39, 0.34)
                .Add(Country_American, Shape_Channel, "MC6X16.3", 6.0#, 3.0#, 0.47, 0.38)
                .Add(Country_American, Shape_Channel, "MC6X18", 6.0#, 3.5, 0.47, 0.38)
                .Add(Country_American, Shape_Channel, "MC7X19.1", 7.0#, 3.45, 0.5, 0.35)
                .Add(Country_American, Shape_Channel, "MC7X17", 7.0#, 3.0#, 0.47, 0.38)
                .Add(Country_American, Shape_Channel, "MC7X22.7", 7.0#, 3.6, 0.5, 0.5)
                .Add(Country_American, Shape_Channel, "MC8X8.5", 8.0#, 1.87, 0.31, 0.18)
                .Add(Country_American, Shape_Channel, "MC8X18.7", 8.0#, 2.98, 0.5, 0.35)
                .Add(Country_American, Shape_Channel, "MC8X20", 8.0#, 3.02, 0.5, 0.4)
                .Add(Country_American, Shape_Channel, "MC8X21.4", 8.0#, 3.45, 0.53, 0.38)
                .Add(Country_American, Shape_Channel, "MC8X22.8", 8.0#, 3.5, 0.53, 0.43)
                .Add(Country_American, Shape_Channel, "MC9X23.9", 9.0#, 3.45, 0.55, 0.4)
                .Add(Country_American, Shape_Channel, "MC9X25.5", 9.0#, 3.5, 0.55, 0.45)
                ' MC10X6 has the smallest second, third and fourth values of the whole American
                ' group (1.13, 0.2, 0.15). So the second value is not monotonic in depth: MC10
                ' rows range from 1.13 up to 4.32 in the second position while the first stays
                ' 10.0.
                .Add(Country_American, Shape_Channel, "MC10X6", 10.0#, 1.13, 0.2, 0.15)
                .Add(Country_American, Shape_Channel, "MC10X8.4", 10.0#, 1.5, 0.28, 0.17)
                .Add(Country_American, Shape_Channel, "MC10X22", 10.0#, 3.31, 0.57, 0.29)
                .Add(Country_American, Shape_Channel, "MC10X25", 10.0#, 3.4, 0.57, 0.38)
                .Add(Country_American, Shape_Channel, "MC10X28.5", 10.0#, 3.95, 0.57, 0.42)
                .Add(Country_American, Shape_Channel, "MC10X33.6", 10.0#, 4.1, 0.57, 0.57)
                .Add(Country_American, Shape_Channel, "MC10X41.1", 10.0#, 4.32, 0.57, 0.8)
                .Add(Country_American, Shape_Channel, "MC12X10.6", 12.0#, 1.5, 0.31, 0.19)
                .Add(Country_American, Shape_Channel, "MC12X31.8", 12.0#, 3.67, 0.7, 0.37)
                .Add(Country_American, Shape_Channel, "MC12X35", 12.0#, 3.77, 0.7, 0.47)
                .Add(Country_American, Shape_Channel, "MC12X40", 12.0#, 3.89, 0.7, 0.59)
                .Add(Country_American, Shape_Channel, "MC12X45", 12.0#, 4.01, 0.7, 0.71)
                .Add(Country_American, Shape_Channel, "MC12X50", 12.0#, 4.13, 0.7, 0.83)
                .Add(Country_American, Shape_Channel, "MC13X31.8", 13.0#, 4.0#, 0.61, 0.38)
                .Add(Country_American, Shape_Channel, "MC13X35", 13.0#, 4.07, 0.61, 0.45)
                .Add(Country_American, Shape_Channel, "MC13X40", 13.0#, 4.18, 0.61, 0.56)
                .Add(Country_American, Shape_Channel, "MC13X50", 13.0#, 4.41, 0.61, 0.79)
                .Add(Country_American, Shape_Channel, "MC18X42.7", 18.0#, 3.95, 0.63, 0.45)
                .Add(Country_American, Shape_Channel, "MC18X45.8", 18.0#, 4.0#, 0.63, 0.5)
                .Add(Country_American, Shape_Channel, "MC18X51.9", 18.0#, 4.1, 0.63, 0.6)
                .Add(Country_American, Shape_Channel, "MC18X58", 18.0#, 4.2, 0.63, 0.7)

                ' Australian PFC rows are metric figures converted to inches and rounded to six
                ' decimals. PFC75 traces as 75 / 25.4 = 2.952756 and 40 / 25.4 = 1.574803, then
                ' 6.1 / 25.4 = 0.240157 and 3.8 / 25.4 = 0.149606. The rounding error per value is
                ' at most 0.0000005 inch.
                .Add("Australian", Shape_Channel, "PFC75", 2.952756, 1.574803, 0.240157, 0.149606)
                .Add("Australian", Shape_Channel, "PFC100", 3.937008, 1.968504, 0.26378, 0.165354)
                .Add("Australian", Shape_Channel, "PFC125", 4.92126, 2.559055, 0.295276, 0.185039)
                .Add("Australian", Shape_Channel, "PFC150", 5.905512, 2.952756, 0.374016, 0.23622)
                .Add("Australian", Shape_Channel, "PFC180", 7.086614, 2.952756, 0.433071, 0.23622)
                .Add("Australian", Shape_Channel, "PFC200", 7.874016, 2.952756, 0.472441, 0.23622)
                .Add("Australian", Shape_Channel, "PFC230", 9.055118, 2.952756, 0.472441, 0.255906)
                .Add("Australian", Shape_Channel, "PFC250", 9.84252, 3.543307, 0.590551, 0.314961)
                .Add("Australian", Shape_Channel, "PFC300", 11.811024, 3.543307, 0.629921, 0.314961)
                .Add("Australian", Shape_Channel, "PFC380", 14.96063, 3.937008, 0.688976, 0.393701)

                ' The British group mixes two families. Rows like CH76X38 carry round inch values
                ' (76.2 mm / 25.4 = 3.0 and 38.1 / 25.4 = 1.5). Rows like CH100X50X10 carry exact
                ' metric conversions (100 / 25.4 = 3.937008). The two families are interleaved by
                ' size rather than grouped, so CH152X76 is followed by CH150X75X18.
                .Add("British", Shape_Channel, "CH76X38", 3.0#, 1.5, 0.267717, 0.200787)
                ' In the three-part British names the first two numbers map to the first two
                ' values (100 and 50 mm give 3.937008 and 1.968504). The third number (10) is not
                ' one of the arguments: 0.334646 is 8.5 mm and 0.19685 is 5 mm.
                .Add("British", Shape_Channel, "CH100X50X10", 3.937008, 1.968504, 0.334646, 0.19685)
                .Add("British", Shape_Channel, "CH102X51", 4.0#, 2.0#, 0.299213, 0.240157)
                .Add("British", Shape_Channel, "CH125X65X15", 4.92126, 2.559055, 0.374016, 0.216535)
                .Add("British", Shape_Channel, "CH127X64", 5.0#, 2.5, 0.362205, 0.251969)
                .Add("British", Shape_Channel, "CH152X76", 6.0#, 3.0#, 0.354331, 0.251969)
                .Add("British", Shape_Channel, "CH150X75X18", 5.905512, 2.952756, 0.393701, 0.216535)
                .Add("British", Shape_Channel, "CH180X75X20", 7.086614, 2.952756, 0.413386, 0.23622)
                .Add("British", Shape_Channel, "CH178X76", 7.0#, 3.0#, 0.405512, 0.259843)
                .Add("British", Shape_Channel, "CH200X75X23", 7.874016, 2.952756, 0.492126, 0.23622)
                .Add("British", Shape_Channel, "CH203X76", 8.0#, 3.0#, 0.440945, 0.279528)
                .Add("British", Shape_Channel, "CH152X89", 6.0#, 3.5, 0.456693, 0.279528)
                .Add("British", Shape_Channel, "CH150X90X24", 5.905512, 3.543307, 0.472441, 0.255906)
                .Add("British", Shape_Channel, "CH230X75X26", 9.055118, 2.952756, 0.492126, 0.255906)
                .Add("British", Shape_Channel, "CH180X90X26", 7.086614, 3.543307, 0.492126, 0.255906)
                .Add("British", Shape_Channel, "CH229X76", 9.0#, 3.0#, 0.440945, 0.299213)
                .Add("British", Shape_Channel, "CH178X89", 7.0#, 3.5, 0.484252, 0.299213)
                .Add("British", Shape_Channel, "CH260X75X28", 10.23622, 2.952756, 0.472441, 0.275591)
                .Add("British", Shape_Channel, "CH254X76", 10.0#, 3.0#, 0.429134, 0.318898)
                .Add("British", Shape_Channel, "CH200X90X30", 7.874016, 3.543307, 0.551181, 0.275591)
                .Add("British", Shape_Channel, "CH203X89", 8.0#, 3.5, 0.507874, 0.318898)
                .Add("British", Shape_Channel, "CH230X90X32", 9.055118, 3.543307, 0.551181, 0.295276)
                .Add("British", Shape_Channel, "CH229X89", 9.0#, 3.5, 0.523622, 0.338583)
                .Add("British", Shape_Channel, "CH260X90X35", 10.23622, 3.543307, 0.551181, 0.314961)
                .Add("British", Shape_Channel, "CH254X89", 10.0#, 3.5, 0.535433, 0.358268)
                .Add("British", Shape_Channel, "CH300X90X41", 11.811024, 3.543307, 0.610236, 0.354331)
                .Add("British", Shape_Channel, "CH305X89", 12.0#, 3.5, 0.53937, 0.401575)
                .Add("British", Shape_Channel, "CH300X100X46", 11.811024, 3.937008, 0.649606, 0.354331)
                .Add("British", Shape_Channel, "CH305X102", 12.0#, 4.0#, 0.582677, 0.401575)
                .Add("British", Shape_Channel, "CH380X100X54", 14.96063, 3.937008, 0.688976, 0.374016)
                .Add("British", Shape_Channel, "CH381X102", 15.0#, 4.0#, 0.641732, 0.409449)
                .Add("British", Shape_Channel, "CH430X100X64", 16.929134, 3.937008, 0.748031, 0.433071)
                .Add("British", Shape_Channel, "CH432X102", 17.0#, 4.0#, 0.661417, 0.480315)

                ' Brazilian designations use a comma as the decimal mark inside the string, as in
                ' "U3x6,11". This is plain text passed to Add, so no culture-dependent number
                ' parsing happens on this line. The four values of U3x6,11 are identical to those
                ' of the Mexican CE76X6.10 row.
                .Add("Brazilian", Shape_Channel, "U3x6,11", 3.0#, 1.409449, 0.271654, 0.169291)
                .Add("Brazilian", Shape_Channel, "U3x7,44", 3.0#, 1.496063, 0.271654, 0.259843)
                .Add("Brazilian", Shape_Channel, "U4x7,95", 4.0#, 1.57874, 0.295276, 0.181102)
                .Add("Brazilian", Shape_Channel, "U4x9,3", 4.0#, 1.645669, 0.295276, 0.248031)
                .Add("Brazilian", Shape_Channel, "U6x12,2", 6.0#, 1.92126, 0.34252, 0.200787)
                .Add("Brazilian", Shape_Channel, "U6x15,6", 6.0#, 2.035433, 0.34252, 0.314961)
                .Add("Brazilian", Shape_Channel, "U8x17,1", 8.0#, 2.259843, 0.374016, 0.220472)
                .Add("Brazilian", Shape_Channel, "U8x20,5", 8.0#, 2.34252, 0.374016, 0.30315)
                .Add("Brazilian", Shape_Channel, "U10x22,77", 10.0#, 2.6, 0.437008, 0.240157)
                .Add("Brazilian", Shape_Channel, "U10x29,76", 10.0#, 2.738976, 0.437008, 0.377953)

                ' The Canadian rows run from the deepest section down to the shallowest, unlike
                ' the ascending order of most other groups. The first value is 381 mm converted:
                ' 381 / 25.4 = 15.0. Within each depth the fourth value falls with the second
                ' number of the name: C380x74 has 0.716535 (18.2 mm), C380x60 has 0.519685 and
                ' C380x50 has 0.401575.
                .Add("Canadian", Shape_Channel, "C380x74", 15.0#, 3.700787, 0.649606, 0.716535)
                .Add("Canadian", Shape_Channel, "C380x60", 15.0#, 3.503937, 0.649606, 0.519685)
                .Add("Canadian", Shape_Channel, "C380x50", 15.0#, 3.385827, 0.649606, 0.401575)
                ' The first value here is 305 / 25.4 = 12.007874. The third value is the exact
                ' inch figure 0.5, not a six-decimal conversion, and it is shared by all three
                ' C310 rows.
                .Add("Canadian", Shape_Channel, "C310x45", 12.007874, 3.149606, 0.5, 0.511811)
                .Add("Canadian", Shape_Channel, "C310x37", 12.007874, 3.031496, 0.5, 0.385827)
                .Add("Canadian", Shape_Channel, "C310x31", 12.007874, 2.913386, 0.5, 0.283465)
                .Add("Canadian", Shape_Channel, "C250x45", 10.0#, 2.992126, 0.437008, 0.673228)
                .Add("Canadian", Shape_Channel, "C250x37", 10.0#, 2.874016, 0.437008, 0.527559)
                .Add("Canadian", Shape_Channel, "C250x30", 10.0#, 2.716535, 0.437008, 0.377953)
                .Add("Canadian", Shape_Channel, "C250x23", 10.0#, 2.559055, 0.437008, 0.240157)
                .Add("Canadian", Shape_Channel, "C230x30", 9.015748, 2.637795, 0.413386, 0.448819)
                .Add("Canadian", Shape_Channel, "C230x22", 9.015748, 2.480315, 0.413386, 0.283465)
                .Add("Canadian", Shape_Channel, "C230x20", 9.015748, 2.401575, 0.413386, 0.232283)
                .Add("Canadian", Shape_Channel, "C200x28", 7.992126, 2.519685, 0.389764, 0.488189)
                .Add("Canadian", Shape_Channel, "C200x21", 7.992126, 2.322835, 0.389764, 0.30315)
                .Add("Canadian", Shape_Channel, "C200x17", 7.992126, 2.244094, 0.389764, 0.220472)
                .Add("Canadian", Shape_Channel, "C180x22", 7.007874, 2.283465, 0.366142, 0.417323)
                .Add("Canadian", Shape_Channel, "C180x18", 7.007874, 2.165354, 0.366142, 0.314961)
                .Add("Canadian", Shape_Channel, "C180x15", 7.007874, 2.086614, 0.366142, 0.208661)
                .Add("Canadian", Shape_Channel, "C150x19", 5.984252, 2.125984, 0.34252, 0.437008)
                .Add("Canadian", Shape_Channel, "C150x16", 5.984252, 2.007874, 0.34252, 0.314961)
                .Add("Canadian", Shape_Channel, "C150x12", 5.984252, 1.889764, 0.34252, 0.200787)
                .Add("Canadian", Shape_Channel, "C130x13", 5.0#, 1.850394, 0.318898, 0.326772)
                .Add("Canadian", Shape_Channel, "C130x10", 5.0#, 1.732283, 0.318898, 0.188976)
                .Add("Canadian", Shape_Channel, "C100x11", 4.015748, 1.692913, 0.295276, 0.322835)
                .Add("Canadian", Shape_Channel, "C100x9", 4.015748, 1.653543, 0.295276, 0.248031)
                .Add("Canadian", Shape_Channel, "C100x8", 4.015748, 1.574803, 0.295276, 0.185039)
                ' C100x8 and C100x7 share the same first three values. Only the fourth differs:
                ' 0.185039 is 4.7 mm and 0.125984 is 3.2 mm. A consumer that tells rows apart by
                ' their dimensions alone cannot separate these two without the fourth value.
                .Add("Canadian", Shape_Channel, "C100x7", 4.015748, 1.574803, 0.295276, 0.125984)
                .Add("Canadian", Shape_Channel, "C75x9", 2.992126, 1.574803, 0.271654, 0.354331)
                .Add("Canadian", Shape_Channel, "C75x7", 2.992126, 1.456693, 0.271654, 0.259843)
                .Add("Canadian", Shape_Channel, "C75x6", 2.992126, 1.377953, 0.271654, 0.169291)
                .Add("Canadian", Shape_Channel, "C75x5", 2.992126, 1.338583, 0.271654, 0.133858)

                ' Chinese designations carry the depth in centimetres, so CH5 is 50 mm, giving 50
                ' / 25.4 = 1.968504. Likewise CH12.6 is 126 mm, giving 4.96063. The period in
                ' "CH6.3" and "CH12.6" is part of the name string.
                .Add("Chinese", Shape_Channel, "CH5", 1.968504, 1.456693, 0.275591, 0.177165)
                .Add("Chinese", Shape_Channel, "CH6.3", 2.480315, 1.574803, 0.295276, 0.188976)
                .Add("Chinese", Shape_Channel, "CH8", 3.149606, 1.692913, 0.314961, 0.19685)
                .Add("Chinese", Shape_Channel, "CH10", 3.937008, 1.889764, 0.334646, 0.208661)
                .Add("Chinese", Shape_Channel, "CH12.6", 4.96063, 2.086614, 0.354331, 0.216535)
                .Add("Chinese", Shape_Channel, "CH14A", 5.511811, 2.283465, 0.374016, 0.23622)
                .Add("Chinese", Shape_Channel, "CH14B", 5.511811, 2.362205, 0.374016, 0.314961)
                .Add("Chinese", Shape_Channel, "CH16A", 6.299213, 2.480315, 0.393701, 0.255906)
                .Add("Chinese", Shape_Channel, "CH16B", 6.299213, 2.559055, 0.393701, 0.334646)
                .Add("Chinese", Shape_Channel, "CH18A", 7.086614, 2.677165, 0.413386, 0.275591)
                .Add("Chinese", Shape_Channel, "CH18B", 7.086614, 2.755906, 0.413386, 0.354331)
                .Add("Chinese", Shape_Channel, "CH20A", 7.874016, 2.874016, 0.433071, 0.275591)
                .Add("Chinese", Shape_Channel, "CH20B", 7.874016, 2.952756, 0.433071, 0.354331)
                .Add("Chinese", Shape_Channel, "CH22A", 8.661417, 3.031496, 0.452756, 0.275591)
                .Add("Chinese", Shape_Channel, "CH22B", 8.661417, 3.110236, 0.452756, 0.354331)
                ' The A, B and C suffixes share the first and third values and step the second and
                ' fourth by 2 mm (0.07874 inch) each. For CH25 the second goes 3.070866, 3.149606,
                ' 3.228346 (78, 80, 82 mm), and the fourth goes 0.275591, 0.354331, 0.433071 (7,
                ' 9, 11 mm).
                .Add("Chinese", Shape_Channel, "CH25A", 9.84252, 3.070866, 0.472441, 0.275591)
                .Add("Chinese", Shape_Channel, "CH25B", 9.84252, 3.149606, 0.472441, 0.354331)
                .Add("Chinese", Shape_Channel, "CH25C", 9.84252, 3.228346, 0.472441, 0.433071)
                .Add("Chinese", Shape_Channel, "CH28A", 11.023622, 3.228346, 0.492126, 0.295276)
                .Add("Chinese", Shape_Channel, "CH28B", 11.023622, 3.307087, 0.492126, 0.374016)
                .Add("Chinese", Shape_Channel, "CH28C", 11.023622, 3.385827, 0.492126, 0.452756)
                .Add("Chinese", Shape_Channel, "CH32A", 12.598425, 3.464567, 0.551181, 0.314961)
                .Add("Chinese", Shape_Channel, "CH32B", 12.598425, 3.543307, 0.551181, 0.393701)
                .Add("Chinese", Shape_Channel, "CH32C", 12.598425, 3.622047, 0.551181, 0.472441)
                .Add("Chinese", Shape_Channel, "CH36A", 14.173228, 3.779528, 0.629921, 0.354331)
                .Add("Chinese", Shape_Channel, "CH36B", 14.173228, 3.858268, 0.629921, 0.433071)
                .Add("Chinese", Shape_Channel, "CH36C", 14.173228, 3.937008, 0.629921, 0.511811)
                .Add("Chinese", Shape_Channel, "CH40A", 15.748031, 3.937008, 0.708661, 0.413386)
                .Add("Chinese", Shape_Channel, "CH40B", 15.748031, 4.015748, 0.708661, 0.492126)
                .Add("Chinese", Shape_Channel, "CH40C", 15.748031, 4.094488, 0.708661, 0.570866)

                ' The Dutch group holds 16 UPN rows, followed by 9 UAP rows. The number in each
                ' UPN name is the depth in millimetres: UPN80 gives 80 / 25.4 = 3.149606.
                .Add("Dutch", Shape_Channel, "UPN80", 3.149606, 1.771654, 0.314961, 0.23622)
                .Add("Dutch", Shape_Channel, "UPN100", 3.937008, 1.968504, 0.334646, 0.23622)
                .Add("Dutch", Shape_Channel, "UPN120", 4.724409, 2.165354, 0.354331, 0.275591)
                .Add("Dutch", Shape_Channel, "UPN140", 5.511811, 2.362205, 0.393701, 0.275591)
                .Add("Dutch", Shape_Channel, "UPN160", 6.299213, 2.559055, 0.413386, 0.295276)
                .Add("Dutch", Shape_Channel, "UPN180", 7.086614, 2.755906, 0.433071, 0.314961)
                .Add("Dutch", Shape_Channel, "UPN200", 7.874016, 2.952756, 0.452756, 0.334646)
                .Add("Dutch", Shape_Channel, "UPN220", 8.661417, 3.149606, 0.492126, 0.354331)
                .Add("Dutch", Shape_Channel, "UPN240", 9.448819, 3.346457, 0.511811, 0.374016)
                .Add("Dutch", Shape_Channel, "UPN260", 10.23622, 3.543307, 0.551181, 0.393701)
                .Add("Dutch", Shape_Channel, "UPN280", 11.023622, 3.740157, 0.590551, 0.393701)
                .Add("Dutch", Shape_Channel, "UPN300", 11.811024, 3.937008, 0.629921, 0.393701)
                ' From UPN320 to UPN350 the first value rises while the third falls (0.688976 to
                ' 0.629921, i.e. 17.5 mm to 16 mm). So the third value is not monotonic in depth.
                ' The same UPN320 and UPN350 figures recur in the European, German and Spanish
                ' groups.
                .Add("Dutch", Shape_Channel, "UPN320", 12.598425, 3.937008, 0.688976, 0.551181)
                .Add("Dutch", Shape_Channel, "UPN350", 13.779528, 3.937008, 0.629921, 0.551181)
                .Add("Dutch", Shape_Channel, "UPN380", 14.96063, 4.015748, 0.629921, 0.531496)
                .Add("Dutch", Shape_Channel, "UPN400", 15.748031, 4.330709, 0.708661, 0.551181)
                ' UAP80 matches UPN80 in its first three values and differs only in the fourth:
                ' 0.19685 (5 mm) against 0.23622 (6 mm). UAP130 and UAP175 have depths (5.11811
                ' and 6.889764 inch) that no UPN row uses.
                .Add("Dutch", Shape_Channel, "UAP80", 3.149606, 1.771654, 0.314961, 0.19685)
                .Add("Dutch", Shape_Channel, "UAP100", 3.937008, 1.968504, 0.334646, 0.216535)
                .Add("Dutch", Shape_Channel, "UAP130", 5.11811, 2.165354, 0.374016, 0.23622)
                .Add("Dutch", Shape_Channel, "UAP150", 5.905512, 2.559055, 0.405512, 0.275591)
                .Add("Dutch", Shape_Channel, "UAP175", 6.889764, 2.755906, 0.425197, 0.295276)
                .Add("Dutch", Shape_Channel, "UAP200", 7.874016, 2.952756, 0.452756, 0.314961)
                .Add("Dutch", Shape_Channel, "UAP220", 8.661417, 3.149606, 0.492126, 0.314961)
                .Add("Dutch", Shape_Channel, "UAP250", 9.84252, 3.346457, 0.531496, 0.354331)
                .Add("Dutch", Shape_Channel, "UAP300", 11.811024, 3.937008, 0.629921, 0.374016)

                ' The small European U rows carry both dimensions in the name: U30X15 gives 30 /
                ' 25.4 = 1.181102 and 15 / 25.4 = 0.590551. U40X35 follows U50X25 because it is
                ' wider, so these rows are not sorted by their first value.
                .Add("European", Shape_Channel, "U30X15", 1.181102, 0.590551, 0.177165, 0.15748)
                .Add("European", Shape_Channel, "U40X20", 1.574803, 0.787402, 0.216535, 0.19685)
                .Add("European", Shape_Channel, "U50X25", 1.968504, 0.984252, 0.23622, 0.19685)
                .Add("European", Shape_Channel, "U40X35", 1.574803, 1.377953, 0.275591, 0.19685)
                .Add("European", Shape_Channel, "U60X30", 2.362205, 1.181102, 0.23622, 0.23622)
                .Add("European", Shape_Channel, "U50X38", 1.968504, 1.496063, 0.275591, 0.19685)
                .Add("European", Shape_Channel, "U70X40", 2.755906, 1.574803, 0.255906, 0.23622)
                .Add("European", Shape_Channel, "U65X42", 2.559055, 1.653543, 0.295276, 0.216535)
                ' UPE rows share depths with UPN but have a wider second value and a thinner third
                ' and fourth. UPE80 traces as 80 mm (3.149606), 50 mm (1.968504), 7 mm (0.275591)
                ' and 4 mm (0.15748). UPN80 instead has 45, 8 and 6 mm.
                .Add("European", Shape_Channel, "UPE80", 3.149606, 1.968504, 0.275591, 0.15748)
                .Add("European", Shape_Channel, "UPE100", 3.937008, 2.165354, 0.295276, 0.177165)
                .Add("European", Shape_Channel, "UPE120", 4.724409, 2.362205, 0.314961, 0.19685)
                .Add("European", Shape_Channel, "UPE140", 5.511811, 2.559055, 0.354331, 0.19685)
                .Add("European", Shape_Channel, "UPE160", 6.299213, 2.755906, 0.374016, 0.216535)
                .Add("European", Shape_Channel, "UPE180", 7.086614, 2.952756, 0.413386, 0.216535)
                .Add("European", Shape_Channel, "UPE200", 7.874016, 3.149606, 0.433071, 0.23622)
                .Add("European", Shape_Channel, "UPE220", 8.661417, 3.346457, 0.472441, 0.255906)
                .Add("European", Shape_Channel, "UPE240", 9.448819, 3.543307, 0.492126, 0.275591)
                .Add("European", Shape_Channel, "UPE270", 10.629921, 3.740157, 0.531496, 0.295276)
                .Add("European", Shape_Channel, "UPE300", 11.811024, 3.937008, 0.590551, 0.374016)
                .Add("European", Shape_Channel, "UPE330", 12.992126, 4.133858, 0.629921, 0.433071)
                .Add("European", Shape_Channel, "UPE360", 14.173228, 4.330709, 0.669291, 0.472441)
                .Add("European", Shape_Channel, "UPE400", 15.748031, 4.527559, 0.708661, 0.531496)
                ' These 16 European UPN rows repeat the Dutch UPN rows with identical numbers
                ' under a different country label. The designation string alone, such as "UPN80",
                ' therefore matches entries in the Dutch, European, French and Spanish groups.
                .Add("European", Shape_Channel, "UPN80", 3.149606, 1.771654, 0.314961, 0.23622)
                .Add("European", Shape_Channel, "UPN100", 3.937008, 1.968504, 0.334646, 0.23622)
                .Add("European", Shape_Channel, "UPN120", 4.724409, 2.165354, 0.354331, 0.275591)
                .Add("European", Shape_Channel, "UPN140", 5.511811, 2.362205, 0.393701, 0.275591)
                .Add("European", Shape_Channel, "UPN160", 6.299213, 2.559055, 0.413386, 0.295276)
                .Add("European", Shape_Channel, "UPN180", 7.086614, 2.755906, 0.433071, 0.314961)
                .Add("European", Shape_Channel, "UPN200", 7.874016, 2.952756, 0.452756, 0.334646)
                .Add("European", Shape_Channel, "UPN220", 8.661417, 3.149606, 0.492126, 0.354331)
                .Add("European", Shape_Channel, "UPN240", 9.448819, 3.346457, 0.511811, 0.374016)
                .Add("European", Shape_Channel, "UPN260", 10.23622, 3.543307, 0.551181, 0.393701)
                .Add("European", Shape_Channel, "UPN280", 11.023622, 3.740157, 0.590551, 0.393701)
                .Add("European", Shape_Channel, "UPN300", 11.811024, 3.937008, 0.629921, 0.393701)
                .Add("European", Shape_Channel, "UPN320", 12.598425, 3.937008, 0.688976, 0.551181)
                .Add("European", Shape_Channel, "UPN350", 13.779528, 3.937008, 0.629921, 0.551181)
                .Add("European", Shape_Channel, "UPN380", 14.96063, 4.015748, 0.629921, 0.531496)
                .Add("European", Shape_Channel, "UPN400", 15.748031, 4.330709, 0.708661, 0.551181)

                ' The French group interleaves UAP and UPN rows by rising depth, so UAP80 is
                ' followed by UPN80. Where a UAP and a UPN row share a depth, only the fourth
                ' value, or the fourth and the second, differ.
                .Add("French", Shape_Channel, "UAP80", 3.149606, 1.771654, 0.314961, 0.19685)
                .Add("French", Shape_Channel, "UPN80", 3.149606, 1.771654, 0.314961, 0.23622)
                .Add("French", Shape_Channel, "UAP100", 3.937008, 1.968504, 0.334646, 0.216535)
                .Add("French", Shape_Channel, "UPN100", 3.937008, 1.968504, 0.334646, 0.23622)
                .Add("French", Shape_Channel, "UPN120", 4.724409, 2.165354, 0.354331, 0.275591)
                .Add("French", Shape_Channel, "UAP130", 5.11811, 2.165354, 0.374016, 0.23622)
                .Add("French", Shape_Channel, "UPN140", 5.511811, 2.362205, 0.393701, 0.275591)
                .Add("French", Shape_Channel, "UAP150", 5.905512, 2.559055, 0.405512, 0.275591)
                .Add("French", Shape_Channel, "UPN160", 6.299213, 2.559055, 0.413386, 0.295276)
                .Add("French", Shape_Channel, "UAP175", 6.889764, 2.755906, 0.425197, 0.295276)
                .Add("French", Shape_Channel, "UPN180", 7.086614, 2.755906, 0.433071, 0.314961)
                .Add("French", Shape_Channel, "UAP200", 7.874016, 2.952756, 0.452756, 0.314961)
                .Add("French", Shape_Channel, "UPN200", 7.874016, 2.952756, 0.452756, 0.334646)
                .Add("French", Shape_Channel, "UAP220", 8.661417, 3.149606, 0.492126, 0.314961)
                .Add("French", Shape_Channel, "UPN220", 8.661417, 3.149606, 0.492126, 0.354331)
                ' French rows with an A suffix are lighter variants at the same depth: UPN240A has
                ' second and fourth values of 3.267717 (83 mm) and 0.295276 (7.5 mm), against
                ' UPN240's 3.346457 and 0.374016. UAP250A and UPN260A sit between entries of
                ' different depth, so the order follows the fourth value as well as depth.
                .Add("French", Shape_Channel, "UPN240A", 9.448819, 3.267717, 0.511811, 0.295276)
                .Add("French", Shape_Channel, "UAP250A", 9.84252, 3.267717, 0.531496, 0.275591)
                .Add("French", Shape_Channel, "UPN240", 9.448819, 3.346457, 0.511811, 0.374016)
                .Add("French", Shape_Channel, "UPN260A", 10.23622, 3.464567, 0.551181, 0.314961)
                .Add("French", Shape_Channel, "UAP250", 9.84252, 3.346457, 0.531496, 0.354331)
                .Add("French", Shape_Channel, "UPN260", 10.23622, 3.543307, 0.551181, 0.393701)
                .Add("French", Shape_Channel, "UAP300A", 11.811024, 3.858268, 0.629921, 0.295276)
                .Add("French", Shape_Channel, "UPN300A", 11.811024, 3.858268, 0.629921, 0.314961)
                .Add("French", Shape_Channel, "UAP300", 11.811024, 3.937008, 0.629921, 0.374016)
                .Add("French", Shape_Channel, "UPN300", 11.811024, 3.937008, 0.629921, 0.393701)

                ' U30 is the only German row whose second value exceeds its first: 33 mm
                ' (1.299213) against 30 mm (1.181102). The next seven German rows repeat the small
                ' European U rows with identical figures.
                .Add("German", Shape_Channel, "U30", 1.181102, 1.299213, 0.275591, 0.19685)
                .Add("German", Shape_Channel, "U30X15", 1.181102, 0.590551, 0.177165, 0.15748)
                .Add("German", Shape_Channel, "U40X20", 1.574803, 0.787402, 0.216535, 0.19685)
                .Add("German", Shape_Channel, "U50X25", 1.968504, 0.984252, 0.23622, 0.19685)
                .Add("German", Shape_Channel, "U40X35", 1.574803, 1.377953, 0.275591, 0.19685)
                .Add("German", Shape_Channel, "U60X30", 2.362205, 1.181102, 0.23622, 0.23622)
                .Add("German", Shape_Channel, "U50X38", 1.968504, 1.496063, 0.275591, 0.19685)
                .Add("German", Shape_Channel, "U70X40", 2.755906, 1.574803, 0.255906, 0.23622)
                .Add("German", Shape_Channel, "U65X42", 2.559055, 1.653543, 0.295276, 0.216535)
                ' German U80 through U400 carry exactly the numbers of UPN80 through UPN400 under
                ' names without the PN letters. U80 gives 3.149606, 1.771654, 0.314961 and
                ' 0.23622, the same as UPN80.
                .Add("German", Shape_Channel, "U80", 3.149606, 1.771654, 0.314961, 0.23622)
                .Add("German", Shape_Channel, "U100", 3.937008, 1.968504, 0.334646, 0.23622)
                .Add("German", Shape_Channel, "U120", 4.724409, 2.165354, 0.354331, 0.275591)
                .Add("German", Shape_Channel, "U140", 5.511811, 2.362205, 0.393701, 0.275591)
                .Add("German", Shape_Channel, "U160", 6.299213, 2.559055, 0.413386, 0.295276)
                .Add("German", Shape_Channel, "U180", 7.086614, 2.755906, 0.433071, 0.314961)
                .Add("German", Shape_Channel, "U200", 7.874016, 2.952756, 0.452756, 0.334646)
                .Add("German", Shape_Channel, "U220", 8.661417, 3.149606, 0.492126, 0.354331)
                .Add("German", Shape_Channel, "U240", 9.448819, 3.346457, 0.511811, 0.374016)
                .Add("German", Shape_Channel, "U260", 10.23622, 3.543307, 0.551181, 0.393701)
                .Add("German", Shape_Channel, "U280", 11.023622, 3.740157, 0.590551, 0.393701)
                .Add("German", Shape_Channel, "U300", 11.811024, 3.937008, 0.629921, 0.393701)
                .Add("German", Shape_Channel, "U320", 12.598425, 3.937008, 0.688976, 0.551181)
                .Add("German", Shape_Channel, "U350", 13.779528, 3.937008, 0.629921, 0.551181)
                .Add("German", Shape_Channel, "U380", 14.96063, 4.015748, 0.629921, 0.531496)
                .Add("German", Shape_Channel, "U400", 15.748031, 4.330709, 0.708661, 0.551181)

                ' The Indian group runs in blocks by prefix: ISMC (18 rows), ISJC (5), then the
                ' ISLC family, which is interleaved with a few P-suffixed names. Depths are
                ' millimetres converted, so ISMC75 gives 75 / 25.4 = 2.952756.
                .Add("Indian", Shape_Channel, "ISMC75", 2.952756, 1.574803, 0.295276, 0.188976)
                .Add("Indian", Shape_Channel, "ISMC100", 3.937008, 1.968504, 0.30315, 0.19685)
                .Add("Indian", Shape_Channel, "ISMC125", 4.92126, 2.559055, 0.318898, 0.208661)
                ' Each H variant keeps its base row's first and third values and raises the second
                ' and fourth. ISMC125H has 66 mm (2.598425) against 65 mm (2.559055), and 6.0 mm
                ' (0.23622) against 5.3 mm (0.208661).
                .Add("Indian", Shape_Channel, "ISMC125H", 4.92126, 2.598425, 0.318898, 0.23622)
                .Add("Indian", Shape_Channel, "ISMC150", 5.905512, 2.952756, 0.354331, 0.224409)
                .Add("Indian", Shape_Channel, "ISMC150H", 5.905512, 2.992126, 0.354331, 0.255906)
                .Add("Indian", Shape_Channel, "ISMC175", 6.889764, 2.952756, 0.401575, 0.23622)
                .Add("Indian", Shape_Channel, "ISMC175H", 6.889764, 3.031496, 0.401575, 0.295276)
                .Add("Indian", Shape_Channel, "ISMC200", 7.874016, 2.952756, 0.448819, 0.244094)
                .Add("Indian", Shape_Channel, "ISMC200H", 7.874016, 2.992126, 0.448819, 0.295276)
                .Add("Indian", Shape_Channel, "ISMC225", 8.858268, 3.149606, 0.488189, 0.255906)
                .Add("Indian", Shape_Channel, "ISMC225H", 8.858268, 3.267717, 0.488189, 0.354331)
                .Add("Indian", Shape_Channel, "ISMC250", 9.84252, 3.149606, 0.555118, 0.283465)
                .Add("Indian", Shape_Channel, "ISMC250H", 9.84252, 3.228346, 0.555118, 0.354331)
                .Add("Indian", Shape_Channel, "ISMC300", 11.811024, 3.543307, 0.535433, 0.307087)
                .Add("Indian", Shape_Channel, "ISMC300H", 11.811024, 3.622047, 0.535433, 0.393701)
                .Add("Indian", Shape_Channel, "ISMC350", 13.779528, 3.937008, 0.531496, 0.326772)
                .Add("Indian", Shape_Channel, "ISMC400", 15.748031, 3.937008, 0.602362, 0.346457)
                ' ISJC rows have the lowest third and fourth values in the Indian group; ISJC100
                ' has 0.200787 (5.1 mm) and 0.11811 (3 mm). ISJC125 keeps the same fourth value as
                ' ISJC100 while its third rises.
                .Add("Indian", Shape_Channel, "ISJC100", 3.937008, 1.771654, 0.200787, 0.11811)
                .Add("Indian", Shape_Channel, "ISJC125", 4.92126, 1.968504, 0.259843, 0.11811)
                .Add("Indian", Shape_Channel, "ISJC150", 5.905512, 2.165354, 0.271654, 0.141732)
                .Add("Indian", Shape_Channel, "ISJC175", 6.889764, 2.362205, 0.271654, 0.141732)
                .Add("Indian", Shape_Channel, "ISJC200", 7.874016, 2.755906, 0.279528, 0.161417)
                .Add("Indian", Shape_Channel, "ISLC75", 2.952756, 1.574803, 0.23622, 0.145669)
                .Add("Indian", Shape_Channel, "ISLC100", 3.937008, 1.968504, 0.251969, 0.15748)
                .Add("Indian", Shape_Channel, "ISLC125", 4.92126, 2.559055, 0.259843, 0.173228)
                .Add("Indian", Shape_Channel, "ISLCP125", 4.92126, 2.559055, 0.275591, 0.181102)
                .Add("Indian", Shape_Channel, "ISLC150", 5.905512, 2.952756, 0.307087, 0.188976)
                ' This designation contains a space, "ISPCP 150", and so do "ISLCP 200" and "ISLCP
                ' 300", while "ISLCP125" has none. The strings are passed as written, so a lookup
                ' by exact text has to include the space.
                .Add("Indian", Shape_Channel, "ISPCP 150", 5.905512, 2.952756, 0.34252, 0.19685)
                .Add("Indian", Shape_Channel, "ISLC175", 6.889764, 2.952756, 0.374016, 0.200787)
                .Add("Indian", Shape_Channel, "ISLC200", 7.874016, 2.952756, 0.425197, 0.216535)
                .Add("Indian", Shape_Channel, "ISLCP 200", 7.874016, 2.952756, 0.448819, 0.224409)
                .Add("Indian", Shape_Channel, "ISLC225", 8.858268, 3.543307, 0.401575, 0.228346)
                .Add("Indian", Shape_Channel, "ISLC250", 9.84252, 3.937008, 0.42126, 0.240157)
                .Add("Indian", Shape_Channel, "ISLC300", 11.811024, 3.937008, 0.456693, 0.26378)
                ' ISLCP 300 has a smaller second value (3.543307, i.e. 90 mm) than ISLC300 just
                ' above it (3.937008, i.e. 100 mm), even though it comes after it and has larger
                ' third and fourth values.
                .Add("Indian", Shape_Channel, "ISLCP 300", 11.811024, 3.543307, 0.492126, 0.275591)
                .Add("Indian", Shape_Channel, "ISLC350", 13.779528, 3.937008, 0.492126, 0.291339)
                .Add("Indian", Shape_Channel, "ISLC400", 15.748031, 3.937008, 0.551181, 0.314961)

                ' Japanese names list three or four millimetre figures, and the last maps to the
                ' fourth value. C75X40X5 gives 75 mm (2.952756), 40 mm (1.574803), 7 mm (0.275591)
                ' and 5 mm (0.19685). The 7 mm third value is not in the name.
                .Add("Japanese", Shape_Channel, "C75X40X5", 2.952756, 1.574803, 0.275591, 0.19685)
                .Add("Japanese", Shape_Channel, "C100X50X5", 3.937008, 1.968504, 0.295276, 0.19685)
                .Add("Japanese", Shape_Channel, "C125X65X6", 4.92126, 2.559055, 0.314961, 0.23622)
                .Add("Japanese", Shape_Channel, "C150X75X6.5", 5.905512, 2.952756, 0.393701, 0.255906)
                .Add("Japanese", Shape_Channel, "C180X75X7", 7.086614, 2.952756, 0.413386, 0.275591)
                .Add("Japanese", Shape_Channel, "C150X75X9", 5.905512, 2.952756, 0.492126, 0.354331)
                .Add("Japanese", Shape_Channel, "C200X80X7.5", 7.874016, 3.149606, 0.433071, 0.295276)
                .Add("Japanese", Shape_Channel, "C200X90X8", 7.874016, 3.543307, 0.531496, 0.314961)
                .Add("Japanese", Shape_Channel, "C250X90X9", 9.84252, 3.543307, 0.511811, 0.354331)
                .Add("Japanese", Shape_Channel, "C300X90X9", 11.811024, 3.543307, 0.511811, 0.354331)
                .Add("Japanese", Shape_Channel, "C250X90X11", 9.84252, 3.543307, 0.570866, 0.433071)
                .Add("Japanese", Shape_Channel, "C300X90X10", 11.811024, 3.543307, 0.610236, 0.393701)
                .Add("Japanese", Shape_Channel, "C300X90X12", 11.811024, 3.543307, 0.629921, 0.472441)
                .Add("Japanese", Shape_Channel, "C380X100X10.5", 14.96063, 3.937008, 0.629921, 0.413386)
                ' Here both figures after 100 are in the name, but in swapped order. The 13
                ' becomes the fourth value (13 / 25.4 = 0.511811), and the 16.5 becomes the third
                ' (16.5 / 25.4 = 0.649606). The next row does the same with 20 (0.787402).
                .Add("Japanese", Shape_Channel, "C380X100X13X16.5", 14.96063, 3.937008, 0.649606, 0.511811)
                .Add("Japanese", Shape_Channel, "C380X100X13X20", 14.96063, 3.937008, 0.787402, 0.511811)

                ' Mexican names give the depth in millimetres and a second figure after X that is
                ' not among the arguments. The first value is the round inch 3.0 (76.2 mm), while
                ' the rest are conversions: 1.409449 is 35.8 mm.
                .Add("Mexican", Shape_Channel, "CE76X6.10", 3.0#, 1.409449, 0.271654, 0.169291)
                .Add("Mexican", Shape_Channel, "CE76X7.44", 3.0#, 1.496063, 0.271654, 0.259843)
                .Add("Mexican", Shape_Channel, "CE76X8.93", 3.0#, 1.594488, 0.271654, 0.354331)
                .Add("Mexican", Shape_Channel, "CE102X8.04", 4.0#, 1.582677, 0.295276, 0.185039)
                .Add("Mexican", Shape_Channel, "CE102X10.79", 4.0#, 1.720472, 0.295276, 0.322835)
                .Add("Mexican", Shape_Channel, "CE127X9.97", 5.0#, 1.751969, 0.318898, 0.188976)
                .Add("Mexican", Shape_Channel, "CE127X13.39", 5.0#, 1.885827, 0.318898, 0.326772)
                .Add("Mexican", Shape_Channel, "CE152X12.20", 6.0#, 1.92126, 0.34252, 0.200787)
                .Add("Mexican", Shape_Channel, "CE152X15.63", 6.0#, 2.035433, 0.34252, 0.314961)
                .Add("Mexican", Shape_Channel, "CE152X19.35", 6.0#, 2.15748, 0.34252, 0.437008)
                ' CE152X23.07 ends the 6-inch run. Its fourth value, 0.562992 (14.3 mm), is more
                ' than double that of CE152X15.63 (0.314961, i.e. 8 mm), while the third stays
                ' 0.34252.
                .Add("Mexican", Shape_Channel, "CE152X23.07", 6.0#, 2.283465, 0.34252, 0.562992)
                .Add("Mexican", Shape_Channel, "CE178X14.58", 7.0#, 2.090551, 0.366142, 0.208661)
                .Add("Mexican", Shape_Channel, "CE178X18.23", 7.0#, 2.192913, 0.366142, 0.314961)
                .Add("Mexican", Shape_Channel, "CE178X21.95", 7.0#, 2.299213, 0.366142, 0.417323)
                .Add("Mexican", Shape_Channel, "CE203X17.11", 8.0#, 2.259843, 0.389764, 0.220472)
                .Add("Mexican", Shape_Channel, "CE203X20.46", 8.0#, 2.34252, 0.389764, 0.30315)
                .Add("Mexican", Shape_Channel, "CE203X27.90", 8.0#, 2.527559, 0.389764, 0.488189)
                .Add("Mexican", Shape_Channel, "CE203X31.62", 8.0#, 2.637795, 0.389764, 0.582677)
                .Add("Mexican", Shape_Channel, "CE229X19.80", 9.0#, 2.433071, 0.413386, 0.232283)
                .Add("Mexican", Shape_Channel, "CE229X22.10", 9.0#, 2.484252, 0.413386, 0.283465)
                .Add("Mexican", Shape_Channel, "CE229X29.30", 9.0#, 2.649606, 0.413386, 0.448819)
                .Add("Mexican", Shape_Channel, "CE254X22.76", 10.0#, 2.598425, 0.437008, 0.240157)
                .Add("Mexican", Shape_Channel, "CE254X29.76", 10.0#, 2.740157, 0.437008, 0.377953)
                .Add("Mexican", Shape_Channel, "CE254X37.20", 10.0#, 2.885827, 0.437008, 0.527559)
                .Add("Mexican", Shape_Channel, "CE254X44.64", 10.0#, 3.031496, 0.437008, 0.673228)
                .Add("Mexican", Shape_Channel, "CE305X30.80", 12.0#, 2.940945, 0.5, 0.283465)
                .Add("Mexican", Shape_Channel, "CE305X37.20", 12.0#, 3.047244, 0.5, 0.385827)
                .Add("Mexican", Shape_Channel, "CE305X44.64", 12.0#, 3.169291, 0.5, 0.511811)
                ' The three CE381 rows repeat the first and third values and step the second and
                ' fourth. CE381X50.30 has 3.401575 (86.4 mm) and 0.401575 (10.2 mm), and
                ' CE381X73.60 has 3.716535 and 0.716535 (18.2 mm).
                .Add("Mexican", Shape_Channel, "CE381X50.30", 15.0#, 3.401575, 0.649606, 0.401575)
                .Add("Mexican", Shape_Channel, "CE381X59.10", 15.0#, 3.519685, 0.649606, 0.519685)
                .Add("Mexican", Shape_Channel, "CE381X73.60", 15.0#, 3.716535, 0.649606, 0.716535)

                ' Russian names, like the Chinese ones, give the depth in centimetres: C5 is 50 mm
                ' (1.968504) and C6.5 is 65 mm (2.559055). The fourth value grows slowly, from 4.4
                ' mm (0.173228) for C5 to 8 mm (0.314961) for C40.
                .Add("Russian", Shape_Channel, "C5", 1.968504, 1.259843, 0.275591, 0.173228)
                .Add("Russian", Shape_Channel, "C6.5", 2.559055, 1.417323, 0.283465, 0.173228)
                .Add("Russian", Shape_Channel, "C8", 3.149606, 1.574803, 0.291339, 0.177165)
                .Add("Russian", Shape_Channel, "C10", 3.937008, 1.811024, 0.299213, 0.177165)
                .Add("Russian", Shape_Channel, "C12", 4.724409, 2.047244, 0.307087, 0.188976)
                .Add("Russian", Shape_Channel, "C14", 5.511811, 2.283465, 0.318898, 0.192913)
                ' Each CA row follows its C row at the same depth. It has a larger second and
                ' third value and the same fourth: CA14 has 62 mm (2.440945) and 8.7 mm (0.34252),
                ' against C14's 58 mm and 8.1 mm, with both at 4.9 mm (0.192913).
                .Add("Russian", Shape_Channel, "CA14", 5.511811, 2.440945, 0.34252, 0.192913)
                .Add("Russian", Shape_Channel, "C16", 6.299213, 2.519685, 0.330709, 0.19685)
                .Add("Russian", Shape_Channel, "CA16", 6.299213, 2.677165, 0.354331, 0.19685)
                .Add("Russian", Shape_Channel, "C18", 7.086614, 2.755906, 0.34252, 0.200787)
                .Add("Russian", Shape_Channel, "CA18", 7.086614, 2.913386, 0.366142, 0.200787)
                .Add("Russian", Shape_Channel, "C20", 7.874016, 2.992126, 0.354331, 0.204724)
                .Add("Russian", Shape_Channel, "CA20", 7.874016, 3.149606, 0.38189, 0.204724)
                .Add("Russian", Shape_Channel, "C22", 8.661417, 3.228346, 0.374016, 0.212598)
                .Add("Russian", Shape_Channel, "CA22", 8.661417, 3.425197, 0.401575, 0.212598)
                .Add("Russian", Shape_Channel, "C24", 9.448819, 3.543307, 0.393701, 0.220472)
                .Add("Russian", Shape_Channel, "CA24", 9.448819, 3.740157, 0.42126, 0.220472)
                .Add("Russian", Shape_Channel, "C27", 10.629921, 3.740157, 0.413386, 0.23622)
                .Add("Russian", Shape_Channel, "C30", 11.811024, 3.937008, 0.433071, 0.255906)
                .Add("Russian", Shape_Channel, "C33", 12.992126, 4.133858, 0.46063, 0.275591)
                .Add("Russian", Shape_Channel, "C36", 14.173228, 4.330709, 0.496063, 0.295276)
                .Add("Russian", Shape_Channel, "C40", 15.748031, 4.527559, 0.531496, 0.314961)

                ' South Korean names hold two thickness figures after a slash, and their positions
                ' swap in the arguments. In "C 75x40x5/7", 5 mm becomes the fourth value (0.19685)
                ' and 7 mm the third (0.275591). The leading "C " with a space is part of each
                ' string.
                .Add("SouthKorea", Shape_Channel, "C 75x40x5/7", 2.952756, 1.574803, 0.275591, 0.19685)
                .Add("SouthKorea", Shape_Channel, "C 100x50x5/8", 3.937008, 1.968504, 0.295276, 0.19685)
                .Add("SouthKorea", Shape_Channel, "C 125x65x6/8", 4.92126, 2.559055, 0.314961, 0.23622)
                .Add("SouthKorea", Shape_Channel, "C 150x75x7/10", 5.905512, 2.952756, 0.393701, 0.255906)
                ' This row carries the same four numbers as the Japanese C150X75X9 row. Here the
                ' figures after the slash map to 9 mm for the fourth value (0.354331) and 12.5 mm
                ' for the third (0.492126).
                .Add("SouthKorea", Shape_Channel, "C 150x75x9/13", 5.905512, 2.952756, 0.492126, 0.354331)
                .Add("SouthKorea", Shape_Channel, "C 180x75x7/11", 7.086614, 2.952756, 0.413386, 0.275591)
                .Add("SouthKorea", Shape_Channel, "C 200x80x8/11", 7.874016, 3.149606, 0.433071, 0.295276)
                .Add("SouthKorea", Shape_Channel, "C 200x90x8/14", 7.874016, 3.543307, 0.531496, 0.314961)
                .Add("SouthKorea", Shape_Channel, "C 250x90x9/13", 9.84252, 3.543307, 0.511811, 0.354331)
                .Add("SouthKorea", Shape_Channel, "C 250x90x11/15", 9.84252, 3.543307, 0.570866, 0.433071)
                .Add("SouthKorea", Shape_Channel, "C 300x90x9/13", 11.811024, 3.543307, 0.511811, 0.354331)
                .Add("SouthKorea", Shape_Channel, "C 300x90x10/16", 11.811024, 3.543307, 0.610236, 0.393701)
                .Add("SouthKorea", Shape_Channel, "C 300x90x12/16", 11.811024, 3.543307, 0.629921, 0.472441)
                .Add("SouthKorea", Shape_Channel, "C 380x100x11/16", 14.96063, 3.937008, 0.629921, 0.413386)
                .Add("SouthKorea", Shape_Channel, "C 380x100x13/17", 14.96063, 3.937008, 0.649606, 0.511811)
                .Add("SouthKorea", Shape_Channel, "C 380x100x13/20", 14.96063, 3.937008, 0.787402, 0.511811)

                ' The Spanish group repeats the first twelve UPN rows, UPN80 through UPN300, with
                ' figures identical to the Dutch and European UPN rows. There are no UPN320 to
                ' UPN400 rows under this country label.
                .Add("Spanish", Shape_Channel, "UPN80", 3.149606, 1.771654, 0.314961, 0.23622)
                .Add("Spanish", Shape_Channel, "UPN100", 3.937008, 1.968504, 0.334646, 0.23622)
                .Add("Spanish", Shape_Channel, "UPN120", 4.724409, 2.165354, 0.354331, 0.275591)
                .Add("Spanish", Shape_Channel, "UPN140", 5.511811, 2.362205, 0.393701, 0.275591)
                .Add("Spanish", Shape_Channel, "UPN160", 6.299213, 2.559055, 0.413386, 0.295276)
                .Add("Spanish", Shape_Channel, "UPN180", 7.086614, 2.755906, 0.433071, 0.314961)
                .Add("Spanish", Shape_Channel, "UPN200", 7.874016, 2.952756, 0.452756, 0.334646)
                .Add("Spanish", Shape_Channel, "UPN220", 8.661417, 3.149606, 0.492126, 0.354331)
                .Add("Spanish", Shape_Channel, "UPN240", 9.448819, 3.346457, 0.511811, 0.374016)
                .Add("Spanish", Shape_Channel, "UPN260", 10.23622, 3.543307, 0.551181, 0.393701)
                .Add("Spanish", Shape_Channel, "UPN280", 11.023622, 3.740157, 0.590551, 0.393701)
                ' This is the last Add in the With block. After it, End With releases the captured
                ' Database reference and the sub returns.
                .Add("Spanish", Shape_Channel, "UPN300", 11.811024, 3.937008, 0.629921, 0.393701)

            End With
        End Sub

    End Class

End Module
