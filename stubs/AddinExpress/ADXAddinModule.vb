' Stands in for the add-in framework's module class (AddinExpress.MSO.ADXAddinModule) and the small
' types that go with it: the event argument classes, ADXOfficeHostApp, and the add-in registration.
'
' Host-facing members (for OutlookHost, the program that plays Outlook):
'   ConnectToHost(app, profileName)  gives the module its host application, creates the window that
'       SendMessage posts to (call it on the UI thread), raises AddinInitialize, hooks every
'       ADXOutlookAppEvents in GetContainer() to the application and initializes every ADXOlFormsManager.
'   RaiseStartupComplete() / RaiseBeginShutdown()   AddinStartupComplete / AddinBeginShutdown.
'   DisconnectFromHost()   unhooks the events, calls UninstallControls and disposes the module.
'   RaiseKeyDown(keyValue) As Boolean   OnKeyDown for a key pressed in the explorer; True = handled.
'   FindProgIdType(assembly, progId)   the class carrying ProgId(progId), or of that full name.
' The framework raises its events on the UI thread (an Outlook event raised on another thread waits
' for it there); an exception thrown by an add-in handler is caught and raised as OnError.
Imports Microsoft.Win32
Imports Olk = Microsoft.Office.Interop.Outlook

Namespace AddinExpress.MSO

    Public Enum ADXOfficeHostApp
        ohaOutlook = 1
    End Enum

    Public Class ADXErrorEventArgs
        Inherits EventArgs
        Public ReadOnly Property ADXError As Exception
        Public Sub New(err As Exception)
            ADXError = err
        End Sub
    End Class

    Public Class ADXKeyDownEventArgs
        Inherits EventArgs
        Public ReadOnly Property KeyValue As Integer
        Public Property Handled As Boolean
        Public Sub New(keyValue As Integer)
            Me.KeyValue = keyValue
        End Sub
    End Class

    Public Class ADXSendMessageEventArgs
        Inherits EventArgs
        Public ReadOnly Property Message As Integer
        Public ReadOnly Property WParam As IntPtr
        Public ReadOnly Property LParam As IntPtr
        Public Sub New(message As Integer, wParam As IntPtr, lParam As IntPtr)
            Me.Message = message
            Me.WParam = wParam
            Me.LParam = lParam
        End Sub
    End Class

    Public Class ADXCancelEventArgs
        Inherits EventArgs
        Public Property Cancel As Boolean
    End Class

    Public Class ADXAddinModule
        Inherits Component

        ''' <summary>Where ADXRegister records the add-in for OutlookHost to find it.</summary>
        Public Const RegistryKey As String = "Software\OutlookHost\Addins"

        Private Shared s_Current As ADXAddinModule
        Private ReadOnly m_DefaultContainer As New Container
        Private ReadOnly m_TaskPanes As New List(Of ADXTaskPane)
        Private m_Window As Control
        Private m_HostApp As Object
        Private m_ProfileName As String = ""

        Public Event AddinInitialize As EventHandler
        Public Event AddinStartupComplete As EventHandler
        Public Event AddinBeginShutdown As EventHandler
        Public Event OnError(e As ADXErrorEventArgs)
        Public Event OnKeyDown(sender As Object, e As ADXKeyDownEventArgs)
        Public Event OnRegister(sender As Object, e As EventArgs)
        Public Event OnSendMessage(sender As Object, e As ADXSendMessageEventArgs)

        Public Sub New()
            s_Current = Me
        End Sub

        Public Shared ReadOnly Property CurrentInstance As ADXAddinModule
            Get
                Return s_Current
            End Get
        End Property

        Public Property AddinName As String = ""
        Public Property RegisterForAllUsers As Boolean
        Public Property SupportedApps As ADXOfficeHostApp = ADXOfficeHostApp.ohaOutlook

        Public ReadOnly Property TaskPanes As List(Of ADXTaskPane)
            Get
                Return m_TaskPanes
            End Get
        End Property

        Public ReadOnly Property HostApplication As Object
            Get
                Return m_HostApp
            End Get
        End Property

        Public ReadOnly Property HostVersion As String
            Get
                Dim app = TryCast(m_HostApp, Olk._Application)
                Return If(app Is Nothing, "", app.Version)
            End Get
        End Property

        Public ReadOnly Property OutlookProfileName As String
            Get
                Return m_ProfileName
            End Get
        End Property

        ''' <summary>The add-in is loaded from a folder, never installed over the network here.</summary>
        Public ReadOnly Property IsNetworkDeployed As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Updates come only to a network-deployed add-in, so there is nothing to check.</summary>
        Public Sub CheckForUpdates()
            Trace.WriteLine("ADXAddinModule.CheckForUpdates: the add-in is not network deployed; no update to check.")
        End Sub

        Public Overridable Function GetContainer() As IContainer
            Return m_DefaultContainer
        End Function

        ''' <summary>Removes what the add-in put into the host's windows: the task pane controls.</summary>
        Public Overridable Sub UninstallControls()
            For Each pane In m_TaskPanes
                pane.RemoveControl()
            Next
        End Sub

        ''' <summary>Posts the message to the UI thread; OnSendMessage is raised there later.</summary>
        Public Sub SendMessage(Msg As Integer, wParam As IntPtr, lParam As IntPtr)
            Dim window = m_Window
            If window Is Nothing OrElse window.IsDisposed Then
                Trace.WriteLine("ADXAddinModule.SendMessage: not connected to a host; message " & Msg & " dropped.")
                Return
            End If
            window.BeginInvoke(New Action(Sub() CallSafely(Sub() RaiseEvent OnSendMessage(Me, New ADXSendMessageEventArgs(Msg, wParam, lParam)))))
        End Sub

        Public Shared Sub ADXRegister(t As Type)
            Dim progId = ProgIdOf(t)
            Dim name = progId
            Dim previous = s_Current
            Try
                Using m = TryCast(Activator.CreateInstance(t), ADXAddinModule)
                    If m IsNot Nothing Then
                        m.CallSafely(Sub() m.RaiseOnRegister())
                        If m.AddinName <> "" Then name = m.AddinName
                    End If
                End Using
            Catch ex As Exception
                Trace.WriteLine("ADXAddinModule.ADXRegister: " & ex.Message)
            Finally
                s_Current = previous
            End Try
            Using key = Registry.CurrentUser.CreateSubKey(RegistryKey & "\" & progId)
                key.SetValue("Path", t.Assembly.Location)
                key.SetValue("FriendlyName", name)
            End Using
        End Sub

        Public Shared Sub ADXUnregister(t As Type)
            Registry.CurrentUser.DeleteSubKeyTree(RegistryKey & "\" & ProgIdOf(t), False)
        End Sub

        Private Sub RaiseOnRegister()
            RaiseEvent OnRegister(Me, EventArgs.Empty)
        End Sub

        Private Shared Function ProgIdOf(t As Type) As String
            Dim attr = CType(Attribute.GetCustomAttribute(t, GetType(Runtime.InteropServices.ProgIdAttribute)), Runtime.InteropServices.ProgIdAttribute)
            Return If(attr Is Nothing, t.FullName, attr.Value)
        End Function

        Public Shared Function FindProgIdType(asm As Reflection.Assembly, progId As String) As Type
            Dim types As Type()
            Try
                types = asm.GetTypes()
            Catch ex As Reflection.ReflectionTypeLoadException
                types = ex.Types.Where(Function(x) x IsNot Nothing).ToArray()
            End Try
            Return If(types.FirstOrDefault(Function(x) String.Equals(ProgIdOf(x), progId, StringComparison.OrdinalIgnoreCase)),
                      types.FirstOrDefault(Function(x) String.Equals(x.FullName, progId, StringComparison.OrdinalIgnoreCase)))
        End Function

        Public Sub ConnectToHost(app As Object, profileName As String)
            m_HostApp = app
            m_ProfileName = profileName
            m_Window = New Control()
            m_Window.CreateControl()
            Dim unused = m_Window.Handle
            CallSafely(Sub() RaiseEvent AddinInitialize(Me, EventArgs.Empty))
            For Each c In Components()
                If TypeOf c Is ADXOutlookAppEvents Then DirectCast(c, ADXOutlookAppEvents).Attach(Me, TryCast(app, Olk._Application))
                If TypeOf c Is AddinExpress.OL.ADXOlFormsManager Then DirectCast(c, AddinExpress.OL.ADXOlFormsManager).Initialize(Me)
            Next
        End Sub

        Public Sub RaiseStartupComplete()
            CallSafely(Sub() RaiseEvent AddinStartupComplete(Me, EventArgs.Empty))
        End Sub

        Public Sub RaiseBeginShutdown()
            CallSafely(Sub() RaiseEvent AddinBeginShutdown(Me, EventArgs.Empty))
        End Sub

        Public Function RaiseKeyDown(keyValue As Integer) As Boolean
            Dim e As New ADXKeyDownEventArgs(keyValue)
            CallSafely(Sub() RaiseEvent OnKeyDown(Me, e))
            Return e.Handled
        End Function

        Public Sub DisconnectFromHost()
            For Each c In Components()
                If TypeOf c Is ADXOutlookAppEvents Then DirectCast(c, ADXOutlookAppEvents).Detach()
            Next
            CallSafely(AddressOf UninstallControls)
            If m_Window IsNot Nothing Then m_Window.Dispose()
            m_Window = Nothing
            CallSafely(AddressOf Dispose)
            m_HostApp = Nothing
        End Sub

        Private Function Components() As List(Of IComponent)
            Dim c = GetContainer()
            Return If(c Is Nothing, New List(Of IComponent), c.Components.Cast(Of IComponent)().ToList())
        End Function

        ''' <summary>Runs an add-in handler on the UI thread (Outlook raises its events on its main
        ''' thread, whichever thread changed the item); what it throws goes to OnError.</summary>
        Friend Sub CallSafely(action As Action)
            Dim window = m_Window
            If window IsNot Nothing AndAlso Not window.IsDisposed AndAlso window.InvokeRequired Then
                window.Invoke(New Action(Sub() CallSafely(action)))
                Return
            End If
            Try
                action()
            Catch ex As Exception
                Try
                    RaiseEvent OnError(New ADXErrorEventArgs(ex))
                Catch ex2 As Exception
                    Trace.WriteLine("ADXAddinModule.OnError handler failed: " & ex2.Message)
                End Try
            End Try
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then m_DefaultContainer.Dispose()
            If s_Current Is Me Then s_Current = Nothing
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
