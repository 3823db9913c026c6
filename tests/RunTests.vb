''' <summary>
''' Each test starts LogProcess.exe as a user does, in a new working folder that holds config.xml
''' and the folders it names, with stubs/ on PATH, and reads what the run left on disk. The folder's
''' name holds a space, as a path under Program Files does.
''' </summary>
Public Class RunTests
    Implements IDisposable

    Private ReadOnly bin As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Resolves stubs/ four folders above the test binaries. The same folder goes first on PATH and
    ''' is also written as PERL in config.xml.
    ''' </summary>
    Private ReadOnly stubs As String = Path.GetFullPath(Path.Combine(bin, "../../../../stubs"))
    ''' <summary>
    ''' The random part gives each test instance its own folder, so tests never share files on disk.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "LogProcess " & Path.GetRandomFileName())
    ''' <summary>
    ''' ex1.log of example.com is dated one month back. The -h test expects a report for that month,
    ''' and the plain run expects none.
    ''' </summary>
    Private ReadOnly earlier As Date = Now.AddMonths(-1)

    Public Sub New()
        ' These folders match what WriteConfig names in config.xml. Each site folder holds one
        ' W3SVC subfolder.
        For Each folder As String In {"logs/example.com/W3SVC1", "logs/test.org/W3SVC2", "raw", "reports", "archive", "log-db", "cgi-bin"}
            Directory.CreateDirectory(Path.Combine(dir, folder))
        Next
        File.Copy("/usr/lib/cgi-bin/awstats.pl", Path.Combine(dir, "cgi-bin/awstats.pl"))
        File.Copy("/usr/share/awstats/tools/awstats_buildstaticpages.pl", Path.Combine(dir, "cgi-bin/awstats_buildstaticpages.pl"))
        ' The prototype holds the <<LOGFILE>> and <<DOMAIN>> markers. The tests expect a per-site
        ' copy where these become LogFile= and SiteDomain=. DirData sends the AWStats database to
        ' log-db, where the plain run checks for test.org's month file.
        File.WriteAllText(Path.Combine(dir, "cgi-bin/awstats.prototype.conf"), "<<LOGFILE>>" & vbLf & "LogFormat=2" & vbLf & "<<DOMAIN>>" & vbLf & "DirData=""" & dir & "/log-db""" & vbLf)
        ' AWStats drops a record older than one it has read, so last month's record in ex1.log is kept
        ' only when the logs are merged in name order.
        Dim logs As New Dictionary(Of String, Date) From {{"logs/example.com/W3SVC1/ex1.log", earlier}, {"logs/example.com/W3SVC1/ex2.log", Now}, {"logs/test.org/W3SVC2/ex1.log", Now}}
        ' Each log holds one W3C extended record, dated by its dictionary value at 00:00:01.
        For Each log As KeyValuePair(Of String, Date) In logs
            File.WriteAllText(Path.Combine(dir, log.Key), "#Fields: date time s-sitename s-ip cs-method cs-uri-stem cs-uri-query s-port cs-username c-ip cs(User-Agent) sc-status sc-substatus sc-win32-status" & vbLf &
                log.Value.ToString("yyyy-MM-dd") & " 00:00:01 W3SVC1 10.0.0.1 GET /index.html - 80 - 192.0.2.5 Mozilla/5.0 200 0 0" & vbLf)
        Next
        ' This file is not a .log, so every run is expected to leave it in place under its own
        ' name.
        File.WriteAllText(Path.Combine(dir, "logs/example.com/W3SVC1/notes.txt"), "not a log")
        ' The plain run expects raw/ to be empty afterwards, so this file must not survive a run.
        File.WriteAllText(Path.Combine(dir, "raw/stale.log"), "left from an earlier run")
        ' With day 0 the tests expect archive/ to stay empty. Only
        ' ArchiveDayMovesReadLogsToArchive rewrites the config with today's day.
        WriteConfig(0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the whole working folder, with everything the run left, after each test.
        Directory.Delete(dir, True)
    End Sub

    Private Sub WriteConfig(ByVal archiveday As Integer)
        ' The paths go into the XML as they are. SourceRoot, RawTemp and the others all point
        ' inside the working folder.
        File.WriteAllText(Path.Combine(dir, "config.xml"), "<LogProcess><SourceRoot>" & dir & "/logs</SourceRoot><RawTemp>" & dir & "/raw</RawTemp><ReportRoot>" & dir & "/reports</ReportRoot><CGIBIN>" & dir & "/cgi-bin</CGIBIN><PERL>" & stubs & "</PERL><Archive day=""" & archiveday & """>" & dir & "/archive</Archive></LogProcess>")
    End Sub

    Private Sub Run(ByVal args As String)
        ' The exe path is quoted because the test binaries may also sit under a path with spaces.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(bin, "LogProcess.exe") & """ " & args)
        start.WorkingDirectory = dir
        start.UseShellExecute = False
        ' The colon is the Unix PATH separator. Prepending the stubs makes them found before any
        ' real program of the same name.
        start.EnvironmentVariables("PATH") = stubs & ":" & start.EnvironmentVariables("PATH")
        ' MONO_IOMAP=all lets Mono match paths without regard to case or backslashes.
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(start)
            ' The loop waits up to about a minute in one-second steps. After each second the
            ' process is still running, it sends one Return key press.
            For waited As Integer = 1 To 60
                If program.WaitForExit(1000) Then Return
                ' Answers a message box as a user clicks its OK.
                Process.Start("xdotool", "key Return").WaitForExit()
            Next
        End Using
        ' This is reached only when all 60 waits time out.
        Assert.Fail("LogProcess did not end")
    End Sub

    Private Function Read(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(dir, name))
    End Function

    Private Function Names(ByVal folder As String) As String()
        ' The names are sorted so Assert.Equal can compare them against sorted literals, whatever
        ' order the folder lists in.
        Return Directory.GetFiles(Path.Combine(dir, folder)).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function

    <Fact>
    Public Sub SilentRunProcessesEachSite()
        Run("-s")

        Dim config As String = Read("cgi-bin/awstats.example.com.conf")
        Assert.Contains("LogFile=""" & dir & "/raw/example.com.log""", config)
        Assert.Contains("SiteDomain=""www.example.com""", config)
        ' The month folder name is two-digit month then year, so March 2024 gives "032024".
        Dim month As String = Now.ToString("MMyyyy")
        Assert.True(File.Exists(Path.Combine(dir, "log-db/awstats" & month & ".test.org.txt")))
        Assert.True(File.Exists(Path.Combine(dir, "reports/example", month, "awstats.example.com.html")))
        Assert.Contains("<a href=""" & month & "/awstats.example.com.html"">", Read("reports/example/default.asp"))
        Assert.False(Directory.Exists(Path.Combine(dir, "reports/example", earlier.ToString("MMyyyy"))), "without -h no earlier month is built")
        ' The run is expected to rename each log it read to .old and to leave other files alone.
        Assert.Equal({"ex1.old", "ex2.old", "notes.txt"}, Names("logs/example.com/W3SVC1"))
        Assert.Empty(Names("raw"))
        Assert.Empty(Names("archive"))
        Assert.Contains("Service Stopped Normally", Read("audit.log"))
    End Sub

    <Fact>
    Public Sub HistoricRunBuildsEarlierMonths()
        Run("-s -h")

        Dim month As String = earlier.ToString("MMyyyy")
        Assert.True(File.Exists(Path.Combine(dir, "reports/example", month, "awstats.example.com.html")))
        ' The link text is month/year; with earlier in February 2024 the anchor reads 02/2024.
        Assert.Contains("<a href=""" & month & "/awstats.example.com.html"">" & earlier.ToString("MM") & "/" & earlier.Year & "</a>", Read("reports/example/default.asp"))
    End Sub

    <Fact>
    Public Sub ArchiveDayMovesReadLogsToArchive()
        ' Setting today as the archive day is expected to make this run move the logs it read.
        WriteConfig(Now.Day)
        Run("-s")

        ' Archived logs are grouped by site folder and keep their .log names.
        Assert.Equal({"ex1.log", "ex2.log"}, Names("archive/example.com"))
        Assert.Equal({"ex1.log"}, Names("archive/test.org"))
        Assert.Equal({"notes.txt"}, Names("logs/example.com/W3SVC1"))
    End Sub

    <Fact>
    Public Sub MissingFoldersEndTheRunNormally()
        Directory.Delete(Path.Combine(dir, "raw"), True)
        Directory.Delete(Path.Combine(dir, "logs"), True)
        ' With its source and temp folders gone, the run must still log a normal stop.
        WriteConfig(Now.Day)
        Run("-s")

        Assert.Contains("Service Stopped Normally", Read("audit.log"))
    End Sub

    <Fact>
    Public Sub FailedRunKeepsItsAuditLog()
        ' A site folder with no subfolder is expected to stop the run before its normal end, while
        ' audit.log is still written.
        Directory.CreateDirectory(Path.Combine(dir, "logs/nosubfolder.net"))
        Run("-s")

        Dim audit As String = Read("audit.log")
        Assert.Contains("Processing 'nosubfolder.net'", audit)
        Assert.DoesNotContain("Service Stopped Normally", audit)
    End Sub

    <Fact>
    Public Sub WithoutConfigEndsAtOnce()
        File.Delete(Path.Combine(dir, "config.xml"))
        ' With no config.xml, even the audit log must not be created.
        Run("")

        Assert.False(File.Exists(Path.Combine(dir, "audit.log")))
    End Sub

    <Fact>
    Public Sub ExistingSiteConfigIsKept()
        ' A site config that already exists must come through the run byte for byte. test.org
        ' still gets a generated one.
        File.WriteAllText(Path.Combine(dir, "cgi-bin/awstats.example.com.conf"), "# the site's own" & vbLf)
        Run("-s")

        Assert.Equal("# the site's own" & vbLf, Read("cgi-bin/awstats.example.com.conf"))
        Assert.Contains("LogFile=", Read("cgi-bin/awstats.test.org.conf"))
    End Sub

    <Fact>
    Public Sub MissingPrototypeIsReported()
        ' Without the prototype, the run must log the error and write no site config.
        File.Delete(Path.Combine(dir, "cgi-bin/awstats.prototype.conf"))
        Run("-s")

        Assert.Contains("ERR: Unable to locate prototype config, domain 'example.com' will not be parsed.", Read("audit.log"))
        Assert.False(File.Exists(Path.Combine(dir, "cgi-bin/awstats.example.com.conf")))
    End Sub
End Class
