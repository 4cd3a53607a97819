' Folder, Item and ItemTrap keep their keyword in a Shared field, so tests must not run in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Checks the loader as a client uses it: load a file, then walk records with Name, the fields and
''' Next. The fixtures live in a data folder beside the test binary: BOX-MIB, box.csv and a Mibs
''' subfolder.
''' </summary>
Public Class LoadTests

    ''' <summary>
    ''' The path is built from the binary's base directory, so the fixtures must be copied to the
    ''' build output; PartsTests reads them through this same field.
    ''' </summary>
    Friend Shared ReadOnly Data As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")

    ''' <summary>
    ''' Walks the records with Next, as a client does: OID, Syntax, Units, Access, Status, Parent and
    ''' Description by Name.
    ''' </summary>
    Private Shared Function Walk(ByVal mib As load) As Dictionary(Of String, String())
        ' Records are keyed by Name, so a second record with the same Name would overwrite the
        ' first; the tests also read the order of Keys as the order of the walk.
        Dim recs As New Dictionary(Of String, String())
        ' Do ... Loop While reads the current record before the first Next, so the first record is
        ' never skipped.
        Do
            ' Slots used by the assertions: 0 OID, 1 Syntax, 2 Units, 3 Access, 4 Status, 5
            ' Parent, 6 Description.
            recs(mib.Name) = {mib.OID, mib.Syntax, mib.Units, mib.Access, mib.Status, mib.Parent, mib.Description}
        Loop While mib.Next
        Return recs
    End Function

    Private Shared Function LoadBox(ByVal mib As load) As Dictionary(Of String, String())
        mib.LoadMib(IO.Path.Combine(Data, "BOX-MIB"), Data)
        Return Walk(mib)
    End Function

    <Fact>
    Public Sub LoadMibReadsTheModuleAndItsImportsInOidOrder()
        Dim mib As New load()
        Dim recs = LoadBox(mib)

        ' The root arcs come first, ahead of every record from the module and its imports.
        Assert.Equal({"iso", "org", "dod", "internet"}, recs.Keys.Take(4))
        Assert.Equal("1.3.6.1.4.1", recs("enterprises")(0))
        Assert.Equal("1.3.6.1.4.1.4243.1", recs("boxTc")(0))
        Assert.Equal("1.3.6.1.4.1.4243.2", recs("boxLegacy")(0))
        Assert.Equal("1.3.6.1.4.1.4242.4.1", recs("boxModel1")(0))
        Assert.Equal("1.3.6.1.4.1.4242.3.1", recs("boxNotifyGroup")(0))
        Assert.Equal({"1.3.6.1.4.1.4242.1.1.1.3", "Integer32", "UNITS ""litres"""}, recs("boxSize").Take(3))
        Assert.Equal({"1.3.6.1.4.1.4242.1.1.1.2", "INTEGER { open(1), closed(2) }"}, recs("boxState").Take(2))
        Assert.Equal("""Whether the box is open or closed.""", recs("boxState")(6))
        ' Parent holds the parent name and arc, then, after a comma, the notification that lists
        ' this object; boxFull is that notification.
        Assert.Equal("boxEntry 1,boxFull", recs("boxIndex")(5))
        Assert.Equal("boxEntry 2,boxFull", recs("boxState")(5))
        Assert.Equal("1.3.6.1.4.1.4242.2.1", recs("boxFull")(0))

        ' boxLost is dropped because its parent is unknown, and it is the one exclusion counted
        ' below; the missing SNMPv2-SMI file is reported but does not stop the load.
        Assert.False(recs.ContainsKey("boxLost"))
        Assert.Contains("boxLost can't find its parent boxNowhere", mib.Unknown_Parents)
        Assert.Equal("file not found SNMPv2-SMI ; ", mib.NotFound_Mibs)
        Assert.Equal("26", mib.CountOfObjects)
        Assert.Equal("1", mib.CountOfExcludeObjects)
    End Sub

    <Fact>
    Public Sub LoadMibGivesEachNamedArcItsOwnNumber()
        Dim recs = LoadBox(New load())

        Assert.Equal("1.3.6.1.4", recs("private")(0))
        Assert.Equal("1.3.6.1.4.1.4242", recs("box")(0))
        Assert.Equal("1.3.6.1.4.1.4242.9", recs("boxDeep")(0))
    End Sub

    <Fact>
    Public Sub AccessAndStatusAreCodedAndNextStartsOverAtTheEnd()
        Dim mib As New load()
        Dim recs = LoadBox(mib)

        ' Access and Status come back as digit codes, not as clause text.
        Assert.Equal({"4", "0"}, recs("boxState").Skip(3).Take(2))
        Assert.Equal({"2", "1"}, recs("boxSize").Skip(3).Take(2))
        Assert.Equal({"2", "3"}, recs("boxLegacy").Skip(3).Take(2))
        Assert.Equal({"0", "0"}, recs("boxIndex").Skip(3).Take(2))
        Assert.Equal({"6", "4"}, recs("iso").Skip(3).Take(2))

        ' The walk ended when Next returned False, and the cursor is already back on the first
        ' record.
        Assert.Equal("iso", mib.Name)
        Assert.True(mib.Next)
        Assert.Equal("org", mib.Name)
    End Sub

    <Fact>
    Public Sub LoadCsvReadsTheExportInOidOrder()
        Dim mib As New load()
        mib.LoadCsv(IO.Path.Combine(Data, "box.csv"))
        Dim recs = Walk(mib)

        ' The CSV walk also ends with a FictiveItem record after the four exported objects.
        Assert.Equal({"boxCount", "boxLabel", "boxUptime", "boxFlags", "FictiveItem"}, recs.Keys)
        ' Syntax comes back upper-case with no spaces, and Parent is empty for CSV records.
        Assert.Equal({"1.3.6.1.4.1.4242.1.3", "INTEGER32", "", "2", "4", "", "Number of boxes"}, recs("boxCount"))
        Assert.Equal({"1.3.6.1.4.1.4242.1.4", "OCTETSTRING", "", "4", "4", "", "Label, as printed"}, recs("boxLabel"))
        Assert.Equal("TIMETICKS", recs("boxUptime")(1))
        Assert.Equal("BITS", recs("boxFlags")(1))
        Assert.Equal("0", mib.CountOfExcludeObjects)
    End Sub

End Class
