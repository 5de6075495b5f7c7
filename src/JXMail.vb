' Declares the fields of a partial form class that derives from the Add-in Express Outlook form
' base. The fields are a SQL Server connection, an Outlook attachments collection, string and Long
' identifiers, a DataTable with integer counters, and WithEvents controls: a grid, toolbar
' buttons, a status strip with a progress bar, tab pages, an Infragistics expandable group box and
' font controls. Three user32 functions are imported, and private window message numbers are built
' above WM_USER. Until another part of the class assigns a field, it holds its type's default:
' Nothing, 0 or False.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports mshtml
Imports System
Imports System.Data
Imports System.Collections
Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports System.ComponentModel



Partial Public Class JXMail
    Inherits AddinExpress.OL.ADXOlForm

    Private MyDebug As Debug
    ''' <summary>
    ''' At class level Dim declares a Private field, so m_conn and m_AttachmentPath have the same
    ''' access as the explicitly Private fields around them.
    ''' </summary>
    Dim m_conn As SqlClient.SqlConnection
    Dim m_AttachmentPath As String
    Private m_TemplateID As Long
    Private m_OrigTemplateID As Long
    Private m_HTMLPath As String
    Private m_ThisGUID As String

    ''' <summary>
    ''' FindWindow returns the handle of a top-level window that matches the class name and/or
    ''' title, or IntPtr.Zero if none matches. Passing Nothing for either argument leaves that
    ''' criterion unchecked.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="FindWindow", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function
    ''' <summary>
    ''' SetLastError:=True keeps the Win32 error code, so after a False return
    ''' Marshal.GetLastWin32Error can read why raising the window failed.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="BringWindowToTop", SetLastError:=True)>
    Private Shared Function BringWindowToTop(ByVal hwnd As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' WM_USER is 1024, the first number of the private message range. The offsets give 1024 + 1011
    ''' = 2035, 2038 and 2039.
    ''' </summary>
    Private Const WM_USER = 1024
    Private Const WM_MYMESSAGES11 = WM_USER + 1011
    Dim SpellCheckBeforeSending As Boolean
    Private Const WM_MYMESSAGES14 = (WM_USER + 1014)
    Private Const WM_MYMESSAGES15 = (WM_USER + 1015)
    Private m_LoadTemplateID As Long
    Private m_MyDocument As String
    Private m_MyMergedDocument As String
    Private m_MergedFields As ArrayList
    Private m_DT As DataTable
    Private m_ImMerged As Boolean
    Private m_CurrentRecord As Integer
    Private m_RecordCount As Integer
    Private m_HasReicpients As Boolean
    Private m_RecipCount As Integer

    Private m_Category As String

    Private m_SavedAs As String
    Private m_ThisFormat As String
    Private Tab1 As TabPage
    Private Tab2 As TabPage
    Private m_frmSave As Save


    ''' <summary>
    ''' This function returns the foreground window handle as an Int32. FindWindow above returns an
    ''' IntPtr, so the two values must be converted before they can be compared.
    ''' </summary>
    Private Declare Function GetForegroundWindow Lib "user32" Alias "GetForegroundWindow" () As Int32

    Private m_EmailAttachments As Outlook.Attachments

    Private m_Click As Boolean
    Private m_Version As Integer
    Private m_ThisItemEntryID As String
    Private m_IsWord As Boolean
    Private m_ThisCaption As String

    ''' <summary>
    ''' WithEvents lets methods bind to these controls' events through Handles clauses.
    ''' </summary>
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView

    Friend WithEvents TS As System.Windows.Forms.ToolStrip
    Friend WithEvents TSMerge As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSFirst As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSPrev As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSLast As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSMergeAndSend As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSCounter As System.Windows.Forms.ToolStripLabel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TSProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents TSSStat As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TSSCount As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents UltraExpandableGroupBox1 As Infragistics.Win.Misc.UltraExpandableGroupBox
    Friend WithEvents UltraExpandableGroupBoxPanel1 As Infragistics.Win.Misc.UltraExpandableGroupBoxPanel
    Friend WithEvents mfStrikeout As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents mfItalic As CheckBox
    Friend WithEvents mfSize As ComboBox
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox


End Class
