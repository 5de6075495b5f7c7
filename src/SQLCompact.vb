' Manages the per-profile SQL Server Compact data file that the add-in reads and writes, and the
' small set of queries and updates run against it. The ConnectionString property is the entry
' point for every public method: on first use it checks the profile database against the installed
' version and the shipped template, copying the template when needed, and caches the resolved path
' on the add-in. Each data method checks that the connection string is non-empty, opens its own
' connection, logs any exception instead of throwing, and returns a default value on failure.
' Options written through SaveOption only update rows that GetOptionValue has already created. One
' piece of sender data is split in half, with one half kept in the database and the other in the
' per-profile registry key.
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports SharedInterface
Imports PrivoRio.SRData
Imports System.Data.Common
Imports System.Data.SqlServerCe
Imports System.IO
Imports AddinExpress.MSO
Imports System.Security.Cryptography

Public Class SQLCompact
    Private dbFileName As String = "EssentialsData.sdf"
    Private dbPassword As String = String.Empty

    ''' <summary>
    ''' Shortcut to the running add-in instance, which owns the cached database path and the error
    ''' logger.
    ''' </summary>
    Private ReadOnly Property JxAddin As AddinModule
        Get
            Return AddinModule.CurrentInstance
        End Get
    End Property

    Private ReadOnly Property UserKey As String
        Get
            Dim OBFProfile = AddinModule.CurrentInstance.OutlookProfileName()
            Return "OBFDataKey" & OBFProfile
        End Get
    End Property

    ''' <summary>
    ''' Resolves the profile database on first use, then reuses the path cached in
    ''' EssentialsSDFConnection, so the version and template checks run once per session. Returns an
    ''' empty string when the file is missing, and every data method treats that as "do nothing".
    ''' </summary>
    Public ReadOnly Property ConnectionString As String
        Get
            ' The order matters: a stale database is deleted first, then deleted again if the
            ' shipped template has changed, and only then is a fresh copy made from the template.
            If JxAddin.EssentialsSDFConnection = "" Then
                Dim OutProfile = AddinModule.CurrentInstance.OutlookProfileName
                ' The database name combines the watcher folder and the Outlook profile, so each
                ' profile gets its own file.
                Dim ProfileDb = JxAddin.FolderWatcherName & OutProfile & "_Data.sdf"
                AutoUpdateDB_deleteIfNoVersiontable(ProfileDb)
                AutoUpdateDB(ProfileDb)
                If Not My.Computer.FileSystem.FileExists(ProfileDb) Then
                    ' Builds the template path from the directory of the executing assembly's
                    ' CodeBase URI, plus \Essentials\EssentialsData.sdf. The Replace call strips
                    ' any "file:\" prefix that is still left over.
                    Dim strGetFile As Object = Replace(Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath) & "\Essentials\" & "EssentialsData.sdf", "file:\", "")
                    ' If the template is missing, nothing is cached, so the checks run again on
                    ' the next call and the property keeps returning an empty string.
                    If File.Exists(strGetFile) Then
                        File.Copy(strGetFile, ProfileDb)
                        JxAddin.EssentialsSDFConnection = ProfileDb
                    End If
                Else
                    JxAddin.EssentialsSDFConnection = ProfileDb
                End If
            End If
            ' _dbpath keeps the last resolved path, and the file is checked again on each call, so
            ' deleting it mid-session makes later calls return an empty string.
            _dbpath = JxAddin.EssentialsSDFConnection
            If IO.File.Exists(_dbpath) Then
                Return String.Format("DataSource=""{0}""; Persist Security Info='{1}'", _dbpath, "False")
            End If
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Detects a new shipped template by hashing it and comparing the hash to the one stored for
    ''' this profile in the registry. When the hashes differ, it deletes the profile database so
    ''' that ConnectionString copies the new template over it.
    ''' </summary>
    Private Sub AutoUpdateDB(ProfileDbPath As String)
        ' LINE records how far the method got, so the error log shows which step failed. For
        ' example, a failure while opening the registry key is logged with LINE = 3.
        Dim LINE As Integer = 1
        Try
            Dim OBFProfile = AddinModule.CurrentInstance.OutlookProfileName()
            Dim currentMD5 As String = "db not found"
            Dim shippedDb As String = Replace(Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath) &
                                               "\Essentials\" & "EssentialsData.sdf", "file:\", "")
            ' Collapses doubled backslashes that the path concatenation can produce.
            shippedDb = shippedDb.Replace("\\", "\")
            LINE += 1
            If IO.File.Exists(shippedDb) Then

                Using md5Hasher = MD5.Create()
                    Using stream = File.Open(shippedDb, FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                        ' The hash is written as 32 lowercase hex characters with the dashes
                        ' removed, so it can be compared directly with the lowercased registry
                        ' value.
                        currentMD5 = BitConverter.ToString(md5Hasher.ComputeHash(stream)).Replace("-", "").ToLower
                    End Using
                End Using
                LINE += 1
                Dim lastInstalledMD5 As String = "not found"
                ' The key is opened writable because the new hash may be stored in it below.
                Dim hkSoftware As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\PrivoRioDF\" & OBFProfile, True)
                LINE += 1
                If hkSoftware IsNot Nothing Then
                    LINE += 1
                    If Not String.IsNullOrEmpty(hkSoftware.GetValue("StringValue")) Then
                        lastInstalledMD5 = hkSoftware.GetValue("StringValue").ToLower
                    End If
                Else
                    ' With no stored key, lastInstalledMD5 stays "not found". This forces a
                    ' mismatch, so the first run on a profile always deletes any existing
                    ' database.
                    hkSoftware = Registry.CurrentUser.CreateSubKey("Software\PrivoRioDF\" & OBFProfile)   ' Create New SubKey
                End If
                LINE += 1
                If lastInstalledMD5 <> currentMD5 Then
                    ' The new hash is stored before the delete. If the delete then fails, the
                    ' error is logged and this profile will not retry it on the next run.
                    hkSoftware.SetValue("StringValue", currentMD5)
                    If My.Computer.FileSystem.FileExists(ProfileDbPath) Then
                        My.Computer.FileSystem.DeleteFile(ProfileDbPath)
                    End If
                End If
                LINE += 1
                If hkSoftware IsNot Nothing Then
                    hkSoftware.Close()
                End If
            End If
        Catch ex As Exception
            JxAddin.MyDebug.HandleLogMsg("ERROR", "AutoUpdateDB line = " & LINE.ToString, ex.Message & vbNewLine & ProfileDbPath)
        End Try
    End Sub


    ''' <summary>
    ''' Deletes a profile database that was not created for the running assembly version. It opens
    ''' the file and looks for the exact current version string in tblVersion. Any failure, such as
    ''' a missing table or a corrupt file, also marks the file for deletion.
    ''' </summary>
    Private Sub AutoUpdateDB_deleteIfNoVersiontable(TheFile As String)
        Try
            If My.Computer.FileSystem.FileExists(TheFile) Then
                Dim cn As New SqlCeConnection(String.Format("DataSource=""{0}""; Persist Security Info='{1}'", TheFile, "False"))
                Dim DeleteDb As Boolean = False
                Try
                    Dim ds As New DataSet
                    Dim CurrentVersion As String = GetType(SQLCompact).Assembly.GetName().Version.ToString
                    cn.Open()
                    If AddinModule.IsMinimumVersion("4.0.66.0") Then
                        Dim cmd1 As New SqlCeCommand("SELECT version FROM [tblVersion] Where version = @version", cn)
                        cmd1.Parameters.AddWithValue("@version", CurrentVersion)
                        cmd1.CommandType = CommandType.Text
                        Using da As New SqlCeDataAdapter(cmd1)
                            da.Fill(ds)
                        End Using
                        ' No matching row means the database comes from another version, so it is
                        ' discarded and rebuilt from the template.
                        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                            DeleteDb = False
                        Else
                            DeleteDb = True
                        End If
                    End If
                Catch ex As Exception
                    DeleteDb = True
                Finally
                    cn.Close()
                    cn.Dispose()
                End Try
                ' The delete runs after the connection is closed and disposed, because an open
                ' connection would hold a lock on the file.
                If DeleteDb Then My.Computer.FileSystem.DeleteFile(TheFile)
            End If
        Catch ex As Exception
            JxAddin.MyDebug.HandleLogMsg("ERROR", "AutoUpdateDB_deleteIfNoVersiontable", ex.Message)
        End Try
    End Sub

    Private _dbpath As String = ""
#Region "Save, Execute, DataSet"
    Sub New()
    End Sub

    ''' <summary>
    ''' Runs an arbitrary query and returns whatever was filled. On error the failure is logged and
    ''' an empty or partial DataSet is returned, so callers must check Tables.Count before reading.
    ''' </summary>
    Public Function GetDataSet(sql As String, parameterCollection As SqlParameterCollection) As DataSet
        Dim ds As New DataSet()
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Using cn As New SqlCeConnection(ConnectionString)
                Try
                    cn.Open()

                    Dim cmd As New SqlCeCommand(sql, cn)

                    If parameterCollection IsNot Nothing Then
                        ' Parameters arrive as SqlClient objects but are copied by name and value
                        ' only, so any type, size or direction set on them is not carried over.
                        For Each p As SqlParameter In parameterCollection
                            cmd.Parameters.AddWithValue(p.ParameterName, p.Value)
                        Next
                    End If

                    cmd.CommandType = CommandType.Text

                    Using da As New SqlCeDataAdapter(cmd)
                        da.Fill(ds)
                    End Using

                Catch ex As Exception
                    JxAddin.MyDebug.HandleLogMsg("ERROR", "GetDataSet", ex.Message & vbNewLine & sql)
                Finally
                    cn.Close()
                End Try
            End Using
        End If
        Return ds
    End Function

    ''' <summary>
    ''' Runs a non-query statement. Errors are logged and swallowed, so callers cannot tell whether
    ''' the statement succeeded.
    ''' </summary>
    Public Sub ExecuteSQL(sql As String, parameterCollection As SqlParameterCollection)
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Dim cn As New SqlCeConnection(ConnectionString)
            Try
                cn.Open()

                Dim cmd As New SqlCeCommand(sql, cn)

                If parameterCollection IsNot Nothing Then
                    For Each p As SqlParameter In parameterCollection
                        cmd.Parameters.AddWithValue(p.ParameterName, p.Value)
                    Next
                End If

                cmd.CommandType = CommandType.Text

                Call cmd.ExecuteNonQuery()

            Catch ex As Exception
                JxAddin.MyDebug.HandleLogMsg("ERROR", "ExecuteSQL", ex.Message & vbNewLine & sql)
            Finally
                cn.Close()
                cn.Dispose()
            End Try
        End If
    End Sub


#End Region
#Region "Email Handling"
    ''' <summary>
    ''' Returns True when the EntryID already has a row in tblRehandleEmail. False covers both "not
    ''' found" and any error.
    ''' </summary>
    Public Function RetryEmailEntryIDEsists(EntryID As String) As Boolean
        Dim exists As Boolean = False
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Using cn As New SqlCeConnection(ConnectionString)
                Try
                    Dim ds As New DataSet
                    cn.Open()
                    Dim cmd As New SqlCeCommand("Select EntryID From tblRehandleEmail Where EntryID=@EntryID", cn)
                    cmd.Parameters.AddWithValue("@EntryID", EntryID)
                    cmd.CommandType = CommandType.Text
                    Using da As New SqlCeDataAdapter(cmd)
                        da.Fill(ds)
                    End Using
                    If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                        exists = True
                    End If
                Catch ex As Exception
                    JxAddin.MyDebug.HandleLogMsg("ERROR", "RetryEmailEntryIDEsists", ex.Message)
                Finally
                    cn.Close()
                    cn.Dispose()
                End Try
            End Using
        End If
        Return exists
    End Function
    ''' <summary>
    ''' Matches only rows whose EmailID is -1 for the given ActionID. A row for the same action with
    ''' a real EmailID does not count.
    ''' </summary>
    Public Function EmailExists(ActionID As Int64) As Boolean
        Dim exists As Boolean = False
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Using cn As New SqlCeConnection(ConnectionString)
                Try
                    Dim ds As New DataSet
                    cn.Open()
                    Dim cmd As New SqlCeCommand("Select ActionID From tblHandleEmailMoves Where ActionID=@ActionID and EmailID=-1", cn)
                    cmd.Parameters.AddWithValue("@ActionID", ActionID)
                    cmd.CommandType = CommandType.Text
                    Using da As New SqlCeDataAdapter(cmd)
                        da.Fill(ds)
                    End Using
                    If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                        exists = True
                    End If
                Catch ex As Exception
                    JxAddin.MyDebug.HandleLogMsg("ERROR", "EmailExists", ex.Message)
                Finally
                    cn.Close()
                    cn.Dispose()
                End Try
            End Using
        End If
        Return exists
    End Function

    ''' <summary>
    ''' Unlike EmailExists, this matches any row with the given EmailID, whatever its ActionID.
    ''' </summary>
    Public Function EmailExistsByEmailID(EmailID As Int64) As Boolean
        Dim exists As Boolean = False
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Using cn As New SqlCeConnection(ConnectionString)
                Try
                    Dim ds As New DataSet
                    cn.Open()
                    Dim cmd As New SqlCeCommand("Select ActionID From tblHandleEmailMoves Where EmailID=@EmailID", cn)
                    cmd.Parameters.AddWithValue("@EmailID", EmailID)
                    cmd.CommandType = CommandType.Text
                    Using da As New SqlCeDataAdapter(cmd)
                        da.Fill(ds)
                    End Using
                    If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                        exists = True
                    End If
                Catch ex As Exception
                    JxAddin.MyDebug.HandleLogMsg("ERROR", "EmailExistsByEmailID", ex.Message)
                Finally
                    cn.Close()
                    cn.Dispose()
                End Try
            End Using
        End If
        Return exists
    End Function
#End Region
    ''' <summary>
    ''' Returns the highest TableTS in tblEmailAddressLookup, or 1 when the table is empty (MAX
    ''' yields DBNull), no database exists, or the query fails. Callers cannot tell these cases
    ''' apart.
    ''' </summary>
    Public Function GetLastEmalTableTS() As Int64
        Dim lastTS As Int64 = 1
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Using cn As New SqlCeConnection(ConnectionString)
                Try
                    Dim ds As New DataSet
                    cn.Open()
                    Dim cmd As New SqlCeCommand("Select Max(TableTS) From tblEmailAddressLookup", cn)
                    cmd.CommandType = CommandType.Text
                    Using da As New SqlCeDataAdapter(cmd)
                        da.Fill(ds)
                    End Using
                    If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 AndAlso ds.Tables(0).Rows(0).Item(0) IsNot DBNull.Value Then
                        lastTS = CLng(ds.Tables(0).Rows(0).Item(0))
                    End If
                Catch ex As Exception
                    JxAddin.MyDebug.HandleLogMsg("ERROR", "GetLastEmalTableTS", ex.Message)
                Finally
                    cn.Close()
                    cn.Dispose()
                End Try
            End Using
        End If
        Return lastTS
    End Function

    ''' <summary>
    ''' Same rule as GetLastEmalTableTS, but for tblOutlookContactsSync: an empty table, an error or
    ''' a missing database all return 1.
    ''' </summary>
    Public Function GetLastSyncTableTS() As Int64
        Dim lastTS As Int64 = 1
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Using cn As New SqlCeConnection(ConnectionString)
                Try
                    Dim ds As New DataSet
                    cn.Open()
                    Dim cmd As New SqlCeCommand("Select Max(TableTS) From tblOutlookContactsSync", cn)
                    cmd.CommandType = CommandType.Text
                    Using da As New SqlCeDataAdapter(cmd)
                        da.Fill(ds)
                    End Using
                    If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 AndAlso ds.Tables(0).Rows(0).Item(0) IsNot DBNull.Value Then
                        lastTS = CLng(ds.Tables(0).Rows(0).Item(0))
                    End If
                Catch ex As Exception
                    JxAddin.MyDebug.HandleLogMsg("ERROR", "GetLastSyncTableTS", ex.Message)
                Finally
                    cn.Close()
                    cn.Dispose()
                End Try
            End Using
        End If
        Return lastTS
    End Function

    ''' <summary>
    ''' Reads an option and creates it on first request. If no row exists, DefaultValue is inserted
    ''' and returned. This insert is what allows SaveOption, which only updates, to store a value
    ''' later.
    ''' </summary>
    Public Function GetOptionValue(OptionName As String, DefaultValue As String) As String
        Dim OptionValue As String = DefaultValue
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Using cn As New SqlCeConnection(ConnectionString)
                Try
                    Dim ds As New DataSet
                    cn.Open()
                    Dim sql As String = "select * from tblOptions where OptionName = @OptionName"
                    Dim cmd As New SqlCeCommand(sql, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.AddWithValue("@OptionName", OptionName)
                    Using da As New SqlCeDataAdapter(cmd)
                        da.Fill(ds)
                    End Using
                    ' The insert reuses the still-open connection. If tblOptions cannot be read at
                    ' all, no tables are filled and the else branch throws, which is caught and
                    ' logged, and the default is returned.
                    If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 0 Then
                        sql = "Insert into tblOptions (OptionName, OptionValue) Values(@OptionName, @OptionValue)"
                        cmd = New SqlCeCommand(sql, cn)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("@OptionName", OptionName)
                        cmd.Parameters.AddWithValue("@OptionValue", DefaultValue)
                        cmd.ExecuteNonQuery()
                    Else
                        ' A row whose OptionValue is NULL returns DefaultValue without writing
                        ' anything, so the row stays NULL.
                        If Not IsDBNull(ds.Tables(0).Rows(0)("OptionValue")) Then
                            OptionValue = CStr(ds.Tables(0).Rows(0)("OptionValue"))
                        End If
                    End If
                Catch ex As Exception
                    JxAddin.MyDebug.HandleLogMsg("ERROR", "GetOptionValue", ex.Message & vbNewLine & "Get option for: " & OptionName)
                Finally
                    cn.Close()
                    cn.Dispose()
                End Try
            End Using
        End If
        Return OptionValue
    End Function
#Region "Save ActionTemplate"
    ''' <summary>
    ''' Inserts a template without checking whether the ID already exists. The text is stored in the
    ''' templateName column, and any insert error is logged rather than raised.
    ''' </summary>
    Public Sub SaveActionTemplate(templateID As Guid, actionTemplate As String)
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Dim cn As New SqlCeConnection(ConnectionString)
            Try
                cn.Open()
                Dim sql As String = "Insert into tblActionTemplates (templateID, templateName) Values (@templateID, @ActionTemplate)"
                Dim cmd As New SqlCeCommand(sql, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.AddWithValue("@templateID", templateID)
                cmd.Parameters.AddWithValue("@ActionTemplate", actionTemplate)
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                JxAddin.MyDebug.HandleLogMsg("ERROR", "SaveActionTemplate", ex.Message & vbNewLine & "Get actionTemplate: " & actionTemplate)
            Finally
                cn.Close()
                cn.Dispose()
            End Try
        End If
    End Sub
#End Region
#Region "Dataset Create and Update"
    ''' <summary>
    ''' Replaces all email routes with the rows of the first table, inside one transaction. If any
    ''' insert fails, the rollback restores the previous routes. An empty or table-less DataSet
    ''' leaves the existing routes untouched instead of clearing them.
    ''' </summary>
    Public Sub RestoreRoutesFromCloud(ds As DataSet)
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 AndAlso Not String.IsNullOrEmpty(ConnectionString) Then
            Dim cn As New SqlCeConnection(ConnectionString)
            Dim tx As SqlCeTransaction = Nothing
            Try
                cn.Open()
                tx = cn.BeginTransaction()
                Dim sql As String = "Delete from tblOutlookEmailRouter"
                ' The delete and every insert must be enlisted in tx. SQL Server CE rejects
                ' commands on a connection with an open transaction unless they are given that
                ' transaction.
                Dim cmd As New SqlCeCommand(sql, cn, tx)
                cmd.CommandType = CommandType.Text
                cmd.ExecuteNonQuery()
                sql = "Insert Into tblOutlookEmailRouter (RouteType, RouteToClientID, EmailAddress, SearchWords, LastWordBeforePhone, EmpID)"
                sql += " Values (@RouteType, @RouteToClientID, @EmailAddress, @SearchWords, @LastWordBeforePhone, @EmpID)"

                ' Each row must have all six named columns. A missing column throws, which rolls
                ' back the whole restore.
                For Each row As DataRow In ds.Tables(0).Rows
                    cmd = New SqlCeCommand(sql, cn, tx)
                    cmd.Parameters.AddWithValue("@RouteType", row("RouteType"))
                    cmd.Parameters.AddWithValue("@RouteToClientID", row("RouteToClientID"))
                    cmd.Parameters.AddWithValue("@EmailAddress", row("EmailAddress"))
                    cmd.Parameters.AddWithValue("@SearchWords", row("SearchWords"))
                    cmd.Parameters.AddWithValue("@LastWordBeforePhone", row("LastWordBeforePhone"))
                    cmd.Parameters.AddWithValue("@EmpID", row("EmpID"))
                    cmd.CommandType = CommandType.Text
                    cmd.ExecuteNonQuery()
                Next
                tx.Commit()
                ' Clearing tx after the commit stops the catch block from trying to roll back a
                ' transaction that has already been committed.
                tx = Nothing
            Catch ex As Exception
                If tx IsNot Nothing Then tx.Rollback()
                JxAddin.MyDebug.HandleLogMsg("ERROR", "RestoreRoutesFromCloud", ex.Message & vbNewLine)
            Finally
                cn.Close()
                cn.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Updates the value only. If the option row does not exist yet, zero rows change and nothing
    ''' is saved. Rows are created by GetOptionValue.
    ''' </summary>
    Public Sub SaveOption(OptionName As String, OptionValue As String)
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Dim cn As New SqlCeConnection(ConnectionString)
            Try
                cn.Open()
                Dim sql As String = "Update tblOptions set OptionValue = @OptionValue where OptionName = @OptionName"
                Dim cmd As New SqlCeCommand(sql, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.AddWithValue("@OptionName", OptionName)
                cmd.Parameters.AddWithValue("@OptionValue", OptionValue)
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                JxAddin.MyDebug.HandleLogMsg("ERROR", "SaveOption", ex.Message & vbNewLine & "Get option for: " & OptionName)
            Finally
                cn.Close()
                cn.Dispose()
            End Try
        End If
    End Sub
#End Region
#Region "Sender"
    ''' <summary>
    ''' Rebuilds the sender string from two halves: the database half comes first and the registry
    ''' half is placed right after it. The combined bytes are read as UTF-16, two bytes per
    ''' character. An empty string is returned when the registry key, the table row or the stored
    ''' value is missing.
    ''' </summary>
    Public Function GetSender() As String
        Dim result As String = ""
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Dim cn As New SqlCeConnection(ConnectionString)
            Try
                Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\OBFDataKey\" & AddinModule.CurrentInstance.OutlookProfileName())
                Dim part1 As Byte()
                ' Without the per-profile registry key, the database is not even opened and the
                ' result stays empty.
                If key IsNot Nothing Then
                    cn.Open()
                    Dim cmd As SqlCeCommand = cn.CreateCommand()
                    cmd.CommandText = "select ContentData from tblSenderContent "
                    Dim r As SqlCeDataReader = cmd.ExecuteReader()

                    ' If several rows exist, only the last one read is kept. SaveSender clears the
                    ' table first, so normally there is exactly one.
                    While (r.Read())
                        part1 = CType(r("ContentData"), Byte())
                    End While
                    r.Close()

                    If part1 IsNot Nothing AndAlso part1.Length > 0 Then
                        ' A missing BinaryValue leaves part2 as Nothing. Using its Length then
                        ' throws, and the error is logged with an empty result.
                        Dim part2 As Byte() = CType(key.GetValue("BinaryValue"), Byte())
                        key.Close()

                        Dim ByteReturn As Byte() = New Byte(part1.Length + part2.Length - 1) {}
                        Buffer.BlockCopy(part1, 0, ByteReturn, 0, part2.Length)
                        Buffer.BlockCopy(part2, 0, ByteReturn, part1.Length, part2.Length)
                        ' The char count is half the byte count. For example, 5 database bytes and
                        ' 5 registry bytes give 10 bytes, which become 5 characters.
                        Dim chars(ByteReturn.Length \ 2 - 1) As Char
                        Buffer.BlockCopy(ByteReturn, 0, chars, 0, ByteReturn.Length)
                        result = New String(chars)
                    End If
                End If
            Catch ex As Exception
                JxAddin.MyDebug.HandleLogMsg("ERROR", "GetSender", ex.Message)
            Finally
                cn.Close()
                cn.Dispose()
            End Try
        End If
        Return result
    End Function
    ''' <summary>
    ''' Stores the sender bytes as two halves, the first in tblSenderContent and the second in the
    ''' registry, and then saves the model's IDs and options. GetSender relies on this same split
    ''' and order.
    ''' </summary>
    Public Sub SaveSender(sender As Byte(), model As SenderModel)
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Dim cn As New SqlCeConnection(ConnectionString)
            Try
                Dim bb As List(Of Byte()) = SplitByteArray(sender)
                cn.Open()

                Dim cmd As SqlCeCommand = cn.CreateCommand()
                ' The table is cleared first so that it holds a single row, which GetSender reads.
                cmd.CommandText = "delete from tblSenderContent "
                cmd.ExecuteNonQuery()

                cmd.CommandText = "insert into tblSenderContent (ContentData) values (?)"
                ' SQL Server CE uses positional "?" markers, so the parameter name here does not
                ' bind by name.
                cmd.Parameters.Add("ContentData", SqlDbType.Image).Value = bb(0)
                cmd.ExecuteNonQuery()

                ' The old key is removed without error if it is missing (throwOnMissing False) and
                ' then recreated, so only the new half remains.
                Registry.CurrentUser.DeleteSubKey("Software\OBFDataKey\" & AddinModule.CurrentInstance.OutlookProfileName(), False)

                Dim HK As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\OBFDataKey\" & AddinModule.CurrentInstance.OutlookProfileName())
                HK.SetValue("BinaryValue", bb(1))
                HK.Close()

                ' Each SaveOption call opens its own second connection while cn is still open, and
                ' only updates rows that already exist in tblOptions.
                SaveOption("SupportID", model.SupportID)
                SaveOption("EmpID", model.UIEmpID)
                SaveOption("EmpIDGuid", model.EmpID.ToString)
                SaveOption("OfficeID", model.OfficeID.ToString)
                If model.Options IsNot Nothing AndAlso model.Options.Length > 0 Then
                    For Each o As AddinOptionModel In model.Options
                        SaveOption(o.OptionName, o.OptionValue)
                    Next
                End If

            Catch ex As Exception
                JxAddin.MyDebug.HandleLogMsg("ERROR", "WriteSenderParts", ex.Message)
            Finally
                cn.Close()
                cn.Dispose()
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Splits the array into two pieces. The first length is b.Length * 0.5 converted to Int32,
    ''' which rounds halves to even: 10 bytes split 5/5, 7 bytes split 4/3 (3.5 becomes 4), and 5
    ''' bytes split 2/3 (2.5 becomes 2).
    ''' </summary>
    Private Function SplitByteArray(b As Byte()) As List(Of Byte())
        Dim ls As List(Of Byte()) = New List(Of Byte())()
        Dim splitLen As Int32 = CType(b.Length * 0.5, Int32)
        Dim b1 As Byte() = b
        ' Array.Resize allocates a new array for b1 and copies into it, so b itself keeps its full
        ' length for the second copy below.
        Array.Resize(b1, splitLen)
        ls.Add(b1)
        b1 = New Byte(b.Length - splitLen - 1) {}
        Array.Copy(b, splitLen, b1, 0, b.Length - splitLen)
        ls.Add(b1)

        Return ls
    End Function
#End Region

#Region "Configuration"
    ''' <summary>
    ''' Returns True only when the query succeeds and finds no option set to 'Off' and no
    ''' EmailHandlingSent row. If the query fails, GetDataSet returns no tables and the result is
    ''' False.
    ''' </summary>
    Public Function EssentialsDataProviderHasOptions() As Boolean
        Dim data As Boolean = False

        Dim ds As DataSet = GetDataSet("Select OptionName, OptionValue from tblOptions WHERE (OptionValue = N'Off') OR (OptionName = N'EmailHandlingSent')", Nothing)

        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 0 Then
            data = True
        End If
        Return data
    End Function

    ''' <summary>
    ''' Exports every option as Configuration.xml in the shared folder, with columns VaribleName and
    ''' Value and an embedded schema. When tblOptions is empty or unreadable, any existing file is
    ''' left as it is.
    ''' </summary>
    Public Sub BuildConfigurationFile()
        Dim filename As String = "Configuration"
        Dim filePath As String = AddinModule.s_CommonFolder
        Dim XMLFile As String = filePath & "\" & filename & ".temp"
        Dim XSDFile As String = filePath & "\" & filename & ".xml"

        Dim ds As DataSet = GetDataSet("Select OptionName as VaribleName, OptionValue as Value from tblOptions", Nothing)
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            ds.Tables(0).TableName = "Configuration"
            If My.Computer.FileSystem.FileExists(XMLFile) Then
                My.Computer.FileSystem.DeleteFile(XMLFile)
            End If
            ' The data is written to a .temp file first. The old .xml is removed only after this
            ' write succeeds, and the temp file is then renamed into its place.
            ds.WriteXml(XMLFile, System.Data.XmlWriteMode.WriteSchema)
            If My.Computer.FileSystem.FileExists(XSDFile) Then
                My.Computer.FileSystem.DeleteFile(XSDFile)
            End If
            My.Computer.FileSystem.RenameFile(XMLFile, "Configuration.xml")
        End If
    End Sub

#End Region
End Class
