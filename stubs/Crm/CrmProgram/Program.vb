' Stand-in for the desktop CRM program: the part of it the add-in talks to.
'   CrmProgram send <IPCChannelName> <Command> [name=value ...]
'   CrmProgram send <IPCChannelName> --file <xml>
'       sends one command to the add-in's IPC server (ipc://<IPCChannelName>/server.rem) through
'       ISharedInterface.HandleXML and prints the answer.
'   CrmProgram drop <watchedFolder> <file> [name=value ...]
'       puts a file into the add-in's watched folder: written as <name>.temp, then renamed into
'       place. With name=value pairs the file (Configuration.xml) is built from them instead.
'   CrmProgram <anything else>  (how the add-in starts it, s_IxreniaPath)
'       appends its arguments as one line to %PRIVORIO_CRM_LOG%, or to CrmProgram.args.log beside
'       the exe, and exits.
Imports System.Collections
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc

Namespace CrmProgram

    Public Module Program

        ' The parameter columns HandleIPCCommand reads for each command, with their types and the
        ' values used when the command line leaves them out. The second table of NewEmail holds
        ' the attachment paths (Attachment=<path>, repeatable).
        Private ReadOnly Commands As New Dictionary(Of String, Object(,)) From {
            {"NewEmail", {{"IsGlobalEmail", False}, {"body", ""}, {"BodyTextOnly", ""}, {"To", ""}, {"cc", ""}, {"Bcc", ""},
                          {"subject", ""}, {"Mode", ""}, {"UseOutlookDefaults", True}, {"ClientActionID", 0L}, {"SendAfterCreate", False}}},
            {"TextMsg", {{"To", ""}, {"cc", ""}, {"Bcc", ""}, {"subject", ""}, {"BodyTextOnly", ""}}},
            {"Configuration", New Object(-1, 1) {}},
            {"ReadQues", New Object(-1, 1) {}},
            {"ScanContacts", New Object(-1, 1) {}},
            {"BuildFolderTable", New Object(-1, 1) {}},
            {"GetItemByID", {{"StoreID", ""}, {"EntryID", ""}, {"FolderEID", ""}, {"Item", ""}, {"ActionID", 0L}}},
            {"MakeAppt", {{"StoreID", ""}, {"FolderID", ""}, {"OLConfigName", ""}, {"Subject", ""}, {"Body", ""},
                          {"DueDate", Date.Today.AddHours(9)}, {"Duration", 1.0R}, {"ClientActionID", 0L}}},
            {"SyncContacts", {{"SyncCommand", 1}}}}

        Function Main(ByVal args() As String) As Integer
            Try
                If args.Length >= 3 AndAlso args(0) = "send" Then
                    Dim xml As String
                    If args(2) = "--file" AndAlso args.Length = 4 Then
                        xml = File.ReadAllText(args(3))
                    ElseIf Commands.ContainsKey(args(2)) Then
                        xml = BuildCommand(args(2), Pairs(args, 3))
                    Else
                        Return Usage()
                    End If
                    Console.WriteLine(Send(args(1), xml))
                    Return 0
                ElseIf args.Length >= 3 AndAlso args(0) = "drop" Then
                    Drop(args(1), args(2), Pairs(args, 3))
                    Return 0
                ElseIf args.Length > 0 AndAlso (args(0) = "send" OrElse args(0) = "drop") Then
                    Return Usage()
                End If
                RecordArguments(args)
                Return 0
            Catch ex As Exception
                Console.Error.WriteLine("CrmProgram: " & ex.Message)
                Return 1
            End Try
        End Function

        Private Function Usage() As Integer
            Console.Error.WriteLine("usage: CrmProgram send <IPCChannelName> <Command> [name=value ...]" & vbLf &
                                    "       CrmProgram send <IPCChannelName> --file <xml>" & vbLf &
                                    "       CrmProgram drop <watchedFolder> <file> [name=value ...]" & vbLf &
                                    "Commands: " & String.Join(", ", Commands.Keys))
            Return 2
        End Function

        Private Function Pairs(ByVal args() As String, ByVal first As Integer) As List(Of KeyValuePair(Of String, String))
            Dim list As New List(Of KeyValuePair(Of String, String))
            For i As Integer = first To args.Length - 1
                Dim at As Integer = args(i).IndexOf("="c)
                If at <= 0 Then Throw New ArgumentException("expected name=value, got '" & args(i) & "'")
                list.Add(New KeyValuePair(Of String, String)(args(i).Substring(0, at), args(i).Substring(at + 1)))
            Next
            Return list
        End Function

        ''' <summary>
        ''' The command as HandleIPCCommand reads it: a DataSet whose first table is named after the
        ''' command and holds one row of parameters, written with its schema so the types survive.
        ''' </summary>
        Public Function BuildCommand(ByVal command As String, ByVal values As List(Of KeyValuePair(Of String, String))) As String
            Dim ds As New DataSet
            Dim dt As DataTable = ds.Tables.Add(command)
            Dim defaults As Object(,) = Commands(command)
            For i As Integer = 0 To defaults.GetLength(0) - 1
                dt.Columns.Add(CStr(defaults(i, 0)), defaults(i, 1).GetType).DefaultValue = defaults(i, 1)
            Next
            Dim attachments As DataTable = Nothing
            For Each kv In values
                If kv.Key = "Attachment" AndAlso command = "NewEmail" Then
                    If attachments Is Nothing Then
                        attachments = ds.Tables.Add("Attachments")
                        attachments.Columns.Add("Path", GetType(String))
                    End If
                    attachments.Rows.Add(kv.Value)
                ElseIf Not dt.Columns.Contains(kv.Key) Then
                    dt.Columns.Add(kv.Key, GetType(String)).DefaultValue = kv.Value
                End If
            Next
            Dim row As DataRow = dt.NewRow
            For Each kv In values
                If dt.Columns.Contains(kv.Key) Then
                    Dim type As Type = dt.Columns(kv.Key).DataType
                    If type Is GetType(Date) Then
                        row(kv.Key) = Date.Parse(kv.Value, Globalization.CultureInfo.InvariantCulture)
                    Else
                        row(kv.Key) = Convert.ChangeType(kv.Value, type, Globalization.CultureInfo.InvariantCulture)
                    End If
                End If
            Next
            dt.Rows.Add(row)
            Dim sw As New StringWriter
            ds.WriteXml(sw, XmlWriteMode.WriteSchema)
            Return sw.ToString
        End Function

        Public Function Send(ByVal channelName As String, ByVal xml As String) As String
            ' A name of its own, so the client can share a process with the add-in's server channel
            ' (on Mono both would otherwise be named "unix").
            If ChannelServices.GetChannel("CrmProgram client") Is Nothing Then
                Dim props As New Hashtable
                props("name") = "CrmProgram client"
                ChannelServices.RegisterChannel(New IpcClientChannel(props, Nothing), False)
            End If
            Dim server = CType(Activator.GetObject(GetType(SharedInterface.ISharedInterface), "ipc://" & channelName & "/server.rem"), SharedInterface.ISharedInterface)
            Return server.HandleXML(xml)
        End Function

        ''' <summary>
        ''' Writes the file beside its final name as .temp, then renames it into place: the add-in
        ''' watches for renames. A file already there is removed first.
        ''' </summary>
        Public Sub Drop(ByVal folder As String, ByVal file As String, ByVal values As List(Of KeyValuePair(Of String, String)))
            Dim name As String = Path.GetFileName(file)
            Dim temp As String = Path.Combine(folder, name & ".temp")
            Dim final As String = Path.Combine(folder, name)
            If IO.File.Exists(temp) Then IO.File.Delete(temp)
            If values.Count > 0 Then
                ' Configuration rows of VaribleName and Value, as the add-in writes them itself.
                Dim ds As New DataSet
                Dim dt As DataTable = ds.Tables.Add("Configuration")
                dt.Columns.Add("VaribleName", GetType(String))
                dt.Columns.Add("Value", GetType(String))
                For Each kv In values
                    dt.Rows.Add(kv.Key, kv.Value)
                Next
                ds.WriteXml(temp, XmlWriteMode.WriteSchema)
            Else
                IO.File.Copy(file, temp)
            End If
            If IO.File.Exists(final) Then IO.File.Delete(final)
            ' Mono's File.Move links the new name and unlinks the old one, which a watcher sees as
            ' a create and a delete, never as a rename; so on Unix the C library's rename is used.
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                If rename(temp, final) <> 0 Then Throw New IOException("rename to " & final & " failed, errno " & Runtime.InteropServices.Marshal.GetLastWin32Error)
            Else
                IO.File.Move(temp, final)
            End If
        End Sub

        <Runtime.InteropServices.DllImport("libc", SetLastError:=True)>
        Private Function rename(ByVal oldPath As String, ByVal newPath As String) As Integer
        End Function

        Private Sub RecordArguments(ByVal args() As String)
            Dim log As String = Environment.GetEnvironmentVariable("PRIVORIO_CRM_LOG")
            If String.IsNullOrEmpty(log) Then
                log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmProgram.args.log")
            End If
            IO.File.AppendAllText(log, String.Join(" ", args) & Environment.NewLine)
        End Sub

    End Module

End Namespace
