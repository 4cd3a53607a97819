Option Strict On
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System.Text.RegularExpressions


Public Class Metod

    ''' <summary>
    ''' True when line countBas0, alone or joined with following lines, reduces to "name InStr ::= {
    ''' parent number }". InStr is used as a regular expression pattern. A matching line starting
    ''' with "SYNTAX " moves the scan to the next line; reaching the end returns False, the Boolean
    ''' default.
    ''' </summary>
    Shared Function TestIfObject(ByVal BufBas() As String, ByVal InStr As String, ByVal countBas0 As Integer) As Boolean
        Dim i As Integer = countBas0
        Dim PerlOne As New System.Text.RegularExpressions.Regex(InStr)
        Dim PerlTwo As New System.Text.RegularExpressions.Regex("[ ]*[A-z,0-9]+[ ]+" & InStr & "[ ]+:[ ]*:[ ]*=[ ]+\{[ ]*[A-z,0-9,\-]+[ ]+[0-9]+[ ]*\}")

        '''''nista od perla ne koristim nadam se dok sam radio dosta sto je efikasnije
        '''''sto rade sa regularnim izrazima od mojih tipkanja zbunjujucih regularnih 
        '''''izraza ali mislim da neki od uvjeta mogu umnogom pojednostaviti 

        '''''nisam bas najbolje razumio kako rade regularni izrazi na mjestima 
        '''''gdje sam stavljao i testirao 10 ima i po brojeva.... pa mislim da
        '''''su neki uvjeti umnogom suvisni pa i nestimuju posao i treba ih skratit
        '''''iskreno rechi rijesio sam probleme koji su padali kroz ta cudna testiranja
        Dim t As String

        While BufBas(i) IsNot Nothing
            t = BufBas(i)
            ' A double quote rejects the line, so keywords inside quoted text do not count.
            If PerlOne.IsMatch(t) = True And t.IndexOf(""""c) = -1 Then
                If PerlTwo.IsMatch(t) = True Then

                    'OVDJE SAM ZASTO KONTROLIRO ALI NEMAM POJMA ZAŠTO!!
                    If t.StartsWith("SYNTAX ") = False Then
                        Return (True)
                    End If
                Else

                    Dim tmp As String
                    Dim b As Integer

                    b = 1
                    ' Joining stops early at a line ending with another definition keyword.
                    ' OBJECT-TYPE counts only from the second following line.
                    While t.IndexOf("::=") < 0 And BufBas(i + b) IsNot Nothing
                        tmp = BufBas(i + b)

                        If tmp.EndsWith("OBJECT-GROUP") Or tmp.EndsWith("MODULE-COMPLIANCE") Or _
                           tmp.EndsWith("NOTIFICATION-TYPE") Or tmp.EndsWith("MODULE-IDENTITY") Or _
                           tmp.EndsWith("OBJECT-IDENTITY") Or tmp.EndsWith("OBJECT IDENTIFIER") Or _
                           tmp.EndsWith("NOTIFICATION-GROUP") Or (tmp.EndsWith("OBJECT-TYPE") And b > 1) Then
                            Exit While
                        End If

                        t = t & " " & tmp
                        b += 1
                        If BufBas(i + b) Is Nothing Then
                            Exit While
                        End If
                    End While

                    Dim Cut1, Cut2, Cut3 As Integer
                    Dim delimiterOne, delimiterTwo As String

                    ' Drops the clauses between InStr and "::=", e.g. "ifIndex OBJECT-TYPE SYNTAX
                    ' Integer32 ... ::= { ifEntry 1 }" becomes "ifIndex OBJECT-TYPE ::= { ifEntry
                    ' 1 }".
                    Cut1 = t.IndexOf(InStr)
                    Cut2 = t.IndexOf("::=")
                    Cut3 = t.Length

                    If Cut1 <> -1 And Cut2 <> -1 Then
                        delimiterOne = t.Substring(0, Cut1)
                        delimiterTwo = t.Substring(Cut2, Cut3 - Cut2)

                        t = delimiterOne & InStr & " " & delimiterTwo
                    End If

                    If t.IndexOf(";") > -1 Then
                        Return False
                    End If
                    If PerlTwo.IsMatch(t) = True Then
                        If t.StartsWith("SYNTAX ") = False Then
                            Return True
                        End If
                    Else
                        'U slucajevima kada u prethodnim linijama pise nepotpuna linija sa default ispravim
                        t = BufBas(i - 1) & " " & t
                        ' Covers a name on the line before, e.g. "ifIndex" then "OBJECT-TYPE ::= {
                        ' ifEntry 1 }".
                        If PerlTwo.IsMatch(t) = True Then
                            If t.StartsWith("SYNTAX ") = False Then
                                Return True
                            End If
                        Else
                            Return False
                        End If
                    End If
                End If
            Else
                Return False
            End If

            i = (i + 1)
        End While

    End Function

    ''' <summary>
    ''' ReDim Preserve rebinds only the ByVal parameters, so the callers' arrays stay unchanged.
    ''' More than 10001 entries in total makes CopyTo throw.
    ''' </summary>
    Shared Function AddObj(ByVal BufObj0() As String, ByVal BufObj() As String) As String()
        Dim j As Integer = 0
        While BufObj0(j) IsNot Nothing
            j += 1
        End While
        ReDim Preserve BufObj0(j - 1)

        Dim i As Integer = 0
        While BufObj(i) IsNot Nothing
            i += 1
        End While
        ReDim Preserve BufObj(i - 1)

        ''''''''''''''''''za svaki objekat, mora za svaki 8, zatvor za indeksiranje
        Dim Buf(10000) As String
        BufObj0.CopyTo(Buf, 0)
        BufObj.CopyTo(Buf, j)
        ''''''''''''''''''''''''

        Return (Buf)
    End Function

    Shared Function LenActivObj(ByVal BufObj0() As String) As Integer
        Dim count As Integer

        count = 0
        While BufObj0(count) IsNot Nothing
            count += 1
        End While

        Return (count)
    End Function


End Class
