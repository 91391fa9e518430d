Option Explicit On
Imports System.IO
Imports System.Globalization
Imports System.Windows.Forms

''' <summary>
''' Saves and loads named values as name/value text records. The overloads with a file number use
''' the Visual Basic file functions on a channel the caller has opened. The overloads with a
''' StreamReader and StreamWriter read and write "Name",value lines themselves.
''' </summary>
Public Module ValretroFileIO

#Region "IO de tipos bàsics"

    ''' <summary>
    ''' Each method loads DefaultVal only when ReadOrWrite is exactly "READ". Its Select upper-cases
    ''' the value, though, and reads for anything other than WRITE. So "read" in lower case still
    ''' reads, but without loading DefaultVal first.
    ''' </summary>
    Public Const RW_Read As String = "READ"
    Public Const RW_Write As String = "WRITE"
    ' Name of the last variable that could not be found while reading
    Public FileIO_Error_Var As String

    ''' <summary>
    ''' The line-break stripping below runs before the mode check. On a read, VarVal is then
    ''' replaced by DefaultVal, so the stripping only matters when writing.
    ''' </summary>
    Public Sub LineIO(ByVal FFile As Integer, ByVal ReadOrWrite As String, ByVal VarName As String, ByRef VarVal As String, ByRef DefaultVal As String)
        'This sub is used to read or write lines from a text file.  You pass
        'this subroutine the file number, an indication to read or write,
        'the name of the variable you want to read/write, the variable that
        'you want the value loaded into, and a default value to supply in
        'the case that the variable name cannot be found in the text file.
        'This routine is useful once you setup the variable names according
        'to a function such as ucase(function_name), for easy conversion
        'between the public variable name and the associated read/write variable.

        If Not VarVal Is Nothing Then
            ' A line break left in the value would split the record over two lines, and the
            ' following name would then be read out of step.
            VarVal = VarVal.Replace(ChrW(13) & ChrW(10), String.Empty) 'treure intros
            VarVal = VarVal.Replace(ChrW(10), String.Empty) 'treure intros
            VarVal = VarVal.Replace(ChrW(9), String.Empty)  'treure tabuladors
            VarVal = VarVal.Replace(ChrW(13), String.Empty)
            VarVal = VarVal.Replace(vbNewLine, String.Empty) 'treure intros
        End If

        ' DefaultVal is loaded before the channel 99 check, so a read on that channel returns the
        ' default.
        If ReadOrWrite = RW_Read Then VarVal = DefaultVal
        ' Channel 99 never touches a file. A read returns DefaultVal and a write does nothing.
        If FFile = 99 Then Exit Sub 'This is a channel still used in debug, but not in compile
        Try
            Select Case UCase(ReadOrWrite)
                Case RW_Write
                    If TypeOf VarVal Is String Then
                        ' In Visual Basic an empty string compares equal to Nothing, so an empty
                        ' value is written as a single space and reads back as " ", not "".
                        If VarVal = Nothing Then VarVal = " "
                    Else
                        If VarVal = Nothing Then VarVal = 0
                    End If
                    ' Write emits the quoted name and a comma, and WriteLine emits the value and
                    ' ends the line. That gives one name/value record per line.
                    Write(FFile, VarName)
                    WriteLine(FFile, VarVal)
                Case Else
                    Dim TempName As String
                    Dim ReturnVal As Integer
                    TempName = ""
                    ' The file is rewound for every lookup, so records can be in any order.
                    ' Reading n values costs n scans of the file.
                    Seek(FFile, 1)
                    ReturnVal = 0
                    Do
                        ' Input reads one comma-delimited field per call. On an empty file this
                        ' first call raises an end-of-file error, which is rethrown before the end
                        ' check below is reached.
                        Input(FFile, TempName)
                        ' Names match without regard to case.
                        If UCase(TempName) = UCase(VarName) Then
                            Input(FFile, VarVal)
                            Exit Do
                        End If
                        ' When the name is missing, VarVal ends as DefaultVal, and the name is
                        ' kept in FileIO_Error_Var. Nothing in this module ever clears
                        ' that variable, so it holds the last miss from any call.
                        If EOF(FFile) Then
                            'It has been found that the property exists *1 time, *2 times
                            '*3 times, etc.  This number is returned into 'ReturnVal',
                            'but has not yet been implemented.  It should only be used
                            'in cases where there may be more than one of the same object
                            'in a section, and their identification number is not the
                            'standard record number shown graphically in the database.

                            VarVal = DefaultVal
                            FileIO_Error_Var = VarName
                            Exit Do
                        End If
                    Loop
            End Select
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Same layout as the String overload. A missing name leaves DefaultVal in VarVal.
    ''' </summary>
    Public Sub LineIO(ByVal FFile As Integer, ByVal ReadOrWrite As String, ByVal VarName As String, ByRef VarVal As Double, ByRef DefaultVal As Double)
        'This sub is used to read or write lines from a text file.  You pass
        'this subroutine the file number, an indication to read or write,
        'the name of the variable you want to read/write, the variable that
        'you want the value loaded into, and a default value to supply in
        'the case that the variable name cannot be found in the text file.  
        'This routine is useful once you setup the variable names according 
        'to a function such as ucase(function_name), for easy conversion 
        'between the public variable name and the associated read/write variable.

        If ReadOrWrite = RW_Read Then VarVal = DefaultVal
        If FFile = 99 Then Exit Sub 'This is a channel still used in debug, but not in compile
        Try
            Select Case UCase(ReadOrWrite)
                Case RW_Write
                    If VarVal = Nothing Then VarVal = 0
                    Write(FFile, VarName)
                    WriteLine(FFile, VarVal)
                Case Else
                    Dim TempName As String
                    Dim ReturnVal As Integer
                    TempName = ""
                    Seek(FFile, 1)
                    ReturnVal = 0
                    Do
                        Input(FFile, TempName)
                        If UCase(TempName) = UCase(VarName) Then
                            Input(FFile, VarVal)
                            Exit Do
                        End If
                        If EOF(FFile) Then
                            'It has been found that the property exists *1 time, *2 times
                            '*3 times, etc.  This number is returned into 'ReturnVal',
                            'but has not yet been implemented.  It should only be used
                            'in cases where there may be more than one of the same object
                            'in a section, and their identification number is not the
                            'standard record number shown graphically in the database.

                            VarVal = DefaultVal
                            FileIO_Error_Var = VarName
                            Exit Do
                        End If
                    Loop
            End Select
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Public Sub LineIO(ByVal FFile As Integer, ByVal ReadOrWrite As String, ByVal VarName As String, ByRef VarVal As Single, ByRef DefaultVal As Single)
        'This sub is used to read or write lines from a text file.  You pass
        'this subroutine the file number, an indication to read or write,
        'the name of the variable you want to read/write, the variable that
        'you want the value loaded into, and a default value to supply in
        'the case that the variable name cannot be found in the text file.
        'This routine is useful once you setup the variable names according
        'to a function such as ucase(function_name), for easy conversion
        'between the public variable name and the associated read/write variable.

        If ReadOrWrite = RW_Read Then VarVal = DefaultVal
        If FFile = 99 Then Exit Sub 'This is a channel still used in debug, but not in compile
        Try
            Select Case UCase(ReadOrWrite)
                Case RW_Write
                    If VarVal = Nothing Then VarVal = 0
                    Write(FFile, VarName)
                    WriteLine(FFile, VarVal)
                Case Else
                    Dim TempName As String
                    Dim ReturnVal As Integer
                    TempName = ""
                    Seek(FFile, 1)
                    ReturnVal = 0
                    Do
                        Input(FFile, TempName)
                        If UCase(TempName) = UCase(VarName) Then
                            Input(FFile, VarVal)
                            Exit Do
                        End If
                        ' This Single overload leaves DefaultVal in VarVal when the name is
                        ' missing, as the other overloads set it.
                        If EOF(FFile) Then
                            'It has been found that the property exists *1 time, *2 times
                            '*3 times, etc.  This number is returned into 'ReturnVal',
                            'but has not yet been implemented.  It should only be used
                            'in cases where there may be more than one of the same object
                            'in a section, and their identification number is not the
                            'standard record number shown graphically in the database.

                            FileIO_Error_Var = VarName
                            Exit Do
                        End If
                    Loop
            End Select
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Public Sub LineIO(ByVal FFile As Integer, ByVal ReadOrWrite As String, ByVal VarName As String, ByRef VarVal As Integer, ByRef DefaultVal As Integer)
        'This sub is used to read or write lines from a text file.  You pass
        'this subroutine the file number, an indication to read or write,
        'the name of the variable you want to read/write, the variable that
        'you want the value loaded into, and a default value to supply in
        'the case that the variable name cannot be found in the text file.
        'This routine is useful once you setup the variable names according
        'to a function such as ucase(function_name), for easy conversion
        'between the public variable name and the associated read/write variable.

        If ReadOrWrite = RW_Read Then VarVal = DefaultVal
        If FFile = 99 Then Exit Sub 'This is a channel still used in debug, but not in compile
        Try
            Select Case UCase(ReadOrWrite)
                Case RW_Write
                    If VarVal = Nothing Then VarVal = 0
                    Write(FFile, VarName)
                    WriteLine(FFile, VarVal)
                Case Else
                    Dim TempName As String
                    Dim ReturnVal As Integer
                    TempName = ""
                    Seek(FFile, 1)
                    ReturnVal = 0
                    Do
                        Input(FFile, TempName)
                        If UCase(TempName) = UCase(VarName) Then
                            Input(FFile, VarVal)
                            Exit Sub
                        End If
                        If EOF(FFile) Then
                            'It has been found that the property exists *1 time, *2 times
                            '*3 times, etc.  This number is returned into 'ReturnVal',
                            'but has not yet been implemented.  It should only be used
                            'in cases where there may be more than one of the same object
                            'in a section, and their identification number is not the
                            'standard record number shown graphically in the database.

                            VarVal = DefaultVal
                            FileIO_Error_Var = VarName
                            Exit Sub
                        End If
                    Loop
            End Select
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Public Sub LineIO(ByVal FFile As Integer, ByVal ReadOrWrite As String, ByVal VarName As String, ByRef VarVal As Short, ByRef DefaultVal As Short)
        'This sub is used to read or write lines from a text file.  You pass
        'this subroutine the file number, an indication to read or write,
        'the name of the variable you want to read/write, the variable that
        'you want the value loaded into, and a default value to supply in
        'the case that the variable name cannot be found in the text file.
        'This routine is useful once you setup the variable names according
        'to a function such as ucase(function_name), for easy conversion
        'between the public variable name and the associated read/write variable.

        If ReadOrWrite = RW_Read Then VarVal = DefaultVal
        If FFile = 99 Then Exit Sub 'This is a channel still used in debug, but not in compile
        Try
            Select Case UCase(ReadOrWrite)
                Case RW_Write
                    If VarVal = Nothing Then VarVal = 0
                    Write(FFile, VarName)
                    WriteLine(FFile, VarVal)
                Case Else
                    Dim TempName As String
                    Dim ReturnVal As Integer
                    TempName = ""
                    Seek(FFile, 1)
                    ReturnVal = 0
                    Do
                        Input(FFile, TempName)
                        If UCase(TempName) = UCase(VarName) Then
                            Input(FFile, VarVal)
                            Exit Sub
                        End If
                        If EOF(FFile) Then
                            'It has been found that the property exists *1 time, *2 times
                            '*3 times, etc.  This number is returned into 'ReturnVal',
                            'but has not yet been implemented.  It should only be used
                            'in cases where there may be more than one of the same object
                            'in a section, and their identification number is not the
                            'standard record number shown graphically in the database.
                            VarVal = DefaultVal
                            FileIO_Error_Var = VarName
                            Exit Sub
                        End If
                    Loop
            End Select
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Public Sub LineIO(ByVal FFile As Integer, ByVal ReadOrWrite As String, ByVal VarName As String, ByRef VarVal As Boolean, ByRef DefaultVal As Boolean)
        'This sub is used to read or write lines from a text file.  You pass
        'this subroutine the file number, an indication to read or write,
        'the name of the variable you want to read/write, the variable that
        'you want the value loaded into, and a default value to supply in
        'the case that the variable name cannot be found in the text file.
        'This routine is useful once you setup the variable names according
        'to a function such as ucase(function_name), for easy conversion
        'between the public variable name and the associated read/write variable.

        If ReadOrWrite = RW_Read Then VarVal = DefaultVal
        If FFile = 99 Then Exit Sub 'This is a channel still used in debug, but not in compile
        Try
            Select Case UCase(ReadOrWrite)
                Case RW_Write
                    If VarVal = Nothing Then VarVal = False
                    Write(FFile, VarName)
                    ' Write stores a Boolean as #TRUE# or #FALSE#. The stream overload of LineIO
                    ' strips the # marks so it can read such files.
                    WriteLine(FFile, VarVal)
                Case Else
                    Dim TempName As String
                    Dim ReturnVal As Integer
                    TempName = ""
                    Seek(FFile, 1)
                    ReturnVal = 0
                    Do
                        Input(FFile, TempName)
                        If UCase(TempName) = UCase(VarName) Then
                            Input(FFile, VarVal)
                            Exit Sub
                        End If
                        If EOF(FFile) Then
                            'It has been found that the property exists *1 time, *2 times
                            '*3 times, etc.  This number is returned into 'ReturnVal',
                            'but has not yet been implemented.  It should only be used
                            'in cases where there may be more than one of the same object
                            'in a section, and their identification number is not the
                            'standard record number shown graphically in the database.

                            VarVal = DefaultVal
                            FileIO_Error_Var = VarName
                            Exit Sub
                        End If
                    Loop
            End Select
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Public Sub LineIO(ByVal FFile As Integer, ByVal ReadOrWrite As String, ByVal VarName As String, ByRef VarVal As Object, ByRef DefaultVal As Object)
        'This sub is used to read or write lines from a text file.  You pass
        'this subroutine the file number, an indication to read or write,
        'the name of the variable you want to read/write, the variable that
        'you want the value loaded into, and a default value to supply in
        'the case that the variable name cannot be found in the text file.
        'This routine is useful once you setup the variable names according
        'to a function such as ucase(function_name), for easy conversion
        'between the public variable name and the associated read/write variable.

        If ReadOrWrite = RW_Read Then VarVal = DefaultVal
        If FFile = 99 Then Exit Sub 'This is a channel still used in debug, but not in compile
        Try
            Select Case UCase(ReadOrWrite)
                Case RW_Write
                    ' A Nothing value is written as 0, so it reads back as a number.
                    If VarVal = Nothing Then VarVal = 0
                    Write(FFile, VarName)
                    WriteLine(FFile, VarVal)
                Case Else
                    Dim TempName As String
                    Dim ReturnVal As Integer
                    TempName = ""
                    Seek(FFile, 1)
                    ReturnVal = 0
                    Do
                        Input(FFile, TempName)
                        If UCase(TempName) = UCase(VarName) Then
                            Input(FFile, VarVal)
                            Exit Sub
                        End If
                        If EOF(FFile) Then
                            'It has been found that the property exists *1 time, *2 times
                            '*3 times, etc.  This number is returned into 'ReturnVal',
                            'but has not yet been implemented.  It should only be used
                            'in cases where there may be more than one of the same object
                            'in a section, and their identification number is not the
                            'standard record number shown graphically in the database.

                            VarVal = DefaultVal
                            FileIO_Error_Var = VarName
                            Exit Sub
                        End If
                    Loop
            End Select
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "IO de llistes de tipus bàsics"

    ''' <summary>
    ''' Stores a list as a count record named VarName &amp; "_Count", followed by one record per
    ''' item named VarName &amp; "_Item_" &amp; StrInt(i). A list of 3 items writes 4 records, with
    ''' items indexed 0 to 2.
    ''' </summary>
    Public Sub ArrayListIO(ByVal FFile As Integer, ByVal ReadOrWrite As String, ByVal VarName As String, ByRef AL As ArrayList)

        Try

            ' On channel 99 the list is left untouched in both directions.
            If FFile = 99 Then Exit Sub 'This is a channel still used in debug, but not in compile

            'funció per llegir o escriure les propietats d'un objecte en un fitxer
            Dim i As Integer
            Dim tmp As Object
            If ReadOrWrite = RW_Write Then

                ' A Nothing list is stored as count 0, so it reads back as an empty list, not as
                ' Nothing.
                If AL IsNot Nothing Then
                    'guardem el nombre d'elements de l'arraylist d'aquest objecte de referencia en el fitxer
                    LineIO(FFile, ReadOrWrite, VarName & "_Count", AL.Count, 0)

                    For i = 0 To AL.Count - 1

                        'guardem cada element del arraylist en un registre diferent del fitxer
                        tmp = AL.Item(i)
                        ' Each item goes through the Object overload, so a Nothing item is written
                        ' as 0.
                        LineIO(FFile, ReadOrWrite, VarName & "_Item_" & StrInt(i), tmp, 0)

                    Next
                Else
                    'guardem el nombre d'elements de l'arraylist d'aquest objecte de referencia en el fitxer
                    LineIO(FFile, ReadOrWrite, VarName & "_Count", 0, 0)

                End If

            Else

                ' If the count record is missing, the count stays 0 and no items are read.
                ' FileIO_Error_Var then holds the count record's name.
                Dim intCount As Integer = 0
                ' This overload does not clear AL, so items read from the file are appended after
                ' any items already in it.
                If AL Is Nothing Then AL = New ArrayList

                'llegim el nombre d'elements de l'ArrayList d'aquest objecte
                LineIO(FFile, ReadOrWrite, VarName & "_Count", intCount, 0)

                'i, un cop incialitzat l'ArrayList, hi fiquem datos
                If intCount > 0 Then

                    ' Every item lookup rescans the file from its start, so 3 items cost 4 scans
                    ' including the count.
                    For i = 0 To intCount - 1

                        'obtenim cada element de l'arraylist de cada registre del fitxer
                        Dim tmp0 As New Object
                        LineIO(FFile, ReadOrWrite, VarName & "_Item_" & StrInt(i), tmp0, 0)
                        'guardem les propietats en el arraylist
                        AL.Add(tmp0)

                    Next

                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Same record layout as the file-number overload. Inside this method the parameter IsNumeric
    ''' hides the Visual Basic IsNumeric function.
    ''' </summary>
    Public Sub ArrayListIO(ByVal objSR As StreamReader, ByVal objSW As StreamWriter, ByVal ReadOrWrite As String, ByVal VarName As String, ByRef AL As ArrayList, Optional ByVal IsNumeric As Boolean = True)

        Try

            'funció per llegir o escriure les propietats d'un objecte en un fitxer
            Dim i As Integer
            Dim tmp As Object
            If ReadOrWrite = RW_Write Then
                If AL IsNot Nothing Then
                    'guardem el nombre d'elements de l'arraylist d'aquest objecte de referencia en el fitxer
                    LineIO(objSR, objSW, ReadOrWrite, VarName & "_Count", AL.Count, 0)

                    For i = 0 To AL.Count - 1

                        'guardem cada element del arraylist en un registre diferent del fitxer
                        tmp = AL.Item(i)
                        LineIO(objSR, objSW, ReadOrWrite, VarName & "_Item_" & StrInt(i), tmp, 0)

                    Next
                Else
                    'guardem el nombre d'elements de l'arraylist d'aquest objecte de referencia en el fitxer
                    LineIO(objSR, objSW, ReadOrWrite, VarName & "_Count", 0, 0)

                End If

            Else
                Dim intCount As Integer = 0
                ' Clearing first makes the list hold exactly the items stored in the file.
                If AL IsNot Nothing Then AL.Clear()
                If AL Is Nothing Then AL = New ArrayList

                'llegim el nombre d'elements de l'ArrayList d'aquest objecte
                LineIO(objSR, objSW, ReadOrWrite, VarName & "_Count", intCount, 0)

                'i, un cop incialitzat l'ArrayList, hi fiquem datos
                If intCount > 0 Then

                    For i = 0 To intCount - 1

                        'obtenim cada element de l'arraylist de cada registre del fitxer
                        Dim tmp0 As New Object
                        LineIO(objSR, objSW, ReadOrWrite, VarName & "_Item_" & StrInt(i), tmp0, 0)
                        If IsNumeric Then
                            ' Val reads a dot as the decimal separator and stops at the first
                            ' character it cannot parse. For example, "2.5" gives 2.5, "12abc"
                            ' gives 12 and "" gives 0. The comma that LineIO puts in under a
                            ' comma culture is turned back into a dot first.
                            tmp0 = Val(Replace(tmp0, ",", "."))
                        End If
                        'guardem les propietats en el arraylist
                        AL.Add(tmp0)

                    Next

                End If

            End If
            ' This runs after writing as well as after reading.
            If IsNumeric Then Arraylist_ConvertToNum(AL)


        Catch ex As Exception
            Throw ex
        End Try

    End Sub


