''' <summary>
''' Loads a comma-separated file into a row table, then turns each row into an eight-slot record in
''' one flat array, led by a fixed "FictiveItem" record. Ret returns that array, ended by the first
''' Nothing. The constructor runs ParseCsv before MoveToObj because MoveToObj reads the table that
''' ParseCsv fills.
''' </summary>
Public Class csv

    ''' <summary>
    ''' Columns used here: 0 is the name, 2 and 3 are the OID parts, 4 is the access code, 5 is the
    ''' type code and 7 is the description.
    ''' </summary>
    Private BufBas(10000, 7) As String
    Private BufObj(50000) As String
    Private MibPath As String

    Public Sub New(ByVal MibPath0 As String)
        Me.MibPath = MibPath0
        ParseCsv()
        MoveToObj()
    End Sub

    Private Sub MoveToObj()
        Dim j, l As Integer
        Dim cOid, Index As Integer

        cOid = 0
        Index = 0
        l = 0
        ' Stops at the first row without a name. An empty file leaves BufObj all Nothing, without
        ' even the fixed record.
        While BufBas(Index, cOid + 0) IsNot Nothing

            ' Before row 0 only, the fixed record takes slots 0 to 7, so row n starts at slot
            ' 8(n+1).
            If Index = 0 Then
                BufObj(j + 0) = "FictiveItem" 'Можно назвать в RegExTestWin.. 1.– Название объекта
                BufObj(j + 1) = "syntax" '2.– SYNTAX 
                BufObj(j + 2) = "" '3.– DEFVAL 
                BufObj(j + 3) = "1" '4.– Тип метки доступа (READ-WRITE,READ-ONLY,TEXTUAL-CONVENTION  ........)
                BufObj(j + 4) = "" '5.– Key
                BufObj(j + 5) = "Description" '6.7.– Описание.
                BufObj(j + 6) = "" '8.– eq-2 ( константа )
                BufObj(j + 7) = "_1_1" '9.– oid
                j += 8
            End If

            BufObj(j + 0) = BufBas(Index, cOid + 0) '1.– Название объекта
            BufObj(j + 1) = Retype(BufBas(Index, cOid + 5)) '2.– SYNTAX 
            BufObj(j + 2) = "" '3.– DEFVAL 
            ' Column 4 must convert with CDbl; 0 gives READ-WRITE and any other number gives
            ' READ-ONLY.
            If CDbl(BufBas(Index, cOid + 4)) = 0 Then
                BufObj(j + 3) = "READ-WRITE" '4.– Тип метки доступа (READ-WRITE,READ-ONLY,TEXTUAL-CONVENTION  ........)
            Else
                BufObj(j + 3) = "READ-ONLY" '4.– Тип метки доступа (READ-WRITE,READ-ONLY,TEXTUAL-CONVENTION  ........)
            End If
            BufObj(j + 4) = "" '5.– Key
            BufObj(j + 5) = BufBas(Index, cOid + 7) '6.7.– Описание.
            BufObj(j + 6) = "" '8.– eq-2 ( константа )

            ' Columns 2 and 3 join with a dot, every ".0" is removed and dots become underscores:
            ' "1.0" and "7" give "1.0.7", then "1.7", then "1_7".
            BufObj(j + 7) = (BufBas(Index, cOid + 2) & "." & BufBas(Index, cOid + 3)).Replace(".0", "").Replace(".", "_") '9.– oid
            j += 8
            Index += 1
        End While

    End Sub

    ''' <summary>
    ''' Numeric type codes map to names, e.g. "9" gives COUNTER32; a code not listed, such as "3",
    ''' gives OCTETSTRING.
    ''' </summary>
    Private Function Retype(ByVal i As String) As String
        Dim Temp As String = i

        Select Case Temp
            Case 1
                Return "INTEGER32"
            Case 2
                Return "UNSIGNED32"
            Case 4
                Return "OCTETSTRING"
            Case 6
                Return "OBJECTIDENTIFIER"
            Case 8
                Return "IPADDRESS"
            Case 9
                Return "COUNTER32"
            Case 10
                Return "GAUGE32"
            Case 11
                Return "TIMETICKS"
            Case 13
                Return "OCTETSTRING"

            Case "BITS"
                Return "BITS"
            Case "INTEGER32"
                Return "INTEGER32"
            Case "UNSIGNED32"
                Return "UNSIGNED32"
            Case "OCTETSTRING"
                Return "OCTETSTRING"
            Case "OBJECTIDENTIFIER"
                Return "OBJECTIDENTIFIER"
            Case "IPADDRESS"
                Return "IPADDRESS"
            Case "COUNTER32"
                Return "COUNTER32"
            Case "GAUGE32"
                Return "GAUGE32"
            Case "TIMETICKS"
                Return "TIMETICKS"
            Case Else
                Return "OCTETSTRING"
        End Select
    End Function


    Private Sub ParseCsv()

        Dim i, j, n, Row As Integer
        Dim Sub1, InpStr As String

        i = 0
        Row = 0
        j = 0

        Using sr As IO.StreamReader = IO.File.OpenText(MibPath)

            Do While sr.EndOfStream = False
                InpStr = sr.ReadLine()

                ' Lines starting with "##", and empty lines, are skipped and take no row.
                If InpStr.StartsWith("##") Or InpStr = "" Then
                    Continue Do
                End If

                ' The first seven commas split off columns 0 to 6, and the rest, commas included,
                ' becomes column 7. A line with fewer than seven commas makes Substring throw.
                While i <= 6

                    n = InpStr.IndexOf(",")
                    j = InpStr.Length
                    Sub1 = InpStr.Substring(0, n)

                    BufBas(Row, i) = Sub1
                    InpStr = InpStr.Substring(n + 1, j - (n + 1))

                    i += 1
                End While
                BufBas(Row, i) = InpStr
                ' Resetting i makes the next line fill from column 0 again.
                i = 0

                Row += 1
            Loop

            sr.Close()
        End Using
    End Sub

    Public ReadOnly Property Ret() As String()
        Get
            Return BufObj
        End Get
    End Property
End Class
