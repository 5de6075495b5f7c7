''' <summary>
''' Shows one action record so the user can confirm it before an email is moved to it. On Load,
''' GetActionRow passes gActionID to the stored procedure proc_EmailMoveConfirm, and GetActionHTML
''' turns the first returned row into an HTML page in the wbEmail browser control. The caller must
''' set gActionID after creating the form and before showing it, because Load reads it immediately.
''' If no row comes back, a message is shown and DialogResult is set to Cancel. Otherwise the OK and
''' Cancel buttons set DialogResult for the caller to read. NZHTML, NZHTMLText and
''' HTMLBooleanToCheck turn raw database values into HTML fragments for the page.
''' </summary>
Public Class frmMoveEmailConfirm

    Public gFontsize As String = "1"
    ''' <summary>
    ''' Font face written into every font tag that GetActionHTML builds.
    ''' </summary>
    Public gFontFace As String = "verdana"
    Public gRowColor As String = "#DDECFE"
    Public gRowAltColor As String = "#FFFFFF"
    Public gTableBorder As String = "0"
    Public gCellBackground As String = "#D9E9FE"
    Public gAlternatingGridRowColor = "#E4E4E4"
    Public gActionID As Long

    ''' <summary>
    ''' Opens its own connection, fills a DataSet from the stored procedure, and renders the page
    ''' only when the first result table has a row. blnRowFound is the only signal of success. Any
    ''' exception from opening, querying or rendering is swallowed by the Catch and leaves the flag
    ''' False, so the user sees the not-found message in those cases too.
    ''' </summary>
    Public Sub GetActionRow()

        Dim cmdToExecute As SqlClient.SqlCommand = Nothing
        Dim sdaToUse As New SqlClient.SqlDataAdapter
        ' The connection string comes from the shared AddinModule setting, and a new connection is
        ' opened for each lookup.
        Dim cnToUse As New SqlClient.SqlConnection(AddinModule.s_ConnectionString)
        Dim dstToUse As New DataSet
        Dim blnRowFound As Boolean = False

        Try
            'open the connection
            cnToUse.Open()

            cmdToExecute = New SqlClient.SqlCommand("proc_EmailMoveConfirm", cnToUse)
            cmdToExecute.CommandType = CommandType.StoredProcedure

            ' gActionID is a Long, so the parameter is sent as a bigint value.
            cmdToExecute.Parameters.AddWithValue("@ClientActionID", gActionID)


            sdaToUse.SelectCommand = cmdToExecute
            sdaToUse.Fill(dstToUse)

            ' Both checks are needed: the procedure may return no result set at all, or an empty
            ' one, and indexing Tables(0).Rows directly would throw in the first case.
            If dstToUse.Tables.Count > 0 Then
                If dstToUse.Tables(0).Rows.Count > 0 Then
                    ' The title is set only once a row is found, so a failed lookup leaves the
                    ' designer's title in place.
                    Me.Text = "Move Email To Action ID " & gActionID.ToString
                    GetActionHTML(dstToUse)
                    blnRowFound = True
                End If
            End If

        Catch objException As Exception
            'just ignore this error so to not show the message back to the user

        Finally
            'close the connection
            cnToUse.Close()
            ' cmdToExecute stays Nothing when Open throws before the command is created, so
            ' Dispose is guarded.
            If cmdToExecute IsNot Nothing Then
                cmdToExecute.Dispose()
            End If
            cnToUse.Dispose()
        End Try

        ' For a form shown with ShowDialog, setting DialogResult here during Load closes it and
        ' returns Cancel to the caller.
        If blnRowFound = False Then
            MessageBox.Show("The Action ID '" & gActionID.ToString & "' does not exists." & vbCrLf & _
                "Check the action and verify the Client Action ID and try again", _
                "Move Email Confirmation", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            '' tell the form to not open
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
        

    End Sub

    ''' <summary>
    ''' Returns an img tag that points to checkOn.gif or checkOff.gif in the images folder under
    ''' AddinModule.s_IxreniaPath. DBNull, and any value that does not compare equal to True, give
    ''' the unchecked image.
    ''' </summary>
    Private Function HTMLBooleanToCheck(ByVal inval As Object) As Object
        '''''convert the boolean that comes across as an int (true or false) a 0 should be treated as false
        ''''' and return ah mtl check box html string
        Dim stringToUse As String = "file:///" & AddinModule.s_IxreniaPath & "\images"
        If inval Is DBNull.Value Then
            stringToUse &= "\checkOff.gif"
        Else
            If inval = True Then
                stringToUse &= "\checkOn.gif"
            Else
                stringToUse &= "\checkOff.gif"
            End If
        End If
        stringToUse = stringToUse.Replace("\", "/")
        stringToUse = "<img src=""" & stringToUse & """ border=0>"
        HTMLBooleanToCheck = stringToUse
    End Function

    ''' <summary>
    ''' Keeps table cells from collapsing: DBNull, an empty value or a whitespace-only value all
    ''' become "&amp;nbsp". Any other value is returned as it is, converted to String and not
    ''' trimmed or encoded.
    ''' </summary>
    Public Function NZHTML(ByVal inVal As Object) As String
        'get a blank for htmls

        If inVal Is DBNull.Value Then
            NZHTML = "&nbsp"
        Else
            If inVal.ToString.Trim = "" Then
                NZHTML = "&nbsp"
            Else
                ' The original value is returned, not the trimmed one, so leading and trailing
                ' spaces are kept.
                NZHTML = inVal
            End If
        End If

    End Function

    ''' <summary>
    ''' Blank values skip encoding because encoding "&amp;nbsp" would turn it into the literal text
    ''' "&amp;amp;nbsp". Other values are HTML-encoded, so "A&amp;B" becomes "A&amp;amp;B" and any
    ''' markup in the data shows as text.
    ''' </summary>
    Private Function NZHTMLText(ByVal inVal As Object) As String
        'get a blank for htmls, or the value as html text
        If inVal Is DBNull.Value OrElse inVal.ToString.Trim = "" Then
            Return NZHTML(inVal)
        End If
        Return System.Net.WebUtility.HtmlEncode(NZHTML(inVal))
    End Function

    ''' <summary>
    ''' Builds the whole page in one StringBuilder from the first row of the first table and assigns
    ''' it to wbEmail.DocumentText. The caller makes sure at least one row exists before calling.
    ''' </summary>
    Private Sub GetActionHTML(ByVal DS As DataSet)

        Dim strCellBackgroundColor As String = "FFFFCC"
        Dim strRowBackgroundColor As String = "#E9E9E9"
        Dim strQuote As String = """"
        Dim strAlternatingBackgroundColor As String = ""
        Dim intRowColor As Integer
        intRowColor = 0
        Dim sbToAdd As New System.Text.StringBuilder

        Dim strBoldFontString As String = "<b><font face =" & strQuote & gFontFace & strQuote & " Size=2 >"
        Dim strFontString As String = "<font face =" & strQuote & gFontFace & strQuote & " Size=2>"

        Dim strHR As String
        ' Horizontal rule drawn as a stretched image from the same local images folder that the
        ' checkbox images use.
        strHR = "<img src=" & strQuote & "file:///" & AddinModule.s_IxreniaPath & "/images/hr.gif" & strQuote & " border=0 width=100% height=2>"

        Dim dvToUse As DataView

        ' Construct a DataView from the first DataTable.
        dvToUse = New DataView(DS.Tables(0))

        'create variables
        Dim strCellDateTitle As String = "Date Entered"
        Dim strCellEnteredByTitle As String = "Entered By"
        Dim strCellNoteTitle As String = "Note"
        Dim strCellAssignedToTitle As String = "Assigned To"
        Dim strCellDateDueTitle As String = "Date Due"
        Dim strCellActionDescriptionTitle As String = "Action Description"
        Dim strCellCompletedByTitle As String = "Completed By"
        Dim strCellDateCompletedTitle As String = "Date Completed"
        Dim strCellFollowUpNoteTitle As String = "Follow Up Note"

        sbToAdd.Append("<body>")
        sbToAdd.Append("")

        'start the table
        sbToAdd.Append("<table cellpadding=1 cellspacing=0 border=" & strQuote & "0" & strQuote & " width=" & strQuote & "100%" & strQuote & " height=" & strQuote & "0" & strQuote & ">")

        Dim intRowCount As Integer
        ' The loop ends with Exit For after its first pass, so only row 0 is rendered even if the
        ' procedure returns more rows.
        For intRowCount = 0 To dvToUse.Table.Rows.Count - 1

            Dim strCompany As String = NZHTMLText(dvToUse.Item(intRowCount)("Client"))

            sbToAdd.Append("    <tr><td colspan=2><font face=" & strQuote & gFontFace & strQuote & " size=" & strQuote & "2" & strQuote & "><b><br>Is this the action you want to move this email to?</b></font></td></TR>")

            ' The header table is closed here, and each record then opens its own tables below.
            sbToAdd.Append("    <tr><td colspan=2><font face=" & strQuote & gFontFace & strQuote & " size=" & strQuote & "2" & strQuote & "><b><br>Action For Client " & strCompany & "</b></font><br>" & strHR & "<br><br></td></TR></table>")

            Dim strEnteredBy As String = NZHTMLText(dvToUse.Item(intRowCount)("Entered By"))
            Dim strDateEntered As String = NZHTMLText(dvToUse.Item(intRowCount)("Date Entered"))
            ' IsDate is tested on the already-encoded string, so a blank value ("&nbsp") is not a
            ' date and stays blank. A real date is shown in the current culture's short-date form,
            ' with the time part dropped.
            If IsDate(strDateEntered) = True Then
                strDateEntered = FormatDateTime(strDateEntered, DateFormat.ShortDate)
            End If

            Dim strType As String = NZHTMLText(dvToUse.Item(intRowCount)("Type"))
            Dim strassignedTo As String = NZHTMLText(dvToUse.Item(intRowCount)("Assigned To"))
            strassignedTo = strassignedTo.Replace("<", "")
            strassignedTo = strassignedTo.Replace(">", "")

            Dim strProcessName As String = NZHTMLText(dvToUse.Item(intRowCount)("Process Name"))
            ' HTMLBooleanToCheck returns Object, so its img tag is cast back to String.
            Dim strActionRequired As String = CType(HTMLBooleanToCheck(dvToUse.Item(intRowCount)("Action Required")), String)
            Dim strExcludeFromHistory As String = CType(HTMLBooleanToCheck(dvToUse.Item(intRowCount)("Exclude From History")), String)
            Dim strPriority As String = NZHTMLText(dvToUse.Item(intRowCount)("Priority"))
            Dim strPrimaryAdvisorName As String = NZHTMLText(dvToUse.Item(intRowCount)("Primary Advisor"))

            Dim strDateDue As String = NZHTMLText(dvToUse.Item(intRowCount)("Date Due"))
            If IsDate(strDateDue) = True Then
                strDateDue = FormatDateTime(strDateDue, DateFormat.ShortDate)
            End If

            Dim strCompleted As String = CType(HTMLBooleanToCheck(dvToUse.Item(intRowCount)("Completed")), String)
            Dim strcompletedBy As String = NZHTMLText(dvToUse.Item(intRowCount)("Completed By"))
            strcompletedBy = strcompletedBy.Replace("<", "")
            strcompletedBy = strcompletedBy.Replace(">", "")
            Dim strDateCompleted As String = NZHTMLText(dvToUse.Item(intRowCount)("Date Completed"))
            If IsDate(strDateCompleted) = True Then
                strDateCompleted = FormatDateTime(strDateCompleted, DateFormat.ShortDate)
            End If
            Dim strAgendaItem As String = CType(HTMLBooleanToCheck(dvToUse.Item(intRowCount)("Agenda Item")), String)
            Dim strClientActionID As String = NZHTMLText(dvToUse.Item(intRowCount)("ClientActionID"))
            Dim strNote As String = NZHTMLText(dvToUse.Item(intRowCount)("Note"))
            Dim strActionDescription As String = NZHTMLText(dvToUse.Item(intRowCount)("Action Description"))
            Dim strFollowUpNote As String = NZHTMLText(dvToUse.Item(intRowCount)("Follow Up Note"))

            ' Line breaks are swapped for <br> only after the text has been HTML-encoded, so the
            ' inserted tags survive. For example, "a" & vbCrLf & "b<c" becomes "a<br>b&lt;c".
            ' Doing this before encoding would escape the tags into visible text.
            strFollowUpNote = strFollowUpNote.Replace(vbCrLf, "<br>")
            strActionDescription = strActionDescription.Replace(vbCrLf, "<br>")
            strNote = strNote.Replace(vbCrLf, "<br>")

            ' strRowBackgroundColor starts as "#E9E9E9" and so never equals "FFFFCC", which means
            ' this branch always runs. On the first pass strAlternatingBackgroundColor is "", so
            ' both colours become "#F1F1F1". A further pass would switch them to "white".
            If strRowBackgroundColor <> strCellBackgroundColor Then
                If strAlternatingBackgroundColor = "#F1F1F1" Then
                    strRowBackgroundColor = "white"
                    strAlternatingBackgroundColor = strRowBackgroundColor
                Else
                    strRowBackgroundColor = "#F1F1F1"
                    strAlternatingBackgroundColor = strRowBackgroundColor
                End If
            End If

            'set tbelcell width variable
            Dim strCellWidth As String = "10% NOWRAP"

            'start the table
            sbToAdd.Append("<table cellpadding=1 cellspacing=0 border=" & strQuote & "0" & strQuote & " width=" & strQuote & "100%" & strQuote & " height=" & strQuote & "0" & strQuote & ">")

            'add spacer row
            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & "><td width=100% colspan=2>")
            sbToAdd.Append("</td></tr>")

            'add cells
            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            sbToAdd.Append("    <td width=" & strCellWidth & ">" & strCellDateTitle & "</td>")
            sbToAdd.Append("    <td><font face=" & strQuote & gFontFace & strQuote & " size=" & strQuote & "2" & strQuote & ">" & strDateEntered & "</font></td>")
            sbToAdd.Append("  </tr>")

            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            sbToAdd.Append("    <td width=" & strCellWidth & ">" & strCellEnteredByTitle & "</td>")
            sbToAdd.Append("    <td><font face=" & strQuote & gFontFace & strQuote & " size=" & strQuote & "2" & strQuote & ">" & strEnteredBy & "</font></td>")
            sbToAdd.Append("  </tr>")

            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            sbToAdd.Append("    <td width=" & strCellWidth & ">" & strCellNoteTitle & "</td>")
            ' The second cell is left empty so that the long note text can take the full-width row
            ' below.
            sbToAdd.Append("    <td></td>")
            sbToAdd.Append("  </tr>")

            'csNoteValue
            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            ' Line breaks in the note were already turned into br tags after encoding, so it shows
            ' as several lines.
            sbToAdd.Append("    <td  colspan=" & strQuote & "2" & strQuote & "><font face=" & strQuote & gFontFace & strQuote & " size=2>" & strNote & "</font></td>")
            sbToAdd.Append("  </tr>")

            'add cells
            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            sbToAdd.Append("    <td width=" & strCellWidth & ">" & strCellAssignedToTitle & "</td>")
            sbToAdd.Append("    <td><font face=" & strQuote & gFontFace & strQuote & " size=" & strQuote & "2" & strQuote & ">" & strassignedTo & "</font></td>")
            sbToAdd.Append("  </tr>")

            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            sbToAdd.Append("    <td width=" & strCellWidth & ">" & strCellDateDueTitle & "</td>")
            sbToAdd.Append("    <td><font face=" & strQuote & gFontFace & strQuote & " size=" & strQuote & "2" & strQuote & ">" & strDateDue & "</font></td>")
            sbToAdd.Append("  </tr>")

            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            sbToAdd.Append("    <td width=" & strCellWidth & ">" & strCellActionDescriptionTitle & "</td>")
            sbToAdd.Append("    <td></td>")
            sbToAdd.Append("  </tr>")

            'add action description
            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            ' Full-width row for the encoded action description, which has its line breaks
            ' converted to br tags.
            sbToAdd.Append("    <td colspan=" & strQuote & "2" & strQuote & " ><font face=" & strQuote & gFontFace & strQuote & " size=2>" & strActionDescription & "</font></td>")
            sbToAdd.Append("  </tr>")

            'add completed by
            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            sbToAdd.Append("    <td width=" & strCellWidth & ">" & strCellCompletedByTitle & "</td>")
            sbToAdd.Append("    <td><font face=" & strQuote & gFontFace & strQuote & " size=" & strQuote & "2" & strQuote & ">" & strcompletedBy & "</font></td>")
            sbToAdd.Append("  </tr>")

            'add date completed
            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            sbToAdd.Append("    <td width=" & strCellWidth & ">" & strCellDateCompletedTitle & "</td>")
            sbToAdd.Append("    <td><font face=" & strQuote & gFontFace & strQuote & " size=" & strQuote & "2" & strQuote & ">" & strDateCompleted & "</font></td>")
            sbToAdd.Append("  </tr>")

            'add completion note
            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            sbToAdd.Append("    <td width=" & strCellWidth & ">" & strCellFollowUpNoteTitle & "</td>")
            sbToAdd.Append("    <td></td>")
            sbToAdd.Append("  </tr>")

            'follow up note
            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            ' Full-width row for the follow-up note, prepared the same way as the note and the
            ' description.
            sbToAdd.Append("    <td colspan=" & strQuote & "2" & strQuote & " ><font face=" & strQuote & gFontFace & strQuote & " size=2>" & strFollowUpNote & "</font></td>")
            sbToAdd.Append("  </tr>")

            sbToAdd.Append("  <tr bgcolor=" & strRowBackgroundColor & ">")
            sbToAdd.Append("    <td  colspan=" & strQuote & "2" & strQuote & ">" & strHR & "</td>")
            sbToAdd.Append("  </tr>")

            'end this table
            sbToAdd.Append("</table>")

            ' The spacer table takes the colour chosen for this record, which is "#F1F1F1" for the
            ' first record.
            strRowBackgroundColor = strAlternatingBackgroundColor

            'add a blank row for spacing
            sbToAdd.Append("<table border=0 width=100% bgcolor=" & strRowBackgroundColor & "><tr><td>")
            ' Empty anchor with no visible text. Its href is the encoded ClientActionID followed
            ' by "-ViewLPAction", and its ID is the raw ClientActionID encoded again. A blank ID
            ' gives the href "&nbsp-ViewLPAction" but an empty ID attribute.
            sbToAdd.Append("<A href=" & strQuote & strClientActionID & "-ViewLPAction" & strQuote & " ID=" & strQuote & System.Net.WebUtility.HtmlEncode(Convert.ToString(dvToUse.Item(intRowCount)("ClientActionID"))) & strQuote & "></a>")

            'end this table
            sbToAdd.Append("</td></tr></table>")

            'end the foreach loop
            Exit For
        Next

        sbToAdd.Append("</body>")

        'Set the document text
        Me.wbEmail.DocumentText = sbToAdd.ToString

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Setting DialogResult closes a modal form and hands OK back to the ShowDialog caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Cancel is returned the same way as when the lookup finds no row, so the caller cannot
        ' tell the two cases apart.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub frmMoveEmailConfirm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The lookup runs during Load, before the form is visible, so a missing action closes the
        ' form without showing it.
        GetActionRow()

    End Sub
End Class