#End Region

#Region "Operaciones de IO"

    Public Sub StringIO(ByVal FFile As Integer, ByVal ReadOrWrite As String, ByVal VarName As String, ByRef VarVal As String)
        'This sub is used to read or write lines from a text file.  You pass
        'this subroutine the file number, an indication to read or write,
        'the name of the variable you want to read/write, the variable that
        'you want the value loaded into, and a default value to supply in
        'the case that the variable name cannot be found in the text file.  
        'This routine is useful once you setup the variable names according 
        'to a function such as ucase(function_name), for easy conversion 
        'between the public variable name and the associated read/write variable.

        Try

            Select Case UCase(ReadOrWrite)

                Case RW_Write

                    ' An empty or Nothing value is written as a single space.
                    If VarVal = Nothing Then VarVal = " "
                    Write(FFile, VarName)
                    WriteLine(FFile, VarVal)

                Case Else

                    Dim TempName As String
                    TempName = ""
                    Seek(FFile, 1)
                    Dim ReturnVal As Integer
                    ReturnVal = 0

                    Do
                        Input(FFile, TempName)
                        If UCase(TempName) = UCase(VarName) Then
                            Input(FFile, VarVal)
                            Exit Do
                        End If

                        If EOF(FFile) Then
                            'It has been found that the property exists *1 time, *2 times
                            '*3 times, etc.  This number is returned into 'ReturnVal',
                            'but has not yet been implemented.  It should only be used
                            'in cases where there may be more than one of the same object
                            'in a section, and their identification number is not the
                            'standard record number shown graphically in the database.

                            VarVal = 0
                            Exit Do
                        End If

                    Loop

            End Select
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Removes one quote from each end, but only when both ends have one. So "abc" in quotes
    ''' becomes abc, a value with only a leading quote is returned unchanged, and an empty string is
    ''' returned unchanged.
    ''' </summary>
    Function StripQuotesEnds(ByVal temp As String) As String
        Try
            If Left(temp, 1) = Chr(34) And Right(temp, 1) = Chr(34) Then
                StripQuotesEnds = Mid(temp, 2, Len(temp) - 2)
            Else
                StripQuotesEnds = temp
            End If
            Return StripQuotesEnds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The leading and trailing quote are dropped, and each inner quote is replaced with Chr(148).
    ''' For example, "ab" in quotes gives ab, and a"b gives a, then Chr(148), then b.
    ''' </summary>
    Function StripQuotes(ByRef QuoteString As String) As String
        'This function is used to remove quotes from the front and back of 
        'strings when used in "write" functions.  Normally, when strings are
        'written to a file, they are encapsulated within quotes making them much
        'easier to read with the human eye.  This function is used as a preprocessing
        'function to ensure that the strings passed to the write routine do not
        'have any quotes in them.  The subroutine filio replaces them, during runtime,
        'when the select method read command is issued.  Basically, this function has
        'to do more than replace them, since vbCrLf are also converted to '|'.
        'By definition this subroutine does not accept any +/- or exponential
        'notation for non-integer numbers.  All other numbers should be input with
        'an exponent.

        Dim temp As String
        ' Static keeps this value between calls, but it is reset at the start of each call.
        Static LenStr As Single

        Try
            temp = QuoteString
            LenStr = Len(temp)

            Dim i As Integer

            ' The upper bound is taken once when the loop starts. After LenStr shrinks, it is the
            ' exit check at the end of the loop that stops it.
            For i = 1 To LenStr 'Goes until all quotes are removed
                If Mid(temp, i, 1) = Chr(34) Then
                    If i = 1 Then
                        temp = Right(temp, LenStr - 1)
                    ElseIf i = LenStr Then
                        temp = Left(temp, LenStr - 1)
                    Else
                        temp = Left(temp, i - 1) + Chr(148) + Right(temp, LenStr - i)
                    End If
                    ' Stepping back makes the next pass check the character that has just moved
                    ' into position i.
                    i = i - 1
                    LenStr = Len(temp)
                End If
                If i = LenStr Then Exit For 'This does not allow any quotes at the end
            Next

        Catch ex As Exception
            Throw ex
        End Try

        StripQuotes = temp

    End Function

    ''' <summary>
    ''' Reads and writes "Name",value lines. A read returns Boolean when DefaultVal is Boolean, and
    ''' text otherwise, which the caller converts. A missing name leaves DefaultVal and does not set
    ''' FileIO_Error_Var.
    ''' </summary>
    Public Sub LineIO(ByVal objStreamReader As StreamReader, ByVal objStreamWriter As StreamWriter, ByVal ReadOrWrite As String, ByVal VarName As String, ByRef VarVal As Object, ByRef DefaultVal As Object)
        'This sub is used to read or write lines from a text file.  You pass
        'this subroutine the file number, an indication to read or write,
        'the name of the variable you want to read/write, the variable that
        'you want the value loaded into, and a default value to supply in
        'the case that the variable name cannot be found in the text file.
        'This routine is useful once you setup the variable names according
        'to a function such as ucase(function_name), for easy conversion
        'between the public variable name and the associated read/write variable.

        If ReadOrWrite = RW_Read Then VarVal = DefaultVal

        Try
            Select Case ReadOrWrite

                Case RW_Read

                    ' StreamReader keeps already-read text in its buffer. Without discarding it,
                    ' ReadLine would carry on from the buffer after the seek instead of from the
                    ' file's start.
                    objStreamReader.DiscardBufferedData()
                    objStreamReader.BaseStream.Seek(0, SeekOrigin.Begin)

                    Dim TempName As String = ""
                    Dim sVarVal As String = ""
                    Do Until objStreamReader.EndOfStream

                        'llegim la informació que hi ha al fitxer
                        Dim tmp As String = objStreamReader.ReadLine
                        ' The line is split at its first comma only, so a value written as "a,b"
                        ' in quotes reads back as a,b.
                        Dim tmp1() As String = Split(tmp, ",", 2)
                        TempName = tmp1(0).Replace(ChrW(34), "")
                        If tmp1.Length > 1 Then
                            sVarVal = tmp1(1).Replace(ChrW(34), "")
                        End If

                        If UCase(VarName) = UCase(TempName) Then

                            ' The result type follows DefaultVal, not VarVal. A caller must pass a
                            ' Boolean default to get a Boolean back.
                            If TypeOf (DefaultVal) Is Boolean Then
                                ' The # marks come from files written with Write. After they are
                                ' stripped, CBool reads TRUE or FALSE in either letter case.
                                sVarVal = sVarVal.Replace("#", "")
                                VarVal = CBool(sVarVal)
                            Else

                                Dim Separator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                                ' If the decimal separator is neither a dot nor a comma, no case
                                ' matches and VarVal keeps DefaultVal.
                                Select Case Separator
                                    Case "."
                                        VarVal = sVarVal
                                    Case ","
                                        ' For example, "2.5" becomes "2,5", so a culture-aware
                                        ' conversion by the caller reads it as 2.5. Only a value
                                        ' that reads as a number is changed; other text, such as
                                        ' a file name, keeps its dots.
                                        If Double.TryParse(sVarVal, NumberStyles.Float, CultureInfo.InvariantCulture, Nothing) Then sVarVal = sVarVal.Replace(".", ",") 'canviar els punts per comes, per permetre fitxers escrits en anglès
                                        VarVal = sVarVal
                                End Select
                            End If

                            Exit Do
                        End If

                    Loop


                Case Else
                    'escriptura d'un valor

                    If TypeOf VarVal Is String Then
                        ' Nothing must be replaced here, before GetType is called below, because
                        ' GetType cannot be called on Nothing.
                        If VarVal = Nothing Then VarVal = " "
                    Else
                        If VarVal = Nothing Then VarVal = 0
                    End If

                    ' The name is always quoted and followed by a comma. The reader strips the
                    ' quotes and splits on that comma.
                    objStreamWriter.Write(ChrW(34) & VarName & ChrW(34) & ",")

                    If VarVal.GetType Is GetType(String) Then
                        ' si conté salts de línia o tabuladors, s'eliminen
                        If Not VarVal Is Nothing Then
                            ' The reader takes one line per record, so line breaks in the value
                            ' would cut the record short.
                            VarVal = VarVal.Replace(ChrW(13) & ChrW(10), String.Empty)
                            VarVal = VarVal.Replace(ChrW(10), String.Empty)
                            VarVal = VarVal.Replace(ChrW(9), String.Empty)
                            VarVal = VarVal.Replace(ChrW(13), String.Empty)
                            VarVal = VarVal.Replace(vbNewLine, String.Empty)
                        End If
                        ' Text is quoted, and the reader removes every quote from the field.
                        objStreamWriter.WriteLine(ChrW(34) + VarVal + ChrW(34))
                    Else
                        ' al guardar els numeros cal fer-ho fent servir punts en comptes de comas
                        Dim currentCultInfo As CultureInfo = CultureInfo.CurrentCulture
                        'canvio l'idioma actual per eliminar les comas de la representacio dels decimals d'un valor
                        Application.CurrentCulture = New CultureInfo("EN-US")
                        ' The value is formatted under en-US so that it uses a dot. Under a comma
                        ' culture, 2.5 would be written as 2,5, and the reader's split on commas
                        ' would give back 2.
                        objStreamWriter.WriteLine(VarVal)
                        ' The caller's culture is restored after the number is written.
                        Application.CurrentCulture = currentCultInfo
                    End If

            End Select
        Catch ex As Exception
            ' On any failure VarVal is reset to DefaultVal before rethrowing, so a failed read
            ' leaves the default.
            VarVal = DefaultVal
            Throw ex
        End Try

    End Sub

#End Region

End Module
