' Runs a per-client mail merge through Outlook. SendThisEmail opens a template and works on a copy
' of it. It fills the body through BuildBody, sets recipients from the data row, removes four user
' properties, appends a tag line carrying the row's ClientActionID, and sends the copy. BuildBody
' collects the distinct MergeField names into a bracketed column list and passes it to
' GetMergeData, which runs the proc_spEmailMergeData stored procedure for one client. BuildBody
' then fills each [[field]] placeholder from the first returned row. SendThisEmail writes shared
' AddinModule state only when it is still empty, and releases every COM object it holds in its
' Finally block.
Imports Microsoft.Office.Interop
Imports AddinExpress.MSO

Public Class MergeHelpers

    ''' <summary>
    ''' Message codes that HandleSecurityManager sends to the add-in module; their values come from
    ''' ConstantsIPC.
    ''' </summary>
    Private Const WM_MYMESSAGES14 As Integer = ConstantsIPC.WmSendSecurityOn
    Private Const WM_MYMESSAGES15 As Integer = ConstantsIPC.WmSendSecurityOff
    Public Function GetMergeData(ByVal sql As String, ByVal ClientID As Long, ByVal conn As SqlClient.SqlConnection) As DataSet
        Dim da As New SqlClient.SqlDataAdapter
        Dim DS As New DataSet
        If sql = "" Then
            Return DS
        End If
        Try
            ' The connection is opened only if it is not already open, so a caller that keeps it
            ' open across many rows reuses it. If opening fails, the error is logged and execution
            ' goes on, so the Fill below fails and is logged as well.
            If conn.State <> ConnectionState.Open Then conn.Open()
        Catch ex As System.Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "Can Not Connect To Database", "GetMergeData")
            AddinModule.MyDebug.HandleError(ex, "GetMergeData")
        End Try
        Dim cmd As New SqlClient.SqlCommand("proc_spEmailMergeData", conn)
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.AddWithValue("@ClientID", ClientID)
        cmd.Parameters.AddWithValue("@ColumnList", sql)
        da.SelectCommand = cmd
        Try
            da.Fill(DS)
            Return DS
        Catch ex As System.Exception
            ' The log records the client and the exact column list, so a bad merge field name can
            ' be traced from the log alone.
            AddinModule.MyDebug.HandleLogMsg("ERROR", "GetMergeData", "SP = proc_spEmailMergeData ClientID=" & ClientID.ToString & " ColumnList=" & sql)
            AddinModule.MyDebug.HandleError(ex, "GetMergeData")
            Return DS
        Finally
            da.Dispose()
            DS.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Replaces each [[MergeField]] in Body with that field's value from the first row returned for
    ''' the client. For HTML, CR is removed and LF becomes a space first, so CRLF lines join into one line. On
    ''' error, the text built so far is returned.
    ''' </summary>
    Public Function BuildBody(ByVal ClientID As Long, ByVal Body As String, ByVal conn As SqlClient.SqlConnection, ByVal DT As DataTable, ByVal IsHTML As Boolean)
        Dim ds As DataSet = Nothing
        Dim FoundField As String = ""
        Dim FoundValue As String = ""

        ' A Body of Nothing raises here, outside the Try, so that exception reaches the caller
        ' instead of being logged.
        Dim temp As String = If(IsHTML, Body.Replace(vbCr, ""), Body)
        Dim ColumnList As String = ""
        Try


            'replace an line feeds with spaces
            If IsHTML Then temp = temp.Replace(vbLf, " ")
            'build SQL 
            For Each DR As DataRow In DT.Rows

                ' The InStr test on the bracketed name keeps each field only once. For rows Name,
                ' Town, Name the list becomes "[Name], [Town]". Deleted rows are skipped because
                ' reading their items raises.
                If DR.RowState <> DataRowState.Deleted AndAlso InStr(ColumnList, "[" & DR.Item("MergeField") & "]") = 0 Then
                    If ColumnList <> "" Then ColumnList = ColumnList & ", "
                    ColumnList = ColumnList & "[" & DR.Item("MergeField") & "]"

                End If
            Next
            If ColumnList <> "" Then
                ds = GetMergeData(ColumnList, ClientID, conn)


                If ds.Tables.Count > 0 Then

                    ' Only the first returned row is used. If no rows come back, every placeholder
                    ' stays in the text unchanged.
                    If ds.Tables(0).Rows.Count > 0 Then
                        For Each dr As DataRow In DT.Rows
                            If dr.RowState <> DataRowState.Deleted Then

                                ' Appending "" turns a DBNull column into an empty string, so a
                                ' null value clears its placeholder. A MergeField that is missing
                                ' from the result columns throws here, which ends the loop and
                                ' returns the partly replaced text.
                                FoundValue = ds.Tables(0).Rows(0).Item(dr.Item("MergeField").ToString) & ""

                                If IsHTML = True Then
                                    ' In HTML the template holds & as &amp;, so the placeholder is
                                    ' escaped the same way before the search. Newlines in the
                                    ' value become <br>.
                                    FoundField = Replace(MakeField(dr.Item("MergeField").ToString), "&", "&amp;")
                                    ' The value is HTML-encoded before CRLF becomes <br>, so the
                                    ' inserted tags are not escaped. For example, "A & B" + CRLF +
                                    ' "C" becomes "A &amp; B<br>C".
                                    FoundValue = System.Net.WebUtility.HtmlEncode(FoundValue)
                                    FoundValue = Replace(FoundValue, vbCrLf, "<br>")
                                Else
                                    FoundField = MakeField(dr.Item("MergeField").ToString)
                                End If

                                ' Replace changes every occurrence, so a field used twice in the
                                ' template is filled in both places.
                                temp = Replace(temp, FoundField, FoundValue & "")
                            End If
                        Next
                    End If

                End If
            End If


        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "Add Merge field", ex.Message & vbCrLf & ex.StackTrace)
            AddinModule.MyDebug.HandleError(ex, "LoadMergeFields")
        Finally
            ' The DataSet exists only if GetMergeData was reached. When the column list was empty,
            ' ds is still Nothing here.
            If ds IsNot Nothing Then
                ds.Dispose()
            End If


        End Try
        Return temp
    End Function

    ''' <summary>
    ''' Builds the placeholder searched for in the template; "Town" gives "[[Town]]".
    ''' </summary>
    Public Function MakeField(ByVal TextToAdd As String)
        Return "[[" + TextToAdd + "]]"


    End Function

    ''' <summary>
    ''' ClientName is read before the Try, so a row without that column throws to the caller. Past
    ''' that point both paths return True, and SendThisEmail takes True as resolved recipients.
    ''' </summary>
    Public Function HandleRecipients(ByVal DR As DataRow, ByRef olItem As Outlook.MailItem)

        Dim Recipients As Outlook.Recipients = Nothing
        Dim ClientName As String = DR("ClientName")

        Try

            Return True
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "HandleRecipients", ex.Message & vbCrLf & ex.StackTrace)

            Return True
        Finally
            If Recipients IsNot Nothing Then Marshal.ReleaseComObject(Recipients)
        End Try

    End Function

    ''' <summary>
    ''' Sends the message synchronously through the current add-in module instance: True sends the
    ''' security-on code and False sends the security-off code.
    ''' </summary>
    Public Sub HandleSecurityManager(ByVal EnableSecurity As Boolean)
        If EnableSecurity Then
            ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES14, IntPtr.Zero, IntPtr.Zero)
        Else
            ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES15, IntPtr.Zero, IntPtr.Zero)
        End If
    End Sub

    ''' <summary>
    ''' Path names an Outlook template. Only its copy, TempMailItem, is changed and sent. The
    ''' template item is read only for its HTMLBody, and Body supplies the merge text that replaces
    ''' the copy's body.
    ''' </summary>
    Public Sub SendThisEmail(ByVal dr As DataRow, ByVal Body As String, ByVal olApp As Outlook._Application, ByVal conn As SqlClient.SqlConnection, ByVal DTMergeFields As DataTable, ByVal Path As String, ByVal AllowAddEmailAddresses As Boolean)
        Dim DSMergeFields As New DataSet
        Dim iprop As Outlook.UserProperty = Nothing
        Dim prop As Outlook.UserProperties = Nothing
        Dim RecResolved As Boolean = False
        Dim EmailHandling As String = AddinModule.s_EmailHandling
        Dim pos As Long = 0
        Dim Recipients As Outlook.Recipients = Nothing
        Dim TempMailItem As Outlook.MailItem = Nothing
        Dim olMail As Outlook.MailItem = Nothing
        Dim objInspector As Outlook._Inspector = Nothing
        Dim objNS As Outlook.NameSpace = Nothing
        Dim objFolder As Outlook.MAPIFolder = Nothing
        Dim IsHTML As Boolean = False

        Try

            AddinModule.MyDebug.HandleLogMsg("EVENT", "SendThisEmail", "Path:" & Path)
            olMail = olApp.CreateItemFromTemplate(Path)


            TempMailItem = olMail.Copy

            ' The sent folder EntryID is stored in shared add-in state only on the first call,
            ' while it is still empty. Later calls keep that first value.
            If AddinModule.s_GlobalEmailSentFolderID = "" Then
                'Push Save sent to option throuh OOM.
                objFolder = TempMailItem.SaveSentMessageFolder
                AddinModule.s_GlobalEmailSentFolderID = objFolder.EntryID
            End If

            AddinModule.MyDebug.HandleLogMsg("EVENT", "SendThisEmail", "2")
            Dim HTML As String = Body
            Dim PlainText As String = ""
            'Some emails are not recoginised as HTML. Look for the signature
            IsHTML = (olMail.HTMLBody IsNot Nothing)
            If IsHTML = True Then
                AddinModule.MyDebug.HandleLogMsg("EVENT", "SendThisEmail", olMail.HTMLBody)
                If olMail.HTMLBody.Contains("<!-- Converted from text/plain format -->") Then
                    IsHTML = False
                End If
            End If
            AddinModule.MyDebug.HandleLogMsg("EVENT", "SendThisEmail", "IsHTML: " & IsHTML.ToString)
            If IsHTML = True Then
                HTML = BuildBody(dr("ID"), Body, conn, DTMergeFields, True)
            Else
                PlainText = BuildBody(dr("ID"), Body, conn, DTMergeFields, False)
            End If
            AddinModule.MyDebug.HandleLogMsg("EVENT", "SendThisEmail", "4")

            ' When this is False, the template's recipients are cleared and replaced with the
            ' row's To, Cc and Bcc columns. When it is True, the template's own recipients stay
            ' and count as resolved.
            If AllowAddEmailAddresses = False Then
                AddinModule.MyDebug.HandleLogMsg("EVENT", "SendThisEmail", "5")
                TempMailItem.To = Nothing
                TempMailItem.CC = Nothing
                TempMailItem.BCC = Nothing
                TempMailItem.To = dr("To").ToString
                TempMailItem.CC = dr("Cc").ToString
                TempMailItem.BCC = dr("Bcc").ToString
                RecResolved = HandleRecipients(dr, TempMailItem)
            Else
                AddinModule.MyDebug.HandleLogMsg("EVENT", "SendThisEmail", "6")
                RecResolved = True
            End If

            AddinModule.MyDebug.HandleLogMsg("EVENT", "RunMerge", "RecResolved=" & RecResolved.ToString & vbCrLf & "ActionID: " & dr("ClientActionID"))
            If RecResolved = True Then
                prop = TempMailItem.UserProperties
                ' Each of the four user properties is deleted only if the template copy has it, so
                ' the sent item carries none of them.
                If prop.Item("GlobalEmail") IsNot Nothing Then
                    iprop = prop.Item("GlobalEmail")
                    iprop.Delete()
                End If

                If prop.Item(AddinModule.s_JXEmailIDName) IsNot Nothing Then
                    iprop = prop.Item(AddinModule.s_JXEmailIDName)
                    iprop.Delete()
                End If
                If prop.Item(AddinModule.s_TokenName) IsNot Nothing Then
                    iprop = prop.Item(AddinModule.s_TokenName)
                    iprop.Delete()
                End If
                If prop.Item("ClientID") IsNot Nothing Then
                    iprop = prop.Item("ClientID")
                    iprop.Delete()
                End If
                Dim TagLine As String = ""
                Try
                    If objInspector IsNot Nothing Then objInspector.Close(Outlook.OlInspectorClose.olDiscard)


                Catch ex As Exception

                End Try


                ' Every "xxx" in the token text becomes the row's ClientActionID. The tag line is
                ' inserted at the first </BODY>, found by searching an upper-cased copy of the
                ' HTML.
                If IsHTML = True Then
                    TagLine = Replace(AddinModule.s_TokenText, "xxx", dr("ClientActionID").ToString)
                    'get the end HTML
                    pos = HTML.ToUpper.IndexOf("</BODY>")
                    TempMailItem.HTMLBody = HTML.Insert(pos, TagLine)
                    AddinModule.MyDebug.HandleLogMsg("SENT", "HTML", TempMailItem.HTMLBody)
                Else

                    ' The plain-text tag line goes after the merged body, separated by a CRLF.
                    TempMailItem.Body = PlainText

                    TagLine = Replace(AddinModule.s_TokenPlainText, "xxx", dr("ClientActionID").ToString)
                    TempMailItem.Body = TempMailItem.Body & vbCrLf & TagLine

                End If
                Recipients = TempMailItem.Recipients
                'for the outlook delivery report, we need to filter on subject
                If Recipients.Count > 0 Then
                    If AddinModule.s_GlobalEmailSubject = "" Then
                        AddinModule.s_GlobalEmailSubject = TempMailItem.Subject
                    End If
                    TempMailItem.Save()
                    TempMailItem.Send()
                End If

            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the caller gets no sign that this row was not
            ' sent.
            AddinModule.MyDebug.HandleLogMsg("ERROR", "RunMerge", ex.Message & vbCrLf & ex.StackTrace)

        Finally
            If objNS IsNot Nothing Then
                ' ReleaseComObject returns the remaining count. Looping until it reaches zero
                ' fully detaches each wrapper instead of dropping a single reference.
                While Marshal.ReleaseComObject(objNS) > 0
                    ' Do nothing 
                End While
            End If
            If olMail IsNot Nothing Then
                While Marshal.ReleaseComObject(olMail) > 0
                    ' Do nothing 
                End While
            End If
            If objFolder IsNot Nothing Then
                While Marshal.ReleaseComObject(objFolder) > 0
                    ' Do nothing 
                End While
            End If
            If TempMailItem IsNot Nothing Then
                While Marshal.ReleaseComObject(TempMailItem) > 0
                    ' Do nothing 
                End While
            End If
            If objInspector IsNot Nothing Then
                While Marshal.ReleaseComObject(objInspector) > 0
                    ' Do nothing 
                End While
            End If
            If iprop IsNot Nothing Then
                While Marshal.ReleaseComObject(iprop) > 0
                    ' Do nothing 
                End While
            End If
            If prop IsNot Nothing Then
                While Marshal.ReleaseComObject(prop) > 0
                    ' Do nothing 
                End While
            End If
            If Recipients IsNot Nothing Then
                While Marshal.ReleaseComObject(Recipients) > 0
                    ' Do nothing 
                End While
            End If
        End Try
    End Sub

End Class
