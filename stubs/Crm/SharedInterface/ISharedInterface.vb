' Stand-in for the desktop CRM's shared library SharedInterface: the interface the add-in's IPC
' server object (ImplementationClass) implements and the CRM program calls over .NET Remoting.
Namespace SharedInterface

    Public Interface ISharedInterface
        ''' <summary>Hands one command, a DataSet written as XML, to the add-in; returns its answer.</summary>
        Function HandleXML(ByVal XMLString As String) As String
    End Interface

End Namespace
