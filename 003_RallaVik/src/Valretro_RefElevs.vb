Imports System.IO
Imports RallaVik.ValretroOutput

Public Module Valretro_RefElevs

    ''' <summary>
    ''' This class Is designed to store information about the Reference Elevations.
    ''' </summary>
    Public Class clsRefElevs

        ''' <summary>
        ''' A property to store the distance from the lowest grade to the base of the structure where the pressure losses occur.  This is typically the highest elevation of Structure - 35'.
        ''' </summary>
        Property Base_Dist As Double
        ''' <summary>
        ''' A property to store the encapsulating building elevation.  This would be used if the structure is located on a building rather than just at grade.
        ''' </summary>
        Property Encl_Elev As Double
        ''' <summary>
        ''' A property to store the elevation of grade or the lowest point which the structure sits at.  This is typically 0.
        ''' </summary>
        Property Grade_Elev As Double

        ''' <summary>
        ''' A boolean property to determine if the elevations are actually stored based upon the grade elevation or the bottom of structure elevation.  This is important because if these are "plant" coordinates, then there may be an offset associated with the elevations.  Normally modeled elevations are typically set from the bottom of the structure (0 at the bottom of the structure) and then the actual elevation of grade may be at 327.5 in the plant coordinate system.  This adjustment is taken care of using this boolean property.
        ''' </summary>
        Property Plant_Elevs As Boolean

        ''' <summary>
        ''' These fields are scratch values for findkeyword and are overwritten on every line it
        ''' reads.
        ''' </summary>
        Private firstChar As String
        Private strippedText As String
        Private keywordText As String
        Private lineText As String
        Private textLength As Short

        ''' <summary>
        ''' This sets the values for each of the properties
        ''' </summary>
        ''' <param name="_Base_Dist"></param>
        ''' <param name="_Encl_Elev"></param>
        ''' <param name="_Grade_Elev"></param>
        ''' <param name="_Plant_Elevs"></param>
        Public Sub SetAll(_Base_Dist As Double, _Encl_Elev As Double, _Grade_Elev As Double, _Plant_Elevs As Boolean)

            Base_Dist = _Base_Dist
            Encl_Elev = _Encl_Elev
            Grade_Elev = _Grade_Elev
            Plant_Elevs = _Plant_Elevs

        End Sub

        ''' <summary>
        ''' RefElevs new class - initialzes everything = 0 - Sets all variables to 0.
        ''' </summary>
        Public Sub New()

            ' A new instance means grade at 0, no base distance and model coordinates, so every
            ' adjustment is 0.
            Base_Dist = 0
            Encl_Elev = 0
            Grade_Elev = 0
            Plant_Elevs = False

        End Sub

        ''' <summary>
        '''  This routine sets the File i/o for each of the properties.
        ''' </summary>
        ''' <param name="objSR"></param>
        ''' <param name="objSW"></param>
        ''' <param name="ReadOrWrite"></param>
        ''' <param name="Extract">
        ''' Extract For writing, Or Insert Variables into place for reading and calculations.
        ''' </param>
        ''' <param name="TopEl"></param>
        ''' <param name="BotEl"></param>
        Public Sub FileIO(objSR As StreamReader, objSW As StreamWriter, ReadOrWrite As String, Extract As Boolean, TopEl As Double, BotEl As Double)

            Try

                Dim Filename As String = "RefElevs.NUM"

                ' The count entry goes first, ahead of the four named entries, and 1 is passed for
                ' it.
                LineIO(objSR, objSW, ReadOrWrite, Filename, 1, 0)

                Filename = "RefElevs."
                If ReadOrWrite = "WRITE" And Extract = True Then
                    ' Only a write with Extract shifts Base_Dist by BotEl, so a distance of 10
                    ' with BotEl 5 is written as 15. Reads and plain writes pass the stored value
                    ' through unchanged.
                    LineIO(objSR, objSW, ReadOrWrite, Filename & "Base_Dist", Base_Dist + BotEl, 0)
                Else
                    LineIO(objSR, objSW, ReadOrWrite, Filename & "Base_Dist", Base_Dist, 0)
                End If
                LineIO(objSR, objSW, ReadOrWrite, Filename & "Encl_Elev", Encl_Elev, 0)
                LineIO(objSR, objSW, ReadOrWrite, Filename & "Grade_Elev", Grade_Elev, 0)
                LineIO(objSR, objSW, ReadOrWrite, Filename & "Plant_Elevs", Plant_Elevs, False)

            Catch ex As Exception

                Throw ex ' Throws the error back up to the form to be handled
            End Try

        End Sub

        ''' <summary>
        '''  Function to tack on the elevation adjustment from the original model elevations.
        ''' </summary>
        ''' <returns></returns>
        Public Function Elev_Adj() As Double

            ' In plant coordinates the base of the structure sits at Grade_Elev plus Base_Dist, so
            ' grade 327.5 and distance 35 give an offset of 362.5. Otherwise the offset is 0 and
            ' model elevations are used as they stand.
            If Plant_Elevs = True Then
                Return Grade_Elev + Base_Dist
            Else
                Return 0
            End If


        End Function

        ''' <summary>
        ''' Function to tack on the elevation adjustment from the original model elevations.
        ''' </summary>
        ''' <param name="Elev">Elevation to adjust</param>
        ''' <returns></returns>
        Public Function ElevAdj(Elev As Double) As Double

            ' This shifts a model elevation into the reporting frame. With the 362.5 offset above,
            ' a model elevation of 10 becomes 372.5. Without plant elevations it comes back
            ' unchanged.
            Return Elev + Elev_Adj()

        End Function

        ''' <summary>
        '''  Prints out a note on how to adjust the original model elevations.
        ''' </summary>
        ''' <param name="Units">String Variable - Units to report the noted adjustment</param>
        ''' <returns>ws string "All elevations are entered based upon the bottom of the structure being at Elevation ---"</returns>
        Public Function Elev_Adj_Note(Units As String) As String

            ' The elevation in the note comes from Elev_Adj. It therefore reads 0 whenever plant
            ' elevations are off.
            Dim ws As String = Unit_Elev.SendStrToForm(Elev_Adj, Units, True, False)
            Return "All elevations are entered based upon the bottom of the structure being at Elevation " & ws


        End Function

        ''' <summary>
        '''  Updates values of Valretro_RefElevs based on input arguments.
        ''' </summary>
        ''' <param name="filename">File name to read</param>
        ''' <param name="versionnum">File version number</param>
        Public Sub FileIO_v5295(filename As String, versionnum As Integer)
            Dim keywordtag As Short
            Dim filenum As Integer
            Dim tempstr As String

            Try

                'Loading Reference Elevs Data 
                '-----------------------
                'Open file
                filenum = FreeFile()
                FileOpen(filenum, filename, OpenMode.Input)
                ' Starts reading from the first byte so the keyword search scans the whole file.
                Seek(filenum, 1)

                tempstr = ""
                findkeyword(filenum, "Wind", keywordtag)

                ' A result of 99 means the Wind keyword was not found. In that case none of the
                ' properties are touched and only the file is closed.
                If keywordtag <> 99 Then
                    'Get top portion of file
                    'This is ObsoLete file data
                    Dim tempstr2 As String
                    Dim string1 As String
                    Dim string2 As String
                    Dim dbl1 As Double
                    Dim dbl2 As Double
                    Dim dbl3 As Double
                    Dim dbl4 As Double
                    Dim dbl5 As Double
                    Dim dbl7 As Double
                    Dim dbl8 As Double
                    Dim dbl9 As Double
                    Dim dbl10 As Double
                    Dim dbl11 As Double
                    Dim dbl12 As Double
                    Dim bool1 As Boolean
                    Dim bool2 As Boolean
                    Dim dbl13 As Double
                    Dim dbl14 As Double
                    Dim dbl15 As Double
                    Dim dbl16 As Double
                    Dim dbl17 As Double
                    Dim dbl18 As Double
                    Dim dbl19 As Double
                    Dim dbl20 As Double
                    Dim dbl21 As Double
                    Dim dbl22 As Double
                    Dim num1 As Integer
                    Dim dbl27 As Double
                    Dim dbl28 As Double


                    ' Lines whose trimmed text starts with "*" are skipped. The first other line
                    ' is kept to test for the optional pressure block.
                    Do
                        tempstr = StripQuotesEnds(LineInput(filenum))
                        tempstr = LTrim(RTrim(tempstr))
                    Loop While Left(tempstr, 1) = "*"
                    tempstr2 = tempstr

                    ' When present, the pressure block is a count followed by that many pairs of
                    ' numbers. All of them are read only to move past them.
                    If MatchStr(tempstr2, "press") Then
                        'Strip information
                        Input(filenum, num1)
                        For i = 1 To num1
                            Input(filenum, dbl27)
                            Input(filenum, dbl28)
                        Next
                    End If

                    'Strip 2 lines of text
                    Input(filenum, dbl1)
                    Input(filenum, dbl2)


                    string1 = ""
                    Input(filenum, string1)

                    Input(filenum, dbl3)
                    Input(filenum, dbl4)
                    Input(filenum, dbl5)
                    Input(filenum, dbl7)

                    Input(filenum, Base_Dist)

                    Input(filenum, bool1)
                    Input(filenum, bool2)

                    Input(filenum, Encl_Elev)
                    string2 = ""


                    Input(filenum, dbl8)
                    Input(filenum, dbl9)
                    Input(filenum, dbl10)
                    Input(filenum, dbl11)
                    Input(filenum, dbl12)
                    Input(filenum, string2)
                    Input(filenum, dbl20)
                    Input(filenum, dbl13)
                    Input(filenum, dbl14)

                    ' Versions above 5009 carry seven more values before the elevation fields.
                    If versionnum > 5009 Then
                        Input(filenum, dbl15)
                        Input(filenum, dbl16)
                        Input(filenum, dbl17)
                        Input(filenum, dbl21)
                        Input(filenum, dbl18)
                        Input(filenum, dbl19)
                        Input(filenum, dbl22)
                    End If

                    ' Grade and plant-coordinate fields exist only from version 5107 on. Older
                    ' files get grade 0 and model coordinates, which makes Elev_Adj return 0.
                    If versionnum >= 5107 Then
                        Input(filenum, Grade_Elev)
                        Input(filenum, Plant_Elevs)
                    Else
                        'Set Grade_Elev to 0 and Plant_Elevs = False
                        Grade_Elev = 0
                        Plant_Elevs = False
                    End If
                End If

                FileClose(filenum)

            Catch ex As Exception
                FileClose(filenum)
                Throw ex
            End Try


        End Sub


        ''' <summary>
        ''' Prior tool for finding keywords in legacy files.
        ''' </summary>
        ''' <param name="index">File number to search for keywords</param>
        ''' <param name="keyword">Keyword to search for</param>
        ''' <param name="retval">Set to 99 if the keyword is not found before the end of the file.</param>
        Public Sub findkeyword(ByRef index As Short, ByRef keyword As String, Optional ByRef retval As Short = 0)
            Try
                retval = 0

                'Continue looking for keyword
                Do
                    lineText = LineInput(index) '-Find next line
                    strippedText = StripQuotesEnds(lineText) '-Strip Quotes from text
                    firstChar = Left(LTrim(strippedText), 1) '-Trim blankspace from the far left side of the characters
                    ' Only lines whose first non-blank character is "=" are treated as keyword
                    ' lines.
                    If firstChar = "=" Then
                        strippedText = RTrim(LTrim(Mid(LTrim(strippedText), 2)))
                        textLength = Len(strippedText) ' Take the integer of the string length.
                        keywordText = Right(strippedText, textLength)
                        ' The match ignores case and surrounding blanks. On a match the sub exits
                        ' with retval still 0, and the file is left positioned just after the
                        ' keyword line.
                        If UCase(Trim(keywordText)) = UCase(Trim(keyword)) Then Exit Sub
                    End If
                Loop Until EOF(index)

                'If EOF of file was reached or an "end" statement was reached then exit the subroutine
                If EOF(index) = True Then
                    retval = 99
                End If

            Catch ex As Exception
                Throw ex ' Throws the error back up to the form to be handled
            End Try

        End Sub

        ''' <summary>
        ''' Emulates a clone of this structure
        ''' </summary>
        ''' <returns> A cloned structure identical to the original </returns>
        Public Function Clone() As clsRefElevs

            ' Only the four properties are copied. The findkeyword scratch fields start empty in
            ' the copy.
            Dim a1 As New clsRefElevs

            With a1
                .Base_Dist = Base_Dist
                .Encl_Elev = Encl_Elev
                .Grade_Elev = Grade_Elev
                .Plant_Elevs = Plant_Elevs
            End With

            Return a1

        End Function

        ''' <summary>
        ''' Generates outputs as a list from the Reference Elevations object variables
        ''' </summary>
        ''' <returns> clsOutput_Collection containing all applicable outputs </returns>
        Public Function Generate_Output() As clsOutput_Collection

            Dim T1 As New clsOutput_Collection

            Try
                T1.Add("Grade_Elev", "Elevation of Grade", Grade_Elev, "ENGLISH", Unit_Len_Big, Nothing)
                T1.Add("Base_Dist", "Distance from Grade to base of Structure (Used for Kz Calc's)", Base_Dist, "ENGLISH", Unit_Len_Big, Nothing)
                ' Base_Elev reports the Elev_Adj offset, not a stored property, so it follows the
                ' Plant_Elevs setting.
                T1.Add("Base_Elev", "Elevation at the base of the structure", Elev_Adj, "ENGLISH", Unit_Len_Big, Nothing)

                Return T1

            Catch ex As Exception
                Throw ex
            End Try


        End Function

    End Class
End Module
