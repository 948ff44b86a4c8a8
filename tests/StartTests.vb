''' <summary>Start, clear, close and the log list's colours.</summary>
Public Class StartTests
    Inherits AppFolderTest

    <Fact>
    Public Sub Start_RestoresWhatTheLastCloseSaved()
        Dim frm = OpenForm()
        ' A password with non-ASCII letters checks the Base64 round trip through UTF-8.
        FillBoxes(frm, "10.1.2.3", "5433", "user1", "pässwörd", "db1")
        ' A list item with five tab-separated fields, so loading keeps it.
        frm.lstDbList.Items.Add("10.1.2.3" & vbTab & "db1" & vbTab & "user1" & vbTab & "5433" & vbTab & "pw1")
        frm.chkFolderYMD.Checked = True
        frm.txtFolderDeleteYMD.Text = "20261201"
        frm.Location = New Point(40, 30)
        ' Closing saves the boxes, list, check box, date and position; the second form reads them
        ' back.
        frm.Close()

        frm = OpenForm()
        ' The size comes back as 617 by 472, though the test never set it.
        Assert.Equal(New Size(617, 472), frm.Size)
        ' The title carries " ver : " and a major.minor number.
        Assert.Matches(" ver : \d+\.\d+", frm.Text)
        Assert.Equal({"10.1.2.3", "5433", "user1", "pässwörd", "db1"},
                     {frm.txtNpgSQLHostName.Text, frm.txtNpgSQLPort.Text, frm.txtNpgSQLUserName.Text, frm.txtNpgSQLPassword.Text, frm.txtNpgSQLDbName.Text})
        Assert.Equal({"10.1.2.3" & vbTab & "db1" & vbTab & "user1" & vbTab & "5433" & vbTab & "pw1"}, frm.lstDbList.Items.Cast(Of String))
        Assert.True(frm.chkFolderYMD.Checked)
        Assert.Equal("20261201", frm.txtFolderDeleteYMD.Text)
        Assert.Equal(New Point(40, 30), frm.Location)
    End Sub

    <Fact>
    Public Sub Clear_EmptiesTheBoxesAndPutsBackPort5432()
        Dim frm = OpenForm()
        FillBoxes(frm, "10.1.2.3", "5433", "user1", "pw1", "db1")

        ' Clear empties every box but puts back 5432, PostgreSQL's default port.
        frm.cmdPostgreSQLClear.PerformClick()

        Assert.Equal({"", "5432", "", "", ""},
                     {frm.txtNpgSQLHostName.Text, frm.txtNpgSQLPort.Text, frm.txtNpgSQLUserName.Text, frm.txtNpgSQLPassword.Text, frm.txtNpgSQLDbName.Text})
    End Sub

    <Fact>
    Public Sub Close_SavesSettingsAndWritesTheLogList()
        Dim strLogDir As String = Path.Combine(AppDir, "Log")
        Dim frm = OpenForm()
        frm.Close()
        '-- An empty log list writes no file.
        Assert.Equal("", ReadFiles(strLogDir, "*.log"))

        frm = OpenForm()
        FillBoxes(frm, "10.1.2.3", "5433", "user1", "pässwörd", "db1")
        frm.lstLog.Items.Add("a line of the log")
        ' The close button saves settings the same way a window close does.
        frm.cmdClose.PerformClick()

        ' Settings are saved as KEY:value lines, and the password as Base64 of its UTF-8 bytes.
        Dim strSetting As String = File.ReadAllText(Path.Combine(AppDir, "Setting", "renriTix_frmMain_Setting.ini"))
        Assert.Contains("HOST_NAME:10.1.2.3", strSetting)
        Assert.Contains("PASSWORD:" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("pässwörd")), strSetting)
        Assert.True(File.Exists(Path.Combine(AppDir, "Setting", "renriTix_frmMain_Control.ini")))
        ' The log list's lines go to a file in the Log folder.
        Assert.Contains("a line of the log", ReadFiles(strLogDir, "*.log"))
    End Sub

    <Fact>
    Public Sub LogList_DrawsErrorRedOnGrayAndInfoYellowOnBlue()
        Dim frm = OpenForm()
        ' Lines start with five spaces, then the tag that picks the colours.
        frm.lstLog.Items.Add("     [ERROR] : failed")
        frm.lstLog.Items.Add("     [INFO]  : note")
        frm.lstLog.Items.Add("     plain")
        ' With no selection, the highlight can't hide the item colours.
        frm.lstLog.SelectedIndex = -1

        Dim intH As Integer = frm.lstLog.ItemHeight
        Using bmp As New Bitmap(frm.lstLog.Width, frm.lstLog.Height)
            frm.lstLog.DrawToBitmap(bmp, New Rectangle(Point.Empty, bmp.Size))
            ' Takes the distinct colours across the middle pixel row of an item, skipping two
            ' pixels at each edge.
            Dim colors = Function(intRow As Integer) Enumerable.Range(2, frm.lstLog.ClientSize.Width - 4).
                Select(Function(x) bmp.GetPixel(x, intRow * intH + intH \ 2).ToArgb).Distinct.ToList
            Assert.Contains(Color.LightGray.ToArgb, colors(0))
            Assert.Contains(Color.Red.ToArgb, colors(0))
            Assert.Contains(Color.Blue.ToArgb, colors(1))
            Assert.Contains(Color.Yellow.ToArgb, colors(1))
            ' A plain line uses neither special background.
            Assert.DoesNotContain(Color.Blue.ToArgb, colors(2))
            Assert.DoesNotContain(Color.LightGray.ToArgb, colors(2))
        End Using
    End Sub
End Class
