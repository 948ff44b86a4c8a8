Imports System.Text
Imports System.IO
Imports Npgsql
Imports renriTix.basPostgreSQL


Public Class frmMain
    ''' <summary>
    ''' Set once in the first Shown so startup argument handling runs a single time;
    ''' lstDbList_DoubleClick also ignores clicks until it is set.
    ''' </summary>
    Private mbolShown As Boolean = False
    ''' <summary>
    ''' Busy flag shared by the connect handler, the export handler and AutoRunApp; while it is True
    ''' the two button handlers return at once, which also turns a double-click connect into a no-op
    ''' during a batch run.
    ''' </summary>
    Private mbolEvents As Boolean = False
    Private mbolConnectDB As Boolean = False
    Private mbolReadData As Boolean = False
    Private mbolSetData As Boolean = False
    ''' <summary>
    ''' True only when the command line carries /S:AUTO; it suppresses message boxes, skips saving
    ''' settings on close, forces folder pruning on every export and makes Shown close the form at
    ''' the end.
    ''' </summary>
    Private mbolAutoRun As Boolean = False
    ''' <summary>
    ''' When True, NPGGetFDWobject writes each catalog query to a file before running it; ExportDDL
    ''' checks pbolDebugMode instead.
    ''' </summary>
    Private mbolDebugMode As Boolean = False
    ''' <summary>
    ''' Cleared at the start of NPGGetFDWobject and set when any foreign server holds a different
    ''' number of base tables than the foreign tables that point at it.
    ''' </summary>
    Private mbolSomeTable As Boolean = False

    ''' <summary>
    ''' Compared with the upper-cased argument text up to and including its first colon, so it must
    ''' stay upper case and keep the trailing colon.
    ''' </summary>
    Private mKEY_PARA_START As String = "/S:"


    ''' <summary>
    ''' Two-space indent put in front of nested log lines written by NPGGetFDWobject.
    ''' </summary>
    Private mSPACE02 As String = Space(2)
    Private mSPACE10 As String = Space(10)
    Private mSPACE100 As String = Space(100)

    ''' <summary>
    ''' Fixed client size applied in Load before the saved form settings are read.
    ''' </summary>
    Private mFORM_H As Integer = 472
    Private mFORM_W As Integer = 617

    '-- リスト表示用.
    Private Const mstrVIEW As String = "v:VIEW"
    ''' <summary>
    ''' Type labels written as the first tab field of each lstObject line and into strRelkind;
    ''' NPGGetFDWobject pads them to width 10 with pAddRightSpace and compares strRelkind with
    ''' mstrFTABLE to tell foreign tables from views.
    ''' </summary>
    Private Const mstrMVIEW As String = "m:MateVIEW"
    Private Const mstrTABLE As String = "r:TABLE"
    ''' <summary>
    ''' ExportDDL also uses this label for the single "none" line it adds when its object query
    ''' returns no rows.
    ''' </summary>
    Private Const mstrFTABLE As String = "f:ForTABLE"

    '-- DB接続クラス.
    Private mNpgConn As New Npgsql.NpgsqlConnection

    '----------------------------------------
    ' Form Events Sub
    '----------------------------------------
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' In auto-run mode AutoRunApp leaves the text boxes holding the last list entry it
        ' processed, so skipping the save keeps the ini files as the user last left them.
        If (mbolAutoRun) Then
        Else
            '-- 動作条件を保存.
            pGetSaveFormSetting(eGetSave.eSave, Me, False, False, True, False, False, False, False, False)
            ' The saved DB list is whatever lstDbList holds now, including entries NPGConnection
            ' added during this session.
            pGetSaveFormDBListPostgreSQL(eGetSave.eSave, lstDbList)

            Call GetSaveFormPrevDBSetting(eGetSave.eSave)
            Call GetSaveFormControlSetting(eGetSave.eSave)
        End If

        '-- 処理ログをファイルに保存.
        If (lstLog.Items.Count = 0) Then
        Else
            ' The log file is written in both modes, but only when at least one log line exists.
            pLogListBoxPutToFile(lstLog, "", False)
        End If
    End Sub
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The caption gets the application version appended once per load.
        Me.Text = Me.Text & " ver : " & pGetAppVersion(True)
        '-- 画面サイズを設定.
        Me.Width = mFORM_W
        Me.Height = mFORM_H

        '-- 動作条件を取得.
        pGetSaveFormSetting(eGetSave.eGet, Me, False, False, True, False, False, False, False, False)
        ' This resets the five connection boxes to blank with port 5432 before reading the ini, so
        ' a missing file or a missing key leaves those defaults.
        Call GetSaveFormPrevDBSetting(eGetSave.eGet)

        ' The DB list must be loaded before Shown, because AutoRunApp walks lstDbList and expects
        ' its entries to be present.
        pGetSaveFormDBListPostgreSQL(eGetSave.eGet, lstDbList)
        ' Restores the dated-folder checkbox and the date of the last folder pruning that
        ' DeleteFolderDDL_ymd compares against today.
        Call GetSaveFormControlSetting(eGetSave.eGet)


        '-- メッセージ関連は最初は消す.
        lblMessage.Visible = False
        ' The message label, status label and progress bar stay hidden until a long operation
        ' shows them.
        lblMessageStatus.Visible = False
        objProgressBar.Visible = False

        '-- DBリスト一覧を消す.
        lstDbList.Visible = False
        '-- DBリスト一覧 DBL Click 用.
        lstDbList.Top = panPostgreSQL.Top + panPostgreSQL.Height + 5
        ' The DB list acts as a drop-down: it sits 5 pixels below the connection panel,
        ' left-aligned with it, and cmdPostgreSQLOpenDBlist toggles it.
        lstDbList.Left = panPostgreSQL.Left

        '-- リストボックス項目カラー化
        lstLog.DrawMode = DrawMode.OwnerDrawFixed

        ' The object panel stays disabled until a connection succeeds; connect enables it and
        ' disconnect disables it again.
        panObject.Enabled = False

        '--デバックモード取得.
        pbolDebugMode = pGetDebugMode()
    End Sub
    ''' <summary>
    ''' Runs after the form first appears: parses command-line arguments and, for /S:AUTO, runs the
    ''' whole batch before the form closes itself.
    ''' </summary>
    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim strArg() As String = Nothing  '-- 起動時の引数.
        Dim strBuf As String = ""         '-- 起動時の引数.

        '-- For用.
        Dim ii As Integer = 0

        Dim intPos As Integer = 0
        Dim strKey As String = ""
        Dim strValue As String = ""

        Dim strAllValue As String = ""

        ' Shown can fire again (for example after the window is re-shown), and the guard keeps
        ' argument parsing and auto-run to the first time.
        If (mbolShown) Then

        Else
            mbolShown = True

            ' Buttons stay disabled while arguments are read; the re-enable below runs on every
            ' path, including when an exception was swallowed.
            pEnabledCommandBoutton(Me, False, False, True)
            pShowMessageLabel(Me, lblMessage, True, "準備中です...", 3)

            Try
                ' Element 0 of GetCommandLineArgs is the program path, so a length of 1 means no
                ' arguments and the loop starts at index 1.
                strArg = System.Environment.GetCommandLineArgs()

                If (strArg.Length = 1) Then
                Else
                    For ii = 1 To strArg.Length - 1
                        '-- AllPara
                        If (ii = 1) Then
                            strAllValue = " " & strArg(ii)
                        Else
                            strAllValue = strAllValue & " " & strArg(ii)
                        End If

                        '-- "/"で始まる引数を切り出し.
                        strBuf = strArg(ii).ToUpper

                        '-- ":"の存在チェック.
                        intPos = InStr(strBuf, ":")
                        ' Arguments without a colon cannot form a key:value pair and are ignored.
                        If (intPos = 0) Then
                            Continue For
                        End If

                        '-- キーとその値を取得.
                        strKey = Mid(strBuf, 1, intPos)
                        ' Worked example: "/s:auto" upper-cases to "/S:AUTO", the colon is at 3,
                        ' the key is "/S:" and the value "AUTO", which turns on auto-run;
                        ' "/S:AUTO:X" gives the value "AUTO:X" and matches nothing.
                        strValue = Mid(strBuf, intPos + 1)

                        ' "/S:" is the only key recognised, and "AUTO" its only value; any other
                        ' pair is read and dropped.
                        Select Case strKey
                            Case mKEY_PARA_START
                                Select Case strValue
                                    Case "AUTO"
                                        mbolAutoRun = True
                                End Select
                        End Select
                    Next

                    '------------------------------------------------------.
                    If (mbolAutoRun) Then
                        '-- 起動時にエラーの場合終了.
                        If (pRetVal = eRetCode.failed) Then
                        Else
                            ' In debug mode the window stays visible during the batch so the log
                            ' can be watched; otherwise it is minimised.
                            If (pbolDebugMode) Then
                            Else
                                '-- 最小化して起動.
                                Me.WindowState = FormWindowState.Minimized
                            End If

                            '-- 登録モード.
                            AutoRunApp()
                        End If
                    End If
                    '------------------------------------------------------.
                End If
            Catch ex As Exception
            End Try
        End If

        ' Reached on every Shown, so buttons are always re-enabled even if auto-run ended early.
        pEnabledCommandBoutton(Me, True, False, True)
        pShowMessageLabel(Me, lblMessage, False, "準備中です...", 3)

        If (mbolAutoRun) Then
            ' Closing here runs FormClosing, which in auto-run mode only writes the log file.
            Me.Close()
        Else

        End If
    End Sub

    '----------------------------------------
    ' Command Events Sub
    '----------------------------------------
    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Validates the fields, opens mNpgConn through NPGConnection and, on success, switches the UI
    ''' into the connected state.
    ''' </summary>
    Private Sub cmdPostgreSQLConnect_Click(
        sender As Object, e As EventArgs) Handles cmdPostgreSQLConnect.Click
        ' Re-entrancy guard: a click while another operation holds mbolEvents is dropped.
        If (mbolEvents) Then
            Exit Sub
        End If
        mbolEvents = True


        ' NPGChkInput shows its own message box and log line, so a failure here just jumps to the
        ' common exit.
        pRetVal = NPGChkInput()
        If (pRetVal = eRetCode.failed) Then
            GoTo Proc_End
        End If

        ' Buttons are disabled and the message shown only after validation, so a rejected input
        ' never flashes the busy message.
        pEnabledCommandBoutton(Me, False, False, True)
        pShowMessageLabel(Me, lblMessage, True, "チェック中です...", 3)

        '-- DBに接続してオブジェクト一覧を取得.
        pRetVal = NPGConnection()
        ' On success the connection panel is locked so the fields cannot drift from the open
        ' connection, the object panel opens and the disconnect button appears.
        If (pRetVal = eRetCode.failed) Then
        Else
            lstObject.Items.Clear()
            panObject.Enabled = True

            panPostgreSQL.Enabled = False
            '-- 接続解除ボタンを有効に.
            cmdDisConnect.Visible = True
        End If

' Shared exit for both the validation failure and the normal path; without it a failed validation
' would leave mbolEvents True and block every later click.
Proc_End:
        pEnabledCommandBoutton(Me, True, False, True)
        pShowMessageLabel(Me, lblMessage, False, "接続中です...", 3)
        mbolEvents = False
    End Sub

    Private Sub cmdPostgreSQLOpenDBlist_Click(
        sender As Object, e As EventArgs) Handles cmdPostgreSQLOpenDBlist.Click
        ' Toggles the drop-down and gives it focus when shown so it can be used from the keyboard.
        lstDbList.Visible = Not lstDbList.Visible
        If lstDbList.Visible Then
            lstDbList.Focus()
        End If
    End Sub
    Private Sub cmdPostgreSQLClear_Click(
        sender As Object, e As EventArgs) Handles cmdPostgreSQLClear.Click
        ' Resets the connection fields to the same defaults the ini reader starts from, port 5432
        ' included.
        Call ClearTextBoxNPGConnect()
        txtNpgSQLHostName.Focus()
    End Sub

    Private Sub cmdDisConnect_Click(
       sender As Object, e As EventArgs) Handles cmdDisConnect.Click
        ' Releases mNpgConn and returns the UI to its pre-connect state; errors from releasing the
        ' connection are ignored so the UI reset below still runs.
        Try
            Try
                mNpgConn.Dispose()
                mNpgConn.Close()
            Catch ex As Exception
            End Try

            ' The connection panel is unlocked and the object panel locked, mirroring what the
            ' connect handler set.
            panPostgreSQL.Enabled = True
            panObject.Enabled = False
            cmdDisConnect.Visible = False
            txtNpgSQLUserName.Focus()

            lstObject.Items.Clear()

            AddLog("接続を解除しました.", True)
        Catch ex As Exception
        End Try
    End Sub


    Private Sub cmdOpenFolderPut_Click(
        sender As Object, e As EventArgs) Handles cmdOpenFolderPut.Click
        Dim strPath As String = ""
        ' With no previous export path the default "ddl" folder under the application path is
        ' opened; otherwise the folder ExportDDL last wrote into txtFolderPut.
        If (txtFolderPut.Text.Trim.Length = 0) Then
            strPath = pAdd_PathFileNet(pGetAppPath, "ddl")
            Call pOpenExplorer(strPath)
        Else
            Call pOpenExplorer(txtFolderPut.Text.Trim)
        End If
    End Sub
    ''' <summary>
    ''' Runs ExportDDL under the same busy flag as connect; ExportDDL queries mNpgConn, so it
    ''' depends on a connection opened by the connect handler.
    ''' </summary>
    Private Sub cmdPutFile_Click(
        sender As Object, e As EventArgs) Handles cmdPutFile.Click
        If (mbolEvents) Then
            Exit Sub
        End If
        mbolEvents = True

        pEnabledCommandBoutton(Me, False, False, True)
        pShowMessageLabel(Me, lblMessage, True, "出力中です...", 3)

        Call ExportDDL()

        pEnabledCommandBoutton(Me, True, False, True)
        pShowMessageLabel(Me, lblMessage, False, "チェック中です...", 3)

        mbolEvents = False
    End Sub

    Private Sub lstDbList_DoubleClick(
        sender As Object, e As EventArgs) Handles lstDbList.DoubleClick
        '-- Formがアクティブな場合のみ.
        If (mbolShown) Then
        Else
            Exit Sub
        End If

        If (lstDbList.Items.Count = 0) Then
            Exit Sub
        End If

        '-- リストの選択がない場合.
        If (lstDbList.SelectedIndex = -1) Then
            Exit Sub
        End If

        ' pGetDbListBoxSelect copies the selected entry into the five connection boxes.
        pGetDbListBoxSelect(
            lstDbList,
            txtNpgSQLHostName,
            txtNpgSQLDbName,
            txtNpgSQLUserName,
            txtNpgSQLPassword,
            txtNpgSQLPort
        )

        txtNpgSQLHostName.Focus()
        lstDbList.Visible = False

        ' Calling the connect handler directly means the entry goes through the same validation
        ' and the same busy-flag guard as a button click.
        Call cmdPostgreSQLConnect_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Owner-draw handler (enabled in Load) that colours log lines by the tags AddLog and
    ''' pAddListBoxItem put into them.
    ''' </summary>
    Private Sub lstLog_DrawItem(
        sender As Object,
        e As System.Windows.Forms.DrawItemEventArgs) Handles lstLog.DrawItem
        ' Index -1 is passed when the list is empty; there is nothing to draw.
        If (e.Index = -1) Then Exit Sub

        Try
            Dim objBrush As Brush = Nothing
            '-- e.ForeColor で取得できる色を使って描画するブラシを作成する
            objBrush = New SolidBrush(lstLog.ForeColor)
            ' The created brush is kept in a second variable so it can be disposed after objBrush
            ' has been swapped for a shared Brushes instance.
            Dim objForeBrush As Brush = objBrush

            '-- 背景を描画する
            e.DrawBackground()

            ' Every item in lstLog is added as a string, so the cast holds.
            Dim strItemText As String = CType(lstLog.Items(e.Index), String)
            ' Untagged lines and the selected line keep the normal colours; a line containing
            ' "[INFO]  : " (two spaces) draws yellow on blue; any other tagged line, meaning one
            ' containing "[ERROR] : ", draws red on light grey. A line holding both tags draws as
            ' INFO, and "[INFO] :" with one space draws plain.
            If (
                (strItemText.IndexOf("[ERROR] : ") = -1 And
                strItemText.IndexOf("[INFO]  : ") = -1) Or
                (e.State And DrawItemState.Selected) = DrawItemState.Selected
                ) Then
            ElseIf (strItemText.IndexOf("[INFO]  : ") > -1) Then
                objBrush = Brushes.Yellow
                e.Graphics.FillRectangle(Brushes.Blue, New RectangleF(
                    e.Bounds.X,
                    e.Bounds.Y,
                    e.Bounds.Width,
                    e.Bounds.Height
                ))
            Else
                objBrush = Brushes.Red
                e.Graphics.FillRectangle(Brushes.LightGray, New RectangleF(
                    e.Bounds.X,
                    e.Bounds.Y,
                    e.Bounds.Width,
                    e.Bounds.Height
                ))
            End If

            '-- e.Graphics.DrawString(選択したブラシの色で描かれます)
            e.Graphics.DrawString(
                strItemText,
                e.Font,
                objBrush,
                New RectangleF(
                    e.Bounds.X,
                    e.Bounds.Y,
                    e.Bounds.Width,
                    e.Bounds.Height
                    )
            )

            '-- フォーカスを示す点線の四角形を描画する
            e.DrawFocusRectangle()
            '-- 作成したブラシを破棄 (Brushes.* は共有なので破棄しない).
            objForeBrush.Dispose()

        Catch ex As Exception

        End Try
    End Sub
    Private Sub chkFolderYMD_CheckedChanged(
        sender As Object, e As EventArgs) Handles chkFolderYMD.CheckedChanged
        ' Green background marks that exports will go into a dated subfolder.
        If (chkFolderYMD.Checked) Then
            chkFolderYMD.BackColor = Color.LightGreen
        Else
            chkFolderYMD.BackColor = panObject.BackColor
        End If
    End Sub
    '----------------------------------------
    ' Sub Routine
    '----------------------------------------
    Private Sub AddLog(
        ByVal strMsg As String,
        ByVal bolDateSet As Boolean,
        Optional ByVal bolErr As Boolean = False)
        ' Appends one log line and scrolls to it: dated lines read "timestamp : tag message",
        ' undated lines get a 5-space indent with every embedded line break followed by 6 spaces.
        Dim strHead As String = ""
        Dim strDate As String = Now.ToString("yyyy/MM/dd HH:mm:ss")

        ' This tag text must match what lstLog_DrawItem searches for, or error lines lose their
        ' red colouring.
        If (bolErr) Then
            strHead = "[ERROR] : "
        End If

        If (bolDateSet) Then
            lstLog.Items.Add(strDate & " : " & strHead & strMsg)

        Else
            ' Example: AddLog("a" & vbCrLf & "b", False) adds "     a" CRLF "      b" as one item,
            ' so continuation text sits one column right of the first line.
            lstLog.Items.Add(Space(5) & strHead & strMsg.Replace(vbCrLf, vbCrLf & Space(6)))
        End If

        ' Selecting the newest item keeps the list scrolled to the bottom.
        lstLog.SelectedIndex = lstLog.Items.Count - 1
    End Sub

    ''' <summary>
    ''' Batch mode: for each saved DB entry, fills the fields, validates, connects, exports and
    ''' releases the connection; an entry that fails validation or connection is skipped and the
    ''' loop moves on.
    ''' </summary>
    Private Sub AutoRunApp()
        Dim intI As Integer = 0
        Dim strDbList() As String = Nothing

        ' Holding the busy flag for the whole run blocks the connect and export buttons and the
        ' double-click connect.
        mbolEvents = True

        '-- DbListBox を参照し、全てのDBを処理する.
        Try
            ' Selecting each line makes lstDbList.Text return that entry; the upper bound is fixed
            ' when the loop starts, so entries added during the run are not visited.
            For intI = 0 To lstDbList.Items.Count - 1
                '-- 選択されたListBoxの項目itemを表示する
                lstDbList.SelectedIndex = intI

                '-- 項目をタブで分割する.
                strDbList = lstDbList.Text.Split(vbTab)
                '-- 分割数がおかしい場合、無視.
                If (strDbList.Length <> 5) Then
                    ' A valid entry splits on tabs into exactly five fields, picked out by the
                    ' pINT_NUM_* index constants; anything else is skipped silently.
                    Continue For
                End If

                '-- DB情報を取得.
                txtNpgSQLHostName.Text = strDbList(pINT_NUM_HOSTNAME).Trim
                ' Port text goes into the box unparsed; NPGChkInput checks its range.
                txtNpgSQLPort.Text = strDbList(pINT_NUM_PORT).Trim
                txtNpgSQLUserName.Text = strDbList(pINT_NUM_USERNAME).Trim
                txtNpgSQLPassword.Text = strDbList(pINT_NUM_PASSWORD).Trim
                txtNpgSQLDbName.Text = strDbList(pINT_NUM_DBNAME).Trim

                pEnabledCommandBoutton(Me, False, False, True)
                pShowMessageLabel(Me, lblMessage, True, "PostgreSQL.準備中です...", 3)

                ' In auto-run mode NPGChkInput logs the problem without a message box, so a bad
                ' entry never stops the batch.
                pRetVal = NPGChkInput()
                If (pRetVal = eRetCode.failed) Then
                    '-- エラー.
                    Continue For
                End If

                pShowMessageLabel(Me, lblMessage, True, "PostgreSQL.接続中です...", 3)

                '-- DBに接続してオブジェクト一覧を取得.
                pRetVal = NPGConnection()
                ' NPGConnection writes its own error lines, so a failed connection only moves on
                ' to the next entry.
                If (pRetVal = eRetCode.failed) Then
                    Continue For
                Else
                    panPostgreSQL.Enabled = False
                    cmdDisConnect.Visible = True
                End If

                pShowMessageLabel(Me, lblMessage, True, "Object出力中です...", 3)

                ' ExportDDL also calls DeleteFolderDDL_ymd, which in auto-run mode prunes after
                ' every database rather than once a day.
                Call ExportDDL()

                Try
                    ' The connection is released after each export so the next entry starts with
                    ' mNpgConn closed.
                    mNpgConn.Dispose()
                    mNpgConn.Close()
                Catch ex As Exception
                End Try
            Next

        Catch ex As Exception

        End Try

        ' Runs even if the loop threw, so buttons and the busy flag are always restored.
        pEnabledCommandBoutton(Me, True, False, True)
        pShowMessageLabel(Me, lblMessage, False, "PostgreSQL.準備中です...", 3)

        mbolEvents = False
    End Sub
    Private Sub ClearTextBoxNPGConnect()
        txtNpgSQLHostName.Text = ""
        ' 5432 is the standard PostgreSQL port.
        txtNpgSQLPort.Text = "5432"
        txtNpgSQLUserName.Text = ""
        txtNpgSQLPassword.Text = ""
        txtNpgSQLDbName.Text = ""
    End Sub

    ''' <summary>
    ''' Checks the connection fields in a fixed order and stops at the first problem, focusing that
    ''' box; any problem yields failed, a log error line and, outside auto-run, a message box.
    ''' </summary>
    Private Function NPGChkInput() As eRetCode
        Dim strMsg As String = ""
        Dim strNpgHostName As String = ""
        Dim strNpgDbName As String = ""
        Dim strNpgUserName As String = ""
        Dim strNpgPassword As String = ""
        Dim dblNpgPort As Double = 0

        ' Starts as ok; setting any message below turns it into failed.
        NPGChkInput = eRetCode.ok

        strNpgHostName = pIn2String(txtNpgSQLHostName.Text.Trim, False, "", False)
        ' Port is read as a number so the range tests below work on its value.
        dblNpgPort = pIn2Number(txtNpgSQLPort.Text.Trim)
        strNpgDbName = pIn2String(txtNpgSQLDbName.Text.Trim, False, "", False)
        strNpgUserName = pIn2String(txtNpgSQLUserName.Text.Trim, False, "", False)
        strNpgPassword = pIn2String(txtNpgSQLPassword.Text.Trim, False, "", False)

        Try
            If (strNpgHostName.Length = 0) Then
                strMsg = "Host Name.が未設定です."
                txtNpgSQLHostName.Focus()
            ElseIf (dblNpgPort > 99999 And txtNpgSQLPort.Text.Trim.Length > 0) Then
                strMsg = "Port.が正しくありません."
                txtNpgSQLPort.Focus()
            ElseIf (dblNpgPort < 0 And txtNpgSQLPort.Text.Trim.Length > 0) Then
                strMsg = "Port.が正しくありません."
                txtNpgSQLPort.Focus()
            ElseIf (strNpgDbName.Length = 0) Then
                strMsg = "DB Name.が未設定です."
                txtNpgSQLDbName.Focus()
            ElseIf (strNpgUserName.Length = 0) Then
                strMsg = "User Name.が未設定です."
                txtNpgSQLUserName.Focus()
            ElseIf (strNpgPassword.Length = 0) Then
                strMsg = "Password.が未設定です."
                txtNpgSQLPassword.Focus()

            ElseIf (pIsIpAddress(strNpgHostName) = eRetCode.failed) Then
                strMsg = "Host Name.がIPAddressとして正しくありません."
                txtNpgSQLHostName.Focus()
            End If
        Catch ex As Exception
            ' An exception during the checks becomes an ordinary validation failure carrying the
            ' exception text.
            strMsg = "NPGChkInput.でエラーがありました."
            strMsg = strMsg & vbCrLf & " " & ex.Message
        End Try

        If (strMsg.Length = 0) Then
        Else
            ' Auto-run must never block on a dialog, so only the log receives the message.
            If (mbolAutoRun) Then
            Else
                MessageBox.Show(Me,
                strMsg, "確認",
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation)
            End If
            NPGChkInput = eRetCode.failed
            ' Line breaks become dots so the message stays on one log line.
            Call AddLog(strMsg.Replace(vbCrLf, "."), False, True)
        End If
    End Function
    '----------------------------------------------
    ' Controlの動作条件の保存・取得
    '----------------------------------------------
    Private Sub GetSaveFormControlSetting(ByVal bolGet As eGetSave)
        ' Reads or writes the ini file holding the dated-folder checkbox and the last pruning
        ' date; the name combines the settings path, pGetApp2RouteExecuteName, the form name and
        ' "_Control.ini".
        Dim strAppPath As String = pGetPathAppPathSetting()
        Dim strFile As String = ""

        Dim strBuf As String
        Dim ii As Integer = 0

        Dim strKey As String
        Dim strValue As String = ""
        Dim dblSetData As Double = 0

        Dim bolSetData As Boolean = False

        strFile = pAdd_PathFile(strAppPath, pGetApp2RouteExecuteName() & "_" & Me.Name & "_Control.ini")

        ' eGet loads the values into the controls; any other value saves the controls to the file.
        If (bolGet = eGetSave.eGet) Then
            '------------------------------------------------------------
            '-- 取得処理.
            '------------------------------------------------------------
            '-- デフォルト設定で初期化.
            chkFolderYMD.Checked = False
            ' Defaults are set first, so a missing file or a missing key leaves the box unchecked
            ' and the date blank.
            txtFolderDeleteYMD.Text = ""

            '-- 格納パスの存在チェック.
            If (File.Exists(strFile)) Then
                ' Shift-JIS is used for both reading and writing so the file round-trips.
                Dim objR As System.IO.StreamReader
                objR =
                New System.IO.StreamReader(
                    strFile,
                    System.Text.Encoding.GetEncoding("Shift-JIS")
                    )

                Try
                    ' At end of file ReadLine returns Nothing, which VB compares equal to "", so
                    ' Continue Do jumps to the Loop Until test and leaves the loop; blank lines
                    ' take the same path and reading continues.
                    Do
                        strBuf = objR.ReadLine()

                        '-- データがないとき.
                        If (strBuf = "") Then
                            Continue Do
                        End If

                        ii = InStr(strBuf, ":")
                        ' Lines without a colon, such as the dashed separators, are skipped; the
                        ' "# File Make Date:" header has a colon but its key matches no case.
                        If (ii <= 0) Then
                            Continue Do
                        End If

                        '-- キーとその値を取得
                        strKey = Mid(strBuf, 1, ii)
                        ' Example: "CREATE_FOLDER_YMD:True" gives the key "CREATE_FOLDER_YMD:"
                        ' (colon included) and the value "True", whose upper case "TRUE" checks
                        ' the box.
                        strValue = Mid(strBuf, ii + 1)

                        If (UCase(strValue) = "TRUE") Then
                            bolSetData = True
                        Else
                            bolSetData = False
                        End If

                        ' Each value is read both as a Boolean and as a number; each key uses only
                        ' the one it needs.
                        dblSetData = pIn2Number(strValue)

                        Select Case strKey
                            Case "CREATE_FOLDER_YMD:"
                                chkFolderYMD.Checked = bolSetData

                            Case "FOLDER_DELETE_YMD:"
                                ' The stored date goes back as a number in text form, which
                                ' DeleteFolderDDL_ymd compares with today's yyyyMMdd value.
                                txtFolderDeleteYMD.Text = dblSetData.ToString
                        End Select
                    Loop Until strBuf Is Nothing '(オブジェクトがないときはNothing)
                    objR.Close()

                Catch ex As Exception
                End Try
            End If

        Else
            '------------------------------------------------------------
            '-- 保存処理.
            '------------------------------------------------------------
            If (File.Exists(strFile)) Then
                Try
                    ' The old file is deleted first; if it still exists afterwards the save is
                    ' abandoned silently and the old contents stay.
                    File.Delete(strFile)
                Catch ex As Exception
                End Try

                '-- ファイル削除後、存在チェック.
                If (File.Exists(strFile)) Then
                    Exit Sub
                End If
            End If

            Dim objW As StreamWriter
            '-- 出力ストリームの作成
            '-- Shift JISで書き込む
            objW =
            New StreamWriter(strFile, False, System.Text.Encoding.GetEncoding("Shift-JIS"))

            Try
                objW.WriteLine("------------------------------------------------------")
                objW.WriteLine("# File Make Date:" & Format(Now(), "yyyy/MM/dd HH:mm:ss"))
                objW.WriteLine("------------------------------------------------------")
                objW.WriteLine("CREATE_FOLDER_YMD:" & chkFolderYMD.Checked.ToString)
                ' The date is saved through pIn2Number so the file holds a numeric value even when
                ' the box holds other text.
                objW.WriteLine("FOLDER_DELETE_YMD:" & pIn2Number(txtFolderDeleteYMD.Text.Trim).ToString)
                objW.Close()
            Catch ex As Exception
            End Try
        End If
    End Sub
    '----------------------------------------------
    ' DBの動作条件の保存・取得
    '----------------------------------------------
    Private Sub GetSaveFormPrevDBSetting(ByVal bolGet As eGetSave)
        ' Same file layout as GetSaveFormControlSetting, but the "_Setting.ini" file holds the
        ' five connection fields.
        Dim strAppPath As String = pGetPathAppPathSetting()
        Dim strFile As String = ""

        Dim strBuf As String
        Dim ii As Integer = 0

        Dim strKey As String
        Dim strValue As String = ""
        Dim dblSetData As Double = 0

        Dim bolSetData As Boolean = False

        strFile = pAdd_PathFile(strAppPath, pGetApp2RouteExecuteName() & "_" & Me.Name & "_Setting.ini")

        If (bolGet = eGetSave.eGet) Then
            '------------------------------------------------------------
            '-- 取得処理.
            '------------------------------------------------------------
            '-- デフォルト設定で初期化.
            txtNpgSQLHostName.Text = ""
            ' Defaults match ClearTextBoxNPGConnect, so a first run starts with empty fields and
            ' port 5432.
            txtNpgSQLPort.Text = "5432"
            txtNpgSQLUserName.Text = ""
            txtNpgSQLPassword.Text = ""
            txtNpgSQLDbName.Text = ""

            '-- 格納パスの存在チェック.
            If (File.Exists(strFile)) Then
                Dim objR As System.IO.StreamReader
                objR =
                New System.IO.StreamReader(
                    strFile,
                    System.Text.Encoding.GetEncoding("Shift-JIS")
                    )

                Try
                    Do
                        strBuf = objR.ReadLine()

                        '-- データがないとき.
                        If (strBuf = "") Then
                            Continue Do
                        End If

                        ii = InStr(strBuf, ":")
                        If (ii <= 0) Then
                            Continue Do
                        End If

                        '-- キーとその値を取得
                        strKey = Mid(strBuf, 1, ii)
                        strValue = Mid(strBuf, ii + 1)

                        If (UCase(strValue) = "TRUE") Then
                            bolSetData = True
                        Else
                            bolSetData = False
                        End If

                        dblSetData = pIn2Number(strValue)

                        Select Case strKey
                            Case "HOST_NAME:"
                                txtNpgSQLHostName.Text = strValue
                            Case "PORT:"
                                ' The port is reparsed as a number on load even though it is saved
                                ' as raw text.
                                txtNpgSQLPort.Text = dblSetData.ToString
                            Case "USER_NAME:"
                                txtNpgSQLUserName.Text = strValue
                            Case "PASSWORD:"
                                ' The password is stored as Base64 of its UTF-8 text;
                                ' pBase64Encord on save and pBase64Decord on load must use the
                                ' same encoding name.
                                txtNpgSQLPassword.Text = pBase64Decord(strValue, "UTF-8")
                            Case "DB_NAME:"
                                txtNpgSQLDbName.Text = strValue
                        End Select
                    Loop Until strBuf Is Nothing '(オブジェクトがないときはNothing)
                    objR.Close()

                Catch ex As Exception
                End Try
            End If

        Else
            '------------------------------------------------------------
            '-- 保存処理.
            '------------------------------------------------------------
            If (File.Exists(strFile)) Then
                Try
                    File.Delete(strFile)
                Catch ex As Exception
                End Try

                '-- ファイル削除後、存在チェック.
                If (File.Exists(strFile)) Then
                    Exit Sub
                End If
            End If

            Dim objW As StreamWriter
            '-- 出力ストリームの作成
            '-- Shift JISで書き込む
            objW =
            New StreamWriter(strFile, False, System.Text.Encoding.GetEncoding("Shift-JIS"))

            Try
                objW.WriteLine("------------------------------------------------------")
                objW.WriteLine("# File Make Date:" & Format(Now(), "yyyy/MM/dd HH:mm:ss"))
                objW.WriteLine("------------------------------------------------------")
                objW.WriteLine("HOST_NAME:" & txtNpgSQLHostName.Text.Trim)
                ' Values are trimmed on save, so surrounding spaces in the boxes are not kept.
                objW.WriteLine("PORT:" & txtNpgSQLPort.Text.Trim)
                objW.WriteLine("USER_NAME:" & txtNpgSQLUserName.Text.Trim)
                objW.WriteLine("PASSWORD:" & pBase64Encord(txtNpgSQLPassword.Text.Trim, "UTF-8"))
                objW.WriteLine("DB_NAME:" & txtNpgSQLDbName.Text.Trim)
                objW.Close()
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Packs the trimmed fields into a pinfDbSetting and has pNPGDbConnection open mNpgConn with
    ''' them; on success the entry is added to lstDbList and the connect is logged.
    ''' </summary>
    Private Function NPGConnection() As eRetCode

        Dim strMsg As String = ""
        '-- 接続情報.
        Dim objinfDbNPGSQL As New pinfDbSetting
        Dim strDbListEntry As String = ""
        Dim rstrList As New List(Of String)

        ' Starts as failed so an early exit reports failure.
        NPGConnection = eRetCode.failed

        ' The drop-down is hidden so it does not cover the form while connecting.
        lstDbList.Visible = False

        objinfDbNPGSQL.strHostName = pIn2String(txtNpgSQLHostName.Text.Trim, False, "", False)
        objinfDbNPGSQL.strDBname = pIn2String(txtNpgSQLDbName.Text.Trim, False, "", False)
        objinfDbNPGSQL.strUserName = pIn2String(txtNpgSQLUserName.Text.Trim, False, "", False)
        objinfDbNPGSQL.strPassword = pIn2String(txtNpgSQLPassword.Text.Trim, False, "", False)
        ' The port text is converted through pIn2Number and then to Long for the connection
        ' settings.
        objinfDbNPGSQL.lngPort = CLng(pIn2Number(txtNpgSQLPort.Text.Trim))

        ' The helper's return value becomes this function's result; rstrList collects its messages
        ' for the failure log.
        NPGConnection = pNPGDbConnection(objinfDbNPGSQL, mNpgConn, rstrList, True, strDbListEntry)
        If (NPGConnection = eRetCode.failed) Then
            ' The helper's messages are joined with spaces into one error line, followed by an
            ' undated line naming host and database.
            AddLog("PostgreSQL.に接続できませんでした. " & String.Join(" ", rstrList), True, True)
            AddLog(objinfDbNPGSQL.strHostName & " : " & objinfDbNPGSQL.strDBname, False)
            Exit Function
        End If

        ' The saved DB list is filled from here with the DB-list entry the helper produced.
        ' FormClosing saves that list, and AutoRunApp walks it.
        pAddListBoxItem(strDbListEntry, lstDbList, True, False, True, False, False, False, True)

        ' Success also logs the host and database on an undated follow-up line.
        AddLog("PostgreSQL.に接続しました.", True)
        AddLog(objinfDbNPGSQL.strHostName & " : " & objinfDbNPGSQL.strDBname, False)
    End Function

    ''' <summary>
    ''' One row of the per-server query in NPGGetFDWobject: server and schema, joined option
    ''' strings, host, database and port parsed from the server options, and credentials parsed from
    ''' the user mapping options.
    ''' </summary>
    Private Structure minfFDWServer
        Dim strServer As String
        Dim strSchemaName As String
        Dim strSchemaOwner As String

        Dim strServerOption As String
        Dim strUserInfo As String

        Dim strHostName As String
        Dim strDbName As String

        Dim lngPort As Long
        Dim strDbOwner As String
        Dim strUserName As String
        Dim strPassword As String

        Dim intCountFDW As Integer      '-- FDW数.
        Dim intCountTableAll As Integer '-- ソースのテーブル数.
    End Structure

    ''' <summary>
    ''' One object row in ExportDDL: type label, schema and name, filled either from the catalog
    ''' query or from a split lstObject line.
    ''' </summary>
    Public Structure minfObject
        Dim strObjectType As String
        Dim strSchemaName As String
        Dim strObjectName As String
    End Structure

    ''' <summary>
    ''' Lists views, materialized views and foreign tables tied to foreign servers, rewrites some
    ''' view definitions, counts foreign tables per server and schema, checks each server's
    ''' base-table count over a second connection and logs a summary. Results are appended to
    ''' rinfObj and rFDWSv; the result is ok only when rinfObj is non-empty at the end and no
    ''' exception occurred.
    ''' </summary>
    Private Function NPGGetFDWobject(
                         ByRef rinfObj As List(Of pinfNPGFields),
                         ByRef rFDWSv As List(Of minfFDWServer)
                         ) As eRetCode
        Dim strErrMsg As String = ""

        Dim strHostName As String = pIn2String(txtNpgSQLHostName.Text.Trim, False, "", False)
        Dim strDbName As String = pIn2String(txtNpgSQLDbName.Text.Trim, False, "", False)

        ' A single pinfNPGFields value is reused for every row; each loop sets all the fields it
        ' uses before adding it.
        Dim objinfObj As pinfNPGFields = pNPG_iniFields()

        '-- Count用.
        Dim intI As Integer = 0
        Dim intCountView As Integer = 0
        Dim intCountTable As Integer = 0
        Dim intCountMView As Integer = 0

        Dim objMFDWsv As New minfFDWServer
        Dim strBuf As String = ""
        Dim strA() As String = Nothing


        ' Falls back to the login user when the database owner cannot be read.
        Dim strDbOwner As String = txtNpgSQLUserName.Text.Trim

        '-- ソートするのでリスト追加される順番とは異なる.
        Dim strlstTable As New List(Of String)

        Dim intPos As Integer = 0
        Dim npgCmd As New NpgsqlCommand
        '-- データリーダ.
        Dim rdrNpgSQL As NpgsqlDataReader = Nothing

        Dim strSQL As String = ""

        ' Starts as failed; only the summary branch at the end sets ok.
        NPGGetFDWobject = eRetCode.failed

        '------------------------------------------------------------.
        '-- オブジェクト一覧をリストに格納.

        '-- 下記は小文字・大文字に注意.

        lstObject.Items.Clear()
        ' Rows are shown in query order, which each query fixes with ORDER BY.
        lstObject.Sorted = False

        mbolSomeTable = False

        ' The leading space keeps this dated line lined up with the other log lines this method
        ' writes.
        AddLog(" FDW.対象のオブジェクトを取得します.", True)

        Try
            '------------------------------------------------------------.
            npgCmd.Connection = mNpgConn

            '-- データベースのOwer(管理者)を取得する.
            strSQL = " SELECT"
            strSQL = strSQL & "  datname"
            ' pg_get_userbyid turns the datdba role id into the owner role name.
            strSQL = strSQL & " ,pg_catalog.pg_get_userbyid(datdba) AS owner "
            strSQL = strSQL & " FROM pg_database"
            strSQL = strSQL & " WHERE datname = @p_datname "

            ' Line breaks and tabs are turned into spaces before each query runs; every query in
            ' this method is sent flattened.
            npgCmd.CommandText = strSQL.Replace(vbCrLf, " ").Replace(vbTab, " ")
            ' The database name is sent as a parameter instead of being spliced into the SQL.
            npgCmd.Parameters.AddWithValue("p_datname", txtNpgSQLDbName.Text.Trim)
            rdrNpgSQL = npgCmd.ExecuteReader(CommandBehavior.Default)
            If (rdrNpgSQL.HasRows) Then
                rdrNpgSQL.Read()
                strDbOwner = pIn2String(rdrNpgSQL("owner"), False, "", False)
            Else
                strDbOwner = txtNpgSQLUserName.Text.Trim
            End If
            rdrNpgSQL.Close()
            ' The same command object is reused, so its parameters are cleared before the next
            ' query is set.
            npgCmd.Parameters.Clear()

            '------------------------------------------------------------.
            '-- viewを抽出.
            '------------------------------------------------------------.
            strSQL = " SELECT" & vbCrLf
            ' Views are tied to foreign tables by text matching: a view qualifies when its
            ' definition contains, case-insensitively, a foreign table's bare name or its
            ' schema.table name. Example: foreign table ext.ft_orders matches any view whose text
            ' contains "ft_orders", including "ft_orders_hist", since matching is by substring.
            strSQL = strSQL & "    " & vbTab & "DISTINCT"
            strSQL = strSQL & "    v.schemaname AS view_schema" & vbCrLf
            strSQL = strSQL & "   ,v.viewname AS view_name" & vbCrLf
            strSQL = strSQL & "   ,v.definition AS view_sql" & vbCrLf
            strSQL = strSQL & "   ,fs.srvname" & vbCrLf
            ' DISTINCT removes repeats when several foreign tables of the same server match one
            ' view, but a view matching tables on two servers comes back once per server.
            strSQL = strSQL & "   ,o.schemaowner" & vbCrLf

            strSQL = strSQL & " FROM" & vbCrLf
            strSQL = strSQL & "   pg_views as v" & vbCrLf
            strSQL = strSQL & " INNER JOIN (" & vbCrLf
            strSQL = strSQL & "     SELECT" & vbCrLf
            strSQL = strSQL & "          n.nspname AS foreign_table_schema" & vbCrLf
            strSQL = strSQL & "         ,c.relname AS foreign_table_name" & vbCrLf
            strSQL = strSQL & "         ,fs.srvname" & vbCrLf
            strSQL = strSQL & "         ,c.relname AS fqtn1 " & vbCrLf
            strSQL = strSQL & "         ,n.nspname || '.' || c.relname AS fqtn2 " & vbCrLf
            strSQL = strSQL & "     FROM" & vbCrLf
            strSQL = strSQL & "         pg_foreign_table as ft" & vbCrLf
            strSQL = strSQL & "     INNER JOIN pg_foreign_server as fs"
            strSQL = strSQL & "        ON ft.ftserver = fs.oid" & vbCrLf
            strSQL = strSQL & "     INNER JOIN pg_class as c"
            strSQL = strSQL & "         ON ft.ftrelid = c.oid" & vbCrLf
            strSQL = strSQL & "     INNER JOIN pg_namespace as n "
            strSQL = strSQL & "         ON c.relnamespace = n.oid" & vbCrLf
            strSQL = strSQL & " ) as fs" & vbCrLf
            strSQL = strSQL & "     ON v.definition ILIKE '%' || fs.fqtn1 || '%'" & vbCrLf
            strSQL = strSQL & "     OR v.definition ILIKE '%' || fs.fqtn2 || '%'" & vbCrLf

            strSQL = strSQL & " INNER JOIN (" & vbCrLf
            strSQL = strSQL & "    SELECT " & vbCrLf
            strSQL = strSQL & "     n.nspname As schemaname" & vbCrLf
            strSQL = strSQL & "    ,pg_catalog.pg_get_userbyid(n.nspowner) As schemaowner" & vbCrLf
            strSQL = strSQL & "    FROM pg_catalog.pg_namespace n " & vbCrLf
            strSQL = strSQL & " ) As o" & vbCrLf
            strSQL = strSQL & "     ON v.schemaname = o.schemaname " & vbCrLf

            strSQL = strSQL & " WHERE EXISTS (" & vbCrLf
            strSQL = strSQL & "    Select" & vbCrLf
            strSQL = strSQL & "        FROM(" & vbCrLf
            strSQL = strSQL & "            Select" & vbCrLf
            strSQL = strSQL & "                 n.nspname As foreign_table_schema" & vbCrLf
            strSQL = strSQL & "                ,c.relname As foreign_table_name" & vbCrLf
            strSQL = strSQL & "                ,fs.srvname As server_name" & vbCrLf
            strSQL = strSQL & "            FROM  pg_foreign_table As ft" & vbCrLf
            strSQL = strSQL & "            INNER JOIN" & vbCrLf
            strSQL = strSQL & "                pg_foreign_server As fs " & vbCrLf
            strSQL = strSQL & "                On ft.ftserver = fs.oid" & vbCrLf
            strSQL = strSQL & "            INNER JOIN" & vbCrLf
            strSQL = strSQL & "                pg_class As c " & vbCrLf
            strSQL = strSQL & "                On ft.ftrelid = c.oid" & vbCrLf
            strSQL = strSQL & "            INNER JOIN" & vbCrLf
            strSQL = strSQL & "                pg_namespace As n" & vbCrLf
            strSQL = strSQL & "                On c.relnamespace = n.oid" & vbCrLf
            strSQL = strSQL & "            ) As ft" & vbCrLf
            strSQL = strSQL & "    WHERE v.definition ILIKE '%' || ft.foreign_table_schema || '.' || ft.foreign_table_name || '%'" & vbCrLf
            strSQL = strSQL & "    OR    v.definition ILIKE '%' || ft.foreign_table_name || '%'" & vbCrLf
            strSQL = strSQL & "   )" & vbCrLf

            ' Sorted by schema and view name, which fixes the order in rinfObj and in lstObject.
            strSQL = strSQL & " ORDER BY v.schemaname, v.viewname" & vbCrLf

            If (mbolDebugMode) Then
                ' The query is written out before the newline flattening below.
                pPutStringToFile(strSQL, "sql_NPGGetFDWobject_01_", False)
            End If

            npgCmd.CommandText = strSQL.Replace(vbCrLf, " ").Replace(vbTab, " ")
            rdrNpgSQL = npgCmd.ExecuteReader(CommandBehavior.Default)
            If (rdrNpgSQL.HasRows) Then
                '-- テーブル情報があった場合.
                Do Until rdrNpgSQL.Read = False
                    ' Each matching view becomes one pinfNPGFields entry labelled mstrVIEW, with
                    ' the server name stored in strHostName.
                    objinfObj.strRelkind = mstrVIEW
                    objinfObj.strSchemaName = pIn2String(rdrNpgSQL("view_schema"), False, "", False)
                    objinfObj.strSchemaOwner = pIn2String(rdrNpgSQL("schemaowner"), False, "", False)
                    objinfObj.strTableName = pIn2String(rdrNpgSQL("view_name"), False, "", False)
                    objinfObj.strDDL = pIn2String(rdrNpgSQL("view_sql"), False, "", False)

                    ' strDDLorg keeps the view's original text before the rewrite pass below may
                    ' replace strDDL.
                    objinfObj.strDDLorg = objinfObj.strDDL
                    objinfObj.strHostName = pIn2String(rdrNpgSQL("srvname"), False, "", False)

                    ' strMatchData joins type, schema, name, the one-line definition and server
                    ' with tabs.
                    objinfObj.strMatchData =
                        objinfObj.strRelkind & vbTab &
                        objinfObj.strSchemaName & vbTab &
                        objinfObj.strTableName & vbTab &
                        objinfObj.strDDL.Replace(vbCrLf, " ") & vbTab &
                        objinfObj.strHostName

                    ' The list line is type and schema padded to width 10, then the name,
                    ' separated by tabs.
                    strBuf =
                        pAddRightSpace(mstrVIEW, 10) & vbTab &
                        pAddRightSpace(objinfObj.strSchemaName, 10) & vbTab &
                        objinfObj.strTableName

                    pAddListBoxItem(strBuf, lstObject, False, False, True, False, False, False, True)
                    ' Every entry carries the database owner read at the start.
                    objinfObj.strDbOwner = strDbOwner
                    rinfObj.Add(objinfObj)
                    intCountView = intCountView + 1
                Loop
            Else
                ' With no matching views a single "none" line marks the empty category.
                strBuf = mstrVIEW & vbTab & " -- なし"
                pAddListBoxItem(strBuf, lstObject, False, False, True, False, False, False, True)
            End If
            rdrNpgSQL.Close()

            '------------------------------------------------------------.
            '-- マテリアライズドビュー一覧 (FDW参照をしている もの.
            '------------------------------------------------------------.
            strSQL = "SELECT " & vbCrLf
            ' Materialized views are found through pg_depend from the view's pg_class row to a
            ' pg_class row that is a foreign table; there is no DISTINCT, so the same view can
            ' appear once per dependency.
            strSQL = strSQL & "  mv.view_schema " & vbCrLf
            strSQL = strSQL & " ,mv.matview_name " & vbCrLf
            ' format('%I.%I') quotes schema and name as identifiers before pg_get_viewdef resolves
            ' them; true asks for pretty-printed text.
            strSQL = strSQL & " ,pg_get_viewdef(format('%I.%I', mv.view_schema, mv.matview_name), true) AS view_sql" & vbCrLf

            strSQL = strSQL & " ,fs.srvname" & vbCrLf
            strSQL = strSQL & " ,o.schemaowner" & vbCrLf
            strSQL = strSQL & " FROM (" & vbCrLf
            strSQL = strSQL & "    SELECT" & vbCrLf
            strSQL = strSQL & "        n.nspname AS view_schema" & vbCrLf
            strSQL = strSQL & "        ,c.relname AS matview_name" & vbCrLf
            strSQL = strSQL & "        ,ftt.ftserver AS server_oid" & vbCrLf
            strSQL = strSQL & "    FROM pg_class as c" & vbCrLf
            strSQL = strSQL & "    INNER JOIN pg_namespace as n " & vbCrLf
            strSQL = strSQL & "        ON c.relnamespace = n.oid" & vbCrLf
            strSQL = strSQL & "    INNER JOIN pg_depend as d" & vbCrLf
            strSQL = strSQL & "        ON d.objid = c.oid" & vbCrLf
            strSQL = strSQL & "    INNER JOIN pg_class as ft" & vbCrLf
            strSQL = strSQL & "        ON d.refobjid = ft.oid" & vbCrLf
            strSQL = strSQL & "    INNER JOIN pg_foreign_table as ftt" & vbCrLf
            strSQL = strSQL & "        ON ft.oid = ftt.ftrelid" & vbCrLf
            strSQL = strSQL & "    WHERE  c.relkind = 'm'" & vbCrLf
            strSQL = strSQL & " ) as mv" & vbCrLf
            strSQL = strSQL & "    INNER JOIN pg_foreign_server as fs" & vbCrLf
            strSQL = strSQL & "        ON mv.server_oid = fs.oid" & vbCrLf

            strSQL = strSQL & " INNER JOIN (" & vbCrLf
            strSQL = strSQL & "    SELECT " & vbCrLf
            strSQL = strSQL & "     n.nspname As schemaname" & vbCrLf
            strSQL = strSQL & "    ,pg_catalog.pg_get_userbyid(n.nspowner) As schemaowner" & vbCrLf
            strSQL = strSQL & "    FROM pg_catalog.pg_namespace n " & vbCrLf
            strSQL = strSQL & " ) As o" & vbCrLf
            strSQL = strSQL & "     ON mv.view_schema = o.schemaname " & vbCrLf

            strSQL = strSQL & " ORDER BY mv.view_schema, mv.matview_name" & vbCrLf

            If (mbolDebugMode) Then
                pPutStringToFile(strSQL, "sql_NPGGetFDWobject_02_", False)
            End If

            npgCmd.CommandText = strSQL.Replace(vbCrLf, " ").Replace(vbTab, " ")
            rdrNpgSQL = npgCmd.ExecuteReader(CommandBehavior.Default)
            If (rdrNpgSQL.HasRows) Then
                '-- テーブル情報があった場合.
                Do Until rdrNpgSQL.Read = False
                    ' Materialized views follow the same entry layout as views, labelled
                    ' mstrMVIEW.
                    objinfObj.strRelkind = mstrMVIEW
                    objinfObj.strSchemaName = pIn2String(rdrNpgSQL("view_schema"), False, "", False)
                    objinfObj.strSchemaOwner = pIn2String(rdrNpgSQL("schemaowner"), False, "", False)
                    objinfObj.strTableName = pIn2String(rdrNpgSQL("matview_name"), False, "", False)
                    objinfObj.strDDL = pIn2String(rdrNpgSQL("view_sql"), False, "", False)

                    objinfObj.strHostName = pIn2String(rdrNpgSQL("srvname"), False, "", False)

                    objinfObj.strMatchData =
                        objinfObj.strRelkind & vbTab &
                        objinfObj.strSchemaName & vbTab &
                        objinfObj.strTableName & vbTab &
                        objinfObj.strDDL.Replace(vbCrLf, " ") & vbTab &
                        objinfObj.strHostName

                    strBuf =
                        pAddRightSpace(mstrMVIEW, 10) & vbTab &
                        pAddRightSpace(objinfObj.strSchemaName, 10) & vbTab &
                        objinfObj.strTableName

                    pAddListBoxItem(strBuf, lstObject, False, False, True, False, False, False, True)
                    objinfObj.strDbOwner = strDbOwner
                    rinfObj.Add(objinfObj)
                    intCountMView = intCountMView + 1
                Loop
            Else
                strBuf = mstrMVIEW & vbTab & " -- なし"
                pAddListBoxItem(strBuf, lstObject, False, False, True, False, False, False, True)
            End If
            rdrNpgSQL.Close()


            '------------------------------------------------------------.
            '-- FDW参照をレプリケーションしたテーブルを抽出.
            '------------------------------------------------------------.
            strSQL = "SELECT " & vbCrLf
            ' Foreign tables come from information_schema.tables with table_type 'FOREIGN', joined
            ' by name and namespace to pg_class to reach pg_foreign_table and the server name.
            strSQL = strSQL & "  t.table_schema" & vbCrLf
            strSQL = strSQL & " ,t.table_name" & vbCrLf

            strSQL = strSQL & " ,fs.srvname" & vbCrLf
            strSQL = strSQL & " ,o.schemaowner" & vbCrLf

            strSQL = strSQL & " FROM information_schema.tables as t" & vbCrLf
            strSQL = strSQL & " INNER JOIN pg_class as c " & vbCrLf
            strSQL = strSQL & " " & vbTab & "ON c.relname = t.table_name" & vbCrLf
            strSQL = strSQL & " INNER JOIN pg_namespace as n " & vbCrLf
            strSQL = strSQL & " " & vbTab & "ON n.nspname = t.table_schema" & vbCrLf
            strSQL = strSQL & "  " & vbTab & "And n.oid = c.relnamespace" & vbCrLf
            strSQL = strSQL & " INNER JOIN pg_foreign_table as ft" & vbCrLf
            strSQL = strSQL & "  " & vbTab & "ON ft.ftrelid = c.oid" & vbCrLf
            strSQL = strSQL & " INNER JOIN pg_foreign_server as fs " & vbCrLf
            strSQL = strSQL & " " & vbTab & "ON fs.oid = ft.ftserver" & vbCrLf

            strSQL = strSQL & " INNER JOIN (" & vbCrLf
            strSQL = strSQL & "    SELECT " & vbCrLf
            strSQL = strSQL & "     n.nspname As schemaname" & vbCrLf
            strSQL = strSQL & "    ,pg_catalog.pg_get_userbyid(n.nspowner) As schemaowner" & vbCrLf
            strSQL = strSQL & "    FROM pg_catalog.pg_namespace n " & vbCrLf
            strSQL = strSQL & " ) As o" & vbCrLf
            strSQL = strSQL & "     ON t.table_schema = o.schemaname " & vbCrLf

            strSQL = strSQL & " WHERE t.table_type = 'FOREIGN'" & vbCrLf
            strSQL = strSQL & " ORDER BY t.table_schema, t.table_name" & vbCrLf

            If (mbolDebugMode) Then
                pPutStringToFile(strSQL, "sql_NPGGetFDWobject_03_", False)
            End If

            npgCmd.CommandText = strSQL.Replace(vbCrLf, " ").Replace(vbTab, " ")
            rdrNpgSQL = npgCmd.ExecuteReader(CommandBehavior.Default)
            If (rdrNpgSQL.HasRows) Then
                '-- テーブル情報があった場合.
                Do Until rdrNpgSQL.Read = False
                    objinfObj.strRelkind = mstrFTABLE
                    objinfObj.strSchemaName = pIn2String(rdrNpgSQL("table_schema"), False, "", False)
                    objinfObj.strSchemaOwner = pIn2String(rdrNpgSQL("schemaowner"), False, "", False)

                    objinfObj.strTableName = pIn2String(rdrNpgSQL("table_name"), False, "", False)
                    ' Foreign tables have no definition text here, so strDDL is empty.
                    objinfObj.strDDL = ""
                    objinfObj.strHostName = pIn2String(rdrNpgSQL("srvname"), False, "", False)

                    objinfObj.strMatchData =
                        objinfObj.strRelkind & vbTab &
                        objinfObj.strSchemaName & vbTab &
                        objinfObj.strTableName & vbTab &
                        objinfObj.strDDL.Replace(vbCrLf, " ") & vbTab &
                        objinfObj.strHostName

                    strBuf =
                        pAddRightSpace(mstrFTABLE, 10) & vbTab &
                        pAddRightSpace(objinfObj.strSchemaName, 10) & vbTab &
                        objinfObj.strTableName

                    pAddListBoxItem(strBuf, lstObject, False, False, True, False, False, False, True)

                    objinfObj.strDbOwner = strDbOwner
                    rinfObj.Add(objinfObj)
                    ' The names are also collected in lower case for the rewrite pass over view
                    ' definitions below.
                    intCountTable = intCountTable + 1
                    '-- リストに格納.
                    strlstTable.Add(objinfObj.strTableName.ToLower)
                Loop
            Else
                strBuf = mstrFTABLE & vbTab & " -- なし"
                pAddListBoxItem(strBuf, lstObject, False, False, True, False, False, False, True)
            End If
            rdrNpgSQL.Close()

            '-- VIEWの処理.
            For intI = 0 To rinfObj.Count - 1
                ' Second pass over the entries already collected: foreign tables are skipped and
                ' views and materialized views may get their definition replaced.
                objinfObj = rinfObj.Item(intI)

                If (objinfObj.strRelkind = mstrFTABLE) Then
                    '-- FDWは処理しない.
                    Continue For
                End If

                '-- DDLを作成しないビューは、
                '-- オリジナルのDDL（FDW参照している状態)で処理する.
                objinfObj.bolViewTableOne = pNPGViewTableOne(mNpgConn,
                              objinfObj.strTableName,
                              strBuf,
                              strErrMsg)
                ' When pNPGViewTableOne returns True, the text it produced from the first " from "
                ' onward is searched for each collected foreign table name in list order, and the
                ' first hit replaces the definition. Example: " from ext.ft_orders o" contains
                ' "ft_orders", so strDDL becomes " SELECT * FROM ft_orders;". The search is
                ' case-sensitive against lower-cased names.
                If (objinfObj.bolViewTableOne) Then
                    intPos = strBuf.IndexOf(" from ")
                    strBuf = strBuf.Substring(intPos)

                    '-- 対象のテーブルが含まれているかイテレート.
                    For ii As Integer = 0 To strlstTable.Count - 1
                        '-- 対象が見つからない場合は、次のイテレート.
                        If (strBuf.IndexOf(strlstTable.Item(ii)) = -1) Then
                            Continue For
                        End If
                        objinfObj.strDDL = " SELECT * FROM " & strlstTable.Item(ii) & ";"
                        '-- 最初に見つかってFOR脱出.
                        Exit For
                    Next
                End If
                ' The changed entry is written back into the list so the rewrite persists.
                rinfObj.Item(intI) = objinfObj
            Next

            '-- サーバー数を取得する.
            strSQL = " SELECT" & vbCrLf
            ' One row per foreign server and schema: the count of foreign tables plus one
            ' server-option array and one user-mapping option array, taken with MIN over the
            ' group.
            strSQL = strSQL & "    s.srvname          AS server_name" & vbCrLf
            strSQL = strSQL & "   ,n.nspname          AS schema_name" & vbCrLf
            strSQL = strSQL & "   ,COUNT(*)           AS fdw_count" & vbCrLf
            strSQL = strSQL & "   ,MIN(fd.srvoptions) AS srvoptions" & vbCrLf
            strSQL = strSQL & "   ,MIN(u.user_info)   AS user_info" & vbCrLf
            strSQL = strSQL & " FROM" & vbCrLf
            strSQL = strSQL & "   pg_foreign_table ft" & vbCrLf
            strSQL = strSQL & "   INNER JOIN pg_class c " & vbCrLf
            strSQL = strSQL & "        ON c.oid = ft.ftrelid" & vbCrLf
            strSQL = strSQL & "   INNER JOIN pg_namespace n" & vbCrLf
            strSQL = strSQL & "        ON c.relnamespace = n.oid" & vbCrLf
            strSQL = strSQL & "   INNER JOIN pg_foreign_server s" & vbCrLf
            strSQL = strSQL & "        ON s.oid = ft.ftserver" & vbCrLf
            strSQL = strSQL & "   LEFT OUTER JOIN (" & vbCrLf
            strSQL = strSQL & vbTab & "SELECT" & vbCrLf
            strSQL = strSQL & vbTab & "  srvname" & vbCrLf
            strSQL = strSQL & vbTab & "  ,srvoptions" & vbCrLf
            strSQL = strSQL & vbTab & "FROM" & vbCrLf
            strSQL = strSQL & vbTab & "  pg_foreign_server" & vbCrLf
            strSQL = strSQL & "   ) fd" & vbCrLf
            strSQL = strSQL & "        ON s.srvname = fd.srvname" & vbCrLf
            strSQL = strSQL & "   LEFT OUTER JOIN (" & vbCrLf
            strSQL = strSQL & vbTab & "SELECT" & vbCrLf
            strSQL = strSQL & vbTab & "  s.srvname" & vbCrLf
            ' Casting umuser to regrole gives the local role name in place of its id.
            strSQL = strSQL & vbTab & "  ,u.umuser::regrole AS local_user" & vbCrLf
            strSQL = strSQL & vbTab & "  ,u.umoptions AS user_info" & vbCrLf
            strSQL = strSQL & vbTab & "FROM" & vbCrLf
            strSQL = strSQL & vbTab & "  pg_user_mappings u" & vbCrLf
            strSQL = strSQL & vbTab & "  INNER JOIN pg_foreign_server s " & vbCrLf
            strSQL = strSQL & "        ON u.srvid = s.oid" & vbCrLf
            strSQL = strSQL & "   ) u" & vbCrLf
            strSQL = strSQL & "        ON s.srvname = u.srvname" & vbCrLf
            strSQL = strSQL & " GROUP BY s.srvname ,n.nspname " & vbCrLf
            strSQL = strSQL & " ORDER BY s.srvname ,n.nspname " & vbCrLf

            If (mbolDebugMode) Then
                pPutStringToFile(strSQL, "sql_NPGGetFDWobject_04_", False)
            End If

            npgCmd.CommandText = strSQL.Replace(vbCrLf, " ").Replace(vbTab, " ")
            rdrNpgSQL = npgCmd.ExecuteReader(CommandBehavior.Default)
            If (rdrNpgSQL.HasRows) Then
                Do Until rdrNpgSQL.Read = False
                    '-- データを格納.
                    objMFDWsv.strServer = pIn2String(rdrNpgSQL("server_name"), False, "", False)
                    objMFDWsv.strSchemaName = pIn2String(rdrNpgSQL("schema_name"), False, "", False)
                    ' fdw_count is later compared with the remote database's base-table count.
                    objMFDWsv.intCountFDW = CInt(pIn2Number(rdrNpgSQL("fdw_count")))

                    '-- Opthion & port を設定.
                    strA = rdrNpgSQL("srvoptions")
                    ' The option array's "key=value" items are joined with commas, and host,
                    ' dbname and port are picked by substring tests in that order. Example:
                    ' {host=db1, dbname=sales, port=5433} gives "host=db1,dbname=sales,port=5433",
                    ' host db1, database sales and port 5433.
                    For intI = 0 To strA.Count - 1
                        If (intI = 0) Then
                            strBuf = strA(intI)
                        Else
                            strBuf = strBuf & "," & strA(intI)
                        End If

                        If (strA(intI).ToLower.IndexOf("host") > -1) Then
                            objMFDWsv.strHostName = pSeparatorStringTostrSecond(strA(intI), "=")
                        ElseIf (strA(intI).ToLower.IndexOf("dbname") > -1) Then
                            objMFDWsv.strDbName = pSeparatorStringTostrSecond(strA(intI), "=")
                        ElseIf (strA(intI).ToLower.IndexOf("port") > -1) Then
                            objMFDWsv.lngPort = CLng(pIn2Number(pSeparatorStringTostrSecond(strA(intI), "=")))
                        End If
                    Next
                    objMFDWsv.strServerOption = strBuf

                    '-- UserInfo & Password を設定.
                    strA = rdrNpgSQL("user_info")
                    ' User-mapping options are handled the same way, testing "user" before
                    ' "password".
                    For intI = 0 To strA.Count - 1
                        If (intI = 0) Then
                            strBuf = strA(intI)
                        Else
                            strBuf = strBuf & "," & strA(intI)
                        End If

                        If (strA(intI).ToLower.IndexOf("user") > -1) Then
                            objMFDWsv.strUserName = pSeparatorStringTostrSecond(strA(intI), "=")
                        ElseIf (strA(intI).ToLower.IndexOf("password") > -1) Then
                            objMFDWsv.strPassword = pSeparatorStringTostrSecond(strA(intI), "=")
                        End If
                    Next
                    objMFDWsv.strUserInfo = strBuf

                    '-- DbOwner を設定.
                    objMFDWsv.strDbOwner = strDbOwner
                    rFDWSv.Add(objMFDWsv)
                Loop
            Else
                ' Written straight to lstLog with the error tag so lstLog_DrawItem draws it red.
                pAddListBoxItem("[ERROR] :  FDW Server Table Count -- なし", lstLog, False, False, True, False, False, False, True)
            End If
            rdrNpgSQL.Close()


            ' The per-server table check runs only when at least one foreign server was found.
            If (rFDWSv.Count = 0) Then
                '-- 処理なし.
            Else
                '------------------------------------------------------------.
                '-- COMMAND をdispose(破棄)します。
                npgCmd.Dispose()

                pAddListBoxItem("- Check Table Count", lstLog, False, False, True, False, False, False, True)

                ' Each server gets a temporary connection that is opened, used and closed inside
                ' this loop.
                For intI = 0 To rFDWSv.Count - 1
                    objMFDWsv = rFDWSv(intI)

                    '-- データベースへの接続クラス.
                    Dim objNpgDB As New Npgsql.NpgsqlConnection
                    Dim objinfDbNPGSQL As New pinfDbSetting
                    Dim npgCmd2 As New NpgsqlCommand
                    Dim rstrList As New List(Of String)

                    ' The host comes from the local connection's host box, while port, user,
                    ' password and database come from the server and user-mapping options.
                    objinfDbNPGSQL.strHostName = txtNpgSQLHostName.Text.Trim

                    objinfDbNPGSQL.lngPort = objMFDWsv.lngPort
                    objinfDbNPGSQL.strUserName = objMFDWsv.strUserName
                    objinfDbNPGSQL.strPassword = objMFDWsv.strPassword
                    objinfDbNPGSQL.strDBname = objMFDWsv.strDbName

                    Dim strDbListEntry As String = ""
                    ' A server that cannot be reached only gets an error line; the loop carries on
                    ' with the next one.
                    pRetVal = pNPGDbConnection(objinfDbNPGSQL, objNpgDB, rstrList, True, strDbListEntry)
                    If (pRetVal = eRetCode.failed) Then

                        pAddListBoxItem("[ERROR] :  FDW Server Connect : " & objMFDWsv.strServer, lstLog, False, False, True, False, False, False, True)

                    Else

                        npgCmd2.Connection = objNpgDB

                        ' Counts base tables in every non-system schema of the remote database.
                        strSQL = " SELECT "
                        strSQL = strSQL & " COUNT(*) as ref_table_count_all"
                        strSQL = strSQL & " FROM information_schema.tables"
                        strSQL = strSQL & " WHERE table_type = 'BASE TABLE'"
                        strSQL = strSQL & " AND table_schema NOT IN ('pg_catalog', 'information_schema')"

                        npgCmd2.CommandText = strSQL.Replace(vbCrLf, " ").Replace(vbTab, " ")
                        rdrNpgSQL = npgCmd2.ExecuteReader(CommandBehavior.Default)
                        If (rdrNpgSQL.HasRows) Then
                            rdrNpgSQL.Read()

                            '-- Table 数を更新.
                            objMFDWsv.intCountTableAll = CInt(pIn2Number(rdrNpgSQL("ref_table_count_all")))
                            ' Equal counts mean every remote table has a foreign table; otherwise
                            ' an INFO line shows both counts, e.g. 12 remote tables against 10
                            ' foreign tables gives "[ 12 = 10 ]", and mbolSomeTable is set.
                            If (objMFDWsv.intCountTableAll = objMFDWsv.intCountFDW) Then
                                '-- テーブル数一致.
                                pAddListBoxItem(mSPACE02 & "FDW Server All Table  : " & objMFDWsv.strServer, lstLog, False, False, True, False, False, False, True)
                            Else
                                strBuf = objMFDWsv.strServer & " [ " & objMFDWsv.intCountTableAll.ToString & " = " & objMFDWsv.intCountFDW.ToString & " ]"
                                pAddListBoxItem(mSPACE02 & "[INFO]  : FDW Server Some Table : " & strBuf, lstLog, False, False, True, False, False, False, True)
                                mbolSomeTable = True
                            End If


                            ' The updated count is written back into rFDWSv.
                            rFDWSv(intI) = objMFDWsv

                        Else
                            pAddListBoxItem("[ERROR] :  FDW Server Table Count : " & objMFDWsv.strServer, lstLog, False, False, True, False, False, False, True)
                        End If

                        '-- リーダーを破棄.
                        rdrNpgSQL.Close()

                        '-- COMMAND をdispose(破棄)します。
                        npgCmd2.Dispose()

                        '-- ﾃﾞｰﾀﾍﾞｰｽの接続を閉じる
                        objNpgDB.Close()
                        ' The temporary connection is closed and released before the next server.
                        objNpgDB.Dispose()
                    End If
                Next
            End If


            ' An empty rinfObj logs that there was nothing to rebuild and leaves the result as
            ' failed.
            If (rinfObj.Count = 0) Then
                '-- 対象のVIEWがない場合、ここに来る.
                Call AddLog(" 再構築対象の、FDW.オブジェクトはありませんでした.", False)
            Else
                '-- サーバー数を取得.
                Dim objlstServerSchema = rinfObj.Where(Function(x) Not String.IsNullOrEmpty(x.strHostName) AndAlso Not String.IsNullOrEmpty(x.strSchemaName)).GroupBy(Function(x) New With {Key .Host = x.strHostName.Trim.ToLowerInvariant, Key .Schema = x.strSchemaName.Trim.ToLowerInvariant}).Select(Function(g) g.Key).ToList

                ' The summary counts distinct server/schema pairs among entries with a non-empty
                ' server and schema, compared trimmed and lower case, so "SRV1"/"ext" and "srv1
                ' "/"EXT" count once.
                AddLog("", False)
                AddLog(" SEVER / SCHEMA  : " & objlstServerSchema.Count.ToString & " 件ありました. ", False)

                For Each objC In objlstServerSchema
                    strBuf = objC.Host & " - " & objC.Schema
                    AddLog(mSPACE02 & " SEVER / SCHEMA  : " & strBuf, False)
                Next

                AddLog("", False)


                ' Owner and login user are compared case-insensitively; a mismatch gets an INFO
                ' line, drawn in the INFO colours.
                If (strDbOwner.ToLower = txtNpgSQLUserName.Text.Trim.ToLower) Then
                    '-- 同じ.
                    AddLog(" DB Owner と DB Userは同じです.", False)
                Else
                    pAddListBoxItem(mSPACE02 & "[INFO]  :  DB Owner と DB Userが違います.", lstLog, False, False, True, False, False, False, True)
                End If

                AddLog(" DB Owner        : " & strDbOwner, False)
                AddLog(" DB User         : " & txtNpgSQLUserName.Text.Trim, False)
                AddLog("", False)

                ' Counts are zero-padded to three digits, e.g. 7 shows as "007".
                AddLog(" TABLE           : " & intCountTable.ToString("000") & " 件", False)
                AddLog(" VIEW            : " & intCountView.ToString("000") & " 件", False)
                AddLog(" MATE VIEW       : " & intCountMView.ToString("000") & " 件", False)
                AddLog("", False)

                NPGGetFDWobject = eRetCode.ok
            End If

        Catch ex As Exception
            ' Any exception leaves the result as failed; the dialog appears only outside auto-run,
            ' while the log line is always written.
            strErrMsg = "NPGGetFDWobject.でエラーがありました."
            strErrMsg = strErrMsg & vbCrLf & " " & ex.Message
            If (mbolAutoRun) Then
            Else
                MessageBox.Show(Me,
                    strErrMsg, "確認",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Exclamation)
            End If
            Call AddLog(strErrMsg.Replace(vbCrLf, ""), True, True)
            Call AddLog(strHostName & " : " & strDbName, False)
        Finally
            '------------------------------------------------------------.
            '-- 確保されていたリソースをすべて解放します。
            npgCmd.Dispose()
        End Try

        lstObject.Sorted = False

        ' Lets the UI repaint after the long run of queries.
        pDoevents()
    End Function
    '----------------------------------------.
    ' テーブルと VIEW のDDLを出力.
    '----------------------------------------.
    Public Sub ExportDDL()
        ' Lists objects of the schema named in txtScheama, writes each one's definition to a .sql
        ' file under the export folder, collects per-object errors into a log file and finally
        ' prunes old dated folders. Depends on mNpgConn being open.
        Dim strErrMsg As String = ""
        Dim strObjectData As String = ""

        Dim strExportRoot As String = ""
        Dim strExportPath As String = ""
        Dim strFilePathName As String = ""

        ' Host and database text are used untrimmed in the folder name, and the schema is
        ' lower-cased for the filter below.
        Dim strHostName As String = txtNpgSQLHostName.Text
        Dim strDBname As String = txtNpgSQLDbName.Text
        Dim strSchemaName As String = txtScheama.Text.ToLower

        '-- オブジェクト名リストボックスの分割用.
        Dim strLstObjectSplit() As String = Nothing
        Dim strBuf As String = ""
        Dim bolBufSet As Boolean = False

        '-- 出力ファイルの見出し.
        Dim strHead As String = ""

        '-- エラー一覧.
        Dim strlstError As New List(Of String)

        Dim npgCmd As New NpgsqlCommand
        '-- データリーダ.
        Dim rdrNpgSQL As NpgsqlDataReader = Nothing
        Dim strSQL As String = ""

        ' The path is built as ddl, then an optional yyyyMMdd subfolder, then "host-database";
        ' e.g. host "dbhost" and database "sales" with the box checked give
        ' ddl\<today>\dbhost-sales.
        strExportRoot = pAdd_PathFileNet(pGetAppPath(), "ddl")

        If (chkFolderYMD.Checked = False) Then
        Else
            strExportRoot = pAdd_PathFileNet(strExportRoot, Now.ToString("yyyyMMdd"))
        End If

        strExportPath = pAdd_PathFileNet(strExportRoot, strHostName & "-" & strDBname)
        Call pCreateFolder(strExportPath)

        Dim strFilePath As String
        ' Every .sql file in the target folder is deleted first, so files for objects that no
        ' longer exist do not linger.
        strFilePath = pAdd_PathFileNet(strExportPath, "*.sql")

        Dim strRetFileName As String = ""
        '-- すべてのファイルを消す.
        pFileDelete(strFilePath, strRetFileName)

        '-- 格納先を表示.
        txtFolderPut.Text = strExportPath

        '------------------------------------------------------------.
        '-- ログ.
        AddLog("Start Export DDL", True)
        ' The export folder is also shown in txtFolderPut, where cmdOpenFolderPut_Click opens it.
        AddLog(strExportPath & " に出力します.", True)

        '------------------------------------------------------------.
        '-- オブジェクト一覧をリストに格納.
        lstObject.Items.Clear()
        ' The list is rebuilt from the query below and its order must stay fixed, because the
        ' export loop reads it back by index.
        lstObject.Sorted = False

        lblMessageStatus.Text = "-"
        lblMessageStatus.Visible = True

        pDoevents()

        '------------------------------------------------------------.
        '-- ここからメイン.
        Try
            '------------------------------------------------------------.
            '-- オブジェクト取得用Command.
            npgCmd.Connection = mNpgConn

            '------------------------------------------------------------.
            '-- 対象のオブジェクト取得.
            lblMessageStatus.Text = " Get Object List"
            pDoevents()

            ' One UNION ALL query returns type, schema and name rows for tables, views,
            ' materialized views, indexes, sequences, functions, triggers, schemas, foreign
            ' servers and foreign tables; DISTINCT folds repeats such as overloaded functions
            ' sharing a name, and ORDER BY 1,2,3 sorts by type, schema, name.
            strSQL = " SELECT" & vbCrLf
            strSQL = strSQL & " DISTINCT" & vbCrLf
            strSQL = strSQL & " * " & vbCrLf
            strSQL = strSQL & " FROM (" & vbCrLf

            ' TABLE
            strSQL = strSQL & " SELECT 'TABLE' AS type, n.nspname AS schema, c.relname AS name" & vbCrLf
            strSQL = strSQL & "    FROM pg_class c" & vbCrLf
            strSQL = strSQL & "    JOIN pg_namespace n ON n.oid = c.relnamespace" & vbCrLf
            strSQL = strSQL & "    WHERE c.relkind = 'r'" & vbCrLf
            strSQL = strSQL & " " & vbCrLf
            strSQL = strSQL & " UNION ALL" & vbCrLf

            ' VIEW
            strSQL = strSQL & "    SELECT 'VIEW', n.nspname, c.relname" & vbCrLf
            strSQL = strSQL & "    FROM pg_class c" & vbCrLf
            strSQL = strSQL & "    JOIN pg_namespace n ON n.oid = c.relnamespace" & vbCrLf
            strSQL = strSQL & "    WHERE c.relkind = 'v'" & vbCrLf
            strSQL = strSQL & " " & vbCrLf
            strSQL = strSQL & " UNION ALL" & vbCrLf

            ' MATERIALIZED VIEW
            strSQL = strSQL & "    SELECT 'MATERIALIZED VIEW', n.nspname, c.relname" & vbCrLf
            strSQL = strSQL & "    FROM pg_class c" & vbCrLf
            strSQL = strSQL & "    JOIN pg_namespace n ON n.oid = c.relnamespace" & vbCrLf
            strSQL = strSQL & "    WHERE c.relkind = 'm'" & vbCrLf
            strSQL = strSQL & " " & vbCrLf
            strSQL = strSQL & " UNION ALL" & vbCrLf

            ' INDEX
            strSQL = strSQL & "    SELECT 'INDEX', n.nspname, c.relname" & vbCrLf
            strSQL = strSQL & "    FROM pg_class c" & vbCrLf
            strSQL = strSQL & "    JOIN pg_namespace n ON n.oid = c.relnamespace" & vbCrLf
            strSQL = strSQL & "    WHERE c.relkind = 'i'" & vbCrLf
            strSQL = strSQL & " " & vbCrLf
            strSQL = strSQL & " UNION ALL" & vbCrLf

            ' SEQUENCE
            strSQL = strSQL & "    SELECT 'SEQUENCE', n.nspname, c.relname" & vbCrLf
            strSQL = strSQL & "    FROM pg_class c" & vbCrLf
            strSQL = strSQL & "    JOIN pg_namespace n ON n.oid = c.relnamespace" & vbCrLf
            strSQL = strSQL & "    WHERE c.relkind = 'S'" & vbCrLf
            strSQL = strSQL & " " & vbCrLf
            strSQL = strSQL & " UNION ALL" & vbCrLf

            ' FUNCTION
            strSQL = strSQL & "    SELECT 'FUNCTION', n.nspname, p.proname" & vbCrLf
            strSQL = strSQL & "    FROM pg_proc p" & vbCrLf
            strSQL = strSQL & "    JOIN pg_namespace n ON n.oid = p.pronamespace" & vbCrLf
            strSQL = strSQL & " " & vbCrLf
            strSQL = strSQL & " UNION ALL" & vbCrLf

            ' TRIGGER
            strSQL = strSQL & "    SELECT 'TRIGGER', n.nspname, t.tgname" & vbCrLf
            strSQL = strSQL & "    FROM pg_trigger t" & vbCrLf
            strSQL = strSQL & "    JOIN pg_class c ON t.tgrelid = c.oid" & vbCrLf
            strSQL = strSQL & "    JOIN pg_namespace n ON c.relnamespace = n.oid" & vbCrLf
            strSQL = strSQL & "    WHERE NOT t.tgisinternal" & vbCrLf
            strSQL = strSQL & " " & vbCrLf
            strSQL = strSQL & " UNION ALL" & vbCrLf

            ' SCHEMA
            strSQL = strSQL & "    SELECT 'SCHEMA', nspname, nspname" & vbCrLf
            strSQL = strSQL & "    FROM pg_namespace" & vbCrLf

            strSQL = strSQL & " UNION ALL" & vbCrLf

            strSQL = strSQL & "    SELECT " & vbCrLf
            strSQL = strSQL & "     'FDW_SERVER'" & vbCrLf
            ' Foreign-server rows take the p_schema value as their schema column, so every foreign
            ' server passes the schema filter below.
            strSQL = strSQL & "    , @p_schema AS wrapper_name" & vbCrLf
            strSQL = strSQL & "    , s.srvname AS server_name" & vbCrLf
            strSQL = strSQL & "    FROM pg_foreign_server s" & vbCrLf
            strSQL = strSQL & "        INNER JOIN pg_foreign_data_wrapper w ON w.oid = s.srvfdw" & vbCrLf

            strSQL = strSQL & " UNION ALL" & vbCrLf

            ' Foreign tables are grouped after joining to their live columns, giving one row per
            ' table.
            strSQL = strSQL & "    SELECT  " & vbCrLf
            strSQL = strSQL & "     'FDW'" & vbCrLf
            strSQL = strSQL & "    , n.nspname AS schema_name  " & vbCrLf
            strSQL = strSQL & "    , c.relname AS foreign_table_name  " & vbCrLf
            strSQL = strSQL & "    FROM  pg_foreign_table ft  " & vbCrLf
            strSQL = strSQL & "        INNER JOIN pg_class c                ON c.oid = ft.ftrelid  " & vbCrLf
            strSQL = strSQL & "        INNER JOIN pg_namespace n            ON n.oid = c.relnamespace  " & vbCrLf
            strSQL = strSQL & "        INNER JOIN pg_foreign_server s       ON s.oid = ft.ftserver  " & vbCrLf
            strSQL = strSQL & "        INNER JOIN pg_foreign_data_wrapper w ON w.oid = s.srvfdw  " & vbCrLf
            strSQL = strSQL & "        INNER JOIN pg_attribute a            ON a.attrelid = c.oid  " & vbCrLf
            strSQL = strSQL & " WHERE a.attnum > 0 AND NOT a.attisdropped  " & vbCrLf
            strSQL = strSQL & " GROUP BY " & vbCrLf
            strSQL = strSQL & "     n.nspname, c.relname, s.srvname, w.fdwname  " & vbCrLf

            strSQL = strSQL & " )" & vbCrLf
            strSQL = strSQL & " ORDER BY 1,2,3" & vbCrLf

            ' In debug mode the assembled query is written to a file before it is flattened.
            If (pbolDebugMode) Then
                pPutStringToFile(strSQL, "ExportDDL", False)
            End If

            npgCmd.CommandText = strSQL.Replace(vbCrLf, " ").Replace(vbTab, " ")
            ' p_schema carries the same lower-case schema text that the read loop filters on.
            npgCmd.Parameters.AddWithValue("p_schema", strSchemaName)
            rdrNpgSQL = npgCmd.ExecuteReader(CommandBehavior.Default)

            ' With no rows a single "none" line is put in lstObject in place of real objects.
            If (rdrNpgSQL.HasRows) Then
                AddLog("出力対象のオブジェクトは下記のとおり.", False)
            Else
                strBuf = mstrFTABLE & vbTab & " -- なし"
                pAddListBoxItem(strBuf, lstObject, False, False, True, False, False, False, True)
            End If

            Dim objData As minfObject = Nothing

            ' Rows whose schema, lower-cased, differs from the target schema are dropped, and
            ' TABLE, SCHEMA and INDEX rows are skipped even inside it.
            Do While (rdrNpgSQL.Read)
                objData.strObjectType = rdrNpgSQL.GetString(0) ' type
                objData.strSchemaName = rdrNpgSQL.GetString(1) ' schema
                objData.strObjectName = rdrNpgSQL.GetString(2) ' name

                '-- 対象スキーマ以外は除外する.
                If (objData.strSchemaName.ToLower <> strSchemaName) Then
                Else
                    Select Case objData.strObjectType.ToUpper
                        Case "TABLE", "SCHEMA", "INDEX"
                            '-- 上記は除外.
                            Continue Do
                    End Select

                    ' The line layout is type padded to 10, name padded to 50 and schema,
                    ' tab-separated; the export loop splits on tabs and trims to recover the three
                    ' fields.
                    strBuf = pAddRightSpace(objData.strObjectType, 10) & vbTab &
                            pAddRightSpace(objData.strObjectName, 50) & vbTab &
                            objData.strSchemaName
                    lstObject.Items.Add(strBuf)

                    AddLog(strBuf, False)
                End If
            Loop

            rdrNpgSQL.Close()
            pDoevents()

            ' Exit Try skips the export but still runs Finally, the error-file check and folder
            ' pruning.
            If (lstObject.Items.Count = 0) Then
                AddLog("対象のオブジェクトがありませんでした.", True, True)
                Exit Try
            Else
                AddLog(lstObject.Items.Count & " 件のオブジェクトがありました.", True)
            End If

            lblMessageStatus.Text = " Put Oject List"
            pDoevents()

            objProgressBar.Minimum = 0
            ' The maximum is the count plus one and each step sets index plus one, so the bar
            ' reaches the item count on the last object.
            objProgressBar.Maximum = lstObject.Items.Count + 1
            objProgressBar.Visible = True
            lblMessageStatus.Visible = True

            lblMessageStatus.Text = ""

            For intI As Integer = 0 To lstObject.Items.Count - 1
                '-- プログレスバーに今の処理数を表示する.
                objProgressBar.Value = intI + 1
                bolBufSet = False

                Dim rinfOne As minfObject = Nothing
                '-- 現在の行数を含まれる項目を配列に分割.
                lstObject.SelectedIndex = intI
                ' Each line is split back into type, name and schema, in the order the listing
                ' loop wrote them.
                strLstObjectSplit = lstObject.Items.Item(intI).ToString.Split(vbTab)

                rinfOne.strObjectType = strLstObjectSplit(0).Trim
                rinfOne.strObjectName = strLstObjectSplit(1).Trim
                rinfOne.strSchemaName = strLstObjectSplit(2).Trim

                lblMessageStatus.Text = " " & rinfOne.strObjectName
                pDoevents()

                strSQL = ""
                strHead = ""
                ' Each case adds its own p_name and p_schema, so parameters from the previous
                ' object are cleared first.
                npgCmd.Parameters.Clear()
                Select Case rinfOne.strObjectType.ToUpper
                    ' A foreign server's file holds its option array, one option per line after
                    ' the header.
                    Case "FDW_SERVER"
                        strHead = " FDW（Foreign Data Wrapper) Server : " & rinfOne.strObjectName & vbCrLf & vbCrLf

                        strSQL = strSQL & "    SELECT " & vbCrLf
                        strSQL = strSQL & "      s.srvoptions" & vbCrLf
                        strSQL = strSQL & "    FROM pg_foreign_server s" & vbCrLf
                        strSQL = strSQL & "        INNER JOIN pg_foreign_data_wrapper w ON w.oid = s.srvfdw" & vbCrLf
                        strSQL = strSQL & "    WHERE s.srvname = @p_name" & vbCrLf
                        npgCmd.Parameters.AddWithValue("p_name", rinfOne.strObjectName)

                    ' Builds a CREATE FOREIGN TABLE statement from the table's live columns.
                    ' Example: ext.ft_a with "id integer not null" and "name text" on server srv1
                    ' gives "CREATE FOREIGN TABLE ext.ft_a", " (", "id integer NOT NULL, ", "name
                    ' text", ") ", "SERVER srv1;" on successive lines.
                    Case "FDW"
                        strHead = " FDW（Foreign Data Wrapper) : " & rinfOne.strObjectName & vbCrLf & vbCrLf

                        strSQL = strSQL & "    SELECT  " & vbCrLf
                        strSQL = strSQL & "     'CREATE FOREIGN TABLE ' || quote_ident(n.nspname) || '.' || quote_ident(c.relname) || E'\n' || ' (' || E'\n' ||   " & vbCrLf
                        strSQL = strSQL & "     string_agg(  " & vbCrLf
                        strSQL = strSQL & "         quote_ident(a.attname) || ' ' ||   " & vbCrLf
                        strSQL = strSQL & "         pg_catalog.format_type(a.atttypid, a.atttypmod) ||  " & vbCrLf
                        strSQL = strSQL & "         CASE WHEN a.attnotnull THEN ' NOT NULL' ELSE '' END,  " & vbCrLf
                        strSQL = strSQL & "         ', ' || E'\n'  " & vbCrLf
                        strSQL = strSQL & "     ) || E'\n' || ') ' || E'\n' || 'SERVER ' || quote_ident(s.srvname) || ';' AS generated_ddl  " & vbCrLf
                        strSQL = strSQL & "    , n.nspname AS schema_name  " & vbCrLf
                        strSQL = strSQL & "    , c.relname AS foreign_table_name  " & vbCrLf
                        strSQL = strSQL & "    , s.srvname AS server_name  " & vbCrLf
                        strSQL = strSQL & "    , w.fdwname AS wrapper_name  " & vbCrLf
                        strSQL = strSQL & "    FROM  pg_foreign_table ft  " & vbCrLf
                        strSQL = strSQL & "        INNER JOIN pg_class c                ON c.oid = ft.ftrelid  " & vbCrLf
                        strSQL = strSQL & "        INNER JOIN pg_namespace n            ON n.oid = c.relnamespace  " & vbCrLf
                        strSQL = strSQL & "        INNER JOIN pg_foreign_server s       ON s.oid = ft.ftserver  " & vbCrLf
                        strSQL = strSQL & "        INNER JOIN pg_foreign_data_wrapper w ON w.oid = s.srvfdw  " & vbCrLf
                        strSQL = strSQL & "        INNER JOIN pg_attribute a            ON a.attrelid = c.oid  " & vbCrLf
                        strSQL = strSQL & " WHERE a.attnum > 0 AND NOT a.attisdropped  " & vbCrLf
                        ' These two fragments end without a line break; their leading spaces keep
                        ' the SQL tokens apart.
                        strSQL = strSQL & " AND   c.relname = @p_name"
                        strSQL = strSQL & " AND   n.nspname = @p_schema"
                        strSQL = strSQL & " GROUP BY " & vbCrLf
                        strSQL = strSQL & "     n.nspname, c.relname, s.srvname, w.fdwname  " & vbCrLf
                        npgCmd.Parameters.AddWithValue("p_name", rinfOne.strObjectName)
                        npgCmd.Parameters.AddWithValue("p_schema", rinfOne.strSchemaName)

                    ' TABLE, INDEX and SCHEMA leave strSQL empty and are skipped; the listing loop
                    ' has already left them out.
                    Case "TABLE"

                    ' The file is a CREATE VIEW header followed by the pretty-printed definition
                    ' from pg_get_viewdef; the ::regclass cast resolves the quoted schema.name.
                    Case "VIEW"
                        strHead = "CREATE VIEW " & rinfOne.strSchemaName & "." & rinfOne.strObjectName & vbCrLf
                        strHead = strHead & " AS " & vbCrLf
                        strSQL = "Select pg_get_viewdef(format('%I.%I', @p_schema, @p_name)::regclass, true)"
                        npgCmd.Parameters.AddWithValue("p_schema", rinfOne.strSchemaName)
                        npgCmd.Parameters.AddWithValue("p_name", rinfOne.strObjectName)

                    ' Materialized views get no header, so their file holds only the definition
                    ' query.
                    Case "MATERIALIZED VIEW"
                        strSQL = "SELECT pg_get_viewdef(format('%I.%I', @p_schema, @p_name)::regclass, true)"
                        npgCmd.Parameters.AddWithValue("p_schema", rinfOne.strSchemaName)
                        npgCmd.Parameters.AddWithValue("p_name", rinfOne.strObjectName)

                    Case "INDEX"
                    Case "SEQUENCE"
                        ' Sequences return several columns, so bolBufSet sends them through the
                        ' reader path instead of ExecuteScalar.
                        bolBufSet = True
                        strHead = "SEQUENCE : " & rinfOne.strObjectName & vbCrLf & vbCrLf

                        strSQL = "SELECT "
                        strSQL = strSQL & "   sequence_schema"
                        strSQL = strSQL & "     ,sequence_name"
                        strSQL = strSQL & "     ,data_type"
                        strSQL = strSQL & "     ,minimum_value"
                        strSQL = strSQL & "     ,maximum_value"
                        strSQL = strSQL & "     ,increment"
                        strSQL = strSQL & "     ,cycle_option"
                        strSQL = strSQL & " FROM information_schema.sequences"
                        strSQL = strSQL & " WHERE sequence_schema = @p_schema"
                        strSQL = strSQL & " AND sequence_name     = @p_name"
                        npgCmd.Parameters.AddWithValue("p_schema", rinfOne.strSchemaName)
                        npgCmd.Parameters.AddWithValue("p_name", rinfOne.strObjectName)

                    Case "FUNCTION"
                        ' ExecuteScalar keeps the first row, so when several functions share a
                        ' name in the schema one definition is written.
                        strSQL = "SELECT pg_get_functiondef(p.oid) FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace WHERE p.proname = @p_name AND n.nspname = @p_schema"
                        npgCmd.Parameters.AddWithValue("p_name", rinfOne.strObjectName)
                        npgCmd.Parameters.AddWithValue("p_schema", rinfOne.strSchemaName)
                    Case "TRIGGER"
                        ' Triggers are looked up by name within the schema of their table.
                        strSQL = "SELECT pg_get_triggerdef(t.oid, true) FROM pg_trigger t JOIN pg_class c ON c.oid = t.tgrelid JOIN pg_namespace n ON n.oid = c.relnamespace WHERE t.tgname = @p_name AND n.nspname = @p_schema"
                        npgCmd.Parameters.AddWithValue("p_name", rinfOne.strObjectName)
                        npgCmd.Parameters.AddWithValue("p_schema", rinfOne.strSchemaName)
                    Case "SCHEMA"
                    Case Else
                End Select

                ' Objects without a query produce no file.
                If (strSQL.Length = 0) Then
                    Continue For
                Else
                    Try
                        strObjectData = ""
                        ' The file name is type and name with invalid characters replaced, e.g.
                        ' "VIEW_v_sales.sql"; the type prefix keeps a view and a function of the
                        ' same name apart.
                        strFilePathName = pAdd_PathFileNet(strExportPath, pReplaceInvalidCharA(rinfOne.strObjectType.ToUpper & "_" & rinfOne.strObjectName) & ".sql")

                        npgCmd.CommandText = strSQL
                        If (bolBufSet) Then
                            rdrNpgSQL = npgCmd.ExecuteReader(CommandBehavior.Default)

                            ' With no row found the object gets a " No Record" line in lstObject
                            ' and a file holding that note and the SQL; the loop bound was fixed
                            ' at the start, so the added line is not processed.
                            If (rdrNpgSQL.HasRows = False) Then
                                strBuf = rinfOne.strObjectType.ToUpper & " : " & rinfOne.strObjectName
                                pAddListBoxItem(" No Record - " & strBuf,
                                lstObject, False, False, True, False, False, False, True)

                                strObjectData = " No Record "
                                strObjectData = strObjectData & vbCrLf & strBuf
                                strObjectData = strObjectData & vbCrLf & " SQL : " & strSQL

                            Else

                                AddLog("出力対象のオブジェクトは下記のとおり.", False)
                                ' Every column of each row is joined with " , ", one line per row,
                                ' e.g. "public , s1 , integer , 1 , 100 , 1 , NO".
                                While rdrNpgSQL.Read
                                    For ii As Integer = 0 To rdrNpgSQL.FieldCount - 1
                                        If (ii = 0) Then
                                            strBuf = rdrNpgSQL.GetString(ii)
                                        Else
                                            strBuf = strBuf & " , " & rdrNpgSQL.GetString(ii)
                                        End If
                                    Next

                                    If (strObjectData.Length = 0) Then
                                        strObjectData = strBuf
                                    Else
                                        strObjectData = strObjectData & vbCrLf & strBuf
                                    End If
                                End While
                            End If
                            rdrNpgSQL.Close()

                        Else
                            ' ExecuteScalar returns the first column of the first row; Nothing or
                            ' DBNull leaves the body empty so the file holds only the header, and
                            ' a text array is written one element per line.
                            Dim objValue As Object = npgCmd.ExecuteScalar
                            If (objValue IsNot Nothing AndAlso Not objValue Is DBNull.Value) Then
                                If (TypeOf objValue Is String()) Then
                                    strObjectData = String.Join(vbCrLf, DirectCast(objValue, String()))
                                Else
                                    strObjectData = Convert.ToString(objValue)
                                End If
                            End If
                        End If

                        ' Encoding.UTF8 writes a byte-order mark at the start of each file.
                        System.IO.File.WriteAllText(strFilePathName, strHead & strObjectData, Encoding.UTF8)

                    Catch ex As Exception
                        ' A failing object records its type, name, error and SQL, and the loop
                        ' continues with the next object.
                        strlstError.Add(rinfOne.strObjectType.ToUpper & " : " & rinfOne.strObjectName)
                        strlstError.Add(" ERROR : " & ex.Message)
                        strlstError.Add(" SQL : " & strSQL)

                    End Try
                End If
            Next
        Catch ex As Exception
            ' Only failures outside the per-object try land here, ending the export for the
            ' remaining objects.
            strErrMsg = "ExportDDL.でエラーがありました."
            strErrMsg = strErrMsg & vbCrLf & " " & ex.Message
            If (mbolAutoRun) Then
            Else
                MessageBox.Show(Me,
                strErrMsg, "確認",
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation)
            End If
            Call AddLog(strErrMsg.Replace(vbCrLf, ""), True, True)
            Call AddLog(strHostName & " : " & strDBname, False)
        Finally
            npgCmd.Dispose()
        End Try

        If (strlstError.Count = 0) Then
        Else
            ' Per-object errors are written out together once the export finishes.
            pLogPutToFile(strlstError, "ExportDDL", True)
        End If

        objProgressBar.Visible = False
        lblMessageStatus.Visible = False
        pDoevents()

        '-- 削除も行う.
        Call DeleteFolderDDL_ymd()
    End Sub
    '----------------------------------------
    ' 古すぎるフォルダーを削除します.
    '----------------------------------------
    Private Sub DeleteFolderDDL_ymd()
        '-- 削除対象.
        Dim strPath As String = pAdd_PathFileNet(pGetAppPath(), "ddl")

        ' Deletes top-level folders under application\ddl whose names are numbers below the date
        ' 32 days ago in yyyyMMdd form; interactively this runs at most once per day, in auto-run
        ' every time.
        Dim strFolders As String() = Nothing
        ' yyyyMMdd numbers sort in date order, so a numeric compare against the limit finds older
        ' folders; any smaller numeric name, such as "123", is also below the limit.
        Dim dblDeleteLimit As Double = pIn2Number(DateAdd(DateInterval.Day, -32, Now).ToString("yyyyMMdd"))

        Dim strFolderName As String = ""

        '-- 前回削除処理をした日付.
        Dim dblTodate As Double = pIn2Number(Now.ToString("yyyyMMdd"))
        ' The last pruning date comes from the box that GetSaveFormControlSetting restored.
        Dim dblFolderDeleteDate As Double = pIn2Number(txtFolderDeleteYMD.Text)

        Dim ii As Integer = 0

        Dim bolCheck As Boolean = False

        ' Interactive runs skip pruning when the stored date equals today; auto-run always prunes.
        If (mbolAutoRun) Then
            bolCheck = True
        Else
            '----------------------------------------
            '-- 処理チェック.
            If (dblTodate = dblFolderDeleteDate) Then
                '-- 同じ.
                bolCheck = False

            Else
                ' 処理する.
                bolCheck = True
            End If
        End If
        If (bolCheck = False) Then
            Exit Sub
        End If

        AddLog("", False)
        AddLog("フォルダー削除処理を実施.", False)
        ' If GetDirectories throws, for example because the ddl folder does not exist, the catch
        ' also skips the date update and save, so the next export tries again.
        Try
            '-- 最上位のフォルダー一覧を取得します.
            strFolders = System.IO.Directory.GetDirectories(strPath, "*.*", System.IO.SearchOption.TopDirectoryOnly)

            ' Only numeric folder names are considered, so "host-database" export folders created
            ' without the dated option are never deleted here.
            For ii = 0 To strFolders.Length - 1
                '-- フォルダー名　を取得 ex. 20180401.
                strFolderName = pGetFilePathName2FileNameNet(strFolders(ii))

                '-- フォルダー名が数値でない場合は無視.
                If (pIsNumeric(strFolderName) = False) Then
                    Continue For
                End If

                '-- 削除期限より古い場合.
                If (dblDeleteLimit > pIn2Number(strFolderName)) Then
                    '-- 削除する.
                    pFolderDelete(strFolders(ii))
                    ' After the loop the date box is set to today and the control settings are
                    ' saved at once, so the once-per-day check holds even if the form is not
                    ' closed normally.
                    AddLog(strFolderName & " のフォルダーを削除しました.", False)
                End If
            Next

            '-- 日付を更新.
            txtFolderDeleteYMD.Text = Now.ToString("yyyyMMdd")
            '-- 設定保存.
            GetSaveFormControlSetting(eGetSave.eSave)

        Catch ex As Exception
        End Try
    End Sub
End Class
