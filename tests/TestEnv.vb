Imports System.Threading

''' <summary>
''' What the tests share: the sample database of sample-db.sh, a clean program folder, and the
''' form opened and driven as a user does.
''' </summary>
Public Module TestEnv
    ''' <summary>
    ''' The sample database's address and login; Connect and the tests' expected entries use these.
    ''' </summary>
    Public Const HOST As String = "127.0.0.1"
    Public Const PORT As String = "55432"
    Public Const USER As String = "renritix"
    Public Const PASSWORD As String = "renritix"
    Public Const DB As String = "sample"

    '-- The folder of renriTix.exe (the tests run with -noshadow).
    Public ReadOnly AppDir As String = Path.GetDirectoryName(GetType(renriTix.frmMain).Assembly.Location)

    ''' <summary>
    ''' Show is followed by Pump, so the form's load handlers have run and restored settings before
    ''' a test reads it.
    ''' </summary>
    Public Function OpenForm() As renriTix.frmMain
        Dim frm As New renriTix.frmMain
        frm.Show()
        Pump()
        Return frm
    End Function

    Public Sub Pump()
        ' Ten rounds of DoEvents with 10 ms sleeps give the message queue about 100 ms.
        For ii As Integer = 1 To 10
            Application.DoEvents()
            Thread.Sleep(10)
        Next
    End Sub

    Public Sub FillBoxes(frm As renriTix.frmMain, strHost As String, strPort As String, strUser As String, strPassword As String, strDb As String)
        frm.txtNpgSQLHostName.Text = strHost
        frm.txtNpgSQLPort.Text = strPort
        frm.txtNpgSQLUserName.Text = strUser
        frm.txtNpgSQLPassword.Text = strPassword
        frm.txtNpgSQLDbName.Text = strDb
    End Sub

    ''' <summary>
    ''' Pass another password to force a refused login.
    ''' </summary>
    Public Sub Connect(frm As renriTix.frmMain, Optional strPassword As String = PASSWORD)
        FillBoxes(frm, HOST, PORT, USER, strPassword, DB)
        frm.cmdPostgreSQLConnect.PerformClick()
    End Sub

    Public Function LogText(frm As renriTix.frmMain) As String
        ' Lines are joined with LF so one Contains can search the whole log.
        Return String.Join(vbLf, frm.lstLog.Items.Cast(Of String))
    End Function

    ''' <summary>Runs the action and closes every dialog it opens; gives back their captions.</summary>
    Public Function CloseDialogs(objAction As Action) As List(Of String)
        Dim strlstCaption As New List(Of String)
        ' A WinForms timer ticks on the UI thread, including inside a modal dialog's own message
        ' loop, so it can close dialogs that would block objAction. Every 100 ms, each open form
        ' other than frmMain has its caption kept and is closed.
        Dim tmr As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler tmr.Tick,
            Sub()
                ' ToList takes a copy, since closing a form changes OpenForms.
                For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList
                    If Not TypeOf frmOpen Is renriTix.frmMain Then
                        strlstCaption.Add(frmOpen.Text)
                        frmOpen.Close()
                    End If
                Next
            End Sub
        tmr.Start()
        objAction()
        tmr.Stop()
        tmr.Dispose()
        Return strlstCaption
    End Function

    Public Function ReadFiles(strFolder As String, strPattern As String) As String
        ' A missing folder gives "", so asserts on absent files still run.
        If Not Directory.Exists(strFolder) Then Return ""
        Return String.Join(vbLf, Directory.GetFiles(strFolder, strPattern).Select(Function(f) File.ReadAllText(f)))
    End Function
End Module

''' <summary>Each test starts from a program folder without settings, logs, exports or debug switch.</summary>
Public MustInherit Class AppFolderTest
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance per test, so this runs before each one. File.Delete doesn't throw
    ''' when the file is absent.
    ''' </summary>
    Protected Sub New()
        For Each strName As String In {"Setting", "Log", "ddl"}
            If Directory.Exists(Path.Combine(AppDir, strName)) Then Directory.Delete(Path.Combine(AppDir, strName), True)
        Next
        File.Delete(Path.Combine(AppDir, "DebugMode.txt"))
    End Sub

    ''' <summary>
    ''' Closes every form left open, then calls Pump so their close handlers finish before the next
    ''' test empties the folder.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList
            frmOpen.Close()
        Next
        Pump()
    End Sub
End Class
