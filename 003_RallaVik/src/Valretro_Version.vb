''' <summary>
''' Holds version numbers in one shared clsVersion instance, Ver, and formats them for display.
''' SetVer fills the four components and a date, which VerNum, VerString, VerStringFull,
''' VerNum_String and SoftwareTitle then read. ReadVer is stored separately through SetReadVer and
''' is not used by the formatting methods.
''' </summary>
Public Module Valretro_Version
    Public Ver As New clsVersion
    Public Class clsVersion
        Public Property Ver1() As Integer
        Public Property Ver2() As Integer
        Public Property Ver3() As Integer
        Public Property Ver4() As Integer
        Public Property VerDate() As Date
        Public Property ReadVer() As Integer
        Public Sub SetVer(ByVal _Ver1 As Integer,
                          ByVal _Ver2 As Integer,
                          ByVal _Ver3 As Integer,
                          ByVal _Ver4 As Integer,
                          ByVal _VerDate As Date)
            Ver1 = _Ver1
            Ver2 = _Ver2
            Ver3 = _Ver3
            Ver4 = _Ver4
            VerDate = _VerDate
        End Sub
        Public Sub SetReadVer(ByVal _ReadVer As Integer)
            ReadVer = _ReadVer
        End Sub
        Public Function VerString() As String
            Return VerNum.ToString
        End Function
        Public Function VerStringFull() As String
            Try
                VerStringFull = "v" & LTrim(Str(Ver1)) & "." & LTrim(Str(Ver2)) & "." & LTrim(Str(Ver3)) & "." & LTrim(Str(Ver4))
                Return VerStringFull
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function VerNum() As Integer
            Try
                ' Weights the components as decimal digits, so 2,1,3,4 gives 2134. The result
                ' stays distinct per version only while Ver2 to Ver4 lie in 0–9.
                VerNum = Ver1 * 1000 + Ver2 * 100 + Ver3 * 10 + Ver4
                Return VerNum
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function VerNum_String() As String
            Return (Ver1.ToString & "." & Ver2.ToString & "." & Ver3.ToString & "." & Ver4.ToString)
        End Function
        ''' <summary>
        ''' String for Title of Software
        ''' </summary>
        Public Function SoftwareTitle(ByVal Title As String, ByVal Demo As Boolean) As String
            Try
                Dim Preface As String = ""
                If Demo = True Then
                    Preface = "**DEMO** "
                Else
                    Preface = ""
                End If
                ' Uses the packed VerNum rather than the dotted form, giving for example "**DEMO**
                ' Tool v2134".
                Return Preface & Title & " v" & VerString()
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class
End Module
