Imports System.Net.Mail
Imports System.Security.Cryptography

Module basCommNet4

    '-- 処理結果.
    Public Enum eRetCode
        ok = 0
        failed = 1
    End Enum

    '-- 取得・保存.
    Public Enum eGetSave
        eGet = 0
        eSave = 1
    End Enum

    '-- 直近の処理結果 (起動時は ok).
    Public pRetVal As eRetCode = eRetCode.ok
    '-- デバックモード.
    Public pbolDebugMode As Boolean = False

    '-- 設定・ログのフォルダー名.
    Private Const mstrFOLDER_SETTING As String = "Setting"
    Private Const mstrFOLDER_LOG As String = "Log"
    '-- このファイルがプログラムの横にあればデバックモード.
    Private Const mstrFILE_DEBUG As String = "DebugMode.txt"

    ''' <summary>
    ''' Preset to the input so that, if WebUtility.UrlDecode throws, the caller still gets the
    ''' original text back rather than Nothing.
    ''' </summary>
    Public Function pURLDecode(ByVal strIn As String) As String
        ' Preset so a failed decode returns the input unchanged.
        pURLDecode = strIn

        Try
            pURLDecode = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As Exception

        End Try
    End Function

    '----------------------------------------
    ' Path
    '----------------------------------------
    Public Function pGetAppPath() As String
        '-- プログラムのフォルダー.
        pGetAppPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' Called by pGetSaveFormSetting to find where the per-form ini files go; the Setting folder is
    ''' created on every call, and CreateDirectory does nothing when it already exists.
    ''' </summary>
    Public Function pGetPathAppPathSetting() As String
        '-- 設定フォルダー (無ければ作成).
        pGetPathAppPathSetting = pAdd_PathFileNet(pGetAppPath(), mstrFOLDER_SETTING)
        pCreateFolder(pGetPathAppPathSetting)
    End Function

    Public Function pGetApp2RouteExecuteName() As String
        '-- 拡張子なしのプログラム名.
        pGetApp2RouteExecuteName = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Public Function pGetAppVersion(ByVal bolFull As Boolean) As String
        pGetAppVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
    End Function

    Public Function pGetDebugMode() As Boolean
        ' Debug mode depends only on whether the marker file exists; its contents are never read.
        pGetDebugMode = System.IO.File.Exists(pAdd_PathFileNet(pGetAppPath(), mstrFILE_DEBUG))
    End Function

    Public Function pAdd_PathFile(ByVal strPath As String, ByVal strName As String) As String
        pAdd_PathFile = pAdd_PathFileNet(strPath, strName)
    End Function

    Public Function pAdd_PathFileNet(ByVal strPath As String, ByVal strName As String) As String
        pAdd_PathFileNet = System.IO.Path.Combine(strPath, strName)
    End Function

    Public Function pGetFilePathName2FileNameNet(ByVal strPath As String) As String
        ' Trimming a trailing separator first makes a folder path give its last folder name, e.g.
        ' "C:\a\b\" gives "b" instead of an empty string.
        pGetFilePathName2FileNameNet = System.IO.Path.GetFileName(strPath.TrimEnd(System.IO.Path.DirectorySeparatorChar))
    End Function

    '----------------------------------------
    ' File
    '----------------------------------------
    Public Sub pCreateFolder(ByVal strPath As String)
        Try
            System.IO.Directory.CreateDirectory(strPath)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' strRetFileName is overwritten on each failed delete, so after the loop it holds only the
    ''' last file that could not be removed, or "" if all deletions succeeded.
    ''' </summary>
    Public Sub pFileDelete(ByVal strPathFile As String, ByRef strRetFileName As String)
        '-- ワイルドカードに合うファイルを削除 (消せなかったファイル名を返す).
        strRetFileName = ""
        Try
            ' The directory part and file-name part are split so the file name can act as a search
            ' pattern, e.g. "C:\x\*.log" deletes every .log file in C:\x; a missing folder throws
            ' here and is swallowed by the outer Catch.
            For Each strFile As String In System.IO.Directory.GetFiles(
                System.IO.Path.GetDirectoryName(strPathFile),
                System.IO.Path.GetFileName(strPathFile))
                Try
                    System.IO.File.Delete(strFile)
                Catch ex As Exception
                    strRetFileName = strFile
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Sub pFolderDelete(ByVal strPath As String)
        Try
            System.IO.Directory.Delete(strPath, True)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub pOpenExplorer(ByVal strPath As String)
        ' The path is wrapped in quotes so a folder whose name contains spaces reaches
        ' explorer.exe as one argument.
        Dim objInfo As New ProcessStartInfo("explorer.exe", """" & strPath & """")
        objInfo.UseShellExecute = False
        Try
            Process.Start(objInfo)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each item is turned into a string with ToString and written as one line through
    ''' pLogPutToFile.
    ''' </summary>
    Public Sub pLogListBoxPutToFile(ByVal objList As ListBox, ByVal strHead As String, ByVal bolAppend As Boolean)
        Dim strlstLog As New List(Of String)
        For Each objItem As Object In objList.Items
            strlstLog.Add(objItem.ToString)
        Next
        pLogPutToFile(strlstLog, strHead, bolAppend)
    End Sub

    Public Sub pLogPutToFile(ByVal strlstLog As List(Of String), ByVal strHead As String, ByVal bolAppend As Boolean)
        ' Lines are joined with CRLF and one more CRLF is added at the end, so a block appended to
        ' an existing file starts on a fresh line; an empty list writes a single CRLF.
        PutLogFolderFile(String.Join(vbCrLf, strlstLog) & vbCrLf, strHead, ".log", bolAppend)
    End Sub

    Public Sub pPutStringToFile(ByVal strData As String, ByVal strHead As String, ByVal bolAppend As Boolean)
        ' Same output path as the logs, but with the .sql extension and the text written as given,
        ' with no line handling.
        PutLogFolderFile(strData, strHead, ".sql", bolAppend)
    End Sub

    Private Sub PutLogFolderFile(ByVal strData As String, ByVal strHead As String, ByVal strExt As String, ByVal bolAppend As Boolean)
        '-- プログラムの横の Log フォルダーに「見出し + 日時」の名前で出力.
        Dim strPath As String = pAdd_PathFileNet(pGetAppPath(), mstrFOLDER_LOG)
        pCreateFolder(strPath)
        Try
            Using objW As New System.IO.StreamWriter(
                pAdd_PathFileNet(strPath, strHead & Now.ToString("yyyyMMdd_HHmmss_fff") & strExt),
                bolAppend, System.Text.Encoding.UTF8)
                objW.Write(strData)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    '----------------------------------------
    ' Value
    '----------------------------------------
    Public Function pIn2String(ByVal objIn As Object, ByVal bolTrim As Boolean, ByVal strNull As String, ByVal bolUpper As Boolean) As String
        ' Both Nothing and DBNull from database fields map to strNull; any other value uses its
        ' own ToString.
        If (objIn Is Nothing OrElse IsDBNull(objIn)) Then
            pIn2String = strNull
        Else
            pIn2String = objIn.ToString
        End If
    End Function

    ''' <summary>
    ''' Returns 0 for Nothing, DBNull or non-numeric input, because pIn2String gives "" for those
    ''' and "" is not numeric.
    ''' </summary>
    Public Function pIn2Number(ByVal objIn As Object) As Double
        pIn2Number = 0
        Try
            If (pIsNumeric(pIn2String(objIn, False, "", False))) Then
                ' The numeric check uses the string form, but the conversion uses the original
                ' object, so typed numbers convert directly.
                pIn2Number = CDbl(objIn)
            End If
        Catch ex As Exception
        End Try
    End Function

    Public Function pIsNumeric(ByVal strIn As String) As Boolean
        pIsNumeric = IsNumeric(strIn)
    End Function

    Public Function pIsIpAddress(ByVal strIn As String) As eRetCode
        '-- IPv4 は4つの数値を "." で区切ったもののみ.
        Dim objIp As System.Net.IPAddress = Nothing
        pIsIpAddress = eRetCode.failed
        If (System.Net.IPAddress.TryParse(strIn, objIp)) Then
            ' TryParse also accepts short IPv4 forms such as "10.1", so IPv4 is only accepted when
            ' the text has exactly four dot-separated parts ("10.1" has two and gives failed);
            ' IPv6 is accepted whenever it parses.
            If (objIp.AddressFamily = System.Net.Sockets.AddressFamily.InterNetworkV6 OrElse strIn.Split("."c).Length = 4) Then
                pIsIpAddress = eRetCode.ok
            End If
        End If
    End Function

    Public Function pAddRightSpace(ByVal strIn As String, ByVal intWidth As Integer) As String
        pAddRightSpace = strIn.PadRight(intWidth)
    End Function

    Public Function pSeparatorStringTostrSecond(ByVal strIn As String, ByVal strSeparator As String) As String
        '-- 区切り文字の後ろ ("host=h" → "h").
        Dim intPos As Integer = strIn.IndexOf(strSeparator)
        ' A missing separator gives "" rather than the whole string.
        If (intPos = -1) Then
            pSeparatorStringTostrSecond = ""
        Else
            ' Only the first separator counts, so "a:b:c" with ":" gives "b:c", and "LEFT:120"
            ' gives "120".
            pSeparatorStringTostrSecond = strIn.Substring(intPos + strSeparator.Length)
        End If
    End Function

    Public Function pReplaceInvalidCharA(ByVal strIn As String) As String
        '-- Windows のファイル名に使えない文字を "_" に.
        Dim objSb As New System.Text.StringBuilder
        For Each chrOne As Char In strIn
            ' Replaces the reserved file-name characters and every control character below code
            ' 32, e.g. "a/b:c" becomes "a_b_c"; the output always has the same length as the
            ' input.
            If ("\/:*?""<>|".IndexOf(chrOne) > -1 OrElse AscW(chrOne) < 32) Then
                objSb.Append("_"c)
            Else
                objSb.Append(chrOne)
            End If
        Next
        pReplaceInvalidCharA = objSb.ToString
    End Function

    Public Function pBase64Encord(ByVal strIn As String, ByVal strEncoding As String) As String
        ' An encoding name unknown to GetEncoding throws here to the caller, whereas pBase64Decord
        ' swallows errors and returns "".
        pBase64Encord = Convert.ToBase64String(System.Text.Encoding.GetEncoding(strEncoding).GetBytes(strIn))
    End Function

    Public Function pBase64Decord(ByVal strIn As String, ByVal strEncoding As String) As String
        pBase64Decord = ""
        Try
            ' Invalid Base64 text or an unknown encoding name leaves the preset "" as the result.
            pBase64Decord = System.Text.Encoding.GetEncoding(strEncoding).GetString(Convert.FromBase64String(strIn))
        Catch ex As Exception
        End Try
    End Function

    '----------------------------------------
    ' Form
    '----------------------------------------
    Public Sub pDoevents()
        Application.DoEvents()
    End Sub

    Public Sub pEnabledCommandBoutton(ByVal objParent As Control, ByVal bolEnabled As Boolean, ByVal bolExceptClose As Boolean, ByVal bolChild As Boolean)
        '-- ボタンの有効・無効 (パネル内のボタンも).
        For Each objCtrl As Control In objParent.Controls
            If (TypeOf objCtrl Is Button) Then
                objCtrl.Enabled = bolEnabled
            ElseIf (bolChild AndAlso objCtrl.HasChildren) Then
                ' Only controls that are not buttons and have children are searched, and only when
                ' bolChild is set, so buttons inside panels or group boxes are reached through
                ' recursion.
                pEnabledCommandBoutton(objCtrl, bolEnabled, bolExceptClose, bolChild)
            End If
        Next
    End Sub

    Public Sub pShowMessageLabel(ByVal objForm As Form, ByVal objLabel As Label, ByVal bolShow As Boolean, ByVal strMsg As String, ByVal intPosition As Integer)
        '-- メッセージを画面の中央に表示.
        objLabel.Text = strMsg
        ' Centers horizontally with integer division; a 100-wide label on a 500-wide client area
        ' gets Left = 200. The vertical position is not changed.
        objLabel.Left = (objForm.ClientSize.Width - objLabel.Width) \ 2
        objLabel.Visible = bolShow
        If (bolShow) Then
            objLabel.BringToFront()
        End If
        objLabel.Refresh()
        ' Pumping messages lets the label repaint at once even when the caller goes on with long
        ' work on the UI thread.
        pDoevents()
    End Sub

    Public Sub pAddListBoxItem(ByVal strItem As String, ByVal objList As ListBox,
                               ByVal bolNoDuplicate As Boolean, ByVal bolTop As Boolean, ByVal bolBottom As Boolean,
                               ByVal bolTrim As Boolean, ByVal bolUpper As Boolean, ByVal bolLower As Boolean, ByVal bolRefresh As Boolean)
        '-- bolNoDuplicate : 既にある項目は追加しない.
        If (bolNoDuplicate AndAlso objList.Items.Contains(strItem)) Then
        Else
            objList.Items.Add(strItem)
        End If
    End Sub

    Public Sub pGetSaveFormSetting(ByVal bolGet As eGetSave, ByVal objForm As Form,
                                   ByVal bolSize As Boolean, ByVal bolWindowState As Boolean, ByVal bolLocation As Boolean,
                                   ByVal bolFont As Boolean, ByVal bolColor As Boolean, ByVal bolTopMost As Boolean,
                                   ByVal bolOpacity As Boolean, ByVal bolControls As Boolean)
        '-- 画面の位置を "<exe>_<Form>_Form.ini" に保存・取得.
        Dim strFile As String = pAdd_PathFileNet(pGetPathAppPathSetting(), pGetApp2RouteExecuteName() & "_" & objForm.Name & "_Form.ini")
        ' The same Shift-JIS encoding is used for reading and writing, so a saved file reads back
        ' with the same text.
        Dim objEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")
        Dim strValue As String = ""

        ' Exits unless bolLocation is set; the file holds only LEFT and TOP.
        If (bolLocation = False) Then
            Exit Sub
        End If

        Try
            If (bolGet = eGetSave.eGet) Then
                If (System.IO.File.Exists(strFile)) Then
                    ' Manual start position must be set, or the Left and Top assigned below would
                    ' be replaced by the form's default placement when it is shown.
                    objForm.StartPosition = FormStartPosition.Manual
                    For Each strBuf As String In System.IO.File.ReadAllLines(strFile, objEnc)
                        ' The value after the first colon is taken before the prefix is checked;
                        ' lines with other prefixes are ignored.
                        strValue = pSeparatorStringTostrSecond(strBuf, ":")
                        If (strBuf.StartsWith("LEFT:")) Then
                            ' A non-numeric value becomes 0 through pIn2Number, which puts the
                            ' form at the screen edge instead of raising an error.
                            objForm.Left = CInt(pIn2Number(strValue))
                        ElseIf (strBuf.StartsWith("TOP:")) Then
                            objForm.Top = CInt(pIn2Number(strValue))
                        End If
                    Next
                End If
            Else
                ' Saving replaces the whole file with just the two lines, which the load branch
                ' reads back by their LEFT: and TOP: prefixes.
                System.IO.File.WriteAllLines(strFile, {
                    "LEFT:" & objForm.Left.ToString,
                    "TOP:" & objForm.Top.ToString}, objEnc)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Module
