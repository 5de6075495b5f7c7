Imports System.IO

''' <summary>
''' The add-in's log, reached as AddinModule.MyDebug (or unqualified through Imports PrivoRio.Debug).
''' Each entry is a row of TimeStamp, Event, From and Message in s_Log (debug.xml) in the
''' watched folder, the table frmAdvanced shows. Errors are always written, other messages only
''' while Debug is YES. Before the watched folder is known, entries go to Trace only.
''' </summary>
Public Class Debug
    Private Shared ReadOnly s_LogLock As New Object

    Public Shared Sub HandleLogMsg(ByVal MsgType As String, ByVal Location As String, ByVal Msg As String)
        Trace.WriteLine(Date.Now.ToString & " - " & MsgType & " - " & Location & " - " & Msg)
        If UCase(AddinModule.s_Debug) = "YES" OrElse UCase(MsgType) = "ERROR" Then
            WriteLogRow(MsgType, Location, Msg)
        End If
    End Sub

    Public Shared Sub HandleError(ByVal ex As Exception, ByVal Location As String)
        Trace.WriteLine(Date.Now.ToString & " - Exception - " & Location & " - " & ex.ToString)
        WriteLogRow("Exception", Location, ex.GetType.Name & ": " & ex.Message & vbCrLf & ex.StackTrace)
    End Sub

    Private Shared Sub WriteLogRow(ByVal MsgType As String, ByVal Location As String, ByVal Msg As String)
        Try
            If AddinModule.s_FolderWatcherName = "" Then Exit Sub
            Dim sFile As String = AddinModule.s_FolderWatcherName & If(AddinModule.s_Log = "", "debug.xml", AddinModule.s_Log)
            SyncLock s_LogLock
                Dim dt As New DataTable("Log")
                If File.Exists(sFile) Then
                    dt.ReadXml(sFile)
                Else
                    dt.Columns.Add("TimeStamp", GetType(DateTime))
                    dt.Columns.Add("Event", GetType(String))
                    dt.Columns.Add("From", GetType(String))
                    dt.Columns.Add("Message", GetType(String))
                End If
                dt.Rows.Add(Date.Now, MsgType, Location, Msg)
                dt.WriteXml(sFile, XmlWriteMode.WriteSchema)
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(Date.Now.ToString & " - Log write failed - " & ex.Message)
        End Try
    End Sub
End Class
