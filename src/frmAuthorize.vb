Imports System.Windows.Forms

''' <summary>
''' The cloud sign-in dialog. OK signs in through EssentialsDataProvider.InitUser and closes with
''' DialogResult.OK; an empty field or a refused sign-in is shown on the form and the dialog stays
''' open. ShowError, called before ShowDialog, tells the user why the sign-in is asked for again.
''' </summary>
Public Class frmAuthorize
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblUserName As Label
    Friend WithEvents txtUserName As TextBox
    Friend WithEvents lblPassword As Label
    Friend WithEvents txtPassword As TextBox
    Friend WithEvents lblMessage As Label
    Friend WithEvents cmdOK As Button
    ''' <summary>
    ''' Its DialogResult of Cancel, together with CancelButton for the Esc key, closes the dialog
    ''' with DialogResult.Cancel without any handler in this class.
    ''' </summary>
    Friend WithEvents cmdCancel As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblUserName = New Label With {.Text = "User name:", .Location = New Point(12, 15), .AutoSize = True}
        Me.txtUserName = New TextBox With {.Name = "txtUserName", .Location = New Point(100, 12), .Width = 220}
        Me.lblPassword = New Label With {.Text = "Password:", .Location = New Point(12, 45), .AutoSize = True}
        Me.txtPassword = New TextBox With {.Name = "txtPassword", .Location = New Point(100, 42), .Width = 220, .UseSystemPasswordChar = True}
        Me.lblMessage = New Label With {.Name = "lblMessage", .Location = New Point(12, 75), .Size = New Size(308, 34), .ForeColor = Color.Firebrick}
        Me.cmdOK = New Button With {.Name = "cmdOK", .Text = "Sign in", .Location = New Point(164, 115)}
        Me.cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(245, 115), .DialogResult = DialogResult.Cancel}
        Me.Controls.AddRange(New Control() {lblUserName, txtUserName, lblPassword, txtPassword, lblMessage, cmdOK, cmdCancel})
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.ClientSize = New Size(332, 150)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "frmAuthorize"
        Me.Text = "Sign in"
    End Sub

    ''' <summary>
    ''' The stored sign-in was refused by the service (message 2054).
    ''' </summary>
    Public Sub ShowError()
        lblMessage.Text = "Your sign-in was not accepted. Please sign in again."
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' The user name is trimmed, so spaces alone count as empty, but the password is not,
            ' so a password of spaces passes this check; the dialog stays open.
            If txtUserName.Text.Trim = "" Or txtPassword.Text = "" Then
                lblMessage.Text = "Please enter your user name and password."
                Exit Sub
            End If
            lblMessage.Text = ""
            Me.Cursor = Cursors.WaitCursor
            ' TryCast gives Nothing when DataProvider is not an EssentialsDataProvider, and the
            ' next line then shows the same refusal message as a failed sign-in.
            Dim provider As EssentialsDataProvider = TryCast(AddinModule.DataProvider, EssentialsDataProvider)
            If Not provider Is Nothing AndAlso provider.InitUser(txtUserName.Text.Trim, txtPassword.Text) Then
                AddinModule.MyDebug.HandleLogMsg("Message", "frmAuthorize", "Signed in as " & txtUserName.Text.Trim)
                ' On a form shown with ShowDialog, setting DialogResult ends the modal loop, so
                ' ShowDialog returns OK to the caller.
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                lblMessage.Text = "The user name or password was refused."
                ' The user name is kept; the password is selected so typing replaces it.
                txtPassword.Focus()
                txtPassword.SelectAll()
            End If
        Catch ex As Exception
            AddinModule.MyDebug.HandleError(ex, "frmAuthorize cmdOK_Click")
            ' The exception text replaces the message and the dialog stays open for another try.
            lblMessage.Text = ex.Message
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
