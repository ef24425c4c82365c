' Records which database objects are appended or erased while one command sent through
' SendStringToExecute runs, and signals when that command finishes. SendStringToExecute stores the
' upper-cased command, subscribes to the document's command events and the database's append and
' erase events, and then queues the text. When an ended, cancelled or failed event names a
' matching command, that handler drops both sets of subscriptions and raises CommandEnded with
' flags for the outcome. The two ID collections keep growing across runs, since nothing here
' clears them, and callers read them through the two properties.
Imports autodesk.AutoCAD.DatabaseServices
Imports autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop

Namespace CAD.AutoCAD
Public Class BoringBaseMapDbWatcher
    Implements IDisposable


    ''' <summary>
    ''' Document whose database and command events are watched, fixed at construction.
    ''' </summary>
    Private _acDocument As Document
    ''' <summary>
    ''' Filled by ObjectAppended in event order; the property hands out this same instance, so
    ''' callers also see IDs added later.
    ''' </summary>
    Private _acAddedOIds As New ObjectIdCollection()
    Private _acRemovedOIds As New ObjectIdCollection()

    ''' <summary>
    ''' Upper-cased copy of the last command sent; the three outcome handlers compare event names
    ''' against it.
    ''' </summary>
    Private _sCommand As String

    ''' <summary>
    ''' Raised at most once per matching outcome, because the handler that raises it has just
    ''' removed the document subscriptions.
    ''' </summary>
    Public Event CommandEnded(ByVal sender As Object, ByVal e As TelnenixCommandEventArgs)


    Public Sub New(ByVal doc As Document)

        _acDocument = doc
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Finalize()
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Start and Stop_ only touch the database subscriptions; document command subscriptions are
    ''' added in SendStringToExecute and removed by whichever outcome handler matches.
    ''' </summary>
    Public Sub Start()
        AddDatabaseHandler(_acDocument.Database)
    End Sub

    Public Sub Stop_()
        RemoveDatabaseHandler(_acDocument.Database)
    End Sub

    Public ReadOnly Property AddedObjetIds() As ObjectIdCollection
        Get
            Return _acAddedOIds
        End Get
    End Property

    Public ReadOnly Property RemovedObjectIds() As ObjectIdCollection
        Get
            Return _acRemovedOIds
        End Get
    End Property


    Private Sub AddDatabaseHandler(ByVal acDatabase As Database)
        AddHandler acDatabase.ObjectAppended, AddressOf ObjectAppended
        AddHandler acDatabase.ObjectErased, AddressOf ObjectErased
    End Sub

    Private Sub RemoveDatabaseHandler(ByVal acDatabase As Database)
        RemoveHandler acDatabase.ObjectAppended, AddressOf ObjectAppended
        RemoveHandler acDatabase.ObjectErased, AddressOf ObjectErased
    End Sub

    Private Sub AddDocumentHandler(ByVal acDocument As Document)
        AddHandler acDocument.CommandCancelled, AddressOf SendCommandCancelled
        AddHandler acDocument.CommandEnded, AddressOf SendCommandEnded
        AddHandler acDocument.CommandFailed, AddressOf SendCommandFailed
        AddHandler acDocument.CommandWillStart, AddressOf SendCommandWillStart
    End Sub

    Private Sub RemoveDocumentHandler(ByVal acDocument As Document)
        RemoveHandler acDocument.CommandCancelled, AddressOf SendCommandCancelled
        RemoveHandler acDocument.CommandEnded, AddressOf SendCommandEnded
        RemoveHandler acDocument.CommandFailed, AddressOf SendCommandFailed
        RemoveHandler acDocument.CommandWillStart, AddressOf SendCommandWillStart
    End Sub


    Private Sub ObjectAppended(ByVal sender As Object, ByVal e As ObjectEventArgs)
        _acAddedOIds.Add(e.DBObject.ObjectId)
    End Sub

    Private Sub ObjectErased(ByVal sender As Object, ByVal e As ObjectErasedEventArgs)
        _acRemovedOIds.Add(e.DBObject.ObjectId)
    End Sub

    Private Sub ObjectReappended(ByVal sender As Object, ByVal e As ObjectEventArgs)
        _acAddedOIds.Add(e.DBObject.ObjectId)
    End Sub

    Private Sub ObjectUnappended(ByVal sender As Object, ByVal e As ObjectEventArgs)
        _acRemovedOIds.Add(e.DBObject.ObjectId)
    End Sub

    ''' <summary>
    ''' Events for commands that do not match leave every subscription in place; a match unhooks
    ''' both sets and reports Cancel as True.
    ''' </summary>
    Private Sub SendCommandCancelled(ByVal sender As Object, ByVal e As CommandEventArgs)
        If e.GlobalCommandName.Contains(Trim(_sCommand.Replace("_", ""))) Then
            RemoveDocumentHandler(_acDocument)
            Stop_()
            RaiseEvent CommandEnded(Me, New TelnenixCommandEventArgs(False, True, e.GlobalCommandName))
        End If
    End Sub

    Private Sub SendCommandEnded(ByVal sender As Object, ByVal e As CommandEventArgs)
        ' The end, cancel and fail tests check for a substring with underscores removed. For
        ' example, "_LINE" is stored as "_LINE", and a global name containing "LINE" matches.
        If e.GlobalCommandName.Contains(Trim(_sCommand.Replace("_", ""))) Then
            RemoveDocumentHandler(_acDocument)
            Stop_()
            RaiseEvent CommandEnded(Me, New TelnenixCommandEventArgs(False, False, e.GlobalCommandName))
        End If
    End Sub

    ''' <summary>
    ''' Same match and unhook steps as the other two outcome handlers, reporting Fail as True.
    ''' </summary>
    Private Sub SendCommandFailed(ByVal sender As Object, ByVal e As CommandEventArgs)
        If e.GlobalCommandName.Contains(Trim(_sCommand.Replace("_", ""))) Then
            RemoveDocumentHandler(_acDocument)
            Stop_()
            RaiseEvent CommandEnded(Me, New TelnenixCommandEventArgs(True, False, e.GlobalCommandName))
        End If
    End Sub

    Private Sub SendCommandWillStart(ByVal sender As Object, ByVal e As CommandEventArgs)
    End Sub

    ''' <summary>
    ''' _sCommand is set before hooking so a handler never compares against an older value, and the
    ''' hooks are in place before the text is queued so no event is missed; each call adds one more
    ''' subscription per event.
    ''' </summary>
    Public Sub SendStringToExecute(ByVal command As String, ByVal activate As Boolean, ByVal wrapUpInactiveDoc As Boolean, ByVal echoCommand As Boolean)

        _sCommand = command.ToUpper()

        AddDocumentHandler(_acDocument)
        Start()

        ' The trailing carriage return acts as Enter on the command line, so the command runs
        ' instead of waiting for input.
        _acDocument.SendStringToExecute( _
            command & vbCr, activate, wrapUpInactiveDoc, echoCommand)
    End Sub

End Class

''' <summary>
''' Outcome of a watched command: Fail comes from a failed event, Cancel from a cancelled one, and
''' both are False for a normal end; Command holds the global name from the event, not the stored
''' string.
''' </summary>
Public Class TelnenixCommandEventArgs
    Inherits EventArgs

    Private _bFail As Boolean
    Private _bCancel As Boolean
    Private _sCommand As String

    Public Sub New(ByVal fail As Boolean, ByVal cancel As Boolean, ByVal command As String)
        _bFail = fail
        _bCancel = cancel
        _sCommand = command
    End Sub

    Public ReadOnly Property Fail() As Boolean
        Get
            Return _bFail
        End Get
    End Property

    Public ReadOnly Property Cancel() As Boolean
        Get
            Return _bCancel
        End Get
    End Property

    Public ReadOnly Property Command() As String
        Get
            Return _sCommand
        End Get
    End Property
End Class
End Namespace
