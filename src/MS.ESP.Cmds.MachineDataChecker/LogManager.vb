''' <summary>
''' Collects check results in memory and notifies listeners of each one: Add builds a LogRecord,
''' appends it to the list that LogRecords returns, then raises NewMessageAdded with that same
''' record.
''' </summary>
Public Class LogManager

#Region "Event"
    Public Event NewMessageAdded(ByRef LogRecord As LogRecord)
#End Region


#Region "Members"
    Protected _LogRecords As List(Of LogRecord)
#End Region


#Region "Constructor"
    Public Sub New()
        _LogRecords = New List(Of LogRecord)
    End Sub
#End Region


#Region "Properties"
    Public ReadOnly Property LogRecords() As List(Of LogRecord)
        Get
            Return _LogRecords
        End Get
    End Property
#End Region


#Region "Methods"
    Public Sub Add(ByVal PackageName As String, ByVal FolderName As String, ByVal FileName As String, ByVal CheckItem As String, ByVal MessageType As LogRecord.MessageTypes, ByVal Message As String, ByVal Time As DateTime)
        Dim LogRecord As LogRecord
        ' Any failure is swallowed, including one thrown by an event handler; a record that was
        ' already appended stays in the list.
        Try
            ' The first argument is the count before the append, which equals the new record's
            ' index in the list: the first record gets 0, the third gets 2.
            LogRecord = New LogRecord(_LogRecords.Count, PackageName, FolderName, FileName, CheckItem, MessageType, Message, Time)
            _LogRecords.Add(LogRecord)
            RaiseEvent NewMessageAdded(LogRecord)
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
