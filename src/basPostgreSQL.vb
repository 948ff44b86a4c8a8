Imports System.IO
Imports Npgsql

Module basPostgreSQL

    '-- DBリスト1項目 (タブ区切り) の並び.
    Public Const pINT_NUM_HOSTNAME As Integer = 0
    ''' <summary>
    ''' An entry reads host, DB name, user, port, password, so the port sits before the password;
    ''' ConvertDbListPassword and pGetDbListBoxSelect index by these and skip any line that doesn't
    ''' split into exactly five fields.
    ''' </summary>
    Public Const pINT_NUM_DBNAME As Integer = 1
    Public Const pINT_NUM_USERNAME As Integer = 2
    Public Const pINT_NUM_PORT As Integer = 3
    Public Const pINT_NUM_PASSWORD As Integer = 4

    '-- 接続情報.
    Public Structure pinfDbSetting
        Dim strHostName As String
        Dim strDBname As String
        Dim strUserName As String
        Dim strPassword As String
        ''' <summary>
        ''' Held as Long but narrowed with CInt when the connection string is built, so a value
        ''' above Int32.MaxValue throws inside that Try and comes back as error text.
        ''' </summary>
        Dim lngPort As Long
    End Structure

    '-- オブジェクト情報.
    Public Structure pinfNPGFields
        Dim strRelkind As String
        Dim strSchemaName As String
        Dim strSchemaOwner As String
        Dim strTableName As String
        Dim strDDL As String
        Dim strDDLorg As String
        Dim strHostName As String
        Dim strMatchData As String
        Dim strDbOwner As String
        Dim bolViewTableOne As Boolean
    End Structure

    ''' <summary>
    ''' Gives a record with every string set to "" and the flag False, so fields read before being
    ''' filled are never Nothing.
    ''' </summary>
    Public Function pNPG_iniFields() As pinfNPGFields
        Dim objFields As New pinfNPGFields
        objFields.strRelkind = ""
        objFields.strSchemaName = ""
        objFields.strSchemaOwner = ""
        objFields.strTableName = ""
        objFields.strDDL = ""
        objFields.strDDLorg = ""
        objFields.strHostName = ""
        objFields.strMatchData = ""
        objFields.strDbOwner = ""
        objFields.bolViewTableOne = False
        pNPG_iniFields = objFields
    End Function

    ''' <summary>
    ''' Opens a new connection into rNpgConn and hands back its DB-list entry. On failure the error
    ''' text goes into rstrList and no dialog is shown.
    ''' </summary>
    Public Function pNPGDbConnection(ByVal objinfDb As pinfDbSetting,
                                     ByRef rNpgConn As NpgsqlConnection,
                                     ByVal rstrList As List(Of String),
                                     ByVal bolOpen As Boolean,
                                     ByRef rstrDbListEntry As String) As eRetCode
        Dim objBuilder As New NpgsqlConnectionStringBuilder
        ' VB array bounds are inclusive, so (4) makes five slots, indices 0 to 4, one for each
        ' pINT_NUM_ constant.
        Dim strEntry(4) As String

        ' Stays failed unless every step in the Try finishes.
        pNPGDbConnection = eRetCode.failed

        strEntry(pINT_NUM_HOSTNAME) = objinfDb.strHostName
        strEntry(pINT_NUM_DBNAME) = objinfDb.strDBname
        strEntry(pINT_NUM_USERNAME) = objinfDb.strUserName
        strEntry(pINT_NUM_PORT) = objinfDb.lngPort.ToString
        strEntry(pINT_NUM_PASSWORD) = objinfDb.strPassword
        ' Built before the Try, so the caller gets the entry even when the connection fails. The
        ' password is still plain here, because Base64 is applied only when the list is saved. A
        ' port of 55432 gives the text "55432".
        rstrDbListEntry = String.Join(vbTab, strEntry)

        Try
            objBuilder.Host = objinfDb.strHostName
            objBuilder.Port = CInt(objinfDb.lngPort)
            objBuilder.Database = objinfDb.strDBname
            objBuilder.Username = objinfDb.strUserName
            objBuilder.Password = objinfDb.strPassword

            '-- Dispose 済みの接続は再利用できないので新しく作る.
            rNpgConn = New NpgsqlConnection(objBuilder.ConnectionString)
            ' With bolOpen False the connection is created but left closed.
            If (bolOpen) Then
                rNpgConn.Open()
            End If
            pNPGDbConnection = eRetCode.ok
        Catch ex As Exception
            ' rNpgConn is assigned before Open, so when Open throws the caller still holds the
            ' new, unopened connection. The message is appended to rstrList and does not replace
            ' earlier lines.
            rstrList.Add(ex.Message)
        End Try
    End Function

    '----------------------------------------------
    ' DBリストの保存・取得 (パスワードは Base64)
    '----------------------------------------------
    Public Sub pGetSaveFormDBListPostgreSQL(ByVal bolGet As eGetSave, ByVal objList As ListBox)
        ' The file is read and written as Shift-JIS in the settings folder, under a name built
        ' from pGetApp2RouteExecuteName plus a fixed suffix.
        Dim strFile As String = pAdd_PathFileNet(pGetPathAppPathSetting(), pGetApp2RouteExecuteName() & "_DbList_PostgreSQL.ini")
        Dim objEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")
        Dim strlstLine As New List(Of String)
        Dim strEntry As String = ""

        ' Any exception, such as a read or decode failure, ends the load or save with no message;
        ' entries added before it stay in the list.
        Try
            If (bolGet = eGetSave.eGet) Then
                ' Cleared first, so a missing file leaves the list empty rather than keeping old
                ' items.
                objList.Items.Clear()
                If (File.Exists(strFile)) Then
                    For Each strBuf As String In File.ReadAllLines(strFile, objEnc)
                        ' Lines that don't hold five tab-separated fields come back as Nothing and
                        ' are dropped; the rest get their password decoded.
                        strEntry = ConvertDbListPassword(strBuf, AddressOf pBase64Decord)
                        If (strEntry IsNot Nothing) Then
                            objList.Items.Add(strEntry)
                        End If
                    Next
                End If
            Else
                For Each objItem As Object In objList.Items
                    strEntry = ConvertDbListPassword(objItem.ToString, AddressOf pBase64Encord)
                    If (strEntry IsNot Nothing) Then
                        strlstLine.Add(strEntry)
                    End If
                Next
                ' Rewrites the whole file from the list, so items removed from the list, or
                ' malformed ones, are gone from disk.
                File.WriteAllLines(strFile, strlstLine, objEnc)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Splits on tab, passes only the fifth field to fncConvert with "UTF-8" as its second
    ''' argument, and joins again. For example, host, db, user, 5432, pw keeps the first four fields
    ''' and swaps only pw.
    ''' </summary>
    Private Function ConvertDbListPassword(ByVal strEntry As String, ByVal fncConvert As Func(Of String, String, String)) As String
        '-- DBリスト1項目のパスワードだけを変換 (項目数が違う場合は Nothing).
        Dim strA() As String = strEntry.Split(vbTab)
        ' A trailing tab makes six fields and an empty line makes one; both are rejected.
        If (strA.Length <> 5) Then
            Return Nothing
        End If
        strA(pINT_NUM_PASSWORD) = fncConvert(strA(pINT_NUM_PASSWORD), "UTF-8")
        Return String.Join(vbTab, strA)
    End Function

    ''' <summary>
    ''' Fills the boxes from the selected item's text. The port is field three, although its box is
    ''' the last parameter.
    ''' </summary>
    Public Sub pGetDbListBoxSelect(ByVal objList As ListBox,
                                   ByVal txtHostName As TextBox,
                                   ByVal txtDbName As TextBox,
                                   ByVal txtUserName As TextBox,
                                   ByVal txtPassword As TextBox,
                                   ByVal txtPort As TextBox)
        '-- 選択された項目をタブで分割して各項目へ.
        Dim strA() As String = objList.Text.Split(vbTab)
        ' With no selection Text is "", which splits into one field, so the boxes are left as they
        ' are.
        If (strA.Length <> 5) Then
            Exit Sub
        End If

        txtHostName.Text = strA(pINT_NUM_HOSTNAME).Trim
        txtDbName.Text = strA(pINT_NUM_DBNAME).Trim
        txtUserName.Text = strA(pINT_NUM_USERNAME).Trim
        txtPassword.Text = strA(pINT_NUM_PASSWORD).Trim
        txtPort.Text = strA(pINT_NUM_PORT).Trim
    End Sub

    ''' <summary>
    ''' True when the view reads exactly one table. strDefinition gets the view's definition in
    ''' lower case.
    ''' </summary>
    Public Function pNPGViewTableOne(ByVal objNpgConn As NpgsqlConnection,
                                     ByVal strViewName As String,
                                     ByRef strDefinition As String,
                                     ByRef strErrMsg As String) As Boolean
        Dim strSQL As String = ""

        pNPGViewTableOne = False
        strDefinition = ""
        strErrMsg = ""

        ' pg_get_viewdef with true gives the pretty-printed text, and lower() lower-cases all of
        ' it, names and literals included.
        strSQL = "SELECT lower(pg_get_viewdef(c.oid, true)) AS definition"
        ' Counts the distinct relations that the view's rewrite rule depends on. The rule also
        ' depends on its own view, hence the exclusion of c.oid. A view over orders joined to
        ' customers gives 2, so the function returns False.
        strSQL = strSQL & " ,(SELECT COUNT(DISTINCT d.refobjid)"
        strSQL = strSQL & "     FROM pg_rewrite r"
        strSQL = strSQL & "     INNER JOIN pg_depend d ON d.objid = r.oid"
        strSQL = strSQL & "       AND d.classid = 'pg_rewrite'::regclass"
        strSQL = strSQL & "       AND d.refclassid = 'pg_class'::regclass"
        strSQL = strSQL & "     WHERE r.ev_class = c.oid AND d.refobjid <> c.oid) AS table_count"
        strSQL = strSQL & " FROM pg_class c"
        ' Matches views and materialized views by name alone, in any schema; only the first row
        ' read is used.
        strSQL = strSQL & " WHERE c.relname = @p_view AND c.relkind IN ('v', 'm')"

        Try
            Using npgCmd As New NpgsqlCommand(strSQL, objNpgConn)
                npgCmd.Parameters.AddWithValue("p_view", strViewName)
                Using rdrNpgSQL As NpgsqlDataReader = npgCmd.ExecuteReader()
                    ' No row means no view by that name, leaving False, an empty definition and
                    ' strErrMsg empty.
                    If (rdrNpgSQL.Read()) Then
                        strDefinition = pIn2String(rdrNpgSQL("definition"), False, "", False)
                        pNPGViewTableOne = (pIn2Number(rdrNpgSQL("table_count")) = 1)
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' The exception text is the only sign of failure, since a missing view also returns
            ' False.
            strErrMsg = ex.Message
        End Try
    End Function
End Module
