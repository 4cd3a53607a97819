' Parses definitions introduced by a given keyword (NOTIFICATION-TYPE from the loader) out of a
' line array into eight-slot records, and collects the names each one binds through its OBJECTS
' clause. The constructor walks the lines from the given start index and asks Metod.TestIfObject
' whether a definition starts at the current line. If one does, GatherItems consumes it and moves
' the shared index countBas past the lines it read. GetTrapItems turns the records into pairs of
' bound item and trap name. AddObj and AddFld append the records and folder triples to the
' caller's arrays; AddObj cuts BufObj, so GetTrapItems must run first.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Text.RegularExpressions

''' <summary>
''' Each definition adds eight consecutive BufObj slots: name, bound-items list, units, access,
''' status, description, "parent number", and a "7  OID" placeholder that the loader later replaces
''' with the computed path.
''' </summary>
Public Class ItemTrap
    'BufBas - iz kojeg uzimamo zapis
    'InStr - sto trazimo
    'Po zavrsetku dobivanja zapisa BufBas se uvecava do dimj
    '     a RangeOfDat vraca gdje je stao u ispitivanju BufBas

    ''''promjenljive'''''
    Private Shared InStr

    ''' <summary>
    ''' Index of the line being examined in BufBas. The constructor and every clause search advance
    ''' it, so it points past whatever has been consumed.
    ''' </summary>
    Private countBas As Integer = 0
    Private BufBas(10000) As String

    ''' <summary>
    ''' Header line of each definition found, in order; RetTxt returns them.
    ''' </summary>
    Private countBas1 As Integer = 0
    Private BufBas1(10000) As String

    ''' <summary>
    ''' Next free slot in BufObj, advanced eight times per definition.
    ''' </summary>
    Private countObj As Integer = 0
    Private BufObj(10000) As String

    ''' <summary>
    ''' BufFld holds folder triples of name, "parent number" and a third slot for the path.
    ''' </summary>
    Private countFld As Integer = 0
    Private BufFld(10000) As String

    ''' <summary>
    ''' Current line, shared with GatherItems. The constructor leaves the header here, and each
    ''' clause search leaves the line where it stopped, which the next search tests before reading
    ''' on.
    ''' </summary>
    Private tmp1 As String
    Private tmp2 As String

    Public Sub New(ByVal BufBas0() As String, ByVal InStr0 As String, ByVal RangeOfDat As Integer)
        InStr = InStr0
        BufBas = BufBas0
        countBas = RangeOfDat

        ' The first Nothing slot ends the filled part of the lines. When no definition starts at a
        ' line, the index moves one line on.
        While BufBas(countBas) IsNot Nothing
            tmp1 = BufBas(countBas)
            If Metod.TestIfObject(BufBas, InStr, countBas) = True Then
                GatherItems()
            Else
                countBas += 1
            End If
        End While
    End Sub

    Private Sub GatherItems()
        Dim pomo As Integer = 0
        Dim posuv As Boolean = True
        Dim isFld As Boolean = False
        Dim nazivOb As String

        ' Example: "linkDown NOTIFICATION-TYPE" loses " NOTIFICATION-TYPE" and becomes "linkDown".
        nazivOb = tmp1.Replace(" " + InStr, "").Trim
        BufObj(countObj) = nazivOb
        BufBas1(countBas1) = tmp1

        countObj += 1
        countBas1 += 1

        ' Names ending in Entry or Table also become folders, so other records can name them as
        ' parent.
        If nazivOb.EndsWith("Entry") Or nazivOb.EndsWith("Table") Then
            isFld = True

            BufFld(countFld) = nazivOb
            countFld += 1
        End If

        '''''OBJECTS TRAP LISTA'''''
        posuv = True
        ' pomo keeps the start, so a missing clause consumes no lines. The search gives up at the
        ' first line holding "::=", the end of this definition.
        pomo = countBas

        While tmp1.TrimStart.StartsWith("OBJECTS") = False
            tmp1 = BufBas(countBas)
            countBas += 1

            If tmp1.IndexOf("::=") >= 0 Then
                posuv = False
                Exit While
            End If
        End While

        '''popunjava object BufObj
        If posuv = True Then
            ' Lines are appended until one ends with "}". For example, "OBJECTS { ifIndex,"
            ' followed by "ifAdminStatus }" gives "BOUNDED TRAP ITEMS:{ ifIndex, ifAdminStatus }".
            BufObj(countObj) = tmp1.Replace("OBJECTS {", "BOUNDED TRAP ITEMS:{")

            While tmp1.TrimEnd.EndsWith("}") = False
                tmp1 = BufBas(countBas)
                countBas += 1
                BufObj(countObj) += " " + tmp1.TrimStart
            End While
        Else
            ' GetTrapItems binds no item to a trap carrying this marker.
            BufObj(countObj) = "SIMPLE TRAP ITEM"
            countBas = pomo
        End If

        countObj += 1

        '''''units'''''
        posuv = True
        pomo = countBas

        While tmp1.TrimStart.StartsWith("UNITS") = False
            tmp1 = BufBas(countBas)
            countBas += 1

            If tmp1.IndexOf("::=") >= 0 Then
                posuv = False
                Exit While
            End If
        End While

        '''popunjava object BufObj
        If posuv = True Then
            BufObj(countObj) = tmp1
        Else
            ' Without a UNITS clause, the slot still reads as a UNITS line with an empty quoted
            ' value.
            BufObj(countObj) = "    UNITS      """""
            countBas = pomo
        End If

        countObj += 1

        '''''access'''''
        posuv = True
        pomo = countBas

        While (tmp1.TrimStart.StartsWith("ACCESS") = False And tmp1.TrimStart.StartsWith("MAX-ACCESS") = False)
            tmp1 = BufBas(countBas)
            countBas += 1

            If tmp1.IndexOf("::=") >= 0 Then
                posuv = False
                Exit While
            End If
        End While

        '''popunjava object BufObj
        If posuv = True Then
            BufObj(countObj) = tmp1
        Else
            BufObj(countObj) = ""
            countBas = pomo
        End If

        countObj += 1

        '''''status'''''
        posuv = True
        pomo = countBas

        While tmp1.TrimStart.StartsWith("STATUS") = False
            tmp1 = BufBas(countBas)
            countBas += 1

            If tmp1.IndexOf("::=") >= 0 Then
                posuv = False
                Exit While
            End If
        End While

        '''popunjava object BufObj
        If posuv = True Then
            BufObj(countObj) = tmp1
        Else
            BufObj(countObj) = ""
            countBas = pomo
        End If

        countObj += 1

        '''''description'''''
        posuv = True
        pomo = countBas

        While tmp1.TrimStart.StartsWith("DESCRIPTION") = False
            tmp1 = BufBas(countBas)
            countBas += 1

            If tmp1.IndexOf("::=") >= 0 Then
                posuv = False
                Exit While
            End If
        End While

        '''popunjava object BufObj
        If posuv = True Then
            BufObj(countObj) = tmp1.TrimStart

            While tmp1.TrimEnd.EndsWith("""") = False
                tmp1 = BufBas(countBas)
                countBas += 1
                BufObj(countObj) += " " + tmp1.TrimStart
            End While

            ' Drops 12 characters, "DESCRIPTION" and the one after it, so DESCRIPTION "Link down"
            ' becomes "Link down" with its quotes.
            BufObj(countObj) = BufObj(countObj).Substring(12, BufObj(countObj).Length - 12)
        Else
            BufObj(countObj) = ""
            countBas = pomo
        End If

        countObj += 1

        '''''parent_OID'''''
        posuv = True
        pomo = countBas

        Dim brojac As Integer = 0
        tmp1 = BufBas(countBas)

        ' Reads until the "::= {" line. Meeting the keyword again after the first line means the
        ' next definition has begun, and a Nothing slot means the lines ran out; both leave the
        ' parent slot empty.
        While tmp1.IndexOf("::= {") < 0
            tmp1 = BufBas(countBas)
            If tmp1.IndexOf(InStr) >= 0 And brojac > 0 Then
                posuv = False
                Exit While
            End If

            brojac += 1
            countBas += 1

            If BufBas(countBas) Is Nothing Then
                posuv = False
                Exit While
            End If
        End While

        If posuv = True Then
            ' "::= { snmpTraps 3 }" becomes "snmpTraps 3", which the loader splits at the first
            ' space into parent name and last OID number.
            nazivOb = tmp1.Replace("::= {", "").Replace("}", "").Trim
            BufObj(countObj) = nazivOb

            '^^^ ako se radi o entry, object je parent i naziv polja
            If isFld = True Then
                ' Completes the folder triple. The "" third slot gets the path later, and being ""
                ' rather than Nothing, it does not end scans of BufFld.
                BufFld(countFld) = nazivOb
                countFld += 1
                BufFld(countFld) = ""
                countFld += 1
            End If
        Else
            BufObj(countObj) = ""
            countBas = pomo
        End If

        countObj += 1

        '''ostavljeno da se vidi koji object != 1'''

        BufObj(countObj) = "7  OID"
        countObj += 1
    End Sub

    ReadOnly Property RetTxt() As String()
        Get
            Return BufBas1
        End Get
    End Property

    ''' <summary>
    ''' Appends the pairs after the last filled row of BufTrp0, which is changed in place and also
    ''' returned.
    ''' </summary>
    Default ReadOnly Property GetTrapItems(ByVal BufTrp0(,) As String) As String(,)
        Get
            Dim BufTrp(5000, 1) As String

            Dim i As Integer = 0
            Dim j As Integer
            Dim pomo As Integer = 0
            Dim BufTmp() As String
            Dim k As Integer
            Dim txt As String

            k = 1
            ' Bound-items slots sit at 1, 9, 17, and so on, so BufObj(k - 1) is the trap name.
            While BufObj(k) IsNot Nothing
                txt = BufObj(k)
                ' With every space removed, "BOUNDED TRAP ITEMS:{ ifIndex, ifAdminStatus }"
                ' becomes "ifIndex,ifAdminStatus" and splits into two names.
                txt = txt.Replace("BOUNDED TRAP ITEMS:{", "").Replace("}", "").Replace(" ", "")

                ' A trap with no OBJECTS clause binds no item.
                If BufObj(k) = "SIMPLE TRAP ITEM" Then BufTmp = New String() {} Else BufTmp = Regex.Split(txt, ",")

                For j = 0 To BufTmp.Length() - 1
                    BufTrp(pomo + j, 0) = BufTmp(j)
                    BufTrp(pomo + j, 1) = BufObj(k - 1)
                Next
                ' After the loop, j equals the number of names (0 for a simple trap), so pomo is
                ' the next free row.
                pomo = pomo + j
                k += 8
            End While

            i = 0
            While BufTrp0(i, 0) IsNot Nothing
                i += 1
            End While

            Dim var As Integer = 0
            While BufTrp(var, 0) IsNot Nothing
                BufTrp0(i, 0) = BufTrp(var, 0)
                BufTrp0(i, 1) = BufTrp(var, 1)
                var += 1
                i += 1
            End While

            Return BufTrp0
        End Get
    End Property

    ''' <summary>
    ''' Returns the filled entries of BufObj0 then of BufObj in a new 50001-slot array. The field
    ''' BufObj is trimmed to its filled part and one Nothing slot, too short for GetTrapItems's
    ''' steps of 8, so call GetTrapItems first.
    ''' </summary>
    ReadOnly Property AddObj(ByVal BufObj0() As String) As String()
        Get
            Dim j As Integer = 0

            While BufObj0(j) IsNot Nothing
                j += 1
            End While
            ReDim Preserve BufObj0(j - 1)

            Dim i As Integer = 0
            While BufObj(i) IsNot Nothing
                i += 1
            End While
            ReDim Preserve BufObj(i)

            Dim Buf(50000) As String
            BufObj0.CopyTo(Buf, 0)
            ' Copying starts right after the caller's filled entries. CopyTo throws if the two
            ' parts together exceed 50001 slots.
            BufObj.CopyTo(Buf, j)

            Return Buf
        End Get
    End Property

    ''' <summary>
    ''' Works like AddObj, but for folder triples in a 10001-slot array.
    ''' </summary>
    ReadOnly Property AddFld(ByVal BufFld0() As String) As String()
        Get
            Dim j As Integer = 0

            While BufFld0(j) IsNot Nothing
                j += 1
            End While
            ReDim Preserve BufFld0(j - 1)

            Dim i As Integer = 0
            While BufFld(i) IsNot Nothing
                i += 1
            End While
            ReDim Preserve BufFld(i)

            Dim Buf(10000) As String
            BufFld0.CopyTo(Buf, 0)
            BufFld.CopyTo(Buf, j)

            Return Buf
        End Get
    End Property

End Class
