' Starts the add-in the way OutlookHost does, on the test's own thread: a new store for the Outlook
' stand-in, the module (PrivoRio.AddinModule) connected to it through the framework stand-in's
' host-facing members, then Outlook's Startup and the framework's AddinStartupComplete. The add-in
' posts its window messages and runs WinForms timers, so the test pumps the message loop until what
' it waits for holds. APPDATA points at one temp folder for the whole test process (the add-in
' keeps its watched folder, FolderWatcherName, for the life of the process).
Imports System.Windows.Forms
Imports AddinExpress.MSO
Imports PrivoRio
Imports Olk = Microsoft.Office.Interop.Outlook

Public Class AddinFixture
    Implements IDisposable

    Private Shared ReadOnly s_AppData As String = MakeAppData()

    Public ReadOnly StoreFolder As String
    Public ReadOnly App As Olk.Application
    Public ReadOnly Addin As AddinModule
    ''' <summary>Every window message the add-in received, in order.</summary>
    Public ReadOnly Messages As New List(Of Integer)

    Private Shared Function MakeAppData() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "privorio-appdata-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Environment.SetEnvironmentVariable("APPDATA", dir)
        Return dir
    End Function

    ''' <summary>The add-in's watched folder (where the CRM drops Configuration.xml), with this
    ''' platform's separators.</summary>
    Public Shared ReadOnly Property WatchedFolder As String
        Get
            Dim dir = Path.Combine(s_AppData, "CRM Software", "Ixrenia", "Outlook")
            Directory.CreateDirectory(dir)
            Return dir
        End Get
    End Property

    ''' <summary>Creates the store and the module and connects it to the host; Start runs the start-up.</summary>
    Public Sub New()
        StoreFolder = Path.Combine(Path.GetTempPath(), "privorio-store-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(StoreFolder)
        App = New Olk.Application(StoreFolder)
        Addin = New AddinModule()
        AddHandler Addin.OnSendMessage, Sub(s, e) Messages.Add(e.Message)
        Addin.ConnectToHost(App, "Outlook")
    End Sub

    ''' <summary>Removes what earlier tests left in the watched folder (Configuration.xml, IPCChannel, logs).</summary>
    Public Shared Sub ClearWatchedFolder()
        For Each file In Directory.GetFiles(WatchedFolder)
            IO.File.Delete(file)
        Next
    End Sub

    ''' <summary>Writes Configuration.xml into the watched folder as the CRM does: rows of
    ''' VaribleName and Value, renamed into place.</summary>
    Public Shared Sub WriteConfiguration(ParamArray nameValues As String())
        Dim pairs As New List(Of KeyValuePair(Of String, String))
        For i As Integer = 0 To nameValues.Length - 2 Step 2
            pairs.Add(New KeyValuePair(Of String, String)(nameValues(i), nameValues(i + 1)))
        Next
        CrmProgram.Program.Drop(WatchedFolder, "Configuration.xml", pairs)
    End Sub

    ''' <summary>Outlook's Startup and AddinStartupComplete, then the start-up delay's Timer_Init
    ''' (made short) until it has run (IntMAPI).</summary>
    Public Sub Start()
        App.RaiseStartup()
        Addin.RaiseStartupComplete()
        Assert.True(Addin.Timer_Init.Enabled, "Startup did not arm Timer_Init")
        Addin.Timer_Init.Interval = 50
        Assert.True(PumpUntil(Function() Not Addin.Timer_Init.Enabled), "Timer_Init did not run")
    End Sub

    ''' <summary>Runs the message loop until the condition holds or the time is up; returns the condition.</summary>
    Public Function PumpUntil(condition As Func(Of Boolean), Optional timeoutMs As Integer = 15000) As Boolean
        Dim watch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(10)
        Loop While watch.ElapsedMilliseconds < timeoutMs
        Return condition()
    End Function

    ''' <summary>Answers each message box the add-in shows from now on with the given button, and
    ''' records its text.</summary>
    Public Function AnswerMessageBoxes(answer As DialogResult) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal AndAlso f.GetType().Name = "MessageBoxForm" Then
                                           texts.Add(MessageBoxText(f))
                                           f.DialogResult = answer
                                       End If
                                   Next
                               End Sub
        timer.Start()
        m_Timers.Add(timer)
        Return texts
    End Function

    Private ReadOnly m_Timers As New List(Of Timer)

    ' Mono's message box draws its text itself; the text is kept in a field.
    Private Shared Function MessageBoxText(f As Form) As String
        Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(fld Is Nothing, "", CStr(fld.GetValue(f)))
    End Function

    ''' <summary>The store's folder of the given kind.</summary>
    Public Function Folder(kind As Olk.OlDefaultFolders) As Olk.MAPIFolder
        Return App.Session.GetDefaultFolder(kind)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each insp In App.Inspectors.ToList()
            insp.Close(Olk.OlInspectorClose.olDiscard)
        Next
        ' Quit warns about mail not yet filed.
        AnswerMessageBoxes(DialogResult.OK)
        App.RaiseQuit()
        For Each t In m_Timers
            t.Dispose()
        Next
        Addin.DisconnectFromHost()
        Application.DoEvents()
        Try
            Directory.Delete(StoreFolder, True)
        Catch
        End Try
    End Sub
End Class
