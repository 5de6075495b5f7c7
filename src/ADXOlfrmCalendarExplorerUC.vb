' Feeds the active Outlook explorer's current folder into the hosted grid control, first loading
' it with no folder before showing, then reloading on selection changes unless the folder name is
' unchanged.
Imports System.Windows.Forms
Imports AddinExpress.MSO
Imports Microsoft.Office.Interop

Public Class ADXOlfrmCalendarExplorerUC
    Private SkipEvent As Boolean = False
    Private m_CurrentFolderName As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Private ReadOnly Property olApp As Outlook._Application
        Get
            Return ADXAddinModule.CurrentInstance.HostApplication
        End Get
    End Property

    Private Sub ADXOlForm1_ADXBeforeFormShow() Handles Me.ADXBeforeFormShow
        UserControl11.Init()
        UserControl11.LoadGrid(Nothing)
        ' Makes the next selection change exit at once, since the grid was just loaded.
        SkipEvent = True
    End Sub

    Private Sub ADXOlfrmCalendarExplorerUC_ADXSelectionChange() Handles Me.ADXSelectionChange
        If SkipEvent = True Then
            SkipEvent = False
            Exit Sub
        End If

        Dim myFolder As Outlook.MAPIFolder = Nothing

        ' Any exception leaves the grid as it was, and Finally releases the folder's COM reference
        ' even after the early Exit Sub.
        Try
            myFolder = olApp.ActiveExplorer.CurrentFolder
            ' Only names are compared, so two same-named folders never trigger a reload.
            If UserControl11.GridCurrentFolderName = myFolder.Name Then
                Exit Sub
            End If

            UserControl11.LoadGrid(myFolder)
        Catch ex As Exception

        Finally
            ' http://support.microsoft.com/kb/317109
            If (myFolder IsNot Nothing) Then Marshal.ReleaseComObject(myFolder)
        End Try
    End Sub
End Class
