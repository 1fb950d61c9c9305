Imports System.IO
Imports SollaRio

''' <summary>The NBX's web-admin calls of SollaRio.NBX against the stand-in's pages.</summary>
<TestFixture()> Public Class NBXAdminTests
    ''' <summary>
    ''' The Status events of whichever NBX is assigned here are collected into statuses.
    ''' </summary>
    Private WithEvents theNBX As NBX
    Private statuses As New List(Of String)

    ''' <summary>
    ''' Each status is kept as its name and its data, for example "ACCTCODEUPLOADED 50".
    ''' </summary>
    Private Sub theNBX_Status(ByVal status As NBX.NBXStatus, ByVal data As String) Handles theNBX.Status
        statuses.Add(status.ToString & " " & data)
    End Sub

    Private Shared Function CallLine(ByVal day As Date, ByVal time As String, ByVal extension As String, ByVal party As String) As String
        Return String.Join(",", New String() {"""@" & day.ToString("yyyy/MM/dd") & """", "7", "0", "0", "0", "1", extension, """Ann Lee""", "0", "4455", "0", "1002", "0", "0", time, "65", party})
    End Function

    ''' <summary>
    ''' This replaces the whole calls file, so each test sees only the calls it writes.
    ''' </summary>
    Private Sub WriteCalls(ByVal ParamArray lines() As String)
        File.WriteAllLines(Path.Combine(Device.DataFolder, "calls.txt"), lines)
    End Sub

    <SetUp()> Public Sub NewNBX()
        File.WriteAllLines(Path.Combine(Device.DataFolder, "nbx.ini"), New String() {"serial=123456789", "adminpassword=adm1n", "billingpassword=b1ll"})
        ' Each user line holds, tab-separated, the extension, the device name, the first name and
        ' the last name.
        File.WriteAllLines(Path.Combine(Device.DataFolder, "users.txt"), New String() {"1001" & vbTab & "Phone 1" & vbTab & "Ann" & vbTab & "Lee", "1002" & vbTab & "Phone 2" & vbTab & "Bob" & vbTab & "Kay"})
        File.WriteAllLines(Path.Combine(Device.DataFolder, "accountcodes.txt"), New String() {"11" & vbTab & "Old" & vbTab & "Old account" & vbTab & "No"})
        ' Removing the speed dials file gives each test an empty set of dials.
        File.Delete(Path.Combine(Device.DataFolder, "speeddials.txt"))
        theNBX = New NBX(Device.Address, "b1ll", "adm1n")
        ' This drops any SollaRio.CDR archive left by an earlier test. The statuses are cleared
        ' afterwards so that the purge's events are not counted.
        theNBX.PurgeArchive()
        statuses.Clear()
    End Sub

    <Test()> Public Sub GetCallDataReadsTheCallsFromTheDateSorted()
        ' The calls are 1, 9 and 2 days old and are written out of order.
        WriteCalls(CallLine(Today.AddDays(-1), "09:30:00", "1001", "5551212"), CallLine(Today.AddDays(-9), "08:00:00", "1001", "5550000"), CallLine(Today.AddDays(-2), "17:45:10", "1002", "5553434"))
        ' From three days back, the 9-day-old call is left out. The two that remain come back
        ' sorted by start time, so the call from two days ago is first.
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.GetCallData(Today.AddDays(-3)))
        Dim calls() As NBX.CallDataType = theNBX.CallData
        Assert.AreEqual(2, calls.Length)
        Assert.AreEqual(Today.AddDays(-2).AddHours(17).AddMinutes(45).AddSeconds(10), calls(0).startTime)
        Assert.AreEqual("1002", calls(0).OriginatingExtension)
        Assert.AreEqual("5551212", calls(1).PartyCalled)
        Assert.AreEqual(NBX.CallType.CALLTYPE_OUTGOING, calls(1).theType)
        Assert.AreEqual("Ann Lee", calls(1).OriginatingName)
        Assert.AreEqual(65, calls(1).secondDuration)
        Assert.AreEqual("4455", calls(1).authCode)
        Assert.AreEqual("1002", calls(1).DestinationExtension)
        ' From yesterday on, only the one call of yesterday is left.
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.GetCallData(Today.AddDays(-1)))
        calls = theNBX.CallData
        Assert.AreEqual(1, calls.Length)
        Assert.AreEqual("5551212", calls(0).PartyCalled)
    End Sub

    <Test()> Public Sub GetCallDataErrors()
        WriteCalls(CallLine(Today.AddDays(-9), "08:00:00", "1001", "5550000"))
        ' The only call is nine days old, so asking from three days back finds nothing.
        Assert.AreEqual(NBX.NBXError.NBXERROR_NOCALLDATA, theNBX.GetCallData(Today.AddDays(-3)))
        ' A wrong billing password and an address where nothing listens both come back as
        ' BADRESPONSE.
        Assert.AreEqual(NBX.NBXError.NBXERROR_NBXBADRESPONSE, New NBX(Device.Address, "wrong", "adm1n").GetCallData(Today))
        Assert.AreEqual(NBX.NBXError.NBXERROR_NBXBADRESPONSE, New NBX(Device.DeadAddress, "b1ll", "adm1n").GetCallData(Today))
    End Sub

    <Test()> Public Sub GetCallArchiveKeepsTheCallsBetweenRuns()
        WriteCalls(CallLine(Today.AddDays(-70), "10:00:00", "1001", "5550001"), CallLine(Today.AddDays(-60), "10:00:00", "1001", "5550002"), CallLine(Today, "00:00:01", "1001", "5550003"))
        ' Passing True gets WOULDINITIALIZE here, where no archive exists yet. The plain call that
        ' follows builds the archive.
        Assert.AreEqual(NBX.NBXError.NBXERROR_WOULDINITIALIZE, theNBX.GetCallArchive(True))
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.GetCallArchive())
        Assert.IsTrue(File.Exists("SollaRio.CDR"))
        Assert.AreEqual(2, theNBX.CallData.Length)

        File.AppendAllText(Path.Combine(Device.DataFolder, "calls.txt"), CallLine(Today, "00:00:02", "1002", "5550004") & vbCrLf)
        ' A new NBX starts from the archive file and adds the call just appended, which makes
        ' three.
        Dim later As New NBX(Device.Address, "b1ll", "adm1n")
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, later.GetCallArchive())
        Dim calls() As NBX.CallDataType = later.CallData
        Assert.AreEqual(3, calls.Length)
        Assert.AreEqual("5550002", calls(0).PartyCalled)
        Assert.AreEqual("Ann Lee", calls(0).OriginatingName)
        Assert.AreEqual("5550004", calls(2).PartyCalled)

        Assert.IsTrue(later.PurgeArchive())
        Assert.IsFalse(File.Exists("SollaRio.CDR"))
    End Sub

    <Test()> Public Sub GetSerialPadsToTenDigits()
        ' The nine-digit serial 123456789 gains a leading zero to make ten digits.
        Assert.AreEqual("0123456789", theNBX.GetSerial())
    End Sub

    <Test()> Public Sub GetUsersAndFindOne()
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.GetUsers())
        Assert.AreEqual(2, theNBX.Users.Length)
        ' Users can be looked up by last name ("Kay") or by extension ("1001").
        Assert.AreEqual("Phone 2", theNBX.Users("Kay").DeviceName)
        Assert.AreEqual("Ann", theNBX.Users("1001").FirstName)
        Assert.AreEqual("Lee", theNBX.Users("1001").LastName)
    End Sub

    <Test()> Public Sub UpdateAccountCodesReplacesThem()
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.GetAccountCodes())
        Assert.AreEqual("Old account", theNBX.AccountCodes(0).Description)
        Dim codes() As NBX.AccountCodeType = {New NBX.AccountCodeType With {.Code = "21", .Name = "Acme Corp", .Description = "Acme calls", .isPublic = True}, _
                                            New NBX.AccountCodeType With {.Code = "22", .Name = "Beta", .Description = "Beta calls", .isPublic = False}}
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.UpdateAccountCodes(codes))
        ' One status per uploaded code, as a percentage of all of them: 1 of 2 gives 50 and 2 of 2
        ' gives 100.
        CollectionAssert.AreEqual(New String() {"ACCTCODEUPLOADED 50", "ACCTCODEUPLOADED 100"}, statuses)

        Dim reread As New NBX(Device.Address, "b1ll", "adm1n")
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, reread.GetAccountCodes())
        ' The reread list equals the upload exactly, so the old code 11 has been replaced and not
        ' kept.
        CollectionAssert.AreEqual(codes, reread.AccountCodes)
    End Sub

    <Test()> Public Sub SetSpeedDialsWritesAllHundred()
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.GetSpeedDials())
        Dim dials() As NBX.SpeedDialType = theNBX.SpeedDials
        ' There are 100 entries even though the speed dials file was deleted in SetUp.
        Assert.AreEqual(100, dials.Length)
        dials(0) = New NBX.SpeedDialType With {.Number = "5551212", .AccountCode = "21", .Comment = "Acme office"}
        dials(1) = New NBX.SpeedDialType With {.Number = "5559999", .AccountCode = "", .Comment = "Bob"}
        dials(2) = New NBX.SpeedDialType With {.Number = "5550000", .AccountCode = "", .Comment = "gone"}
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.SetSpeedDials(dials))
        dials(2).Number = ""
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.SetSpeedDials(dials))

        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.GetSpeedDials())
        Dim reread() As NBX.SpeedDialType = theNBX.SpeedDials
        ' The first entry's index is "100", so the indexes start at 100 and not at 0 or 1.
        Assert.AreEqual("100", reread(0).SpeedDialIndex)
        Assert.AreEqual("5551212", reread(0).Number)
        Assert.AreEqual("21", reread(0).AccountCode)
        Assert.AreEqual("Acme office", reread(0).Comment)
        Assert.AreEqual("5559999", reread(1).Number)
        Assert.AreEqual("", reread(1).AccountCode)
        Assert.AreEqual("", reread(2).Number)
        Assert.AreEqual("", reread(2).Comment)
    End Sub

    <Test()> Public Sub TimeReadsAndSetsTheClock()
        ' SetUp's nbx.ini has no timezone line, so the device clock runs five hours behind UTC. A
        ' two-minute margin covers the gap between the two readings.
        Dim deviceNow As Date = Date.UtcNow.AddHours(-5)
        Assert.That(Math.Abs((theNBX.Time - deviceNow).TotalMinutes), NUnit.Framework.Is.LessThan(2))
        theNBX.Time = New Date(2025, 3, 4, 15, 7, 0)
        ' The reading may be up to a minute after the set time, because the device clock keeps
        ' running.
        Assert.That((theNBX.Time - New Date(2025, 3, 4, 15, 7, 0)).TotalMinutes, NUnit.Framework.Is.InRange(0, 1))
        ' Half past midnight checks the first hour after midnight.
        theNBX.Time = New Date(2025, 3, 4, 0, 30, 0)
        Assert.That((theNBX.Time - New Date(2025, 3, 4, 0, 30, 0)).TotalMinutes, NUnit.Framework.Is.InRange(0, 1))
        ' Morning stays morning whatever the machine's language calls it.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The culture is changed only for the setting call and is restored in Finally, so later
        ' tests run in the usual culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ja-JP")
        Try
            theNBX.Time = New Date(2025, 3, 4, 9, 15, 0)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.That((theNBX.Time - New Date(2025, 3, 4, 9, 15, 0)).TotalMinutes, NUnit.Framework.Is.InRange(0, 1))
    End Sub

    <Test()> Public Sub CallsNeedThePasswordsAndTheRightOne()
        ' Without passwords, each web-admin call returns NEEDMOREINFO, GetSerial returns an empty
        ' string and records that error, and Time reads Date.MinValue.
        Dim bare As New NBX(Device.Address)
        Assert.AreEqual(NBX.NBXError.NBXERROR_NEEDMOREINFO, bare.GetCallData(Today))
        Assert.AreEqual(NBX.NBXError.NBXERROR_NEEDMOREINFO, bare.GetCallArchive())
        Assert.AreEqual("", bare.GetSerial())
        Assert.AreEqual(NBX.NBXError.NBXERROR_NEEDMOREINFO, bare.GetLastError)
        Assert.AreEqual(NBX.NBXError.NBXERROR_NEEDMOREINFO, bare.GetUsers())
        Assert.AreEqual(NBX.NBXError.NBXERROR_NEEDMOREINFO, bare.GetAccountCodes())
        Assert.AreEqual(NBX.NBXError.NBXERROR_NEEDMOREINFO, bare.UpdateAccountCodes(New NBX.AccountCodeType(0) {}))
        Assert.AreEqual(NBX.NBXError.NBXERROR_NEEDMOREINFO, bare.GetSpeedDials())
        Assert.AreEqual(NBX.NBXError.NBXERROR_NEEDMOREINFO, bare.SetSpeedDials(New NBX.SpeedDialType(99) {}))
        Assert.AreEqual(Date.MinValue, bare.Time)
        ' The third argument is wrong against adminpassword=adm1n, and that is reported as
        ' BADRESPONSE.
        Assert.AreEqual(NBX.NBXError.NBXERROR_NBXBADRESPONSE, New NBX(Device.Address, "b1ll", "wrong").GetUsers())
    End Sub
End Class
