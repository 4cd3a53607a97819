''' <summary>
''' Tests the loader's parts one at a time: reading and cleaning a MIB file, resolving its IMPORTS
''' to files, parsing object, trap and folder definitions into flat record slots, and removing
''' duplicate records and imports. Input line arrays end in Nothing. Output buffers are filled from
''' slot 0, with Nothing after the last entry. Several parts are indexed with an empty buffer and
''' return it filled, and one test checks that a second call on the same instance gives the same
''' result.
''' </summary>
Public Class PartsTests

    Private Shared ReadOnly Data As String = LoadTests.Data

    ''' <summary>
    ''' Stops at the first Nothing, so only the filled front of a buffer is compared.
    ''' </summary>
    Private Shared Function Filled(ByVal buf() As String) As String()
        Return buf.TakeWhile(Function(s) s IsNot Nothing).ToArray()
    End Function

    <Fact>
    Public Sub DelEmpLinCleansLinesAndFindsTheEndOfImports()
        Dim dat As New DelEmpLin(IO.Path.Combine(Data, "BOX-MIB"), False)

        ' RetRangeOfDat ends right after the line that closes IMPORTS, because no earlier line
        ' holds a semicolon.
        Assert.Equal("FROM BOX-TC;", dat.Ret(dat.RetRangeOfDat - 1))
        Assert.DoesNotContain(dat.Ret.Take(dat.RetRangeOfDat - 1), Function(s) s.Contains(";"))
        Assert.Contains("boxObjects OBJECT IDENTIFIER ::= { boxMIB 1 }", dat.Ret)
        Assert.Contains("""Box team, box street 1""", dat.Ret)

        ' A missing file raises nothing: Ret stays empty and the range is 0.
        Dim missing As New DelEmpLin(IO.Path.Combine(Data, "NONE"), False)
        Assert.Null(missing.Ret(0))
        Assert.Equal(0, missing.RetRangeOfDat)
    End Sub

    <Fact>
    Public Sub ImpResolvesEachImportedModuleToAFile()
        Dim imps As New Imp(New DelEmpLin(IO.Path.Combine(Data, "BOX-MIB"), False).Ret, "IMPORTS", Data)

        ' Entries follow the order of the IMPORTS clause, and a module with no file gets its "file
        ' not found" text in its slot.
        Assert.Equal({"file not found SNMPv2-SMI", "BOX-SMI.mib", "BOX-TC"}, Filled(imps.RetImpMib))
        Assert.Equal("file not found BOX", imps.CycleMib(IO.Path.Combine(Data, "Mibs"), "BOX"))
    End Sub

    <Fact>
    Public Sub ItemJoinsClausesOverLinesAndKeepsMissingOnesInTheirSlots()
        Dim lines() As String = {"ifType OBJECT-TYPE", "SYNTAX INTEGER { up(1),", "down(2) }", "MAX-ACCESS read-only",
                                 "STATUS current", "    DESCRIPTION ""one", "two""", "::= { ifEntry 3 }", Nothing}
        Dim itm As New Item(lines, "OBJECT-TYPE", 0)

        ' The syntax is joined across lines with one space, and a blank UNITS placeholder fills
        ' the slot of the missing clause. The description is joined the same way, keeping its
        ' quotes and losing its leading spaces. The parent loses its braces.
        Assert.Equal({"ifType", "INTEGER { up(1), down(2) }", "    UNITS      """"", "MAX-ACCESS read-only",
                      "STATUS current", """one two""", "ifEntry 3", "7  OID"}, Filled(itm(New String(0) {})))
        Assert.True(Metod.TestIfObject({"ifIndex", "OBJECT-TYPE", "::= { ifEntry 1 }", Nothing}, "OBJECT-TYPE", 1))
        ' A keyword and ::= inside quoted DESCRIPTION text do not count as a definition.
        Assert.False(Metod.TestIfObject({"DESCRIPTION ""an OBJECT-TYPE ::= { a 1 }""", Nothing}, "OBJECT-TYPE", 0))
    End Sub

    <Fact>
    Public Sub ItemTrapBindsItsObjectsToTheTrap()
        Dim lines() As String = {"linkDown NOTIFICATION-TYPE", "OBJECTS { ifIndex, ifType }", "STATUS current", "  DESCRIPTION ""Down.""", "::= { traps 1 }",
                                 "coldStart NOTIFICATION-TYPE", "STATUS current", "::= { traps 2 }", Nothing}
        Dim trp As New ItemTrap(lines, "NOTIFICATION-TYPE", 0)
        ' The buffer has 5001 rows of two columns, one row for each object and trap pair.
        Dim bound = trp(New String(5000, 1) {})

        Assert.Equal({"ifIndex", "linkDown", "ifType", "linkDown"}, {bound(0, 0), bound(0, 1), bound(1, 0), bound(1, 1)})
        ' The row after the last pair stays Nothing.
        Assert.Null(bound(2, 0))
        Dim recs = trp.AddObj(New String(0) {})
        Assert.Equal("""Down.""", recs(5))
        Assert.Equal("SIMPLE TRAP ITEM", recs(9))
    End Sub

    <Fact>
    Public Sub FolderSkipsRootArcsAndPairsANotificationGroupWithItsParent()
        Dim lines() As String = {"internet OBJECT IDENTIFIER ::= { dod 1 }", "mgmt OBJECT IDENTIFIER ::= { internet 2 }", Nothing}
        ' internet, whose parent is dod, yields no record, while mgmt does.
        Assert.Equal({"mgmt", "internet 2", ""}, Filled(New Folder(lines, "OBJECT IDENTIFIER", 0).AddFld(New String(0) {})))

        lines = {"grp NOTIFICATION-GROUP", "NOTIFICATIONS { linkDown }", "STATUS current", "::= { groups 1 }", Nothing}
        ' The NOTIFICATIONS list is not part of the group's record; only its name and parent are
        ' kept.
        Assert.Equal({"grp", "groups 1", ""}, Filled(New Folder(lines, "NOTIFICATION-GROUP", 0).AddFld(New String(0) {})))
    End Sub

    <Fact>
    Public Sub FolderMultInOneListsEveryArcOfEveryAssignment()
        Dim lines() As String = {"a OBJECT IDENTIFIER ::= { iso(1) org(3) x(5) 1 }", "b OBJECT IDENTIFIER ::= { iso(1) org(3) y(7) 2 }", Nothing}
        Dim mult As New FolderMultInOne(lines, "OBJECT IDENTIFIER", 0)

        ' Each named arc inside the braces becomes its own assignment under the arc before it, and
        ' the closing number goes under the last named arc; iso and org get no line of their own.
        Assert.Equal({"x OBJECT IDENTIFIER ::= { org 5 }", "a OBJECT IDENTIFIER ::= { x  1 }",
                      "y OBJECT IDENTIFIER ::= { org 7 }", "b OBJECT IDENTIFIER ::= { y  2 }"}, Filled(mult.RetTxt))
    End Sub

    <Fact>
    Public Sub MergesGiveTheSameRecordsWhenReadAgain()
        Dim ident As New FolderIdentity({"m MODULE-IDENTITY", "::= { x 1 }", Nothing})
        Assert.Equal({"m", "..", "", "", "", "", "x 1", ""}, Filled(ident.Add(New String() {})))
        Assert.Equal({"m", "..", "", "", "", "", "x 1", ""}, Filled(ident.Add(New String() {})))

        Dim mult As New FolderMultInOne({"a OBJECT IDENTIFIER ::= { iso(1) x(5) 1 }", Nothing}, "OBJECT IDENTIFIER", 0)
        Assert.Equal(Filled(mult(New String(0) {})), Filled(mult(New String(0) {})))

        Dim imps As New Imp(New DelEmpLin(IO.Path.Combine(Data, "BOX-MIB"), False).Ret, "IMPORTS", Data)
        Dim found = Filled(imps(New String(0) {}))
        Assert.Equal(found, Filled(imps.RetImpMib))
    End Sub

    <Fact>
    Public Sub UniqKeepsTheLongestOidAndUniqImpTheFirstOccurrence()
        Dim recs() As String = {"a", "", "", "", "", "", "p 1", "1_3", "a", "", "", "", "", "", "q 1", "1_3_6",
                                "b", "", "", "", "", "", "p 2", "1_4", Nothing}
        ' The two "a" records collapse to the one with the longer OID, 1_3_6, kept in the first
        ' one's position.
        Assert.Equal({"a", "", "", "", "", "", "q 1", "1_3_6", "b", "", "", "", "", "", "p 2", "1_4"}, Filled(New Uniq(recs).Ret))

        ' Later repeats are dropped, and the order of first occurrences is kept.
        Assert.Equal({"B", "A", "C"}, Filled(New UniqImp({"B", "A", "B", "C", "A", Nothing}).Ret))
    End Sub

End Class
