''' <summary>
''' Scans cleaned definition lines, from a given slot to the first Nothing, for those that define a
''' node with the caller's pattern. For each one it keeps the text, the node's name and the contents
''' of its "::= { ... }" braces. When the header and the braces sit on different lines, the
''' following lines (and if needed the line before) are joined first. Each accepted definition goes
''' through GatherFlds, which appends to BufObj and BufFld. AddObj and AddFld then place this
''' instance's entries after a caller's array, so several instances can build one list.
''' </summary>
Public Class Folder

    Private countBas As Integer = 0
    Private countBas1 As Integer = 0
    Private BufBas1(10000) As String

    Private countObj As Integer = 0
    Private BufObj(10000) As String

    Private countFld As Integer = 0
    Private BufFld(10000) As String

    Private M As System.Text.RegularExpressions.Match
    Private tmp1, tmp2, tmp3, tmp4, tmp5 As String
    ''' <summary>
    ''' This field is Shared, so every instance's GatherFlds uses the pattern of the most recently
    ''' constructed Folder.
    ''' </summary>
    Private Shared InStr As Object
    Private i1, i2 As Integer


    Public Sub New(ByVal BufBas() As String, ByVal InStr0 As String, ByVal RangeOfDat As Integer)

        InStr = InStr0
        countBas = RangeOfDat

        ' InStr acts as a regular expression in these patterns but as literal text in IndexOf
        ' below and in GatherFlds, so the two agree only while it holds no regex metacharacters.
        Dim p1 As New System.Text.RegularExpressions.Regex(InStr)
        Dim p2 As New System.Text.RegularExpressions.Regex(InStr + "[ ]+:[ ]*:[ ]*=")
        Dim p3 As New System.Text.RegularExpressions.Regex("[ ]*" + InStr + "[ ]+:[ ]*:[ ]*=[ ]+\{[ ]+[A-z,0-9]+[ ]+[0-9]+[ ]+\}")
        ' p4 accepts a whole definition on one line, e.g. "foo OBJECT-TYPE ::= { bar 3 }".
        Dim p4 As New System.Text.RegularExpressions.Regex("[ ]*[A-z,0-9]+[ ]+" + InStr + "[ ]+:[ ]*:[ ]*=[ ]+\{[ ]*[A-z,0-9,\-]+[ ]+[0-9]+[ ]*\}")
        ' p5 matches an assignment standing alone, such as "::= { bar 3 }", with at least one
        ' space inside each brace.
        Dim p5 As New System.Text.RegularExpressions.Regex("[ ]*:[ ]*:[ ]*=[ ]+\{[ ]+[A-z,0-9]+[ ]+[0-9]+[ ]+\}")
        Dim p6 As New System.Text.RegularExpressions.Regex("[ ]*[A-z,0-9]+[ ]*NOTIFICATION-GROUP[ ]*")

        Dim i1, i2, lineLen As Integer
        Dim tmp3, tmp4 As String

        While BufBas(countBas) IsNot Nothing


            tmp1 = BufBas(countBas)

            ' A line containing a quote never starts a definition, even if the pattern matches it.
            If p1.IsMatch(tmp1) And tmp1.IndexOf(Chr(34)) = -1 Then
                If p6.IsMatch(tmp1) Then
                    ' For a NOTIFICATION-GROUP header, the first later line matching p5 supplies
                    ' the braces. Only the header goes to BufBas1, while the joined text goes to
                    ' GatherFlds. If no later line matches, nothing is recorded. Only one slot is
                    ' advanced either way.
                    i2 = 1
                    While BufBas(countBas + i2) IsNot Nothing

                        Dim NextLine As String = BufBas(countBas + i2) 'Строка следующая за новой строкой

                        If p5.IsMatch(NextLine) Then
                            BufBas1(countBas1) = tmp1
                            GatherFlds(tmp1 + NextLine)
                            countBas1 += 1
                            Exit While
                        End If
                        i2 += 1
                    End While
                    countBas += 1
                    Continue While
                End If

                If p4.IsMatch(tmp1) Then

                    ' Definitions starting with SYNTAX, iso, org, dod or internet match but are
                    ' never recorded.
                    If (tmp1.StartsWith("SYNTAX ") Or tmp1.StartsWith("iso ") Or tmp1.StartsWith("org ") _
                              Or tmp1.StartsWith("dod ") Or tmp1.StartsWith("internet ")) = False Then

                        BufBas1(countBas1) = tmp1
                        GatherFlds(tmp1)
                        countBas1 += 1
                    End If
                Else

                    ' Following lines are joined with single spaces until the text holds "}", a
                    ' line ends with a listed keyword (OBJECT-TYPE counts only from the second
                    ' following line), or the data ends. The outer loop still advances one slot,
                    ' so joined lines are visited again.
                    i1 = 1
                    While tmp1.IndexOf("}") < 0 And BufBas(countBas + i1) IsNot Nothing
                        tmp2 = BufBas(countBas + i1)

                        If tmp2.EndsWith("OBJECT-GROUP") Or tmp2.EndsWith("MODULE-COMPLIANCE") _
                           Or tmp2.EndsWith("NOTIFICATION-TYPE") Or tmp2.EndsWith("MODULE-IDENTITY") _
                           Or tmp2.EndsWith("OBJECT-IDENTITY") Or tmp2.EndsWith("OBJECT IDENTIFIER") _
                           Or tmp2.EndsWith("NOTIFICATION-GROUP") Or (tmp2.EndsWith("OBJECT-TYPE") And i1 > 1) = True Then
                            Exit While
                        Else
                            tmp1 = tmp1 + " " + tmp2
                        End If

                        i1 += 1
                        If BufBas(countBas + i1) Is Nothing Then
                            Exit While
                        End If
                    End While

                    ' Drops everything between the pattern and "::=": "foo OBJECT-TYPE SYNTAX
                    ' Integer32 ::= { bar 3 }" becomes "foo OBJECT-TYPE ::= { bar 3 }".
                    i1 = tmp1.IndexOf(InStr)
                    i2 = tmp1.IndexOf("::=")
                    lineLen = tmp1.Length

                    If i1 <> -1 And i2 <> -1 Then
                        tmp3 = tmp1.Substring(0, i1)
                        tmp4 = tmp1.Substring(i2, lineLen - i2)
                        tmp1 = tmp3 + InStr + " " + tmp4

                    End If

                    If p4.IsMatch(tmp1) Then
                        If (tmp1.StartsWith("SYNTAX ") Or tmp1.StartsWith("iso ") Or tmp1.StartsWith("org ") _
                                  Or tmp1.StartsWith("dod ") Or tmp1.StartsWith("internet ")) = False Then
                            BufBas1(countBas1) = tmp1
                            GatherFlds(tmp1)
                            countBas1 += 1
                        End If
                    Else

                        ' The name may sit on the previous line, so that line is put in front and
                        ' p4 is tried once more; if that fails, nothing is recorded.
                        tmp1 = BufBas(countBas - 1) + " " + tmp1

                        If p4.IsMatch(tmp1) Then
                            If (tmp1.StartsWith("SYNTAX ") Or tmp1.StartsWith("iso ") Or tmp1.StartsWith("org ") _
                                      Or tmp1.StartsWith("dod ") Or tmp1.StartsWith("internet ")) = False Then
                                BufBas1(countBas1) = tmp1
                                GatherFlds(tmp1)
                                countBas1 += 1
                            End If
                        End If
                    End If
                End If
            End If
            countBas += 1
        End While

        countBas = 0

    End Sub

    ''' <summary>
    ''' exp must contain InStr as literal text, and the name is everything before its first
    ''' occurrence. For "foo OBJECT-TYPE ::= { bar 3 }", BufObj gets "foo", "..", four "", "bar 3",
    ''' "" and BufFld gets "foo", "bar 3", "". Without "}", only the first six BufObj slots and the
    ''' name in BufFld are written.
    ''' </summary>
    Private Sub GatherFlds(ByVal exp As String)

        Dim l1, l2, i As Integer

        i = exp.IndexOf(InStr)

        BufObj(countObj) = exp.Substring(0, i).Trim()
        BufFld(countFld) = BufObj(countObj)
        countObj += 1
        countFld += 1

        BufObj(countObj) = ".."
        countObj += 1

        BufObj(countObj) = ""
        countObj += 1
        BufObj(countObj) = ""
        countObj += 1
        BufObj(countObj) = ""
        countObj += 1
        BufObj(countObj) = ""
        countObj += 1

        l1 = exp.IndexOf("{") + 1
        l2 = exp.IndexOf("}")

        If l2 > -1 Then

            exp = exp.Substring(l1, l2 - l1).Trim()

            BufObj(countObj) = exp
            BufFld(countFld) = exp
            countObj += 1
            countFld += 1

            BufFld(countFld) = ""
            countFld += 1

            BufObj(countObj) = ""
            countObj += 1

        End If
    End Sub


    Public ReadOnly Property RetTxt() As String()
        Get
            Return BufBas1
        End Get
    End Property

    ''' <summary>
    ''' Both arrays are cut at their first Nothing because CopyTo copies whole arrays, and this
    ''' instance's entries must start right after the caller's last one. The field BufObj is
    ''' replaced by its trimmed copy, which keeps one Nothing slot so it can be read again. The
    ''' result has 50001 slots, and a longer total makes CopyTo throw.
    ''' </summary>
    Public ReadOnly Property AddObj(ByVal BufObj0() As String) As String()
        Get

            Dim i, j As Integer

            i = 0
            ' BufObj0 must hold a Nothing slot, or this count runs past its end.
            While BufObj0(i) IsNot Nothing
                i += 1
            End While
            Array.Resize(BufObj0, i)

            j = 0
            While BufObj(j) IsNot Nothing
                j += 1
            End While
            Array.Resize(BufObj, j + 1)


            ' Example: 16 filled caller slots and 8 here give entries in slots 0 to 23, with
            ' Nothing from 24.
            Dim BufObj1(50000) As String
            BufObj0.CopyTo(BufObj1, 0)
            BufObj.CopyTo(BufObj1, i)
            Return BufObj1

        End Get

    End Property

    ''' <summary>
    ''' Works like AddObj for the BufFld lists, but the result has only 10001 slots, so both filled
    ''' parts together must total at most 10000.
    ''' </summary>
    Public ReadOnly Property AddFld(ByVal BufFld0() As String) As String()
        Get

            Dim i, j As Integer

            i = 0
            While BufFld0(i) IsNot Nothing
                i = i + 1
            End While
            Array.Resize(BufFld0, i)

            j = 0
            While BufFld(j) IsNot Nothing
                j = j + 1
            End While
            Array.Resize(BufFld, j + 1)


            Dim BufObj1(10000) As String
            BufFld0.CopyTo(BufObj1, 0)
            BufFld.CopyTo(BufObj1, i)
            Return BufObj1

        End Get

    End Property
End Class
