''' <summary>
''' One check result. LogManager sets ID to the record's position in its list.
''' </summary>
Public Class LogRecord

#Region "Members"
    ''' <summary>
    ''' Protected rather than Private, so a derived class can read and write these fields directly
    ''' without going through the properties.
    ''' </summary>
    Protected _ID As Long
    Protected _PackageName As String
    Protected _FolderName As String
    Protected _FileName As String
    Protected _CheckItem As String
    Protected _MessageType As MessageTypes
    Protected _Message As String
    ''' <summary>
    ''' Time holds whatever value the caller passes, because nothing in this class reads the clock.
    ''' </summary>
    Protected _Time As DateTime
#End Region


#Region "Constructor"
    ''' <summary>
    ''' Stores every argument as given, without checks, so Nothing strings, an empty message or any
    ''' ID value are kept unchanged.
    ''' </summary>
    Public Sub New(ByVal ID As Long, ByVal PackageName As String, ByVal FolderName As String, ByVal FileName As String, ByVal CheckItem As String, ByVal MessageType As MessageTypes, ByVal Message As String, ByVal Time As DateTime)
        _ID = ID
        _PackageName = PackageName
        _FolderName = FolderName
        _FileName = FileName
        _CheckItem = CheckItem
        _MessageType = MessageType
        _Message = Message
        _Time = Time
    End Sub
#End Region

#Region "Types"
    ''' <summary>
    ''' Values follow declaration order (Information 0, Caution 1, Warning 2), so reordering changes
    ''' stored and compared values.
    ''' </summary>
    Public Enum MessageTypes
        Information
        Caution
        Warning
    End Enum
#End Region

#Region "Properties"
    ''' <summary>
    ''' Each property is read-write with no validation, so any of a record's values, including its
    ''' ID, can be replaced after the record is built.
    ''' </summary>
    Public Property ID() As Long
        Get
            Return _ID
        End Get
        Set(ByVal Value As Long)
            _ID = Value
        End Set
    End Property

    Public Property PackageName() As String
        Get
            Return _PackageName
        End Get
        Set(ByVal Value As String)
            _PackageName = Value
        End Set
    End Property

    Public Property FolderName() As String
        Get
            Return _FolderName
        End Get
        Set(ByVal Value As String)
            _FolderName = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property

    Public Property CheckItem() As String
        Get
            Return _CheckItem
        End Get
        Set(ByVal Value As String)
            _CheckItem = Value
        End Set
    End Property

    Public Property MessageType() As MessageTypes
        Get
            Return _MessageType
        End Get
        Set(ByVal Value As MessageTypes)
            _MessageType = Value
        End Set
    End Property

    Public Property Message() As String
        Get
            Return _Message
        End Get
        Set(ByVal Value As String)
            _Message = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting any other property leaves this value unchanged, so it keeps the time given at
    ''' construction or by its own setter.
    ''' </summary>
    Public Property Time() As DateTime
        Get
            Return _Time
        End Get
        Set(ByVal Value As DateTime)
            _Time = Value
        End Set
    End Property
#End Region

End Class
