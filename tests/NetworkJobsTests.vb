' Jobs that talk to the exercise portal and the time server, through their stand-ins on this machine.
Imports System.IO

Public Class NetworkJobsTests

    ''' <summary>
    ''' NTP timestamps count seconds from the start of 1900, which is why getTime is given this date
    ''' together with ticks per second.
    ''' </summary>
    Private Shared ReadOnly NtpEpoch As New DateTime(1900, 1, 1)

    <Fact>
    Public Sub PortalAccountsAndClientLink()
        Clear("online_interfaces")
        Exec("insert into online_interfaces (provider_id, vendor_id, physiotec_id) values (7, 2, 'CLM7')")
        ' The portal id stored for provider 7 is found and kept in gPhysiotecClmId.
        Assert.True(swglobals.GetPhysiotecClmID(7))
        Assert.Equal("CLM7", swglobals.gPhysiotecClmId)

        ' The token is emptied so that GetPhysiotecToken has to obtain one, which must be 32 hex
        ' characters.
        swglobals.gPhysiotecToken = ""
        Assert.Matches("^[0-9a-f]{32}$", swglobals.GetPhysiotecToken())
        Assert.Contains("""status"": ""ok""", swglobals.AddPhysiotecUserProcess(7, "Ann", "Smith"))
        Assert.Contains("""client_id"": ""12""", swglobals.AddPhysiotecClient(7, 12, "Jane", "Doe", "jane@example.org"))
        ' The link carries provider 7, client 12 and a 32-hex key.
        Assert.Matches("^https://v4\.api\.physiotec\.ca/link/7/12\?page=client_detail&key=[0-9a-f]{32}$", swglobals.LogUserLink(7, 12))
        ' Names go into the query string whole, an ampersand included.
        swglobals.AddPhysiotecUser(8, "Ann", "Smith & Jones")
        Assert.Contains("""name"": ""Ann Smith & Jones""", swglobals.getPhysiotecResponse("https://v4.api.physiotec.ca/api/v3/?action=GetUsers&entity=1&clm_id=1", "", False, "GET"))
    End Sub

    <Fact>
    Public Sub CallWithoutTheIssuedTokenIsRefused()
        swglobals.gPhysiotecToken = "made-up"
        ' A message box shown while the refusal is handled is closed by the returned timer until
        ' End Using.
        Using closer As Timer = WindowJobsTests.CloseMessageBoxes()
            Assert.Equal("", swglobals.getPhysiotecResponse("https://v4.api.physiotec.ca/api/v3/?action=GetUsers&entity=1&clm_id=1", "", False, "GET"))
        End Using
    End Sub

    <Fact>
    Public Sub TimeServerClock()
        ' The clock from the time server must agree with UTC to within one second.
        Dim ntpTime As DateTime = swglobals.getTime("time-b.nist.gov", TimeSpan.TicksPerSecond, NtpEpoch)
        Assert.True(Math.Abs((ntpTime - DateTime.UtcNow).TotalSeconds) < 1)
    End Sub

    <Fact>
    Public Sub InSyncUntilTheServerClockIsSetOff()
        Connect()
        swglobals.gTimeOffset = 0
        Dim offsetFile As String = Environment.GetEnvironmentVariable("NTP_OFFSET_FILE")
        Try
            StartOfASecond()
            Assert.True(swglobals.CheckIfSync(TimeSpan.TicksPerSecond, NtpEpoch))
            File.WriteAllText(offsetFile, "5")
            StartOfASecond()
            Assert.False(swglobals.CheckIfSync(TimeSpan.TicksPerSecond, NtpEpoch))
        Finally
            ' The offset file is deleted even when an assertion fails, so later tests see a clock
            ' that is in sync.
            File.Delete(offsetFile)
        End Try
    End Sub

    ' The check compares whole seconds, so it starts just after a second begins.
    Private Shared Sub StartOfASecond()
        ' For example, at 730 ms this sleeps 290 ms and wakes about 20 ms into the next second.
        Threading.Thread.Sleep(1000 - Now.Millisecond + 20)
    End Sub

End Class
