' Loads SNMP MIB modules, or a CSV export, into one flat array of eight-slot records and serves
' them through a COM-visible cursor. LoadMib seeds the iso, org, dod and internet folders, then
' reads the given module and each imported one through ReadMib. ReadMib merges the parser classes'
' output into BufObj (records) and BufFld (folder triples of name, "parent number" and OID path).
' LoadMib then computes folder paths, then item OIDs from those paths, attaches trap names to
' bound items, and sorts the records. The properties read the record at posuv and Next moves it by
' 8, so a load must come before any property.
Imports VB = Microsoft.VisualBasic

''' <summary>
''' ComClass publishes the public members to COM under the three identifiers below, by which COM
''' clients find the class.
''' </summary>
<ComClass(load.ClassId, load.InterfaceId, load.EventsId)> _
Public Class load

#Region "COM GUIDs"
    Public Const ClassId As String = "f3bc71b0-e211-437f-8f9e-85adf437ae9e"
    Public Const InterfaceId As String = "9d8e80e1-57bc-44a7-bfa2-2b7daa4f0450"
    Public Const EventsId As String = "69a16e5e-ad4e-4faf-a2d6-f2a7b9f80e42"
#End Region

    ''' <summary>
    ''' Scratch value shared by the two OID methods: the text before the first space of a "parent
    ''' number" entry.
    ''' </summary>
    Private parentName As String = ""

    ''' <summary>
    ''' These counters are used only by PutConstFolder. ReadMib appends through the parser classes
    ''' instead, which find the end at the first Nothing.
    ''' </summary>
    Private countObj As Integer = 0
    Private countImp As Integer = 0
    Private countBas As Integer = 0
    Private countMan As Integer = 0
    Private countFld As Integer = 0
    Private RangeOfDat As Integer = 0

    Private BufTxt(10000) As String

    ''' <summary>
    ''' Eight slots per record: name, syntax (bound items for traps), units, access, status,
    ''' description, parent, OID.
    ''' </summary>
    Private BufObj(50000) As String
    Private BufBas(10000) As String
    Private BufBasImp(10000) As String
    Private BufExt(10000) As String
    Private BufFld(10000) As String
    'koriste se Bufimp uvijek imp1 samo kao pom.bafer
    Private BufImp(100) As String
    Private BufImp1(100) As String

    ''' <summary>
    ''' Rows of bound item name and trap name, filled by ItemTrap and read by PutParentTrap.
    ''' </summary>
    Private BufTrp(5000, 1) As String 'trap buffer
    '' 1 - OID

    Private tmp1 As String

    Private tmpPoz As Integer = 0
    ''' <summary>
    ''' Cursor: index of the first slot of the current record.
    ''' </summary>
    Private posuv As Integer = 0

    Private cast1 As String = ""
    Private cntExclude As Long
    ''' <summary>
    ''' Messages joined with " ; ", returned by Unknown_Parents and NotFound_Mibs.
    ''' </summary>
    Private unknownParent As String = ""
    Private MibNotFound As String = ""

    ''' <summary>
    ''' Walks each folder's parent chain, prefixing every ancestor's number. Example: internet ("dod
    ''' 1") gives 1, then dod ("org 6") gives 6_1, org ("iso 3") gives 3_6_1, and iso ("xxxxx 1")
    ''' gives 1_3_6_1. The walk ends at xxxxx, which has no triple.
    ''' </summary>
    Private Sub ComputeOidForFolders()
        Dim i As Integer
        Dim j As Integer
        Dim oidPath As String
        Dim tmpx As String
        Dim spacePos As Integer

        ' Starts at slot 1, the "parent number" slot of the first triple; triples span 3 slots.
        i = 1
        While BufFld(i) IsNot Nothing
            oidPath = ""
            j = 0

            tmpx = BufFld(i)
            spacePos = tmpx.IndexOf(" ")
            oidPath = tmpx.Substring(spacePos, tmpx.Length - spacePos).Trim
            parentName = tmpx.Substring(0, spacePos)

            While 1 > 0
                j = findObjectParents(parentName)
                If j = -1 Then
                    If parentName = "xxxxx" Then 'dodajem na kraju trap 
                        Exit While
                    End If

                    ' A chain that ends at an unknown folder gets "!_". Records under that folder
                    ' inherit the mark, and Sort counts them as excluded and leaves them out.
                    oidPath = "!_" & oidPath
                    Exit While
                End If

                tmpx = BufFld(j + 1)
                spacePos = tmpx.IndexOf(" ")
                parentName = tmpx.Substring(0, spacePos)
                oidPath = tmpx.Substring(spacePos, tmpx.Length - spacePos).Trim & "_" & oidPath
            End While

            ' Stores the path in the triple's third slot.
            BufFld(i + 1) = oidPath
            i += 3
        End While
    End Sub

    ''' <summary>
    ''' Runs after ComputeOidForItems, because that method splits the parent slot at the first
    ''' space; appended trap names would otherwise end up in the OID number.
    ''' </summary>
    Private Sub PutParentTrap()
        Dim i As Integer
        Dim j As Integer

        i = 0
        While BufTrp(i, 0) IsNot Nothing
            j = 0
            While BufObj(j) IsNot Nothing
                If BufObj(j) = BufTrp(i, 0) Then
                    ' Example: parent "ifEntry 1" becomes "ifEntry 1,linkDown". Only the first
                    ' record with a matching name gets it.
                    BufObj(j + 6) += "," & BufTrp(i, 1)
                    Exit While
                End If
                j += 8
            End While
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' Builds each OID from the parent folder's path plus "_" plus the number. Example: "internet
    ''' 2", with internet at 1_3_6_1, gives 1_3_6_1_2.
    ''' </summary>
    Private Sub ComputeOidForItems()
        Dim i As Integer
        Dim j As Integer
        Dim oidPath As String
        Dim tmpx As String
        Dim spacePos As Integer

        ' Parent slots are at 6, 14, 22, and so on; i + 1 is the OID slot and i - 6 the name.
        i = 6
        While BufObj(i) IsNot Nothing
            oidPath = ""  'oidPath - konacna forma OID-a parent... 
            j = 0

            tmpx = BufObj(i)  'temp
            spacePos = tmpx.IndexOf(" ")
            oidPath = tmpx.Substring(spacePos, tmpx.Length - spacePos).Trim
            parentName = tmpx.Substring(0, spacePos)

            j = findObjectParents(parentName)
            If j = -1 And parentName <> "xxxxx" Then 'ovo se desava kad poslan mib nije parsiran i imamo prazno objekat 
                ' Next skips records whose OID is "?", and Sort counts them as excluded.
                BufObj(i + 1) = "?"

                Dim objxx As String = ""
                If (i - 6) >= 0 Then
                    objxx = BufObj(i - 6)
                End If
                unknownParent += "objcet " + objxx + " can't find its parent " + parentName + " ; "

            ElseIf j <> -1 Then 'ovo je za parentName 
                tmpx = BufFld(j + 2)
                BufObj(i + 1) = tmpx + "_" + oidPath

            ElseIf parentName = "xxxxx" Then 'svi koji nemaju parenta stavi se ispod trap 
                ' A record whose parent is the root marker gets "1", as iso does.
                BufObj(i + 1) = "1"
            End If

            i += 8
        End While
    End Sub

    ''' <summary>
    ''' Index of the first folder name equal to parentName (names at 0, 3, 6, ...), or -1.
    ''' </summary>
    Private Function findObjectParents(ByVal parentName As String) As Integer
        Dim i As Integer

        i = 0
        While BufFld(i) IsNot Nothing
            If BufFld(i) = parentName Then
                Return i
            End If
            i += 3
        End While
        Return -1
    End Function

    ''' <summary>
    ''' Adds a folder both as an eight-slot record (syntax "..", blank fields, OID placeholder) and
    ''' as a folder triple.
    ''' </summary>
    Private Sub PutConstFolder(ByVal name As String, ByVal parent As String)
        BufObj(countObj) = name
        countObj += 1
        BufObj(countObj) = ".."
        countObj += 1
        BufObj(countObj) = " "
        countObj += 1
        BufObj(countObj) = " "
        countObj += 1
        BufObj(countObj) = " "
        countObj += 1
        BufObj(countObj) = " "
        countObj += 1
        BufObj(countObj) = parent
        countObj += 1
        BufObj(countObj) = "7  OID"
        countObj += 1

        BufFld(countFld) = name
        countFld += 1
        BufFld(countFld) = parent
        countFld += 1
        BufFld(countFld) = ""
        countFld += 1
    End Sub

    ''' <summary>
    ''' Reads the MIB at MibPath and every module it imports, directly or through another import,
    ''' from AppPath\Mibs. Records are then sorted by OID, and Name to OID read the first one.
    ''' </summary>
    Public Sub LoadMib(ByVal MibPath As String, ByVal AppPath As String)
        Dim i As Integer

        PutConstFolder("iso", "xxxxx 1")
        PutConstFolder("org", "iso 3")
        PutConstFolder("dod", "org 6")
        PutConstFolder("internet", "dod 1")

        ReadMib(MibPath, AppPath, False)

        ' ReadMib adds each module's own imports to BufImp, so the list grows while it is walked.
        i = 0
        ' Entries starting with "file not found" are collected for NotFound_Mibs instead of being
        ' read.
        While BufImp(i) IsNot Nothing
            If BufImp(i).StartsWith("file not found") Then
                MibNotFound += BufImp(i) + " ; "
            Else
                ReadMib(AppPath + "\Mibs\" + BufImp(i), AppPath, True)
            End If
            i += 1
        End While

        ' Folder paths come first, because item OIDs copy them.
        ComputeOidForFolders()
        ComputeOidForItems()
        PutParentTrap()

        ' Sort builds a new array ordered by OID key and counts, without copying, the records
        ' whose OID is "?" or starts with "!".
        Dim srt As New Sort(New Uniq(BufObj).Ret)
        cntExclude = srt.RetEcludeCount
        BufObj = srt.Ret
    End Sub

    ''' <summary>
    ''' Reads a comma-separated export into BufObj, sorted by OID.
    ''' </summary>
    Public Sub LoadCsv(ByVal MibPath As String)
        ' Replaces whatever BufObj held with the sorted records from the CSV.
        Dim srt As New Sort(New csv(MibPath).Ret)
        cntExclude = srt.RetEcludeCount
        BufObj = srt.Ret
    End Sub

    ''' <summary>
    ''' Merges one module file's records into BufObj, BufFld and BufTrp, and the modules it imports
    ''' into BufImp. FolderIdentity copies the arrays it is given whole, so they are cut to their
    ''' filled part first; the AddObj calls after it give back the full 50001 slots.
    ''' </summary>
    Private Sub ReadMib(ByVal MibPath As String, ByVal AppPath As String, ByVal imp As Boolean)
        Dim dat As New DelEmpLin(MibPath, imp)
        BufBas = dat.Ret
        RangeOfDat = dat.RetRangeOfDat

        Dim imps As New Imp(BufBas, "IMPORTS", AppPath)
        ' The current import list goes in and the returned list replaces it, so imports accumulate
        ' across ReadMib calls.
        BufImp = New UniqImp(imps(BufImp)).Ret

        Dim ident As New FolderIdentity(BufBas)
        ReDim Preserve BufObj(Metod.LenActivObj(BufObj) - 1)
        ReDim Preserve BufFld(Metod.LenActivObj(BufFld) - 1)
        BufObj = ident.Add(BufObj)
        BufFld = ident.AddFld(BufFld)

        ' Each parser scans the same lines for its own keyword. findObjectParents takes the first
        ' matching name, so the order of these calls decides which folder triple wins when a name
        ' is duplicated.
        Dim itm As New Item(BufBas, "OBJECT-TYPE", RangeOfDat)
        BufObj = itm(BufObj)
        BufFld = itm.AddFld(BufFld)

        ' GetTrapItems reads the trap records that AddObj cuts, so it goes first.
        Dim trp As New ItemTrap(BufBas, "NOTIFICATION-TYPE", RangeOfDat)
        BufTrp = trp(BufTrp)
        BufObj = trp.AddObj(BufObj)
        BufFld = trp.AddFld(BufFld)

        Dim fld As New Folder(BufBas, "OBJECT IDENTIFIER", RangeOfDat)
        BufObj = fld.AddObj(BufObj)
        BufFld = fld.AddFld(BufFld)

        fld = New Folder(BufBas, "NOTIFICATION-GROUP", RangeOfDat)
        BufObj = fld.AddObj(BufObj)
        BufFld = fld.AddFld(BufFld)

        Dim mult As New FolderMultInOne(BufBas, "OBJECT IDENTIFIER", RangeOfDat)
        BufObj = mult(BufObj)
        BufFld = mult.AddFld(BufFld)
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return BufObj(posuv)
        End Get
    End Property

    Public ReadOnly Property Syntax() As String
        Get
            Return BufObj(posuv + 1)
        End Get
    End Property

    Public ReadOnly Property Units() As String
        Get
            Return BufObj(posuv + 2)
        End Get
    End Property

    ''' <summary>
    ''' Codes: 0 no access, 1 notify, 2 read-only, 3 write-only, 4 read-write, 5 read-create, 6
    ''' anything else, including an empty slot.
    ''' </summary>
    Public ReadOnly Property Access() As String
        Get
            Dim text As String
            Dim temp As Integer
            Dim temp2 As Integer
            Dim tempName As Integer

            text = BufObj(posuv + 3)
            text = text.ToUpper
            temp = text.Length
            tempName = text.IndexOf("MAX-ACCESS")
            temp2 = text.IndexOf("ACCESS")

            ' MAX-ACCESS is tested first because "ACCESS" also occurs inside it, at index 4. For
            ' example, "MAX-ACCESS read-only" becomes "READ-ONLY" and then "2".
            If tempName = 0 Then
                text = text.Substring(10, temp - 10).Trim
            ElseIf temp2 = 0 Then
                text = text.Substring(6, temp - 6).Trim
            End If

            Select Case text
                Case "NOACCESS", "NO-ACCESS", "NOT-ACCESSIBLE"
                    text = "0"

                Case "NOTIFY"
                    text = "1"

                Case "READONLY", "READ-ONLY"
                    text = "2"

                Case "WRITEONLY", "WRITE-ONLY"
                    text = "3"

                Case "READWRITE", "READ-WRITE"
                    text = "4"

                Case "READCREATE", "READ-CREATE"
                    text = "5"

                Case Else
                    text = "6"

            End Select

            Return text
        End Get
    End Property

    ''' <summary>
    ''' Codes: 0 current, 1 deprecated, 2 obsolete, 3 mandatory, 4 anything else. "STATUS current"
    ''' loses its 6-character keyword and maps to "0".
    ''' </summary>
    Public ReadOnly Property Status() As String
        Get
            Dim text As String
            Dim temp As Integer
            Dim tempName As Integer

            text = BufObj(posuv + 4)
            text = text.ToUpper
            temp = text.Length
            tempName = text.IndexOf("STATUS")

            If tempName = 0 Then
                text = text.Substring(6, temp - 6).Trim
            End If

            Select Case text
                Case "CURRENT"
                    text = "0"

                Case "DEPRECATED"
                    text = "1"

                Case "OBSOLETE"
                    text = "2"

                Case "MANDATORY"
                    text = "3"

                Case Else
                    text = "4"

            End Select

            Return text
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return BufObj(posuv + 5)
        End Get
    End Property

    Public ReadOnly Property Parent() As String
        Get
            Return BufObj(posuv + 6)
        End Get
    End Property

    ''' <summary>
    ''' Drops one leading underscore, then dots the path, so "1_3_6_1_2" becomes "1.3.6.1.2".
    ''' </summary>
    Public ReadOnly Property OID() As String
        Get
            Dim txt As String
            Dim ch As Integer

            txt = BufObj(posuv + 7)

            If txt.StartsWith("_") Then
                ch = txt.Length
                txt = txt.Substring(1, ch - 1)
            End If

            txt = txt.Replace("_", ".")

            Return txt
        End Get
    End Property

    ''' <summary>
    ''' Skips records whose OID is "?". A Nothing OID slot means the end: posuv rewinds to 0 and the
    ''' property returns False. The first record is therefore read before the first call.
    ''' </summary>
    Public ReadOnly Property [Next]() As Boolean
        Get
            Dim txt As String

            posuv += 8
            txt = ""
            Do
                txt = BufObj(posuv + 7)
                If txt <> "?" Then
                    Exit Do
                End If
                posuv += 8
            Loop

            If txt Is Nothing Then
                posuv = 0
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property CountOfObjects() As String
        Get
            Dim txt As String
            Dim count As Integer
            Dim dijeljenje As Double

            count = 0
            While BufObj(count) IsNot Nothing
                count += 1
            End While

            ' Filled slots divided by 8, so 40 slots give "5". A count that is not a multiple of 8
            ' gives a fraction.
            dijeljenje = count / 8
            txt = Convert.ToDecimal(dijeljenje).ToString

            Return txt
        End Get
    End Property

    Public ReadOnly Property CountOfExcludeObjects() As String
        Get
            Return cntExclude.ToString
        End Get
    End Property

    Public ReadOnly Property Unknown_Parents() As String
        Get
            Return unknownParent
        End Get
    End Property

    Public ReadOnly Property NotFound_Mibs() As String
        Get
            Return MibNotFound
        End Get
    End Property
End Class
