' Opens an Outlook mail item from a template file and exposes methods that a desktop application
' calls over COM. The template loader creates the item from ThisFileFullPath and tags it with a
' GlobalEmail yes/no user property. It then either displays the item or, for an RTF editor, shows
' a warning and sets m_HideForm. The COM entry points wrap IPC command handling, a liveness check
' and a folder-table build, and report success as a Boolean. The loader and the folder build
' release the COM objects they obtained and finish with HandleSecurityManager(False).
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports PrivoRio.Debug

Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "FormStuff"


    Private Sub LoadEmailTemplateFromFileWatcher()
        Dim constTemplateModule As String = "LoadEmailTemplateFromFileWatcher"

        Dim currentApplication As Outlook._Application = Me.OutlookApp.Application
        Dim objNewMail As Outlook._MailItem = Nothing
        Dim [property] As Outlook.UserProperty = Nothing
        Dim properties As Outlook.UserProperties = Nothing

        Dim inspector As Outlook.Inspector = Nothing
        Dim activeExplorerWasNothing As Boolean = False

        Try

            Dim skipTemplateSigText As String = GetConfigValue("SkipTemplateSignatures")

            Dim skipTemplateSig As Object
            skipTemplateSig = False

            ' Any value starting with "t" in any case, such as "True" or "t", turns signature
            ' skipping on; an empty or missing setting leaves it off.
            If Not String.IsNullOrEmpty(skipTemplateSigText) AndAlso skipTemplateSigText.ToLower.StartsWith("t") Then
                skipTemplateSig = True
            End If

            System.Threading.Thread.Sleep(200)


            objNewMail = currentApplication.CreateItemFromTemplate(ThisFileFullPath, Missing.Value)

            ' At version 12 or higher, unless signatures are skipped, the template's HTML body is
            ' saved in s_EmailHTMLBody and written back just before the item is displayed.
            If m_Version >= 12 AndAlso Not skipTemplateSig Then
                s_EmailHTMLBody = objNewMail.HTMLBody
            End If

            properties = objNewMail.UserProperties
            ' The property is added and then fetched by name to set its value, so every item
            ' opened by this method carries GlobalEmail = True.
            properties.Add("GlobalEmail", Outlook.OlUserPropertyType.olYesNo, Missing.Value, Missing.Value)

            [property] = properties.Item("GlobalEmail")
            [property].Value = True

            inspector = objNewMail.GetInspector
            ' An RTF editor blocks the item: it is never displayed, and m_HideForm tells the form
            ' logic to hide.
            If inspector.EditorType = Outlook.OlEditorType.olEditorRTF Then
                MessageBox.Show("Ixrenia Email does not support RTF." & vbCrLf & vbCrLf & "To change your email format:" & vbCrLf & "     1) From the Outlook main menu, click Tools -> Options." & vbCrLf & "     2) The options dialog opens, click on the Mail Format tab." & vbCrLf & "     3) Change your message format to HTML." & vbCrLf & "     4) Click Apply then OK" & vbCrLf & vbCrLf & "Then try again...",
                                "Ixrenia Outlook Add-in",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)
                m_HideForm = True

            Else

                ' The saved body is applied once and then cleared, so a later call that skips the
                ' capture cannot reuse a stale body.
                If Not String.IsNullOrEmpty(s_EmailHTMLBody) Then
                    objNewMail.HTMLBody = s_EmailHTMLBody
                    s_EmailHTMLBody = String.Empty
                End If

                objNewMail.Display()
            End If

            If Not Me.OutlookApp.ActiveInspector() Is Nothing And activeExplorerWasNothing = False Then
                Me.OutlookApp.ActiveInspector().Activate()
            End If

        Catch excep As System.Exception
            ' Failures are logged with the message and stack trace and set m_HideForm, the same
            ' result as the RTF case.
            MyDebug.HandleLogMsg("ERROR", constTemplateModule, "ERROR " & excep.Message & vbCrLf & excep.StackTrace)
            m_HideForm = True

        Finally

            ' Each reference is released on every exit path, and the Nothing checks cover failures
            ' that happen before a variable was assigned.
            If Not inspector Is Nothing Then
                Marshal.ReleaseComObject(inspector)
            End If

            If Not objNewMail Is Nothing Then
                Marshal.ReleaseComObject(objNewMail)
            End If

            If Not [property] Is Nothing Then
                Marshal.ReleaseComObject([property])
            End If

            If Not properties Is Nothing Then
                Marshal.ReleaseComObject(properties)
            End If

            If Not currentApplication Is Nothing Then
                Marshal.ReleaseComObject(currentApplication)
            End If


            HandleSecurityManager(False)

        End Try
    End Sub

#End Region 'FormStuff

#Region "COM Callable Methods"

    ' <summary>
    ' The COM_DOIPCCmd method handles the incoming COM command
    ' </summary>
    ' <returns>True if the command was handled</returns>

    Public Function COM_DOIPCCmd(ByVal DS As Data.DataSet) As Boolean
        ' This returns False only when HandleIPCCommand throws, and that exception is discarded
        ' without logging.
        Dim boolIPCCMD As Boolean = False

        Try
            HandleIPCCommand(DS)
            boolIPCCMD = True
        Catch ex As Exception
            ' based on feedback from the ddl it seems like this needs to be quiet
        End Try

        Return boolIPCCMD
    End Function

    ' <summary>
    ' The COM_AddinIsUp method handles the incoming COM call from the desktop app 
    ' determining if the addin is running
    ' </summary>
    ' <returns>True</returns>

    Public Function COM_AddinIsUp() As Boolean
        ' The return value never changes; the call succeeding at all is what tells the caller the
        ' add-in is running.
        Return True
    End Function

    ' <summary>
    ' The COM_BuildFolderList method handles the incoming COM call  from the desktop app 
    ' that will build the user folders (used mainly by the support team...
    ' </summary>
    ' <returns>True if the folders were built</returns>

    Public Function COM_BuildFolderList() As Object
        Dim constTemplateModule As String = "COM Remote Call"

        Dim returnValue As Boolean = False

        Dim currentApplication As Outlook._Application = Nothing

        Try
            ' Called with True before any Outlook object is used and with False in Finally, so the
            ' reset happens even when the build fails.
            HandleSecurityManager(True)

            currentApplication = Me.OutlookApp.Application
            MyDebug.HandleLogMsg("Message", constTemplateModule, "Building Folders")
            Dim folder As New HandleContacts
            folder.BuildFolderTable(currentApplication)
            MyDebug.HandleLogMsg("Message", constTemplateModule, "Building Folders DONE")

            returnValue = True

        Catch excep As System.Exception
            ' based on feedback from the ddl
        Finally
            If Not currentApplication Is Nothing Then
                Marshal.ReleaseComObject(currentApplication)
            End If
            HandleSecurityManager(False)
        End Try
        ' A Boolean boxed as Object: True after a completed build, False if anything threw.
        Return returnValue
    End Function

#End Region 'COM Callable Methods

End Class
