''' <summary>One button of a ToolBarManager's toolbar: the host command it runs and its texts and bitmaps.</summary>
Public Interface ICommand
    ReadOnly Property Name As String
    ReadOnly Property CommandID As Integer
    ReadOnly Property ScreenTip As String
    ReadOnly Property HelpString As String
    ReadOnly Property SmallBitmapFileName As String
    ReadOnly Property LargeBitmapFileName As String
End Interface
