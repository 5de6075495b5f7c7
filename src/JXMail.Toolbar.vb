Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Partial Public Class JXMail
    Inherits AddinExpress.OL.ADXOlForm

    ''' <summary>
    ''' Where SaveFonts keeps the merge-field font settings between templates (current user).
    ''' </summary>
    Private Const MergeFontKey As String = "Software\PrivoRio\MergeFieldFont"

#Region " Start "
    ''' <summary>
    ''' The forms manager makes one instance per mail inspector it shows the form in. The template
    ''' id is the one the add-in took from the file name (-1 for a new template), and the merge
    ''' fields, template fonts and recipients are loaded before the form is shown.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        MyDebug = AddinModule.MyDebug
        m_MergedFields = New ArrayList
        m_TemplateID = AddinModule.s_EmailTemplateID
        m_conn = New SqlConnection(JxAddin.ConnectionString)

        LoadMergeFields()
    End Sub
#End Region

#Region " Fonts "
    ''' <summary>
    ''' Puts the merge-field font settings SaveFonts kept back into the font controls. Missing
    ''' values get Arial 10, black, no bold, italic, strikeout or underline.
    ''' </summary>
    Private Sub LoadFonts()
        Dim FontKey As RegistryKey = Nothing
        Try
            FontKey = Registry.CurrentUser.OpenSubKey(MergeFontKey)
            mfFont.Text = FontSetting(FontKey, "FontName", "Arial")
            mfSize.Text = FontSetting(FontKey, "FontSize", "10")
            mfColor.Text = FontSetting(FontKey, "FontColor", "Black")
            mfBold.Checked = CBool(FontSetting(FontKey, "Bold", "False"))
            mfItalic.Checked = CBool(FontSetting(FontKey, "Italic", "False"))
            mfStrikeout.Checked = CBool(FontSetting(FontKey, "Strikeout", "False"))
            mfUnderline.Checked = CBool(FontSetting(FontKey, "Underline", "False"))
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "LoadFonts", ex.Message & vbNewLine & ex.StackTrace)
        Finally
            If FontKey IsNot Nothing Then FontKey.Close()
        End Try
    End Sub

    Private Function FontSetting(ByVal FontKey As RegistryKey, ByVal Name As String, ByVal DefaultValue As String) As String
        If FontKey Is Nothing Then Return DefaultValue
        Dim Value As String = CStr(FontKey.GetValue(Name, DefaultValue))
        If Value = "" Then Return DefaultValue
        Return Value
    End Function

    ''' <summary>
    ''' Keeps the current merge-field font settings for the next template.
    ''' </summary>
    Private Sub SaveFonts()
        Dim FontKey As RegistryKey = Nothing
        Try
            FontKey = Registry.CurrentUser.CreateSubKey(MergeFontKey)
            FontKey.SetValue("FontName", mfFont.Text)
            FontKey.SetValue("FontSize", mfSize.Text)
            FontKey.SetValue("FontColor", mfColor.Text)
            FontKey.SetValue("Bold", mfBold.Checked.ToString)
            FontKey.SetValue("Italic", mfItalic.Checked.ToString)
            FontKey.SetValue("Strikeout", mfStrikeout.Checked.ToString)
            FontKey.SetValue("Underline", mfUnderline.Checked.ToString)
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "SaveFonts", ex.Message & vbNewLine & ex.StackTrace)
        Finally
            If FontKey IsNot Nothing Then FontKey.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The plain text as HTML in the current merge-field font: a font tag with face, size (1 to
    ''' 7, from FixFontSize) and color, around b, i, s and u as checked. "" stays "".
    ''' </summary>
    Private Function AddFontStyle(ByVal TextToStyle As String) As String
        If TextToStyle = "" Then Return ""

        Dim Styled As String = System.Web.HttpUtility.HtmlEncode(TextToStyle)
        If mfBold.Checked Then Styled = "<b>" & Styled & "</b>"
        If mfItalic.Checked Then Styled = "<i>" & Styled & "</i>"
        If mfStrikeout.Checked Then Styled = "<s>" & Styled & "</s>"
        If mfUnderline.Checked Then Styled = "<u>" & Styled & "</u>"

        Dim FontTag As String = "<font"
        If mfFont.Text <> "" Then FontTag &= " face=""" & mfFont.Text & """"
        If IsNumeric(mfSize.Text) Then FontTag &= " size=""" & FixFontSize(CInt(mfSize.Text)) & """"
        If mfColor.ColorHtml <> "" Then FontTag &= " color=""" & mfColor.ColorHtml & """"

        Return FontTag & ">" & Styled & "</font>"
    End Function

    ''' <summary>
    ''' Shows the font dialog with the current settings and copies the chosen font and color into
    ''' the merge-field font controls.
    ''' </summary>
    Private Sub cmdFont_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFont.Click
        Try
            Dim ThisStyle As FontStyle = FontStyle.Regular
            If mfBold.Checked Then ThisStyle = ThisStyle Or FontStyle.Bold
            If mfItalic.Checked Then ThisStyle = ThisStyle Or FontStyle.Italic
            If mfStrikeout.Checked Then ThisStyle = ThisStyle Or FontStyle.Strikeout
            If mfUnderline.Checked Then ThisStyle = ThisStyle Or FontStyle.Underline
            If mfFont.Text <> "" And IsNumeric(mfSize.Text) Then
                FontDialog1.Font = New Font(mfFont.Text, CSng(mfSize.Text), ThisStyle)
            End If
            FontDialog1.ShowColor = True

            If FontDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                mfFont.Text = FontDialog1.Font.Name
                mfSize.Text = CStr(CInt(FontDialog1.Font.SizeInPoints))
                mfBold.Checked = FontDialog1.Font.Bold
                mfItalic.Checked = FontDialog1.Font.Italic
                mfStrikeout.Checked = FontDialog1.Font.Strikeout
                mfUnderline.Checked = FontDialog1.Font.Underline
                mfColor.Text = FontDialog1.Color.Name
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "cmdFont_Click", ex.Message & vbNewLine & ex.StackTrace)
            MyDebug.HandleError(ex, "Font Dialog")
        End Try
    End Sub
#End Region

#Region " Spelling And Signature "
    ''' <summary>
    ''' Takes Word's spelling and grammar marks (span class SpellE / GramE) out of an HTML body and
    ''' keeps the words they wrap, so merge fields are found whole.
    ''' </summary>
    Private Sub ClearSpellAndGrammar()
        Try
            If m_ThisFormat = "HTML" Then
                Dim Body As String = ThisItem.HTMLBody
                Dim Cleared As String = Regex.Replace(Body, "<span\s+class=""?(?:spelle|grame)""?\s*>(.*?)</span>", "$1", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If Cleared <> Body Then ThisItem.HTMLBody = Cleared
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "ClearSpellAndGrammar", ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Outlook checks spelling before sending: the check runs here on the template, through the
    ''' Word editor, before the copies are built. The marks are cleared afterwards.
    ''' </summary>
    Private Sub DoSpellCheck()
        Dim ThisWord As Object = Nothing
        Try
            ThisWord = ThisItem.GetInspector.WordEditor
            If ThisWord IsNot Nothing Then ThisWord.CheckSpelling()
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "DoSpellCheck", ex.Message & vbNewLine & ex.StackTrace)
        Finally
            If ThisWord IsNot Nothing Then Marshal.ReleaseComObject(ThisWord)
        End Try

        ClearSpellAndGrammar()
    End Sub

    ''' <summary>
    ''' Finds the signature Outlook adds to a new mail (its _MailAutoSig bookmark). RemoveSig True
    ''' takes it out of the body; False only offers Remove Signature in the help menu.
    ''' </summary>
    Private Sub FindReplaceSig(ByVal RemoveSig As Boolean)
        Try
            Dim Body As String = ThisItem.HTMLBody
            If Body Is Nothing Then Exit Sub

            Dim Sig As Match = Regex.Match(Body, "<a\s+name=""?_MailAutoSig""?\s*>.*?</a>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            tsReplaceSig.Visible = Sig.Success And Not RemoveSig
            If Sig.Success And RemoveSig Then
                ThisItem.HTMLBody = Body.Remove(Sig.Index, Sig.Length)
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "FindReplaceSig", ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub tsReplaceSig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsReplaceSig.Click
        FindReplaceSig(True)
    End Sub
#End Region

#Region " Toolbar "
    Private Sub ToolStripButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        OpenTemplate()
    End Sub

    Private Sub ULTemplateName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ULTemplateName.DoubleClick
        SaveAs()
    End Sub

    ''' <summary>
    ''' The red flag: once the mail is HTML again, the Merge Fields tab comes back.
    ''' </summary>
    Private Sub ToolStripButton3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        IsThisHTML()
    End Sub

    Private Sub ToolStripButton6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton6.Click
        ResolveRecipients()
    End Sub

    ''' <summary>
    ''' Deletes the saved template and its merge-field fonts. The mail stays open as a new,
    ''' unsaved template with the same body and fonts.
    ''' </summary>
    Private Sub ToolStripButton4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        If m_TemplateID <= 0 Then
            MsgBox("This template has not been saved.", vbInformation, "Ixrenia Email")
            Exit Sub
        End If
        If MessageBox.Show("Are you sure you want to delete the template '" & m_SavedAs & "'?", "Ixrenia - Delete Template", _
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        If DeleteTemplate(m_TemplateID) Then
            m_TemplateID = -1
            m_Category = ""
            m_SavedAs = "(New)"
            ULTemplateName.Text = m_SavedAs & " - Email Template"
        End If
    End Sub

    Private Function DeleteTemplate(ByVal ID As Long) As Boolean
        Dim SQLConnect As New SqlConnection(JxAddin.ConnectionString)

        Try
            SQLConnect.Open()

            Dim SQLCmd As New SqlCommand("delete from tblOutlookEmailTemplateMergeFields WHERE TemplateID = @TemplateID", SQLConnect)
            SQLCmd.Parameters.AddWithValue("@TemplateID", ID)
            SQLCmd.ExecuteNonQuery()
            SQLCmd.Dispose()

            SQLCmd = New SqlCommand("delete from tblOutlookEmailTemplates WHERE TemplateID = @TemplateID", SQLConnect)
            SQLCmd.Parameters.AddWithValue("@TemplateID", ID)
            SQLCmd.ExecuteNonQuery()
            SQLCmd.Dispose()

            Return True
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "DeleteTemplate", ex.Message & vbNewLine & ex.StackTrace)
            MyDebug.HandleError(ex, "Delete Template")
            Return False
        Finally
            SQLConnect.Close()
            SQLConnect.Dispose()
        End Try
    End Function

    Private Sub txPasteNote_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InsertHTML(tNote.Text, False)
    End Sub

    Private Sub tsPasteActionDes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsPasteActionDes.Click
        InsertHTML(tActionDes.Text, False)
    End Sub

    Private Sub ToolStripButton5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click
        InsertHTML(tActionNote.Text, False)
    End Sub

    ''' <summary>
    ''' One-shot after the first activation: brings the inspector window, found by its caption,
    ''' to the top.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick, Timer2.Tick
        CType(sender, Timer).Enabled = False
        Try
            Dim hWnd As IntPtr = FindWindow(Nothing, m_ThisCaption)
            If hWnd <> IntPtr.Zero AndAlso GetForegroundWindow() <> hWnd.ToInt32 Then BringWindowToTop(hWnd)
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "Timer_Tick", ex.Message)
        End Try
    End Sub
#End Region

#Region " Help "
    Private Sub CopyEmailBodyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyEmailBodyToolStripMenuItem.Click
        Try
            If m_ThisFormat = "HTML" Then
                Clipboard.SetText(ThisItem.HTMLBody)
            Else
                Clipboard.SetText(ThisItem.Body)
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "Copy Email Body", ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub VideosToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VideosToolStripMenuItem.Click, MoreToolStripMenuItem1.Click
        Dim Help As New FormHelp("Outlook.Videos")
    End Sub

    Private Sub GlobalEmailWizardToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GlobalEmailWizardToolStripMenuItem.Click
        Dim Help As New FormHelp("Outlook.GlobalEmailWizardVideo")
    End Sub

    Private Sub EmailHandlingToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EmailHandlingToolStripMenuItem.Click
        Dim Help As New FormHelp("Outlook.EmailHandling")
    End Sub

    Private Sub EmailToolbarToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EmailToolbarToolStripMenuItem.Click
        Dim Help As New FormHelp("Outlook.EmailToolbar")
    End Sub

    Private Sub MoreToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MoreToolStripMenuItem.Click
        Dim Help As New FormHelp("Outlook.KBBrowse")
    End Sub

    Private Sub OnLineHepToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OnLineHepToolStripMenuItem.Click
        Dim Help As New FormHelp("Outlook.GlobalEmail")
    End Sub
#End Region

End Class
