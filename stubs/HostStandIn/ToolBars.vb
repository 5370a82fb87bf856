' Stand-in for the host: toolbars and their buttons.
Imports System.IO

Namespace Esprit

    Public Class ToolBars
        Implements IEnumerable(Of ToolBar)
        Private ReadOnly bars As New List(Of ToolBar)

        ''' <summary>
        ''' A number is one of the host's built-in toolbars, which exists from the first time it is
        ''' asked for; a name finds a toolbar by its name.
        ''' </summary>
        Public Function Item(ByVal Index As Object) As ToolBar
            If TypeOf Index Is String Then
                Dim found As ToolBar = bars.Find(Function(b) String.Equals(b.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then Throw New ArgumentException("No toolbar " & CStr(Index))
                Return found
            End If
            Dim number As Integer = CInt(Index)
            Dim bar As ToolBar = bars.Find(Function(b) b.Number = number)
            If bar Is Nothing Then
                bar = New ToolBar With {.Number = number, .Name = "ToolBar " & number}
                bars.Add(bar)
            End If
            Return bar
        End Function

        Public Function Add(ByVal Name As String) As ToolBar
            Dim bar As New ToolBar With {.Name = Name}
            bars.Add(bar)
            Return bar
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ToolBar) Implements IEnumerable(Of ToolBar).GetEnumerator
            Return bars.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class ToolBar
        Public Property Number As Integer
        Public Property Name As String
        Public Property Visible As Boolean = True
        Public Property DockPosition As EspritConstants.espToolBarPosition
        Public ReadOnly Property Controls As New List(Of ToolBarControl)

        Public ReadOnly Property Count As Integer
            Get
                Return Controls.Count
            End Get
        End Property

        Public Sub Dock(ByVal Position As EspritConstants.espToolBarPosition)
            DockPosition = Position
        End Sub

        Public Sub Remove(ByVal Index As Integer)
            Controls.RemoveAt(Index - 1)
        End Sub

        Public Function Add(ByVal Type As EspritConstants.espToolBarControl, ByVal Caption As String, ByVal Command As Integer, Optional ByVal Position As Integer = -1) As ToolBarControl
            Dim control As New ToolBarControl With {.Type = Type, .Caption = Caption, .Command = Command}
            Insert(control, Position)
            Return control
        End Function

        Public Sub AddSeparator(Optional ByVal Position As Integer = -1)
            Insert(New ToolBarControl With {.Type = EspritConstants.espToolBarControl.espToolBarSeparator}, Position)
        End Sub

        Private Sub Insert(ByVal control As ToolBarControl, ByVal position As Integer)
            If position < 0 OrElse position > Controls.Count Then
                Controls.Add(control)
            Else
                Controls.Insert(position, control)
            End If
        End Sub
    End Class

    Public Class ToolBarControl
        Public Property Type As EspritConstants.espToolBarControl
        Public Property Caption As String
        Public Property Command As Integer
        Public Property Enabled As Boolean = True
        Public Property HelpString As String
        Public Property ScreenTip As String
        Public Property SmallBitmap As String
        Public Property LargeBitmap As String

        ''' <summary>Loads both images as the host does; a file that is missing or no image throws.</summary>
        Public Sub SetBitmap(ByVal Small As String, ByVal Large As String)
            ' Each image is loaded and disposed at once, so only the check that the file reads as
            ' an image remains. This stub keeps just the two paths and shows no picture.
            For Each file As String In {Small, Large}
                Using image As Image = Image.FromFile(file)
                End Using
            Next
            SmallBitmap = Small
            LargeBitmap = Large
        End Sub
    End Class

End Namespace
