' Sends one Outlook email per row of m_DT on a background worker, which a one-shot timer starts
' after the form loads. RunMergeOnBGW hands each row to MergeHelpers.SendThisEmail while the
' security manager is switched on, and reports a percentage that ProgressChanged turns back into
' an email number on the status bar. ImRunning keeps the form from closing during the run, and the
' status bar button sets AbortMe and cancels it. When the worker ends, the form closes itself, and
' closing re-enables the add-in's global email timer.
Imports System.Data.SqlClient
Imports System.ComponentModel

Public Class frmSendEmail
    Public m_MyDocument As String = ""
    Public m_DT As DataTable
    Public m_ThisFormat As String = ""
    Public m_SQL As String = ""
    Public m_EmailPath As String = ""
    Public m_DTMergeFields As DataTable
    Private conn As New SqlConnection(AddinModule.s_ConnectionString)
    Public Shared ps_olApp As Outlook.Application
    ''' <summary>
    ''' Row count of m_DT, set on load. ProgressChanged rebuilds the current email number from it.
    ''' </summary>
    Public Shared Count As Integer = 0

    ''' <summary>
    ''' True from the timer tick until RunWorkerCompleted. FormClosing refuses to close while it is
    ''' set, unless AbortMe is also set.
    ''' </summary>
    Private ImRunning As Boolean = False
    Private AbortMe As Boolean = False


    Public Delegate Sub UpdateRestore(Status As String, PercentDone As Integer)
    Sub UpdateUI_Impl(Status As String, PercentDone As Integer)
        UltraStatusBar1.Panels(0).ProgressBarInfo.Value = PercentDone
        UltraStatusBar1.Panels(1).Text = Status
        UltraStatusBar1.Update()

    End Sub
    Public Delegate Sub Abort()
    Sub AbortNow()
        AddinModule.s_EmailMergeRunning = False
        If AbortMe = True Then
            MsgBox("Successfully aborted Ixrenia Merge Email.", vbInformation + vbOKOnly, "Ixrenia")
        End If
        Me.Close()
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
            e.Result = RunMergeOnBGW(worker, e)
        Catch ex As Exception
            ImRunning = False
            AddinModule.s_EmailMergeRunning = False
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Function RunMergeOnBGW(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs) As Object
        Dim emailcount As Integer = 0
        Dim totalemail As Integer = m_DT.Rows.Count
        Dim mrgh As New MergeHelpers
        AddinModule.s_GlobalEmailCount = 0
        AddinModule.s_GlobalEmailCountProcessed = 0
        AddinModule.s_GlobalEmailSubject = ""
        AddinModule.s_GlobalEmailSentFolderID = ""
        ' An exception from any row ends the loop silently, and Finally still switches the
        ' security manager off.
        Try
            mrgh.HandleSecurityManager(True)
            For Each dr As DataRow In m_DT.Rows
                If worker.CancellationPending = True Then
                    Exit For
                Else
                    emailcount = emailcount + 1
                    ' For email 2 of 3, 2 / 3 * 100 = 66.67, which is reported as CInt 67.
                    worker.ReportProgress(CInt(CSng(emailcount) / CSng(totalemail) * 100))
                    System.Console.WriteLine("Email " & emailcount.ToString)
                    mrgh.SendThisEmail(dr, m_MyDocument, ps_olApp, conn, m_DTMergeFields, m_EmailPath, False)
                End If
            Next
        Catch ex As Exception
        Finally
            mrgh.HandleSecurityManager(False)
        End Try
        ' After a cancel, s_GlobalEmailCount keeps the zero set at the start and again by the
        ' button click.
        If worker.CancellationPending = False Then
            AddinModule.s_GlobalEmailCount = emailcount
        End If
        Return Nothing
    End Function
    Private Sub frmSendEmail_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Each closed form counts as processed, and the global email timer is re-armed with a 10
        ' second interval.
        AddinModule.s_GlobalEmailCountProcessed = AddinModule.s_GlobalEmailCountProcessed + 1
        Dim ThisAddin As AddinModule = AddinModule.CurrentInstance
        ThisAddin.TimerGlobalEmail.Enabled = True
        ThisAddin.TimerGlobalEmail.Interval = 10000
    End Sub
    Private Sub frmSendEmail_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If AbortMe = False Then
            e.Cancel = ImRunning
        End If
    End Sub

    Private Sub frmSendEmail_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A 20 ms timer starts the worker only once the message loop runs, after Load has
        ' returned.
        Timer1.Interval = 20
        Count = m_DT.Rows.Count
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        ImRunning = True
        AddinModule.s_EmailMergeRunning = True
        BackgroundWorker1.RunWorkerAsync()

    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ' Reverses the percentage: 67 with Count 3 gives 0.67 * 3 = 2.01, shown as "Processing
        ' Email 2 of 3".
        Dim t As Integer = (e.ProgressPercentage / 100) * Count
        Dim Status As String = "Processing Email " & t.ToString & " of " & Count.ToString()
        Dim PercentDone As Integer = IIf(e.ProgressPercentage > 100, 100, e.ProgressPercentage)
        ' Finds the open form by name and updates its status bar through Invoke on that form's
        ' thread.
        Dim f As frmSendEmail = CType(Application.OpenForms("frmSendEmail"), frmSendEmail)
        f.Invoke(New UpdateRestore(AddressOf f.UpdateUI_Impl), New Object() {Status, PercentDone})
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ImRunning = False
        Dim f As frmSendEmail = CType(Application.OpenForms("frmSendEmail"), frmSendEmail)
        ' AbortNow clears s_EmailMergeRunning and closes the form. It shows a message only when
        ' the user aborted.
        f.Invoke(New Abort(AddressOf f.AbortNow))
    End Sub
    Private Sub UltraStatusBar1_ButtonClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinStatusBar.PanelEventArgs) Handles UltraStatusBar1.ButtonClick
        AbortMe = True
        ' Cancellation is checked before each row, so an email already being sent finishes first.
        BackgroundWorker1.CancelAsync()
        AddinModule.s_GlobalEmailCount = 0
        AddinModule.s_GlobalEmailSubject = ""
    End Sub

    Private Sub UltraStatusBar1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraStatusBar1.TextChanged

    End Sub


End Class
