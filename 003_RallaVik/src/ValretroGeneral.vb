' Holds the shared presentation settings for reports and entry screens: font size and style
' constants, field-type tags, configuration codes, and the preset font and layer objects built
' from them. Two parallel font holder classes exist, one keyed on System.Drawing FontStyle and one
' on the HTMLFontStyle flags, each with a Clone method that yields an independent instance. The
' preset fonts and layers are public module fields, so every caller reads and writes the same
' objects. StrInt turns an integer into text without the padding that Str adds.
Imports System.Drawing
Imports System.Windows.Forms
Public Module ValretroGeneral

#Region " CONSTANTS "

    'FONT SIZES
    Public Const SizeHdrTbl As Single = 12
    Public Const SizeHdr As Single = 12
    Public Const SizeNorm As Single = 12
    Public Const SizeMedium As Single = 11
    Public Const SizeSmall As Single = 10
    Public Const HtmlSizeHdrTbl As Single = 12
    Public Const HtmlSizeHdr As Single = 12
    Public Const HtmlSizeNorm As Single = 12
    Public Const HtmlSizeMedium As Single = 11
    Public Const HtmlSizeSmall As Single = 10

    'FONT STYLES
    Public Const StyleHdrTbl As FontStyle = FontStyle.Bold
    Public Const StyleHdr As FontStyle = FontStyle.Bold
    Public Const StyleNorm As FontStyle = FontStyle.Regular

    'FONT NAME
    Public Const FontName As String = "Courier New"

    ' NUMBER OF SPACE PADDING FOR ENUMERATION OF VARIOUS DEFINITIONS
    Public Const PadHdr = 1
    Public Const PadNorm = 4
    Public Const PadTable = 12

    'ENTRY SCREEN FIELD TYPES
    Public Const Entry_Double As String = "DOUBLE"
    ''' <summary>
    ''' Field-type tags for entry screens; each value is distinct, so a field's kind can be told
    ''' apart by plain string comparison.
    ''' </summary>
    Public Const Entry_Single As String = "SINGLE"
    Public Const Entry_Integer As String = "INTEGER"
    Public Const Entry_Button As String = "BUTTON"
    Public Const Entry_DropDown As String = "DROPDOWN"
    Public Const Entry_CheckBox As String = "CHECKBOX"
    Public Const Entry_Title As String = "TITLE"
    Public Const Entry_String As String = "STRING"
    Public Const Entry_Desc As String = "DESCRIPTION"

    ''' <summary>
    ''' Crane location choices are the codes 1, 2 and 3.
    ''' </summary>
    Public Const Crane_Location_COG = 1
    Public Const Crane_Location_Custom = 2
    Public Const Crane_Location_Mid = 3

    'MODULE COMPONENT SELECTION
    Public Const Config_CylVer As Integer = 1
    Public Const Config_CylLong As Integer = 2
    Public Const Config_CylTran As Integer = 3
    Public Const Config_IBeamParLap As Integer = 4
    Public Const Config_IBeamPar As Integer = 5
    Public Const Config_IBeamTran As Integer = 6
    Public Const Config_Chan As Integer = 7
    Public Const Config_PltPar As Integer = 8
    Public Const Config_PltPer As Integer = 9
    Public Const Config_PltBolt As Integer = 10
    Public Const Config_ChanEnd As Integer = 11
    Public Const Config_IBeamEnd As Integer = 12
    Public Const Config_Stub As Integer = 13
    Public Const Config_Trun As Integer = 14
    Public Const Config_CylLongRing As Integer = 15

    'TYPE OF LIFT
    Public Const Lift_Type_Vertical As String = "Vertical Lift"
    Public Const Lift_Type_Rotate As String = "Rotating Lift"

    ''' <summary>
    ''' Bit flags with Bold = 1, Italic = 2, Underline = 4 and Strikeout = 8; each combined member
    ''' is the Or of its parts, e.g. BoldUnderline = 1 Or 4 = 5. These bits equal the System.Drawing
    ''' FontStyle values, so casting between the two enums keeps the same style.
    ''' </summary>
    <Flags()>
    Public Enum HTMLFontStyle
        Regular = &H0
        Bold = &H1
        Italic = &H2
        BoldItalic = &H3
        Underline = &H4
        BoldUnderline = &H5
        ItalicUnderline = &H6
        BoldItalicUnderline = &H7
        Strikeout = &H8
        BoldStrikeout = &H9
        ItalicStrikeout = &HA
        BoldItalicStrikeout = &HB
        UnderlineStrikeout = &HC
        BoldUnderlineStrikeout = &HD
        ItalicUnderlineStrikeout = &HE
        BoldItalicUnderlineStrikeout = &HF
    End Enum


    'TEXT JUSTIFICATION
    Public Const jLeft As HorizontalAlignment = HorizontalAlignment.Left
    Public Const jCenter As HorizontalAlignment = HorizontalAlignment.Center
    Public Const jRight As HorizontalAlignment = HorizontalAlignment.Right

