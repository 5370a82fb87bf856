''' <summary>One button of a ToolBarManager's toolbar: the host command it runs and its texts and bitmaps.</summary>
Public Interface ICommand
    ReadOnly Property Name As String
    ReadOnly Property CommandID As Integer
    ReadOnly Property ScreenTip As String
    ReadOnly Property HelpString As String
    ReadOnly Property SmallBithmapFileName As String
    ReadOnly Property LargeBithmapFileName As String
End Interface
