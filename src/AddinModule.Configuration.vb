' Reads the add-in's settings from Configuration.xml in the folder-watcher directory into shared
' module fields, then acts on them. It starts the IPC server, sizes the embedded Outlook form for
' mixed mode, builds the support token strings, and connects or drops contact-folder event
' handling. HandleConfiguration treats the first table as key/value rows, with column 0 as the key
' and column 1 as the value. It then validates the email-handling mode and the contact folder pair
' before choosing between IntManualRead and AddinVersionCheck, which prepares per-profile
' timestamp files and arms the mail-scanning timers.
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Net.Mail
Imports System.Xml
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Configuration
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.ServiceModel
Imports System.Web
Imports System.Windows.Forms

Imports SecurityManager
Imports System.Management
Imports PrivoRio.SharedClasses.SharedClasses
Imports System.Data.SqlServerCe

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region " My Addin Code "

    ''' <summary>
    ''' Can run more than once, since module fields such as s_EmailHandling, Timer1 and
    ''' objContactEvents keep their values between calls. Any exception not caught locally is logged
    ''' by the outer handler, which leaves the fields set so far in place and skips the remaining
    ''' steps.
    ''' </summary>
    Private Sub HandleConfiguration()
        Dim dset As New DataSet
        Dim NewCreate As Boolean = True
        ' The file name is appended straight to s_FolderWatcherName with no separator added.
        Dim sDir As String = s_FolderWatcherName & "Configuration.xml"
        Dim i As Integer

        Dim dr As DataRow

        Try

            System.Diagnostics.Trace.WriteLine(Date.Now.ToString & " - HandleConfiguration Start")

            'Setup debugger
            s_Log = "debug.xml"

            ' If the file is absent the dataset stays empty, so the parsing block is skipped, but
            ' the email-mode and contact-folder checks below still run on the current field
            ' values.
            If My.Computer.FileSystem.FileExists(sDir) Then

                ' Up to 11 read attempts, 100 ms apart, let a transient read failure such as the
                ' file being in use be retried. Only after the eleventh failure is the error
                ' logged and the whole method abandoned.
                For i = 0 To 10

                    Try

                        dset.ReadXml(sDir)
                        Exit For

                    Catch ex As Exception
                        System.Threading.Thread.Sleep(100)
                        If i = 10 Then
                            MyDebug.HandleLogMsg("Message", "Read Configuration.xml Error In Path " & sDir, ex.Message)
                            MyDebug.HandleError(ex, "HandleConfiguration - " & sDir)
                            Exit Sub
                        End If
                    End Try

                Next

            End If

            Dim adxForm1 As ADXOlForm1 = Nothing
            'I'm not sure this does anything.
            Try

                If AdxOlFormsCollectionItem3.FormInstanceCount > 0 AndAlso adxForm1 IsNot Nothing Then

                    adxForm1 = AdxOlFormsCollectionItem3.GetCurrentForm(AddinExpress.OL.EmbeddedFormStates.Visible)
                    adxForm1.Height = 50
                    AdxOlFormsCollectionItem3.Splitter = AddinExpress.OL.ADXOlSplitterBehavior.Std


                End If


            Catch exc As Exception


            End Try

            System.Diagnostics.Trace.WriteLine(Date.Now.ToString & " - HandleConfiguration 1")

            ' Rows are handled in file order, so a repeated key overwrites the earlier value. Keys
            ' not listed in the Select are ignored.
            If dset.Tables.Count > 0 AndAlso dset.Tables(0).Rows.Count > 0 Then

                Dim sVal As String = ""
                For Each dr In dset.Tables(0).Rows

                    Select Case dr(0).ToString
                        Case "ConnectionString"
                            s_ConnectionString = dr(1).ToString & ""
                        Case "EmpID"
                            ' An empty value becomes 0 instead of being passed on for conversion.
                            sVal = dr(1).ToString & ""
                            If sVal = "" Then
                                s_EmpID = 0
                            Else
                                s_EmpID = sVal
                            End If

                        Case "EmailHandling"
                            ' Timer1 is started only on a transition from OFF to another value and
                            ' only if it is not already running. The new value is stored after
                            ' this check so the comparison sees the previous one.
                            If s_EmailHandling = "OFF" Then
                                If (dr(1).ToString & "") <> "OFF" Then
                                    If Timer1.Enabled = False Then
                                        Timer1.Interval = 60000 '60 seconds timer 
                                        Timer1.Enabled = True

                                    End If
                                End If
                            End If
                            s_EmailHandling = dr(1).ToString & ""
                        Case "EmailHandlingSent"
                            s_EmailHandlingSent = dr(1).ToString & ""
                        Case "EmailHandlingInbox"
                            s_EmailHandlingInbox = dr(1).ToString & ""
                        Case "Log"
                            s_Log = dr(1).ToString & ""
                        Case "Debug"
                            s_Debug = dr(1).ToString & ""


                        Case "FolderStoreID"

                            s_ContactFolderStoreID = dr(1).ToString & ""

                        Case "FolderEID"

                            s_ContactFolderID = dr(1).ToString & ""
                        Case "SyncOption"
                            ' Sync is ON only for 4 when the provider is ixrenia
                            ' (case-insensitive), and only for 1 with any other provider. A
                            ' non-numeric value leaves sync OFF and keeps the previous
                            ' s_ContactSyncOptionValue.
                            Dim sODP As String = GetConfigValue("OutlookDataProvider")
                            s_ContactSyncOption = "OFF"
                            If IsNumeric(dr(1).ToString) Then
                                s_ContactSyncOptionValue = dr(1)
                                If sODP.ToLower = "ixrenia" Then
                                    If dr(1).ToString() = "4" Then
                                        s_ContactSyncOption = "ON"
                                    End If
                                Else
                                    If dr(1).ToString() = "1" Then
                                        s_ContactSyncOption = "ON"
                                    Else
                                        s_ContactSyncOption = "OFF"
                                    End If
                                End If
                            End If

                        ' This key is matched but has no effect.
                        Case "ContactSyncDates"

                        Case "IPCChannelName"
                            ' An empty channel name deletes the IPC config file and warns the user
                            ' instead of starting the server. A non-empty name starts the server
                            ' first and is recorded in s_IPCChannelName afterwards.
                            If (dr(1).ToString & "") = "" Then
                                Server.KillIPCConfigFile()
                                MsgBox("An invalid configuration setting has been set." & vbCrLf & _
                                    "Please shut down Outlook and restart Ixrenia.", _
                                    MsgBoxStyle.Exclamation, "Ixrenia Outlook Addin")
                            Else
                                Server.StartServer(dr(1).ToString & "")
                                s_IPCChannelName = dr(1).ToString & ""
                            End If
                        Case "SaveEmailsToBlob"

                            s_SaveEmailsToBlob = dr(1).ToString & ""
                        Case "IxreniaPath"

                            s_IxreniaPath = dr(1).ToString & ""

                        Case "IxreniaPID"
                            ' A non-null value that is not numeric makes CInt throw. The outer
                            ' handler catches this, so rows after it are not processed.
                            If Not dr(1) Is DBNull.Value Then
                                IxreniaPID = CInt(dr(1))
                            Else
                                IxreniaPID = 0
                            End If

                        Case "SaveEmailMessageStorePath"
                            s_SaveEmailMessageStorePath = dr(1).ToString & ""

                        Case "SupportID"
                            s_SupportID = dr(1).ToString & ""
                            ' An empty SupportID turns email handling and contact sync off and
                            ' clears the folder pair, so the later steps connect nothing.
                            If s_SupportID = "" Then
                                NewCreate = True
                                s_EmailHandling = "OFF"
                                s_ContactSyncOption = "OFF"
                                s_ContactFolderStoreID = ""
                                s_ContactFolderID = ""
                                MessageBox.Show("Missing Ixrenia SupportID!" & vbCrLf & "Please call Ixrenia Technical Support at 1-800-555-0100 and request your Ixrenia SupportID.", "Ixrenia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Else
                                ' Example: SupportID 42 gives token name JX42ID, plain text
                                ' "(JX42ID: [xxx])" and search prefix "(JX42ID: [". The HTML form
                                ' puts the same plain text after a horizontal rule, in small grey
                                ' Arial.
                                s_TokenName = "JX" & s_SupportID & "ID"
                                s_TokenText = "<br><hr><font face=" & Chr(34) & "Arial" & Chr(34) & " size=" & Chr(34) & "1" & Chr(34) & " color=" & Chr(34) & "#CCCCCC" & Chr(34) & ">" & "(" & s_TokenName & ": " & "[xxx])" & "</font>"
                                s_TokenLookFor = "(" & s_TokenName & ": ["
                                s_TokenPlainText = "(" & s_TokenName & ": " & "[xxx])"
                            End If

                        Case "MixedMode"

                            Dim bMixedMode As Boolean = False
                            ' Mixed mode is on only for a numeric value equal to 1, so "1" or
                            ' "1.0" turn it on while "true" or "2" leave it off.
                            If IsNumeric(dr(1).ToString & "") AndAlso CDbl(dr(1).ToString & "") = 1 Then
                                bMixedMode = True
                            End If


                            Try

                                Dim mixedModeForm As ADXOlForm1 = Nothing
                                ' Applies only when an embedded form instance exists. It prefers
                                ' the visible form and falls back to the first instance, using a
                                ' height of 25 for mixed mode and 50 otherwise. Errors here are
                                ' swallowed so that a form problem does not stop configuration.
                                If AdxOlFormsCollectionItem3.FormInstanceCount > 0 Then
                                    mixedModeForm = AdxOlFormsCollectionItem3.GetCurrentForm(AddinExpress.OL.EmbeddedFormStates.Visible)
                                    If mixedModeForm Is Nothing Then
                                        mixedModeForm = AdxOlFormsCollectionItem3.FormInstances(0)
                                    End If
                                    mixedModeForm.MixedMode(bMixedMode)

                                    'swap email link control placement 
                                    If bMixedMode = True Then
                                        mixedModeForm.Height = 25
                                    Else
                                        mixedModeForm.Height = 50
                                    End If

                                    AdxOlFormsCollectionItem3.Splitter = AddinExpress.OL.ADXOlSplitterBehavior.Std

                                End If


                            Catch ex As Exception

                            End Try

                        Case "SaveEmbeddedAttachments"

                            ' Only an explicit FALSE, in any case, clears this flag, and any other
                            ' value leaves it unchanged. CanDeleteActions below differs: any value
                            ' other than FALSE sets it to True.
                            If dr(1).ToString.ToUpper = "FALSE" Then
                                s_SaveEmbeddedAttachments = False
                            End If
                        Case "CanDeleteActions"

                            If dr(1).ToString.ToUpper = "FALSE" Then
                                s_CanDeleteActions = False
                            Else
                                s_CanDeleteActions = True
                            End If

                        Case "NewEmailEvent"
                            ' TRUE or 1, in any case, sets the flag. No value makes this method
                            ' set it back to False.
                            If dr(1).ToString.ToUpper = "TRUE" Or dr(1).ToString.ToUpper = "1" Then
                                s_MAPINewEmailEventIsOff = True
                            End If
                        Case "UseAttachmentHiddenFlag"
                            If dr(1).ToString.ToUpper = "TRUE" Or dr(1).ToString.ToUpper = "1" Then
                                s_UseAttachmentHiddenFlag = True
                            End If
                        Case "ClientDocPath"

                            s_SaveClientDocPath = dr(1).ToString & ""

                            ' One trailing backslash is removed, so C:\Docs\ becomes C:\Docs.
                            ' Because LastIndexOf finds only the last backslash, C:\Docs\\ becomes
                            ' C:\Docs\.
                            If s_SaveClientDocPath.EndsWith("\") Then
                                s_SaveClientDocPath = dr(1).ToString.Substring(0, dr(1).ToString.LastIndexOf("\"))
                            End If

                    End Select
                Next

                'Put in because debug settings were set right from unknown file
                If My.Computer.FileSystem.FileExists(s_FolderWatcherName & "itisme.txt") Then
                    ' The presence of itisme.txt in the watcher folder turns debug on regardless
                    ' of the Debug key.
                    s_Debug = "YES"
                End If

                s_Log = "debug.xml"
                ' Dumps every key and value to the log, masking the connection string value as
                ' ***.
                If s_Debug = "YES" And s_Log <> "" Then
                    Dim stestout As String = ""
                    For Each dr In dset.Tables(0).Rows
                        If dr(0).ToString = "ConnectionString" Then
                            stestout &= dr(0).ToString & " = ***" & vbCrLf
                        Else
                            stestout &= dr(0).ToString & " = " & dr(1).ToString & vbCrLf
                        End If
                    Next
                    MyDebug.HandleLogMsg("Configuration", "HandleConfiguration", stestout)
                End If

                System.Diagnostics.Trace.WriteLine(Date.Now.ToString & " - HandleConfiguration 2")
                ' Runs only when the file produced at least one row.
                TestDBConnection(False)
                System.Diagnostics.Trace.WriteLine(Date.Now.ToString & " - HandleConfiguration 2.1")

            End If

            ' Valid modes are OFF, the four ON variants (compared case-insensitively) or a GUID
            ' string. Anything else, including an empty value, turns email handling and contact
            ' sync off, clears the folder pair and tells the user how to choose a mode. This check
            ' also runs when no file was read.
            If Not s_EmailHandling.ToUpper = "ON" AndAlso Not s_EmailHandling.ToUpper = "ON - ACTION REQUIRED" AndAlso Not s_EmailHandling.ToUpper = "ON - ACTION REQUIRED WITH ALERT" AndAlso Not s_EmailHandling.ToUpper = "ON - NO ACTION REQUIRED" _
                AndAlso Not s_EmailHandling.ToUpper = "OFF" AndAlso Not IsGuid(s_EmailHandling) Then

                s_EmailHandling = "OFF"
                s_ContactSyncOption = "OFF"
                s_ContactFolderStoreID = ""
                s_ContactFolderID = ""
                MessageBox.Show("Please setup your Outlook Email Handling Option." & vbCrLf & _
                                "From the Ixrenia Main Menu:" & vbCrLf & _
                                "     1) Select Maintain System -> System Options." & vbCrLf & _
                                "     2) Under the Local Options tab click on Email." & vbCrLf & _
                                "     3)  Select your email handling preference.", "Ixrenia", _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End If
            System.Diagnostics.Trace.WriteLine(Date.Now.ToString & " - HandleConfiguration 2.2")

            ' The store ID and folder ID must both be present or both be empty. A lone half is
            ' cleared, and with no folder pair contact sync is turned off.
            If s_ContactFolderStoreID <> "" And s_ContactFolderID = "" Then
                s_ContactFolderStoreID = ""
            End If

            If s_ContactFolderID <> "" And s_ContactFolderStoreID = "" Then
                s_ContactFolderID = ""
            End If

            If s_ContactFolderStoreID = "" And s_ContactFolderID = "" Then
                s_ContactSyncOption = "OFF"
            End If

            ' GetFolderFromID is called with the entry ID alone to confirm the folder still
            ' exists. If the lookup fails, the pair is cleared and sync is turned off, and
            ' configuration continues.
            If s_ContactFolderStoreID <> "" And s_ContactFolderID <> "" Then

                Try

                    Try

                        olNameSpace = OutlookApp.GetNamespace("MAPI")
                        olMAPIFolder = olNameSpace.GetFolderFromID(s_ContactFolderID) 'make sure folder exists

                        If s_ContactSyncOption = "ON" Then

                            ' The previous handler is disconnected before a new one attaches, so
                            ' only the new handler listens to the folder.
                            If objContactEvents IsNot Nothing AndAlso objContactEvents.IsConnected Then
                                objContactEvents.RemoveConnection()
                            End If

                            objContactEvents = New OutlookItemsEventsContacts(Me)
                            objContactEvents.ConnectTo(olMAPIFolder, True, True)


                        End If

                    Catch ex As Exception
                        MyDebug.HandleLogMsg("Message", "HandleConfiguration", "Contact Folder unreachable – Setting to OFF " & vbCrLf & "Error: " & ex.Message & vbCrLf & ex.StackTrace)
                        s_ContactFolderStoreID = ""
                        s_ContactFolderID = ""
                        s_ContactSyncOption = "OFF"
                    End Try


                Finally

                    ' The COM references obtained above are released whether or not the folder
                    ' lookup succeeded.
                    If Not olNameSpace Is Nothing Then Marshal.ReleaseComObject(olNameSpace)
                    If Not olMAPIFolder Is Nothing Then Marshal.ReleaseComObject(olMAPIFolder)

                End Try


            End If
            System.Diagnostics.Trace.WriteLine(Date.Now.ToString & " - HandleConfiguration 3")

            ' If sync did not end up ON, a handler still connected from an earlier call is
            ' disconnected.
            If s_ContactSyncOption <> "ON" AndAlso objContactEvents IsNot Nothing AndAlso objContactEvents.IsConnected Then
                System.Diagnostics.Trace.WriteLine(Date.Now.ToString & " - HandleConfiguration 3.1")
                objContactEvents.RemoveConnection()
            End If

            ' The scan starts only when email handling is not OFF, initial mapping is not running,
            ' no manual read is in progress and Timer1 is idle. If email handling is OFF or
            ' mapping is running, the version check runs instead.
            If s_EmailHandling.ToUpper <> "OFF" AndAlso runningInitMap = False Then
                If oIntManReadRunning = False And Timer1.Enabled = False Then
                    IntManualRead()
                End If
            Else
                AddinVersionCheck()

            End If


            System.Diagnostics.Trace.WriteLine(Date.Now.ToString & " - HandleConfiguration 3.2")

            ' This check runs after the file loop and can only set the flag, so either the file
            ' key or this config value can turn it on.
            If GetConfigValue("UseOutlookObject_NewEmailEvent") = "1" Then
                s_MAPINewEmailEventIsOff = True
            End If

            System.Diagnostics.Trace.WriteLine(Date.Now.ToString & " - HandleConfiguration Done")

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "Configuration", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "Configuration")
        End Try

    End Sub
    ''' <summary>
    ''' Converts the value to a string and reports whether it parses as a GUID. For example, a
    ''' 32-hex-digit hyphenated string returns True, while "ON" returns False.
    ''' </summary>
    Function IsGuid(value As Object) As Boolean
        Dim x As Guid
        Return Guid.TryParse(Convert.ToString(value), x)
    End Function
    ''' <summary>
    ''' Does nothing unless the data provider reports authorization. It first makes sure the
    ''' per-profile TSLastProcessed.csv and TSLastProcessedSent.csv files exist, then arms the
    ''' timers that perform the scans. File errors are logged and do not prevent the timer step.
    ''' </summary>
    Public Sub IntManualRead()

        If DataProvider.IsAuthorized Then


            Dim olread As Outlook.MAPIFolder = Nothing
            Dim olNameSpace As Outlook._NameSpace = Nothing

            'Following will process all emails that are not already in ixrenia (using the TSLastProcessed.csv
            Try

                Dim sFW As String = FolderWatcherName
                Dim sCurrentOutlookProfileName As String = CurrentInstance.OutlookProfileName


                'Rename Ixrenia v3.1 and below files
                If My.Computer.FileSystem.FileExists(s_FolderLastTS & "TSLastProcessed.csv") And Not My.Computer.FileSystem.FileExists(s_FolderLastTS & sCurrentOutlookProfileName & "TSLastProcessed.csv") Then
                    My.Computer.FileSystem.RenameFile(s_FolderLastTS & "TSLastProcessed.csv", sCurrentOutlookProfileName & "TSLastProcessed.csv")


                End If

                If My.Computer.FileSystem.FileExists(s_FolderLastTS & "TSLastProcessedSent.csv") And Not My.Computer.FileSystem.FileExists(s_FolderLastTS & sCurrentOutlookProfileName & "TSLastProcessedSent.csv") Then
                    My.Computer.FileSystem.RenameFile(s_FolderLastTS & "TSLastProcessedSent.csv", sCurrentOutlookProfileName & "TSLastProcessedSent.csv")

                End If

                ' Seed record for a missing file: the current date and time followed by two fixed
                ' fields. The date format follows the current culture.
                Dim sRComp As String = Now & ",12345,12345"


                If My.Computer.FileSystem.FileExists(s_FolderLastTS & sCurrentOutlookProfileName & "TSLastProcessed.csv") = False Then

                    ' Written only when the file is missing, so an existing timestamp is not reset
                    ' here.
                    My.Computer.FileSystem.WriteAllText(s_FolderLastTS & sCurrentOutlookProfileName & "TSLastProcessed.csv", sRComp, False)

                End If

                If My.Computer.FileSystem.FileExists(s_FolderLastTS & sCurrentOutlookProfileName & "TSLastProcessedSent.csv") = False Then

                    My.Computer.FileSystem.WriteAllText(s_FolderLastTS & sCurrentOutlookProfileName & "TSLastProcessedSent.csv", sRComp, False)

                End If

                'Now kick off the Initial process email manually by with raising ignoring the tslastprocessed check so that
                'that process will process through every email in the different mail boxes. We will do check for all normal
                'email and look though all sent items for any email that has not been synced. Afterwards we will just let 
                'the new email event handle new email coming in and getting sent out. 


            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "IntManualRead creating TSLastProcessedSent.csv", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)

            End Try

            Try

                'Ixrenia - Duplicate Mail Problem Changes (Ref ticket# 1525, 1732 )
                Dim skipAutoSyncSentItemsFile As String = s_FolderWatcherName
                ' A separator is added only if absent, so both C:\FW and C:\FW\ give
                ' C:\FW\SkipSentItems.txt.
                If Not (skipAutoSyncSentItemsFile.EndsWith("\")) Then
                    skipAutoSyncSentItemsFile &= "\"
                End If
                skipAutoSyncSentItemsFile &= "SkipSentItems.txt"
                'Ixrenia - Duplicate Mail Problem Changes (Ref ticket# 1525, 1732 )
                olNameSpace = OutlookApp.GetNamespace("MAPI")
                ' When SkipSentItems.txt exists the sent-items scan is skipped. Otherwise the
                ' default Sent Items folder is looked up, which throws if it is unreachable and
                ' skips the inbox step as well, and its timer fires after 100 ms.
                If Not My.Computer.FileSystem.FileExists(skipAutoSyncSentItemsFile) Then

                    MyDebug.HandleLogMsg("EVENT", "IntManualRead", "Checking email by date...")

                    olread = olNameSpace.GetFolderFromID(GetDefaultSentItems()) 'make sure folder exists

                    TimerOutlookSentItemsEvent.Interval = 100
                    TimerOutlookSentItemsEvent.Enabled = True

                End If

                ' The inbox timer is armed with a 1-second delay only when email handling is not
                ' exactly OFF. The sent-items folder reference is released before the variable is
                ' reused for the inbox.
                If s_EmailHandling <> "OFF" Then
                    'Now set off the Timer event for incoming email below item.ItemAdd, we are interested in the email events but folder watcher will catch 
                    'missing emails, so really only need one.
                    If Not olread Is Nothing Then Marshal.ReleaseComObject(olread) : olread = Nothing
                    olread = olNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox) 'make sure folder exists

                    TimerOutlookNewEmailEvent.Interval = 1000
                    TimerOutlookNewEmailEvent.Enabled = True


                End If
            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "IntManualRead", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
                MyDebug.HandleError(ex, "IntManualRead")

            Finally

                ' Both COM references are released whichever branches ran, and the Nothing checks
                ' cover lookups that were skipped.
                If Not olread Is Nothing Then Marshal.ReleaseComObject(olread)
                If Not olNameSpace Is Nothing Then Marshal.ReleaseComObject(olNameSpace)

            End Try
        End If
    End Sub
#End Region


End Class
