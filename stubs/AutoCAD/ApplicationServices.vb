' Stand-in for the host's Autodesk.AutoCAD.ApplicationServices: one open document on an in-memory
' database, the host's system variables and main window. SendStringToExecute queues the string in
' Document.Sent, where the host stand-in (stubs/Host) takes it and runs it.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices.Core
    Public Class Application
        Private Shared ReadOnly variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"INSUNITS", 6}}
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
        ''' <summary>The host window; the host stand-in sets it.</summary>
        Public Shared Property MainWindow As Form

        Public Shared Function GetSystemVariable(name As String) As Object
            Return variables(name)
        End Function

        Public Shared Sub SetSystemVariable(name As String, value As Object)
            variables(name) = value
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public Class Application
        Public Shared Sub ShowModelessDialog(form As Form)
            form.Show(Core.Application.MainWindow)
        End Sub
    End Class

    Public Class DocumentCollection
        Public ReadOnly Property MdiActiveDocument As New Document
    End Class

    Public Class DocumentLock
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Document
        Public ReadOnly Property Database As New Database(True, False)
        Public ReadOnly Property Editor As Editor
        ''' <summary>What SendStringToExecute sent, for the host to run.</summary>
        Public ReadOnly Sent As New Queue(Of String)

        Public Sub New()
            Editor = New Editor(Database)
            HostApplicationServices.WorkingDatabase = Database
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property

        Public Function LockDocument() As DocumentLock
            Return New DocumentLock
        End Function

        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            Sent.Enqueue(command)
        End Sub
    End Class
End Namespace
