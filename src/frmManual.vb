''' <summary>
''' Previews an email and lets the user pick a client from a search grid in a modal dialog. Before
''' showing it, the caller sets EmailHTML, EmailText and SelectedEmailInfo. On load the HTML body is
''' shown if it is not empty, otherwise the plain text, otherwise a placeholder. Each change to the
''' search box reruns the client search, and selecting a grid row stores that row's ID and enables
''' OK. After the dialog returns OK, the caller reads ID.
''' </summary>
Public Class frmManual
    Dim m_ConnectionString As String = AddinModule.s_ConnectionString
    Dim m_ID As Long = 0
    Public EmailText As String = ""
    Public EmailHTML As String = ""
    Public SelectedEmailInfo As String = ""

    Public ReadOnly Property ID() As Long
        Get
            Return m_ID

        End Get
    End Property
    Private Sub Search()

        Dim LastName As String = txtSearch.Text
        ' Appending % turns the search into a prefix match, so "Sm" becomes "Sm%" and an empty box
        ' becomes "%".
        LastName = LastName & "%"

        Dim ParmList As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
        ParmList.AddWithValue("@LastName", LastName)
        ParmList.AddWithValue("@EmpID", AddinModule.s_EmpID)
        Dim dsClients As DataSet = AddinModule.DataProvider.SeachForClient(ParmList)
        ' When the provider returns no tables, the grid is cleared instead of keeping the previous
        ' results.
        ugClients.DataSource = If(dsClients.Tables.Count > 0, dsClients.Tables(0), Nothing)
    End Sub


    Private Sub txtSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearch.TextChanged
        Search()
    End Sub

    Private Sub frmManual_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ugClients.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.True
        ugClients.DisplayLayout.CaptionAppearance.TextHAlign = Infragistics.Win.HAlign.Center
        ugClients.Text = "Client Search Results"
        If EmailHTML <> "" Then
            wbEmail.DocumentText = EmailHTML
        Else
            If EmailText <> "" Then
                wbEmail.DocumentText = EmailText
            Else
                wbEmail.DocumentText = "No Preview Available"
            End If
        End If
        txtInfo.Text = SelectedEmailInfo
        ' OK stays disabled until a row selection sets m_ID, so ID reads 0 before any client is
        ' chosen.
        cmdOK.Enabled = False
        lblSelected.Text = "Click On The Row To Select A Client"
        txtSearch.Focus()
        txtSearch.Focus()
    End Sub

    Private Sub ugClients_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles ugClients.AfterSelectChange
        If ugClients.ActiveRow Is Nothing Then Exit Sub
        If ugClients.ActiveRow.Cells("ID") Is Nothing Then Exit Sub
        cmdOK.Enabled = True
        ' The grid must have columns named ID, Last Name and First Name, and the label uses the
        ' name cells' display text.
        m_ID = CLng(ugClients.ActiveRow.Cells("ID").Value)
        lblSelected.Text = "Selected Client: " & ugClients.ActiveRow.Cells("Last Name").Text & ", " & ugClients.ActiveRow.Cells("First Name").Text
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