#End Region

#Region "Misc Variable and Objects"

    'contains all the font parameters
    Public Class clsFont
        Public Size As Single
        Public Style As FontStyle
        Public Name As String
        Public Color As Color

        Public Sub New(ByVal Font_Name As String, ByVal Font_Style As FontStyle, ByVal Font_Size As Single, ByVal Font_Color As Color)
            Name = Font_Name
            Style = Font_Style
            Size = Font_Size
            Color = Font_Color
        End Sub

        ''' <summary>
        ''' Empty font: Name is Nothing and Size is 0, and assigning Nothing to the Color structure
        ''' gives Color.Empty rather than Black.
        ''' </summary>
        Public Sub New()
            Name = Nothing
            Style = FontStyle.Regular
            Size = 0
            Color = Nothing
        End Sub

        Public Property Font_Name As String
            Set(ByVal value As String)
                Name = value
            End Set
            Get
                Font_Name = Name
            End Get
        End Property

        ''' <summary>
        ''' Exposed as String, so the setter relies on implicit conversion: a numeric string such as
        ''' "1" sets Bold, while a name such as "Bold" cannot be converted and throws. The getter
        ''' returns the number as text, e.g. Bold reads back as "1".
        ''' </summary>
        Public Property Font_Style As String
            Set(ByVal value As String)
                Style = value
            End Set
            Get
                Font_Style = Style
            End Get
        End Property

        ''' <summary>
        ''' The setter parses text into Single using the current culture, and the getter formats it
        ''' the same way, e.g. 7.5 reads back as "7.5" where the decimal separator is a period.
        ''' </summary>
        Public Property Font_size As String
            Set(ByVal value As String)
                Size = value
            End Set
            Get
                Font_size = Size
            End Get
        End Property

        Public Property Font_Color As Color
            Set(ByVal value As Color)
                Color = value
            End Set
            Get
                Font_Color = Color
            End Get
        End Property

        ''' <summary>
        ''' Copies each field into a new instance; all fields are value types or immutable strings,
        ''' so changing the clone leaves this font untouched.
        ''' </summary>
        Public Function Clone() As clsFont
            Dim retval As New clsFont()
            Dim tmpSize As Single = Me.Size
            Dim tmpStyle As FontStyle = Me.Style
            Dim tmpName As String = Me.Name
            Dim tmpColor As Color = Me.Color
            retval.Size = tmpSize
            retval.Style = tmpStyle
            retval.Name = tmpName
            retval.Color = tmpColor
            Return retval
        End Function
    End Class

    'contains all the font parameters - same as before - used for the html funtions
    Public Class clsHTMLFont
        Public Size As Single
        Public Style As HTMLFontStyle
        Public Name As String
        Public Color As Color

        Public Sub New(ByVal Font_Name As String, ByVal Font_Style As HTMLFontStyle, ByVal Font_Size As Single, ByVal Font_Color As Color)
            Name = Font_Name
            Style = Font_Style
            Size = Font_Size
            Color = Font_Color
        End Sub

        ''' <summary>
        ''' Assigning Nothing to the Single field stores 0, as in clsFont.
        ''' </summary>
        Public Sub New()
            Name = Nothing
            Style = HTMLFontStyle.Regular
            Size = Nothing
            Color = Nothing
        End Sub

        Public Property Font_Name As String
            Set(ByVal value As String)
                Name = value
            End Set
            Get
                Font_Name = Name
            End Get
        End Property

        ''' <summary>
        ''' The same string-to-enum conversion as clsFont applies: numeric text works, e.g. "5"
        ''' gives BoldUnderline.
        ''' </summary>
        Public Property Font_Style As String
            Set(ByVal value As String)
                Style = value
            End Set
            Get
                Font_Style = Style
            End Get
        End Property

        Public Property Font_size As String
            Set(ByVal value As String)
                Size = value
            End Set
            Get
                Font_size = Size
            End Get
        End Property

        Public Property Font_Color As Color
            Set(ByVal value As Color)
                Color = value
            End Set
            Get
                Font_Color = Color
            End Get
        End Property

        ''' <summary>
        ''' Field-by-field copy, so callers can adjust a preset HTML font without changing the
        ''' shared one.
        ''' </summary>
        Public Function Clone() As clsHTMLFont
            Dim retval As New clsHTMLFont()
            Dim tmpSize As Single = Me.Size
            Dim tmpStyle As HTMLFontStyle = Me.Style
            Dim tmpName As String = Me.Name
            Dim tmpColor As Color = Me.Color
            retval.Size = tmpSize
            retval.Style = tmpStyle
            retval.Name = tmpName
            retval.Color = tmpColor
            Return retval
        End Function
    End Class

    'most commonly used fonts
    Public Font_Small As New ValretroGeneral.clsFont("Courier New", FontStyle.Regular, 7.5, Color.Black)
    Public Font_Medium As New ValretroGeneral.clsFont("Courier New", FontStyle.Regular, 8, Color.Black)
    Public Font_Normal As New ValretroGeneral.clsFont("Courier New", FontStyle.Regular, 9, Color.Black)
    Public Font_Normal_Underline As New ValretroGeneral.clsFont("Courier New", FontStyle.Underline, 9, Color.Black)
    Public Font_Normal_Italic As New ValretroGeneral.clsFont("Courier New", FontStyle.Italic, 9, Color.Black)
    Public Font_Normal_Bold As New ValretroGeneral.clsFont("Courier New", FontStyle.Bold, 9, Color.Black)
    Public Font_Line_Header As New ValretroGeneral.clsFont("Courier New", FontStyle.Regular, 9, Color.Blue)
    Public Font_Header As New ValretroGeneral.clsFont("Courier New", FontStyle.Bold, 10, Color.Blue)
    ''' <summary>
    ''' Bold Or Underline combines both style bits, giving a value of 5.
    ''' </summary>
    Public Font_Title As New ValretroGeneral.clsFont("Courier New", FontStyle.Bold Or FontStyle.Underline, 10, Color.Goldenrod)
    Public Font_Table As New ValretroGeneral.clsFont("Courier New", FontStyle.Regular, 9, Color.Black)
    Public Font_Pass As New ValretroGeneral.clsFont("Courier New", FontStyle.Regular, 9, Color.Green)
    Public Font_Fail As New ValretroGeneral.clsFont("Courier New", FontStyle.Regular, 9, Color.Red)
    Public Font_Table_Hdr As New ValretroGeneral.clsFont("Courier New", FontStyle.Bold, 9, Color.Black)

    'most commonly used fonts
    Public HtmlFont_Small As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.Regular, 12, Color.Black)
    Public HtmlFont_Medium As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.Regular, 12, Color.Black)
    Public HtmlFont_Normal As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.Regular, 12, Color.Black)
    Public HtmlFont_Normal_Underline As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.Underline, 12, Color.Black)
    Public HtmlFont_Normal_Italic As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.Italic, 12, Color.Black)
    Public HtmlFont_Normal_Bold As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.Bold, 12, Color.Black)
    Public HtmlFont_Line_Header As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.Regular, 12, Color.Blue)
    Public HtmlFont_Header As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.Bold, 12, Color.Blue)
    ''' <summary>
    ''' BoldUnderline (5) is the HTML match for the Bold Or Underline style of Font_Title.
    ''' </summary>
    Public HtmlFont_Title As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.BoldUnderline, 12, Color.Goldenrod)
    Public HtmlFont_Table As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.Regular, 12, Color.Black)
    Public HtmlFont_Pass As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.Regular, 12, Color.Green)
    Public HtmlFont_Fail As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.Regular, 12, Color.Red)
    Public HtmlFont_Table_Hdr As New ValretroGeneral.clsHTMLFont("Courier New", HTMLFontStyle.Bold, 12, Color.Black)

    'standard color definitions
    Public ColorHdrTbl As Color = Color.Blue
    Public ColorHdr As Color = Color.Blue
    Public ColorNorm As Color = Color.Black
    ''' <summary>
    ''' Result status tags stored as text.
    ''' </summary>
    Public Const Result_Neutral As String = "NEUTRAL"
    Public Const Result_Fail As String = "FAIL"
    Public Const Result_Pass As String = "PASS"

    'contains only the layer parameters
    Public Structure strucLayer
        Public Desc As String
        Public Color As System.Drawing.Color
        Public Index As Integer
    End Structure

    ''' <summary>
    ''' Each layer starts with Desc Nothing, Color.Empty and Index 0 until it is assigned.
    ''' </summary>
    Public LayerLug As strucLayer
    Public LayerCheek As strucLayer
    Public LayerDims As strucLayer
    Public LayerLoads As strucLayer
    Public LayerStiffeners As strucLayer
    Public LayerWelds As strucLayer
    Public LayerShackle As strucLayer
    Public LayerAttach As strucLayer
    Public LayerCable As strucLayer
    Public LayerAnalysis As strucLayer
    Public LayerLabels As strucLayer
    Public LayerSpreader As strucLayer

#End Region

#Region "Primary FCN/SUBS"

    ''' <summary>
    ''' Str puts a leading space before a non-negative number, e.g. Str(42) = " 42", and a minus
    ''' sign before a negative one, e.g. Str(-5) = "-5". The trims drop that space, giving "42". Str
    ''' always uses a period-free integer form that does not depend on culture.
    ''' </summary>
    Public Function StrInt(ByVal Val As Integer) As String
        StrInt = LTrim(RTrim(Str(Val)))
    End Function

#End Region

End Module
