Imports System.Text.RegularExpressions

''' <summary>Export, old-folder cleanup, open folder, unattended run and debug switch.</summary>
Public Class ExportTests
    Inherits AppFolderTest

    ''' <summary>
    ''' Both folders sit in the program folder, which AppFolderTest empties before each test.
    ''' </summary>
    Private ReadOnly mstrDdl As String = Path.Combine(AppDir, "ddl")
    Private ReadOnly mstrLog As String = Path.Combine(AppDir, "Log")

    ''' <summary>
    ''' Connects to the sample DB, sets the schema box and the dated-folder check, and exports. The
    ''' form is returned so its log and lists can be inspected.
    ''' </summary>
    Private Function ConnectAndExport(Optional strSchema As String = "public", Optional bolDated As Boolean = False) As renriTix.frmMain
        Dim frm = OpenForm()
        Connect(frm)
        frm.txtScheama.Text = strSchema
        frm.chkFolderYMD.Checked = bolDated
        frm.cmdPutFile.PerformClick()
        Return frm
    End Function

    <Fact>
    Public Sub Export_WritesOneFilePerObjectAndLogsTheFailingOne()
        Dim strOut As String = Path.Combine(mstrDdl, HOST & "-" & DB)
        Directory.CreateDirectory(strOut)
        ' A stale file in the target folder must be gone after the export.
        File.WriteAllText(Path.Combine(strOut, "OLD_gone.sql"), "old")

        Dim frm = ConnectAndExport()

        ' Runs of whitespace in each item become one space, so column padding doesn't matter; each
        ' item reads type, name, schema.
        Dim strObjects As String = String.Join(vbLf, frm.lstObject.Items.Cast(Of String).Select(Function(s) Regex.Replace(s, "\s+", " ")))
        For Each strItem In {"VIEW v_orders public", "MATERIALIZED VIEW mv_order_total public", "SEQUENCE order_seq public",
                             "FUNCTION touch_updated_at public", "TRIGGER trg_orders_touch public", "FDW_SERVER remote_srv public", "FDW items public"}
            Assert.Contains(strItem, strObjects)
        Next
        ' The FDW server's name shows in the log as well.
        Assert.Contains("remote_srv", LogText(frm))
        Assert.Equal(strOut, frm.txtFolderPut.Text)
        Assert.False(File.Exists(Path.Combine(strOut, "OLD_gone.sql")))

        ' Files are named type, underscore, object name, with spaces in the type kept, as in
        ' "MATERIALIZED VIEW_mv_order_total.sql". They are read as UTF-8.
        Dim fileText = Function(strName As String) File.ReadAllText(Path.Combine(strOut, strName & ".sql"), Text.Encoding.UTF8)
        Assert.StartsWith("CREATE VIEW public.v_orders", fileText("VIEW_v_orders"))
        Assert.Contains("FROM orders", fileText("MATERIALIZED VIEW_mv_order_total"))
        ' 9223372036854775807 is the bigint maximum, the default maximum of a bigint sequence.
        Assert.Contains("public , order_seq , bigint , 1 , 9223372036854775807 , 1 , NO", fileText("SEQUENCE_order_seq"))
        Assert.Contains("CREATE OR REPLACE FUNCTION public.touch_updated_at()", fileText("FUNCTION_touch_updated_at"))
        Assert.Contains("CREATE TRIGGER trg_orders_touch BEFORE UPDATE ON orders", fileText("TRIGGER_trg_orders_touch"))
        ' Server options are written one per line, separated by CRLF.
        Assert.Contains("host=127.0.0.1" & vbCrLf & "port=55432" & vbCrLf & "dbname=remote", fileText("FDW_SERVER_remote_srv"))
        Assert.Contains("CREATE FOREIGN TABLE public.items", fileText("FDW_items"))
        ' 0xEF is the first byte of the UTF-8 byte order mark, so files are written with a BOM.
        Assert.Equal(&HEF, File.ReadAllBytes(Path.Combine(strOut, "FDW_items.sql"))(0))

        '-- The aggregate makes pg_get_functiondef fail: it goes to the error log, and the rest is written.
        Assert.False(File.Exists(Path.Combine(strOut, "FUNCTION_text_concat.sql")))
        ' Errors go to ExportDDL*.log in the Log folder, naming the object type and name.
        Dim strErrLog As String = ReadFiles(mstrLog, "ExportDDL*.log")
        Assert.Contains("FUNCTION : text_concat", strErrLog)
        Assert.Contains(" ERROR : ", strErrLog)
    End Sub

    <Fact>
    Public Sub Export_SchemaTypedInCapitals_KeepsTheFdwServer()
        ' Typing the schema as "Public" must still export the FDW server file.
        ConnectAndExport("Public")

        Assert.True(File.Exists(Path.Combine(mstrDdl, HOST & "-" & DB, "FDW_SERVER_remote_srv.sql")))
    End Sub

    <Fact>
    Public Sub Export_DatedFolder_CleansOldFoldersOnceADayByHand()
        Dim strToday As String = Now.ToString("yyyyMMdd")
        ' A folder 33 days old is removed and one 32 days old is kept, so the cut falls between
        ' them.
        Dim strOld As String = Path.Combine(mstrDdl, Now.AddDays(-33).ToString("yyyyMMdd"))
        Dim strLimit As String = Path.Combine(mstrDdl, Now.AddDays(-32).ToString("yyyyMMdd"))
        ' The subfolder inside shows the old folder is removed with its contents.
        Directory.CreateDirectory(Path.Combine(strOld, "x-y"))
        Directory.CreateDirectory(strLimit)

        Dim frm = ConnectAndExport(bolDated:=True)

        Assert.True(File.Exists(Path.Combine(mstrDdl, strToday, HOST & "-" & DB, "VIEW_v_orders.sql")))
        Assert.False(Directory.Exists(strOld))
        Assert.True(Directory.Exists(strLimit))
        ' The cleanup date is saved as today in the control file.
        Assert.Contains("FOLDER_DELETE_YMD:" & strToday, File.ReadAllText(Path.Combine(AppDir, "Setting", "renriTix_frmMain_Control.ini")))

        ' Recreated after today's cleanup, the old folder survives a second export the same day.
        Directory.CreateDirectory(strOld)
        frm.cmdPutFile.PerformClick()
        Assert.True(Directory.Exists(strOld))
    End Sub

    <Fact>
    Public Sub OpenFolder_StartsExplorerOnTheExportFolder()
        ' Puts a shell script named explorer.exe first on PATH. It appends its first argument to
        ' opened.txt, so the folder the program opens can be read back. The chmod and the ":" PATH
        ' separator need a Unix host, as the mono run does.
        Dim strBin As String = Path.Combine(Path.GetTempPath(), "renritix-explorer")
        Dim strOpened As String = Path.Combine(strBin, "opened.txt")
        Directory.CreateDirectory(strBin)
        File.Delete(strOpened)
        File.WriteAllText(Path.Combine(strBin, "explorer.exe"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & strOpened & """" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(strBin, "explorer.exe")).WaitForExit()
        Dim strPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", strBin & ":" & strPath)
        Try
            Dim frm = OpenForm()
            Connect(frm)
            ' Before any export the ddl folder is opened; after it, the export folder.
            frm.cmdOpenFolderPut.PerformClick()
            frm.cmdPutFile.PerformClick()
            frm.cmdOpenFolderPut.PerformClick()

            ' The script runs in its own process, so the test waits up to 50 × 100 ms, five
            ' seconds, for both lines.
            For ii As Integer = 1 To 50
                If File.Exists(strOpened) AndAlso File.ReadAllLines(strOpened).Length = 2 Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal({mstrDdl, Path.Combine(mstrDdl, HOST & "-" & DB)}, File.ReadAllLines(strOpened))
        Finally
            ' PATH is restored even when an assert fails.
            Environment.SetEnvironmentVariable("PATH", strPath)
        End Try
    End Sub

    <Fact>
    Public Sub DebugMode_WritesTheExportSqlToAFile()
        ' The file's presence alone turns debug on; an empty one is enough.
        File.WriteAllText(Path.Combine(AppDir, "DebugMode.txt"), "")

        ConnectAndExport()

        ' In debug mode the export's SQL goes to ExportDDL*.sql in the Log folder.
        Assert.Contains("FROM pg_foreign_server s", ReadFiles(mstrLog, "ExportDDL*.sql"))
    End Sub

    <Fact>
    Public Sub UnattendedRun_ExportsEachSavedDbSkipsTheBadOneAndCloses()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "renritix-auto")
        If Directory.Exists(strDir) Then Directory.Delete(strDir, True)
        Directory.CreateDirectory(Path.Combine(strDir, "Setting"))
        ' A copy of the exe and DLLs in a fresh folder gives the run its own Setting, Log and ddl
        ' folders.
        For Each strFile In Directory.GetFiles(AppDir).Where(Function(f) f.EndsWith(".dll") OrElse f.Contains("renriTix.exe"))
            File.Copy(strFile, Path.Combine(strDir, Path.GetFileName(strFile)))
        Next
        Dim b64 = Function(s As String) Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(s))
        Dim strDbList As String = Path.Combine(strDir, "Setting", "renriTix_DbList_PostgreSQL.ini")
        Dim strSetting As String = Path.Combine(strDir, "Setting", "renriTix_frmMain_Setting.ini")
        ' The first entry points at DB remote with a wrong password and must fail; the second is
        ' the good sample entry.
        File.WriteAllLines(strDbList, {
            String.Join(vbTab, HOST, "remote", USER, PORT, b64("wrong")),
            String.Join(vbTab, HOST, DB, USER, PORT, b64(PASSWORD))})
        ' The settings file holds a different host. It must be unchanged after the run, as must
        ' the DB list.
        File.WriteAllText(strSetting, "HOST_NAME:10.9.9.9" & vbCrLf)
        ' The control file already records today, yet the 40-day-old folder is still expected to
        ' be gone after the run.
        File.WriteAllText(Path.Combine(strDir, "Setting", "renriTix_frmMain_Control.ini"), "FOLDER_DELETE_YMD:" & Now.ToString("yyyyMMdd") & vbCrLf)
        Dim strOld As String = Path.Combine(strDir, "ddl", Now.AddDays(-40).ToString("yyyyMMdd"))
        Directory.CreateDirectory(strOld)
        Dim strlstBefore = {File.ReadAllText(strDbList), File.ReadAllText(strSetting)}

        ' /S:AUTO starts the unattended run, which must export and close itself within 120000 ms,
        ' two minutes.
        Using objProc = Process.Start(New ProcessStartInfo("mono", "renriTix.exe /S:AUTO") With {.WorkingDirectory = strDir, .UseShellExecute = False})
            Assert.True(objProc.WaitForExit(120000), "the unattended run did not close itself")
        End Using

        Assert.True(File.Exists(Path.Combine(strDir, "ddl", HOST & "-" & DB, "VIEW_v_orders.sql")))
        ' The failed entry leaves no export folder.
        Assert.False(Directory.Exists(Path.Combine(strDir, "ddl", HOST & "-remote")))
        Assert.False(Directory.Exists(strOld))
        Dim strLog As String = ReadFiles(Path.Combine(strDir, "Log"), "*.log")
        Assert.Contains("[ERROR] : PostgreSQL.に接続できませんでした.", strLog)
        ' Only one entry reached the export.
        Assert.Equal(1, Regex.Matches(strLog, "Start Export DDL").Count)
        Assert.Equal(strlstBefore, {File.ReadAllText(strDbList), File.ReadAllText(strSetting)})
    End Sub
End Class
