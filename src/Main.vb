' Reads folder paths from config.xml into the form's text boxes, then for each site folder under
' the source root builds AWStats reports from its IIS logs. Per site the order is fixed: make the
' AWStats config if missing, merge the first subfolder's .log files into one raw file, run the
' AWStats update, build static pages into a month folder, rewrite the domain's index page, then
' rename the merged logs to .old. Write sends every message to both the list box and the audit
' log, so the writer opened by Write_Open must exist before any step that logs. On the configured
' day of the month, ArchiveLogs moves the .old files into the archive folder.
Imports System.IO
Imports System.Xml
Public Class Main

    ''' <summary>
    ''' Filled with full paths by Process, then each entry is replaced in place by its bare folder
    ''' name, which serves as the AWStats config name.
    ''' </summary>
    Private srcroot() As String
    ''' <summary>
    ''' Subfolders of the site being processed; only the first one is read as the IIS log source.
    ''' </summary>
    Private w3cfolder() As String
    Private log As File
    Private logw As StreamWriter

    'user-settable
    Private skiphistoric As Boolean = True
    ''' <summary>
    ''' Day of the month on which ArchiveLogs runs. With 0 it never matches Now.Day, and the archive
    ''' folder check is skipped.
    ''' </summary>
    Private archiveday As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    <STAThread()> Public Shared Sub Main()
        Application.Run(New Main)
    End Sub

    '**Start - Say the program is starting in the write log file
    '**Read config file
    '**Obtain source directory listing
    '** - foreach folder
    '** - create config file if it doesn't exist in aws cgi
    '** - merge logs into the site's log file in raw folder
    '** - run awstats
    '** - rename all IIS logs to .old
    '**Stop - Say program is stopping in the log file

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim xmlDoc As New Xml.XmlDocument
        ' Without config.xml the program ends at once. A missing element makes Item(0) Nothing,
        ' which throws.
        If File.Exists("config.xml") Then
            xmlDoc.Load("config.xml")
            txt_sourceroot.Text = xmlDoc.GetElementsByTagName("SourceRoot").Item(0).InnerText
            txt_raw.Text = xmlDoc.GetElementsByTagName("RawTemp").Item(0).InnerText
            txt_reportroot.Text = xmlDoc.GetElementsByTagName("ReportRoot").Item(0).InnerText
            txt_cgibin.Text = xmlDoc.GetElementsByTagName("CGIBIN").Item(0).InnerText
            txt_perlpath.Text = xmlDoc.GetElementsByTagName("PERL").Item(0).InnerText
            txt_archive.Text = xmlDoc.GetElementsByTagName("Archive").Item(0).InnerText
            ' Read from the first attribute of the Archive element; a value that is not a number
            ' makes CType throw.
            archiveday = CType(xmlDoc.GetElementsByTagName("Archive").Item(0).Attributes.Item(0).Value, Integer)
            xmlDoc = Nothing

            ' Command holds the raw command-line arguments, and InStr matches the flags anywhere
            ' in it. With -s the run needs no click and the program ends when it is done.
            If InStr(Command, "-h") > 0 Then skiphistoric = False
            If InStr(Command, "-s") > 0 Then
                Process()
                End
            End If
        Else
            End
        End If
    End Sub

    Private Sub cmd_process_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_process.Click
        Process()
    End Sub

    Private Sub Process()
        Dim goahead As Boolean = True
        Dim folderloop As Integer

        ' Write needs logw, so the audit log must be opened before any other step, and Write_Close
        ' must end every run. A run that fails closes it too, so what was written is kept.
        Write_Open()
        Try
            ' Each check is separate so that one run reports every missing folder, not just the
            ' first.
            If Not Directory.Exists(txt_sourceroot.Text) Then goahead = False : MsgBox("Source root could not be found")
            If Not Directory.Exists(txt_raw.Text) Then goahead = False : MsgBox("Raw folder could not be found")
            If Not Directory.Exists(txt_reportroot.Text) Then goahead = False : MsgBox("Report folder could not be found")
            If Not Directory.Exists(txt_cgibin.Text) Then goahead = False : MsgBox("CGI-BIN folder could not be found")
            If Not Directory.Exists(txt_perlpath.Text) Then goahead = False : MsgBox("PERL path could not be found")
            If Not Directory.Exists(txt_archive.Text) And archiveday > 0 Then goahead = False : MsgBox("Archive folder could not be found")

            ' Clears .log files left in the raw folder by an earlier run.
            If Directory.Exists(txt_raw.Text) Then TidyFolder(txt_raw.Text, False)

            If goahead Then
                Write("Beginning process " & Now() & "...")

                srcroot = Directory.GetDirectories(txt_sourceroot.Text)
                For folderloop = 0 To UBound(srcroot)
                    srcroot(folderloop) = FolderFromPath(srcroot(folderloop)) 'change the path to folder name
                    Write("Processing '" & srcroot(folderloop) & "'")
                    CheckForConfig(srcroot(folderloop), txt_raw.Text & IO.Path.DirectorySeparatorChar, "www." & srcroot(folderloop))
                    list_work.Refresh()
                    w3cfolder = Directory.GetDirectories(txt_sourceroot.Text & "\" & srcroot(folderloop))

                    Write(" About to merge from '" & w3cfolder(0) & "' to '" & txt_raw.Text & "\" & srcroot(folderloop))
                    MergeLogs(w3cfolder(0), txt_raw.Text & "\" & srcroot(folderloop) & ".log")
                    list_work.Refresh()

                    ' DoCmd returns the console text, which Write splits into one list entry per
                    ' line.
                    Write(DoCmd("""" & txt_perlpath.Text & "\perl.exe"" """ & txt_cgibin.Text & "\awstats.pl"" -config=" & srcroot(folderloop) & " -update"))
                    list_work.Refresh()
                    ' ReportName creates the folder itself and returns a path relative to the
                    ' report root, such as example\ followed by the MMYYYY folder.
                    If Not Directory.Exists(txt_reportroot.Text & "\" & ReportName(txt_reportroot.Text, srcroot(folderloop))) Then
                        Directory.CreateDirectory(txt_reportroot.Text & "\" & ReportName(txt_reportroot.Text, srcroot(folderloop)))
                    End If
                    Write(DoCmd("""" & txt_perlpath.Text & "\perl.exe"" """ & txt_cgibin.Text & "\awstats_buildstaticpages.pl"" -config=" & srcroot(folderloop) & " -dir=""" & txt_reportroot.Text & "\" & ReportName(txt_reportroot.Text, srcroot(folderloop)) & """\ -awstatsprog=""" & txt_cgibin.Text & "\awstats.pl"""))
                    ' Older months are rebuilt only when -h was given on the command line.
                    If Not skiphistoric Then Report_OldReports(srcroot(folderloop))
                    WriteIndexFile(txt_reportroot.Text, srcroot(folderloop))

                    list_work.Refresh()

                    ' Renaming stops these logs from being merged again next run; a log that
                    ' cannot be renamed stays .log and is merged again.
                    TidyFolder(w3cfolder(0), True)
                    ' Scrolls the list so the newest messages are visible.
                    list_work.TopIndex = list_work.Items.Count
                Next
            End If

            ' This runs even when a folder check failed, as long as the source root is there.
            If archiveday = Now.Day And Directory.Exists(txt_sourceroot.Text) Then ArchiveLogs()
            ' The raw merged files are removed, as AWStats has already read them in the update
            ' step.
            If Directory.Exists(txt_raw.Text) Then TidyFolder(txt_raw.Text, False)

            Write_Close()
        Catch
            logw.Close()
            Throw
        End Try
    End Sub
    Private Sub Write_Open()
        ' audit.log is in the working directory; AppendText creates it if absent and adds to the
        ' end otherwise.
        logw = File.AppendText("audit.log")
        logw.WriteLine("--LogProcess v1.0--Process Started--" & Now())
    End Sub
    Private Sub Write(ByVal s As String)
        ' Splitting makes each line of multi-line command output its own list item. A trailing
        ' newline gives an empty final item.
        If InStr(s, Environment.NewLine) > 0 Then
            Dim s2() As String = Split(s, Environment.NewLine)
            Dim sloop As Integer
            For sloop = 0 To UBound(s2)
                list_work.Items.Add(s2(sloop))
                logw.WriteLine(s2(sloop))
            Next
        Else
            list_work.Items.Add(s)
            logw.WriteLine(s)
        End If
    End Sub
    Private Sub Write_Close()
        logw.WriteLine("--LogProcess v1.0--Service Stopped Normally--" & Now())
        logw.Flush()
        logw.Close()
        logw = Nothing
        log = Nothing
    End Sub
    Private Sub CheckForConfig(ByVal name As String, ByVal logfile As String, ByVal domain As String)
        Dim inHandle As Integer
        Dim outHandle As Integer
        Dim Line As String

        ' An existing config is left as it is, so edits made to it by hand are kept.
        If File.Exists(txt_cgibin.Text & "\awstats." & name & ".conf") Then
        Else
            If File.Exists(txt_cgibin.Text & "\awstats.prototype.conf") Then
                Write("Creating config file for domain '" & name & "'")
                inHandle = FreeFile()
                FileOpen(inHandle, txt_cgibin.Text & "\awstats.prototype.conf", OpenMode.Input)
                outHandle = FreeFile()
                FileOpen(outHandle, txt_cgibin.Text & "\awstats." & name & ".conf", OpenMode.Output)

                Do Until EOF(inHandle)
                    Line = LineInput(inHandle)
                    ' The placeholders are replaced only when they fill the whole line exactly;
                    ' extra spaces leave the line copied unchanged.
                    If Line = "<<LOGFILE>>" Then
                        Line = "LogFile=""" & logfile & name & ".log" & """"
                    End If
                    If Line = "<<DOMAIN>>" Then
                        Line = "SiteDomain=""" & domain & """"
                    End If
                    Print(outHandle, Line & vbCrLf)
                Loop
                FileClose(inHandle)
                FileClose(outHandle)
                Write("..done")
            Else
                Write("ERR: Unable to locate prototype config, domain '" & name & "' will not be parsed.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' The raw file is truncated first. Every .log file is then appended in name order, so AWStats
    ''' reads the records oldest first, and a file that cannot be opened is skipped and left in place.
    ''' </summary>
    Private Sub MergeLogs(ByVal iisfolder As String, ByVal rawfile As String)

        Dim count As Integer
        Dim Line As String
        Dim rawlog As Integer
        Dim iismain As Integer
        Dim files() As String

        rawlog = FreeFile()
        ' Output mode truncates the raw file, so it holds only this run's logs.
        FileOpen(rawlog, rawfile, OpenMode.Output)
        Write("  - Raw file opened '" & rawfile & "'")

        files = Directory.GetFiles(iisfolder)
        Array.Sort(files)
        For count = 0 To UBound(files)
            ' The suffix test is case-sensitive, so a file ending ".LOG" is not merged.
            If Strings.Right(files(count), 4) = ".log" Then
                Try
                    iismain = FreeFile()
                    FileOpen(iismain, files(count), OpenMode.Input)
                    Do Until EOF(iismain)
                        Line = LineInput(iismain)
                        PrintLine(rawlog, Line)
                    Loop
                    Write("  -- File '" & files(count) & "' merged.")
                    FileClose(iismain)
                Catch
                    FileClose(iismain)
                    Write(" -- WARNING: Could not access " & files(count) & " - perhaps it's locked by IIS")
                End Try
            End If
        Next

        FileClose(rawlog)

    End Sub
    ''' <summary>
    ''' dom must contain a dot. The month has two digits, as in Report_OldReports, so month 3 gives
    ''' "03" followed by the four-digit year. This call also creates the folder.
    ''' </summary>
    Private Function ReportName(ByVal reppath As String, ByVal dom As String) As String
        ' Takes the text before the first dot, so example.com gives example.
        Dim domname As String = Strings.Left(dom, InStr(dom, ".") - 1)
        Dim n As String = Format(Now.Month, "00") & Now.Year

        If Not Directory.Exists(reppath & "\" & domname & "\" & n) Then
            Directory.CreateDirectory(reppath & "\" & domname & "\" & n)
        End If

        ReportName = domname & "\" & n

    End Function
    Private Sub WriteIndexFile(ByVal folder As String, ByVal dom As String)
        Dim folders() As String 'all folders in this domain
        Dim count As Integer
        Dim handle As Integer
        ' Index pages live in the folder named before the first dot, which ReportName and
        ' Report_OldReports also use.
        folder = folder & "\" & Strings.Left(dom, InStr(dom, ".") - 1)  'full path to domain folder
        ' Every month folder present is listed, including ones made by Report_OldReports.
        folders = Directory.GetDirectories(folder)
        handle = FreeFile()
        FileOpen(handle, folder & "\default.asp", OpenMode.Output)
        Write("  - Raw file opened '" & folder & "\default.asp'")

        PrintLine(handle, "<html><head><title>Web Stats - " & dom & "</title></head><body>")
        PrintLine(handle, "<b><u>Website stats for : " & dom & "</u></b><br><br>")
        PrintLine(handle, "<ul>")
        For count = 0 To UBound(folders)
            ' The link points at the page awstats_buildstaticpages.pl writes. The label splits the
            ' folder name before its last four characters, so MMYYYY is shown as MM/YYYY.
            PrintLine(handle, "<li><a href=""" & FolderFromPath(folders(count)) & "/awstats." & dom & ".html"">" & Strings.Left(FolderFromPath(folders(count)), FolderFromPath(folders(count)).Length - 4) & "/" & Strings.Right(FolderFromPath(folders(count)), 4) & "</a></li>")
        Next
        PrintLine(handle, "</ul>")
        PrintLine(handle, "</body></html>")

        FileClose(handle)
    End Sub
    Private Sub Report_OldReports(ByVal dom As String)
        Dim logs() As String
        Dim loopcount As Integer
        Dim logfile As String
        Dim domname As String

        ' log-db is looked for beside the cgi-bin folder, one level up.
        logs = Directory.GetFiles(txt_cgibin.Text & "\..\log-db")
        For loopcount = 0 To UBound(logs)
            ' Drops the first 14 characters of the file name. For an AWStats history file such as
            ' awstatsMMYYYY.example.com.txt, that is "awstats", the six-character month and year,
            ' and the dot, which leaves the config name plus .txt.
            logfile = Strings.Right(FolderFromPath(logs(loopcount)), FolderFromPath(logs(loopcount)).Length - 14)
            If logfile = dom & ".txt" Then
                domname = Strings.Left(dom, InStr(dom, ".") - 1)
                ' Characters 8 and 9 of the file name are the month, and 10 to 13 are the year.
                ' Mid(…, 8, 6) gives the MMYYYY folder name.
                Write("   Passing over old month : " & Mid(FolderFromPath(logs(loopcount)), 8, 2))
                ' A month whose folder already exists is skipped, so each old month is built only
                ' once.
                If Not Directory.Exists(txt_reportroot.Text & "\" & domname & "\" & Mid(FolderFromPath(logs(loopcount)), 8, 6)) Then
                    Directory.CreateDirectory(txt_reportroot.Text & "\" & domname & "\" & Mid(FolderFromPath(logs(loopcount)), 8, 6))
                    Write(DoCmd("""" & txt_perlpath.Text & "\perl.exe"" """ & txt_cgibin.Text & "\awstats_buildstaticpages.pl"" -config=" & dom & " -month=" & Mid(FolderFromPath(logs(loopcount)), 8, 2) & " -year=" & Mid(FolderFromPath(logs(loopcount)), 10, 4) & " -dir=""" & txt_reportroot.Text & "\" & domname & "\" & Mid(FolderFromPath(logs(loopcount)), 8, 6) & """ -awstatsprog=""" & txt_cgibin.Text & "\awstats.pl"""))
                End If

            End If
        Next
    End Sub
    Private Function DoCmd(ByVal c As String) As String
        Dim objProcess As New Diagnostics.Process
        Dim sIn As StreamWriter
        Dim sOut As StreamReader
        Dim sError As StreamReader
        Dim result As String

        ' The command is typed into cmd.exe's standard input, followed by exit, so the shell
        ' parses the quoting. The returned text also holds cmd's banner and prompt lines.
        objProcess.StartInfo.FileName = "cmd.exe"
        objProcess.StartInfo.UseShellExecute = False
        objProcess.StartInfo.CreateNoWindow = True
        objProcess.StartInfo.RedirectStandardInput = True
        objProcess.StartInfo.RedirectStandardOutput = True
        objProcess.StartInfo.RedirectStandardError = True

        Write("Command thread started at: " & Now())

        objProcess.Start()

        sIn = objProcess.StandardInput
        sIn.AutoFlush = True
        sOut = objProcess.StandardOutput
        sError = objProcess.StandardError

        sIn.Write(c & Environment.NewLine)
        sIn.Write("exit" & Environment.NewLine)
        ' Standard error is read too, or a tool that fills its pipe would wait on it for ever.
        sError.ReadToEndAsync()
        ' ReadToEnd returns only when cmd closes its output, so the 10-second wait below begins
        ' after the command has finished writing.
        result = sOut.ReadToEnd()

        If Not objProcess.WaitForExit(10000) Then
            ' If cmd has not exited after 10 seconds it is killed. The second wait lets ExitTime
            ' and ExitCode be read.
            objProcess.Kill()
            objProcess.WaitForExit()
        End If

        Write("Command thread exited at: " & objProcess.ExitTime() & ". Exit Code: " & objProcess.ExitCode())

        sIn.Close()
        sOut.Close()
        sError.Close()
        objProcess.Close()

        DoCmd = result

    End Function
    Private Sub TidyFolder(ByVal path As String, ByVal marktoarchive As Boolean)
        Dim filelist() As String
        Dim counter As Integer
        filelist = Directory.GetFiles(path)

        ' True renames each .log to .old in the same folder. False deletes the .log files. Other
        ' extensions are left alone either way.
        If marktoarchive Then
            For counter = 0 To UBound(filelist)
                Try
                    If Strings.Right(filelist(counter), 4) = ".log" Then
                        ' File.Move throws if the .old name already exists; the catch logs it and
                        ' the .log stays for the next run.
                        File.Move(filelist(counter), Strings.Left(filelist(counter), filelist(counter).Length - 4) & ".old")
                    End If
                Catch
                    Write("Unable to rename '" & filelist(counter) & "', perhaps it's locked by IIS?")
                End Try
            Next
        Else
            For counter = 0 To UBound(filelist)
                Try
                    If Strings.Right(filelist(counter), 4) = ".log" Then
                        File.Delete(filelist(counter))
                    End If
                Catch
                    Write("Unable to rename '" & filelist(counter) & "', perhaps it's locked by IIS?")
                End Try
            Next
        End If
    End Sub
    Private Sub ArchiveLogs()
        ' Local arrays that hide the fields of the same names. Here srcroot keeps full paths,
        ' which GetDirectories needs.
        Dim srcroot() As String
        Dim loopcount As Integer
        Dim w3cfolder() As String
        Dim filelist() As String
        Dim counter As Integer
        Dim destination As String

        srcroot = Directory.GetDirectories(txt_sourceroot.Text)
        For loopcount = 0 To UBound(srcroot)
            w3cfolder = Directory.GetDirectories(srcroot(loopcount))
            Write("Archiving contents of folder: " & w3cfolder(0))
            filelist = Directory.GetFiles(w3cfolder(0))
            For counter = 0 To UBound(filelist)
                ' Only logs that Process has already renamed are archived.
                If Strings.Right(filelist(counter), 4) = ".old" Then
                    If Not Directory.Exists(txt_archive.Text & "\" & FolderFromPath(srcroot(loopcount))) Then
                        Directory.CreateDirectory(txt_archive.Text & "\" & FolderFromPath(srcroot(loopcount)))
                        Write(" - No archive for this domain so creating folder.")
                    End If
                    destination = txt_archive.Text & "\" & FolderFromPath(srcroot(loopcount)) & "\" & FolderFromPath(filelist(counter))
                    ' The .old suffix becomes .log again, so ex1.old is stored as
                    ' archive\site\ex1.log.
                    destination = Strings.Left(destination, Len(destination) - 4) & ".log"
                    Write(" - '" & w3cfolder(0) & "\" & FolderFromPath(filelist(counter)) & "' --> '" & destination & "'")
                    Try
                        File.Move(w3cfolder(0) & "\" & FolderFromPath(filelist(counter)), destination)
                    Catch
                        Write(" - WARNING: Could not move '" & FolderFromPath(filelist(counter)) & "' into archive, perhaps IIS has it locked?")
                    End Try
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Returns the text after the last backslash or IO.Path.DirectorySeparatorChar. path must contain
    ''' one of them, because with none the loop reaches Mid with a start of 0.
    ''' </summary>
    Private Function FolderFromPath(ByVal path As String) As String
        Dim file As String = Nothing
        Dim counter As Integer
        Dim firstback As Boolean = False
        For counter = path.Length To 0 Step -1
            If Not firstback Then
                If Mid(path, counter, 1) <> "\" And Mid(path, counter, 1) <> IO.Path.DirectorySeparatorChar Then
                    file = file & Mid(path, counter, 1)
                Else
                    firstback = True
                End If
            End If
        Next
        file = StrReverse(file)
        FolderFromPath = file
    End Function
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Deletes the .log files in the raw folder, the same cleanup that Process does before and
        ' after a run.
        TidyFolder(txt_raw.Text, False)
    End Sub
End Class
