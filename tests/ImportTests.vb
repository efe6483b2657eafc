Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Mono.Data.Sqlite

''' <summary>
''' The program run as users run it: the built exe as a process, from a folder of its own that
''' holds the config, the CSV files and the log, with the SQL Server stand-in on loopback.
''' </summary>
Public Class ImportTests
    Implements IDisposable

    ''' <summary>
    ''' A new, uniquely named folder per instance, so runs do not share config, CSV files or log.
    ''' </summary>
    Private ReadOnly csFolder As String = Path.Combine(Path.GetTempPath(), "CSVImporter.Tests." & Guid.NewGuid().ToString("N"))
    Private ReadOnly csConfig As String = Path.Combine(csFolder, "CSVImporter_Config.mdb")
    Private ReadOnly csDestination As String = Path.Combine(csFolder, "destination.sqlite")
    Private coServer As Process

    Public Sub New()
        Directory.CreateDirectory(csFolder)
        ' The exe, any file whose name starts with it, and the System.*.dll files are copied, so
        ' the program runs from this folder and logs there.
        For Each lsFile As String In Directory.GetFiles(Application.StartupPath, "CSVImporter.exe*").Concat(Directory.GetFiles(Application.StartupPath, "System.*.dll"))
            File.Copy(lsFile, Path.Combine(csFolder, Path.GetFileName(lsFile)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server exists only if StartServer ran. Deleting the folder recursively removes the
        ' config, the CSV files, the destination and the log.
        If coServer IsNot Nothing Then coServer.Kill()
        Directory.Delete(csFolder, True)
    End Sub

    Private Shared Sub Execute(ByVal _sFile As String, ByVal _sSQL As String, ByVal ParamArray _oValues() As Object)
        Using loDB As New SqliteConnection("Data Source=" & _sFile), loCommand As New SqliteCommand(_sSQL, loDB)
            For liIndex As Integer = 0 To _oValues.Length - 1
                loCommand.Parameters.AddWithValue("@p" & liIndex, _oValues(liIndex))
            Next
            loDB.Open()
            loCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The table's rows in insertion order, each as its values joined by "|".
    ''' </summary>
    Private Function Rows(ByVal _sTable As String) As List(Of String)
        Dim loRows As New List(Of String)

        ' Ordering by rowid gives insertion order. The table name is concatenated into the SQL, so
        ' only the tests' own names go here.
        Using loDB As New SqliteConnection("Data Source=" & csDestination), loCommand As New SqliteCommand("SELECT Name, Street, Phone, Phone2 FROM " & _sTable & " ORDER BY rowid", loDB)
            loDB.Open()
            Using loReader As SqliteDataReader = loCommand.ExecuteReader()
                While loReader.Read()
                    ' A NULL column becomes an empty string, so a row holding only Name reads
                    ' "Kept|||".
                    loRows.Add(String.Join("|", Enumerable.Range(0, 4).Select(Function(i) loReader.GetValue(i).ToString())))
                End While
            End Using
        End Using
        Return loRows
    End Function

    ''' <summary>
    ''' The config from the shipped schema, with the mappings in the column [Job]: the CSV header
    ''' names name, street, phone and mobile go to Name, Street, Phone and Phone2.
    ''' </summary>
    Private Sub MakeConfig()
        ' The schema script and the added column run as one multi-statement batch.
        Execute(csConfig, File.ReadAllText(Path.Combine(Application.StartupPath, "CSVImporter_Config.sql")) & "ALTER TABLE [FieldsNames] ADD COLUMN [Job] TEXT;")
        ' The CSV header names go into the new Job column, one for each destination column.
        Execute(csConfig, "INSERT INTO [FieldsNames] VALUES (1, 'Name', 'Name', @p0), (2, 'Street', 'Street', @p1), (3, 'Phone', 'Phone', @p2), (4, 'Phone2', 'Phone2', @p3)", "name", "street", "phone", "mobile")
    End Sub

    ''' <summary>
    ''' A job that reads _sCsv, written to a file of the same name as the job, into _sTable.
    ''' </summary>
    Private Sub AddJob(ByVal _iId As Integer, ByVal _bEnabled As Boolean, ByVal _sCnnString As String, ByVal _sTable As String, ByVal _bConcatShortLines As Boolean, ByVal _sCsv As String)
        Dim lsSource As String = Path.Combine(csFolder, _sTable & ".csv")

        File.WriteAllText(lsSource, _sCsv)
        ' 'Job' matches the column MakeConfig adds. ';' and the quote character are the separator
        ' and quote the tests' CSV text uses.
        Execute(csConfig, "INSERT INTO [Databases] VALUES (@p0, @p1, @p2, @p3, @p4, 'Job', @p5, ';', '""', @p6)", _iId, _bEnabled, _sTable & " job", _sCnnString, _sTable, lsSource, _bConcatShortLines)
    End Sub

    ''' <summary>
    ''' Starts the stand-in on a free port, on a destination that holds _sTables, and returns the
    ''' connection string of a job.
    ''' </summary>
    Private Function StartServer(ByVal ParamArray _sTables() As String) As String
        ' Port 0 makes the system choose a free port, which is released again before the server
        ' binds it.
        Dim loListener As New TcpListener(IPAddress.Loopback, 0)
        Dim liPort As Integer
        Dim loInfo As New ProcessStartInfo("mono")

        For Each lsTable As String In _sTables
            Execute(csDestination, "CREATE TABLE " & lsTable & " (Name TEXT, Street TEXT, Phone TEXT, Phone2 TEXT)")
        Next
        loListener.Start()
        liPort = CType(loListener.LocalEndpoint, IPEndPoint).Port
        loListener.Stop()

        loInfo.Arguments = String.Format("""{0}"" {1} ""{2}""", Path.Combine(Application.StartupPath, "SqlServer.exe"), liPort, csDestination)
        loInfo.UseShellExecute = False
        loInfo.RedirectStandardOutput = True
        coServer = Process.Start(loInfo)
        ' Waiting for the server's Listening line ensures it accepts connections before the
        ' program tries to connect.
        coServer.StandardOutput.ReadLine()

        Return "Provider=SQLOLEDB;Data Source=127.0.0.1," & liPort & ";Initial Catalog=Import;User ID=importer;Password=secret"
    End Function

    ''' <summary>
    ''' Runs the program to its end, outside debug mode, and returns its log.
    ''' </summary>
    Private Function Run() As String
        Dim loInfo As New ProcessStartInfo("mono", """" & Path.Combine(csFolder, "CSVImporter.exe") & """")
        Dim lsLog As String = Path.Combine(csFolder, "CSVImporter.log")

        loInfo.UseShellExecute = False
        loInfo.WorkingDirectory = csFolder
        ' An empty registry folder of its own means the debug flag is not set, so the program runs
        ' outside debug mode.
        loInfo.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(csFolder, "registry")
        Using loProcess As Process = Process.Start(loInfo)
            ' After 60 seconds the process is killed and the test fails, rather than hanging the
            ' suite.
            If Not loProcess.WaitForExit(60000) Then
                loProcess.Kill()
                Assert.Fail("CSVImporter did not exit.")
            End If
        End Using

        ' With no log, the result is the empty string, so a clean run compares equal to
        ' String.Empty.
        Return If(File.Exists(lsLog), File.ReadAllText(lsLog), String.Empty)
    End Function

    <Fact>
    Public Sub WithoutConfigTheErrorIsLoggedAndTheProgramExits()
        ' There is no config file, and a missing database fails to open, so OpenOLEDB logs the
        ' error.
        Assert.Matches("; Error; CSVImporter\.frmDebug Boolean OpenOLEDB\(", Run())
    End Sub

    <Fact>
    Public Sub AJobWhoseServerDoesNotAnswerIsLoggedAndTheProgramExits()
        Dim loListener As New TcpListener(IPAddress.Loopback, 0)

        loListener.Start()
        ' The port is bound and released, so nothing listens on it; Connect Timeout=3 keeps the
        ' failed connect short.
        loListener.Stop()
        MakeConfig()
        AddJob(1, True, "Data Source=127.0.0.1," & CType(loListener.LocalEndpoint, IPEndPoint).Port & ";Connect Timeout=3", "Contacts", False, "name;phone" & vbCrLf)

        Assert.Matches("; Error; CSVImporter\.frmDebug Boolean OpenSQLDB\(", Run())
    End Sub

    <Fact>
    Public Sub ImportFillsTheTablesOfEnabledJobsOnly()
        Dim lsCnnString As String = StartServer("Contacts", "Others")

        ' Afterwards "Earlier run" is gone from Contacts, while Others keeps its row because its
        ' job is disabled.
        Execute(csDestination, "INSERT INTO Contacts (Name) VALUES ('Earlier run')")
        Execute(csDestination, "INSERT INTO Others (Name) VALUES ('Kept')")
        MakeConfig()
        AddJob(1, True, lsCnnString, "Contacts", False, "name;street;phone" & vbCrLf & "Ann;Elm Street;555 123" & vbCrLf & "Bob;Oak Street;555 456" & vbCrLf)
        AddJob(2, False, lsCnnString, "Others", False, "name;street;phone" & vbCrLf & "Cid;Ash Street;555 789" & vbCrLf)

        Assert.Equal(String.Empty, Run())
        ' The CSV has no mobile column, so Phone2 stays empty.
        Assert.Equal({"Ann|Elm Street|555 123|", "Bob|Oak Street|555 456|"}, Rows("Contacts"))
        Assert.Equal({"Kept|||"}, Rows("Others"))
    End Sub

    <Fact>
    Public Sub CsvRulesShapeTheRowsThatAreSaved()
        Dim lsCnnString As String = StartServer("Contacts")
        Dim lsLong As String = New String("s"c, 101)
        Dim lsLog As String

        MakeConfig()
        AddJob(1, True, lsCnnString, "Contacts", True, String.Join(vbCrLf,
            "name;street;phone;mobile",
            """Doe; John"";'Elm Street';+49 (30) 123-45;12a3",
            "Long;" & lsLong & ";555;",
            "Broken;First",
            " Part;777;",
            "NoPhone;Ash Street;12a3;",
            "Too;many;fields;555;5",
            "Last;Oak Street;;(0)555"))

        lsLog = Run()
        ' Traced: the ';' inside quotes becomes a space, giving two spaces. Single quotes are
        ' stripped, and mobile 12a3 is dropped. The 101-character street is cut to 96 plus "...".
        ' Broken's short line is joined with " Part". NoPhone's row is left out, and Last keeps an
        ' empty phone.
        Assert.Equal({"Doe  John|Elm Street|+49 (30) 123-45|",
                      "Long|" & lsLong.Substring(0, 96) & "...|555|",
                      "Broken|First Part|777|",
                      "Last|Oak Street||(0)555"}, Rows("Contacts"))
        Assert.Matches("; Error; CSVImporter\.frmDebug Void CopyData\(CSVImporter\.clsDatabase\); Wrong CSV row: 6  Data: Too;many;fields;555;5; ", lsLog)
        ' Only the overlong row is logged, so NoPhone's row is dropped without an error line.
        Assert.Single(lsLog.Split(ChrW(10)), Function(l) l.Contains("; Error; "))
    End Sub

End Class
