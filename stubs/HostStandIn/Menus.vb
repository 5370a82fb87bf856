' Stand-in for the host: its menu bar. The host's View menu (the third) holds the Toolbars
' submenu, whose last entry opens the toolbar customization (command 6512).
Namespace EspritMenus

    Public Class Menus
        Private ReadOnly bar As New List(Of Menu)

        Public Sub New()
            For Each caption As String In {"File", "Edit", "View"}
                bar.Add(New Menu With {.Caption = caption})
            Next
            Dim toolbars As New Menu With {.Caption = "Toolbars"}
            toolbars.Add(EspritConstants.espMenuItemType.espMenuCommand, "Customize...", 6512, 0)
            bar(2).Add(EspritConstants.espMenuItemType.espMenuSubMenu, "Toolbars", Type.Missing, 0).SubMenu = toolbars
        End Sub

        Public Function Item(ByVal Index As Integer) As Menu
            Return bar(Index - 1)
        End Function
    End Class

    Public Class Menu
        Public Property Caption As String
        Public ReadOnly Property Items As New List(Of MenuItem)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Integer) As MenuItem
            Return Items(Index - 1)
        End Function

        ''' <summary>Inserts before the item at the 0-based position; a missing caption or command stays empty.</summary>
        Public Function Add(ByVal Type As EspritConstants.espMenuItemType, ByVal Caption As Object, ByVal Command As Object, ByVal Position As Integer) As MenuItem
            Dim menuItem As New MenuItem With {.Type = Type,
                .Caption = If(TypeOf Caption Is String, CStr(Caption), Nothing),
                .Command = If(TypeOf Command Is Integer, CInt(Command), 0)}
            Items.Insert(Math.Max(0, Math.Min(Position, Items.Count)), menuItem)
            Return menuItem
        End Function

        ''' <summary>Removes by caption or by 1-based number; a missing caption throws.</summary>
        Public Sub Remove(ByVal Index As Object)
            If TypeOf Index Is String Then
                Dim found As MenuItem = Items.Find(Function(i) i.Caption = CStr(Index))
                If found Is Nothing Then Throw New ArgumentException("No menu item " & CStr(Index))
                Items.Remove(found)
            Else
                Items.RemoveAt(CInt(Index) - 1)
            End If
        End Sub
    End Class

    Public Class MenuItem
        Public Property Type As EspritConstants.espMenuItemType
        Public Property Caption As String
        Public Property Command As Integer
        Public Property SubMenu As Menu
        Public Property Check As Boolean
    End Class

End Namespace
