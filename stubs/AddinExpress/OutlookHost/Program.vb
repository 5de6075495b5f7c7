' Stands in for Outlook as the program that loads the add-in (OutlookHost.exe): it opens the Outlook
' stand-in's Application over a store folder, loads the add-in module registered as ProgId
' "PrivoRio.AddinModule", runs the framework's start-up sequence (AddinInitialize, Outlook Startup,
' AddinStartupComplete) and shows a plain explorer window; closing it runs AddinBeginShutdown and Quit.
'
'   mono OutlookHost.exe [--store <folder>] [--addin <path to PrivoRio.dll>] [--profile <name>]
'   mono OutlookHost.exe --register | --unregister [--addin <path>]
'
' Defaults: the store is <ApplicationData>/OutlookHost/Store; the add-in is PrivoRio.dll beside the
' host, else the path --register recorded (HKCU\Software\OutlookHost\Addins\PrivoRio.AddinModule),
' else src/bin/{Debug,Release}/net48/PrivoRio.dll in a folder above the host; the profile is "Outlook".
' The add-in runs in an AppDomain whose base folder is the add-in's and whose configuration file is
' PrivoRio.dll.config, as an add-in loader gives an add-in its own settings; with no add-in the
' explorer still opens (a log line says so).
Imports System.Reflection
Imports AddinExpress.MSO

Namespace OutlookHost

    Public Module Program

        Public Const AddinProgId As String = "PrivoRio.AddinModule"
        Private Const InDomainFlag As String = "--in-addin-domain"

        Public Sub Log(message As String)
            Console.Error.WriteLine("[OutlookHost] " & message)
        End Sub

        <STAThread>
        Public Function Main(args As String()) As Integer
            Dim hostDir = AppDomain.CurrentDomain.GetData("OutlookHost.Dir")
            If hostDir IsNot Nothing Then AddHandler AppDomain.CurrentDomain.AssemblyResolve, Function(s, e) FromHostDir(CStr(hostDir), e.Name)
            Dim opts = ParseArgs(args)
            If opts.ContainsKey("register") OrElse opts.ContainsKey("unregister") Then Return Register(opts)
            If Not opts.ContainsKey("in-addin-domain") Then
                Dim addin = FindAddin(opts)
                If addin Is Nothing Then
                    Log("no add-in found (" & AddinProgId & "): the explorer starts without one")
                    Return RunHost(opts, Nothing)
                End If
                Log("add-in: " & addin & "; settings: " & addin & ".config")
                Dim setup As New AppDomainSetup With {
                    .ApplicationBase = Path.GetDirectoryName(addin),
                    .ConfigurationFile = addin & ".config"}
                Dim domain = AppDomain.CreateDomain("PrivoRio add-in", Nothing, setup)
                domain.SetData("OutlookHost.Dir", AppDomain.CurrentDomain.BaseDirectory)
                Dim runner = DirectCast(domain.CreateInstanceFromAndUnwrap(Assembly.GetExecutingAssembly().Location, GetType(AddinDomain).FullName), AddinDomain)
                Return runner.Run(args.Concat({InDomainFlag, "--addin", addin}).ToArray())
            End If
            Return RunHost(opts, opts("addin"))
        End Function

        Private Function FromHostDir(dir As String, name As String) As Assembly
            Dim file = Path.Combine(dir, New AssemblyName(name).Name & ".dll")
            Return If(IO.File.Exists(file), Assembly.LoadFrom(file), Nothing)
        End Function

        Private Function ParseArgs(args As String()) As Dictionary(Of String, String)
            Dim opts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim i = 0
            While i < args.Length
                Dim name = args(i).TrimStart("-"c)
                If {"store", "addin", "profile"}.Contains(name, StringComparer.OrdinalIgnoreCase) AndAlso i + 1 < args.Length Then
                    opts(name) = args(i + 1)
                    i += 1
                Else
                    opts(name) = ""
                End If
                i += 1
            End While
            Return opts
        End Function

        Private Function FindAddin(opts As Dictionary(Of String, String)) As String
            If opts.ContainsKey("addin") Then Return If(File.Exists(opts("addin")), Path.GetFullPath(opts("addin")), Nothing)
            Dim here = AppDomain.CurrentDomain.BaseDirectory
            Dim candidates As New List(Of String) From {Path.Combine(here, "PrivoRio.dll")}
            Using key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(ADXAddinModule.RegistryKey & "\" & AddinProgId)
                If key IsNot Nothing Then candidates.Add(CStr(key.GetValue("Path", "")))
            End Using
            Dim dir = New DirectoryInfo(here)
            While dir IsNot Nothing
                candidates.Add(Path.Combine(dir.FullName, "src", "bin", "Debug", "net48", "PrivoRio.dll"))
                candidates.Add(Path.Combine(dir.FullName, "src", "bin", "Release", "net48", "PrivoRio.dll"))
                dir = dir.Parent
            End While
            Return candidates.FirstOrDefault(Function(c) c <> "" AndAlso File.Exists(c))
        End Function

        ''' <summary>Calls the add-in's COM (un)register function, as regasm would.</summary>
        Private Function Register(opts As Dictionary(Of String, String)) As Integer
            Dim addin = FindAddin(opts)
            If addin Is Nothing Then
                Log("no add-in to register")
                Return 1
            End If
            Dim t = ADXAddinModule.FindProgIdType(Assembly.LoadFrom(addin), AddinProgId)
            Dim attr = If(opts.ContainsKey("register"), GetType(Runtime.InteropServices.ComRegisterFunctionAttribute), GetType(Runtime.InteropServices.ComUnregisterFunctionAttribute))
            Dim m = t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).FirstOrDefault(Function(x) x.IsDefined(attr, False))
            If m Is Nothing Then
                Log(t.FullName & " has no " & attr.Name)
                Return 1
            End If
            m.Invoke(Nothing, New Object() {t})
            Log(If(opts.ContainsKey("register"), "registered ", "unregistered ") & addin)
            Return 0
        End Function

        Private Function RunHost(opts As Dictionary(Of String, String), addinPath As String) As Integer
            Application.EnableVisualStyles()
            ' As Outlook does, an error thrown in a window's event handler (an add-in form's button) is
            ' shown, and the host goes on.
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
            AddHandler Application.ThreadException, Sub(s, e)
                                                        Log("unhandled error: " & e.Exception.ToString())
                                                        MessageBox.Show(e.Exception.Message, "Outlook (host)", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                    End Sub
            Trace.Listeners.Add(New TextWriterTraceListener(Console.Error))
            Trace.AutoFlush = True
            Dim store = If(opts.ContainsKey("store"), opts("store"), Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "OutlookHost", "Store"))
            Directory.CreateDirectory(store)
            Log("store: " & Path.GetFullPath(store))
            Dim app As New Olk.Application(Path.GetFullPath(store))
            Dim addin As ADXAddinModule = Nothing
            If addinPath IsNot Nothing Then addin = LoadAddin(addinPath)
            Dim profile = If(opts.ContainsKey("profile"), opts("profile"), "Outlook")
            Dim explorer As New ExplorerWindow(app, addin, profile)
            Application.Run(explorer)
            Return 0
        End Function

        Private Function LoadAddin(addinPath As String) As ADXAddinModule
            Try
                Dim asm = Assembly.Load(AssemblyName.GetAssemblyName(addinPath))
                Dim t = ADXAddinModule.FindProgIdType(asm, AddinProgId)
                If t Is Nothing Then
                    Log(addinPath & " has no class " & AddinProgId & ": the explorer starts without an add-in")
                    Return Nothing
                End If
                Dim addin = DirectCast(Activator.CreateInstance(t), ADXAddinModule)
                Log("loaded " & t.FullName & " from " & addinPath)
                Return addin
            Catch ex As Exception
                Log("the add-in did not load, the explorer starts without it: " & ex.ToString())
                Return Nothing
            End Try
        End Function

    End Module

    ''' <summary>Runs the host in the add-in's domain by a call, not as that domain's program, so the
    ''' domain has no entry assembly, as an add-in has under Outlook (My.Application.Info answers
    ''' for PrivoRio.dll).</summary>
    Public Class AddinDomain
        Inherits MarshalByRefObject

        Public Function Run(args As String()) As Integer
            Return Main(args)
        End Function

    End Class

End Namespace
