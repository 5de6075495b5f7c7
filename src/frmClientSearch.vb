' A client lookup dialog: each edit of the search box reruns a prefix search through the add-in's
' shared data provider and binds the first returned table to the grid. Selecting a grid row stores
' its ID and a display name in fields that the read-only properties expose, and enables OK. The
' caller reads ID and ClientName after the dialog returns OK. Before any selection they stay 0 and
' empty.
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid

Public Class frmClientSearch

#Region "Declarations"
    Private m_ConnectionString As String = AddinModule.s_ConnectionString
    Private m_ID As Long = 0
    Private m_ClientName As String = ""

    Public EmailText As String = ""
    Public EmailHTML As String = ""
    Public SelectedEmailInfo As String = ""
#End Region

#Region "Properties"
    Public ReadOnly Property ID() As Long
        Get
            Return m_ID
        End Get
    End Property

    Public ReadOnly Property ClientName() As String
        Get
            Return m_ClientName
        End Get
    End Property

#End Region


    Private Sub Search()
        Dim m_Dataset As New DataSet
        Try
            Dim searchString As String
            searchString = txtSearch.Text()
            ' Appending "%" makes the text a prefix pattern, so typing "Smi" sends "Smi%" and
            ' matches names starting with Smi, while an empty box sends just "%".
            searchString = searchString & "%"

            Dim oParameters As SqlParameterCollection
            oParameters = AddinModule.DataProvider.GetSqlParameterCollection
            oParameters.AddWithValue("LastName", searchString)
            ' The current employee ID from the add-in module goes with every search alongside the
            ' name pattern.
            oParameters.AddWithValue("@EmpID", AddinModule.s_EmpID)

            m_Dataset = AddinModule.DataProvider.SeachForClient(oParameters)


            ' The providers answer a failed lookup with no table; a search with no match has one.
            If m_Dataset.Tables.Count > 0 Then
                ugClients.DataSource = m_Dataset.Tables(0)
                ugClients.Text = "Client Search Results"
            Else
                ugClients.DataSource = Nothing
                ugClients.Text = "Client search failed"
            End If
        Catch ex As Exception
            ' Any exception clears the grid and puts its message in the caption instead of leaving
            ' the TextChanged handler.
            ugClients.DataSource = Nothing
            ugClients.Text = "Client search failed: " & ex.Message
        End Try
    End Sub


    Private Sub txtSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearch.TextChanged
        ' This runs on every keystroke, so each typed character starts a fresh provider query.
        Search()
    End Sub

    Private Sub frmManual_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ugClients.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.True
        ugClients.DisplayLayout.CaptionAppearance.TextHAlign = Infragistics.Win.HAlign.Center
        ugClients.Text = "Client Search Results"
        ' OK stays disabled until a row with an ID cell is selected, so the caller cannot get OK
        ' while ID is still 0.
        cmdOK.Enabled = False
        lblSelected.Text = "Click On The Row To Select A Client"
        txtSearch.Focus()
    End Sub


    Private Sub ugClients_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles ugClients.AfterSelectChange
        If ugClients.ActiveRow IsNot Nothing Then
            If ugClients.ActiveRow.Cells("ID") IsNot Nothing Then
                cmdOK.Enabled = True
                m_ID = CLng(ugClients.ActiveRow.Cells("ID").Value)
                ' Column names depend on the provider: "Ixrenia" rows carry separate last and
                ' first names, giving e.g. "Smith, John"; others carry one "Record Name".
                If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                    m_ClientName = ugClients.ActiveRow.Cells("Last Name").Text & ", " & ugClients.ActiveRow.Cells("First Name").Text
                Else
                    m_ClientName = ugClients.ActiveRow.Cells("Record Name").Text
                End If
                lblSelected.Text = "Selected Client: " & m_ClientName
            End If
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Setting DialogResult closes a form shown modally and hands Cancel back to the ShowDialog
        ' caller.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
