''' <summary>Connect, disconnect and the saved DB list, against the sample database.</summary>
Public Class ConnectTests
    Inherits AppFolderTest

    ''' <summary>
    ''' The entry the list should hold after a connect: host, DB, user, port and password in plain
    ''' text, in the same order pNPGDbConnection builds it.
    ''' </summary>
    Private ReadOnly mstrEntry As String = HOST & vbTab & DB & vbTab & USER & vbTab & PORT & vbTab & PASSWORD

    <Fact>
    Public Sub Connect_GoodEntry_LocksPanelAndSavesTheEntry()
        Dim frm = OpenForm()

        Connect(frm)

        ' A good connect disables the connection panel and enables the object panel.
        Assert.False(frm.panPostgreSQL.Enabled)
        Assert.True(frm.panObject.Enabled)
        Assert.True(frm.cmdDisConnect.Visible)
        Assert.Contains("PostgreSQL.に接続しました.", LogText(frm))
        ' Exactly one item, so connecting adds the entry once.
        Assert.Equal({mstrEntry}, frm.lstDbList.Items.Cast(Of String))
    End Sub

    ''' <summary>
    ''' Each row fails one input check: an empty host, DB, user or password, a port of 100000 or -1,
    ''' or a host that is not a four-part dotted address. A name like localhost is refused, and so
    ''' is a three-part address.
    ''' </summary>
    <Theory>
    <InlineData("", "55432", "renritix", "renritix", "sample", "Host Name.が未設定です.")>
    <InlineData("127.0.0.1", "100000", "renritix", "renritix", "sample", "Port.が正しくありません.")>
    <InlineData("127.0.0.1", "-1", "renritix", "renritix", "sample", "Port.が正しくありません.")>
    <InlineData("127.0.0.1", "55432", "renritix", "renritix", "", "DB Name.が未設定です.")>
    <InlineData("127.0.0.1", "55432", "", "renritix", "sample", "User Name.が未設定です.")>
    <InlineData("127.0.0.1", "55432", "renritix", "", "sample", "Password.が未設定です.")>
    <InlineData("localhost", "55432", "renritix", "renritix", "sample", "Host Name.がIPAddressとして正しくありません.")>
    <InlineData("127.0.1", "55432", "renritix", "renritix", "sample", "Host Name.がIPAddressとして正しくありません.")>
    Public Sub Connect_BadEntry_ShowsDialogAndLogsErrorOnly(strHost As String, strPort As String, strUser As String, strPassword As String, strDb As String, strMsg As String)
        Dim frm = OpenForm()
        FillBoxes(frm, strHost, strPort, strUser, strPassword, strDb)

        ' Input errors open one modal dialog; CloseDialogs closes it so the click returns and its
        ' caption can be checked.
        Dim strlstDialog = CloseDialogs(Sub() frm.cmdPostgreSQLConnect.PerformClick())

        Assert.Equal({"確認"}, strlstDialog)
        Assert.Contains("[ERROR] : " & strMsg, LogText(frm))
        Assert.DoesNotContain("に接続しました", LogText(frm))
        Assert.True(frm.panPostgreSQL.Enabled)
        Assert.False(frm.panObject.Enabled)
    End Sub

    <Fact>
    Public Sub Connect_RefusedLogin_IsLoggedAsErrorWithoutDialog()
        Dim frm = OpenForm()

        ' A wrong password passes the input checks and is refused by the server. The log shows the
        ' PostgreSQL invalid-password code 28P01, no dialog opens and the list gains no entry.
        Dim strlstDialog = CloseDialogs(Sub() Connect(frm, "wrong"))

        Assert.Empty(strlstDialog)
        Assert.Contains("[ERROR] : PostgreSQL.に接続できませんでした.", LogText(frm))
        Assert.Contains("28P01", LogText(frm))
        Assert.DoesNotContain("に接続しました", LogText(frm))
        Assert.Empty(frm.lstDbList.Items)
        Assert.True(frm.panPostgreSQL.Enabled)
        Assert.False(frm.panObject.Enabled)
    End Sub

    <Fact>
    Public Sub Disconnect_UnlocksThePanelAndConnectWorksAgain()
        Dim frm = OpenForm()
        Connect(frm)
        ' Added by hand so the disconnect can be seen emptying the object list.
        frm.lstObject.Items.Add("an object")

        frm.cmdDisConnect.PerformClick()

        Assert.True(frm.panPostgreSQL.Enabled)
        Assert.False(frm.panObject.Enabled)
        Assert.False(frm.cmdDisConnect.Visible)
        Assert.Empty(frm.lstObject.Items)
        Assert.Contains("接続を解除しました.", LogText(frm))

        ' The boxes still hold the sample values. Connecting again and exporting without error
        ' shows a fresh connection is made after disconnect, and the list still holds one entry.
        frm.cmdPostgreSQLConnect.PerformClick()
        frm.cmdPutFile.PerformClick()

        Assert.True(frm.panObject.Enabled)
        Assert.DoesNotContain("ExportDDL.でエラー", LogText(frm))
        Assert.Contains("件のオブジェクトがありました", LogText(frm))
        Assert.Equal({mstrEntry}, frm.lstDbList.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub DbList_SurvivesRestart_ShowsBelowPanel_DoubleClickConnects()
        Dim frm = OpenForm()
        Connect(frm)
        frm.Close()
        ' The list is saved on close, with the password after the port as Base64 of its UTF-8
        ' bytes.
        Dim strFile As String = File.ReadAllText(Path.Combine(AppDir, "Setting", "renriTix_DbList_PostgreSQL.ini"))
        Assert.Contains(vbTab & PORT & vbTab & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(PASSWORD)), strFile)

        frm = OpenForm()
        ' Clearing first means the boxes can only be refilled from the list.
        frm.cmdPostgreSQLClear.PerformClick()
        frm.cmdPostgreSQLOpenDBlist.PerformClick()
        Assert.True(frm.lstDbList.Visible)
        ' The list opens five pixels below the connection panel.
        Assert.Equal(frm.panPostgreSQL.Bottom + 5, frm.lstDbList.Top)
        ' The button toggles the list; the third click shows it again for the double-click.
        frm.cmdPostgreSQLOpenDBlist.PerformClick()
        Assert.False(frm.lstDbList.Visible)
        frm.cmdPostgreSQLOpenDBlist.PerformClick()

        frm.lstDbList.SelectedIndex = 0
        ' OnDoubleClick is protected, so it is invoked by reflection to raise the DoubleClick a
        ' user's mouse would.
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm.lstDbList, {EventArgs.Empty})

        Assert.Equal({HOST, PORT, USER, PASSWORD, DB},
                     {frm.txtNpgSQLHostName.Text, frm.txtNpgSQLPort.Text, frm.txtNpgSQLUserName.Text, frm.txtNpgSQLPassword.Text, frm.txtNpgSQLDbName.Text})
        ' A double-click fills the boxes, hides the list and connects.
        Assert.False(frm.lstDbList.Visible)
        Assert.True(frm.panObject.Enabled)
        Assert.Contains("PostgreSQL.に接続しました.", LogText(frm))
    End Sub
End Class
