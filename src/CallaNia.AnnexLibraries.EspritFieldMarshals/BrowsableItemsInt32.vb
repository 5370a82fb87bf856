''' <summary>
''' Int32 view of BrowsableItems: _Items stores a List(Of Int32) in the base _ItemList and casts it
''' back, and the shadowing Items property returns that typed list.
''' </summary>
Public Class BrowsableItemsInt32
    Inherits BrowsableItems
    Implements IBrowsableItemsInt32

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Property _Items As List(Of Int32)
        Get
            Return CType(MyBase.Items, List(Of Int32))
        End Get
        Set(value As List(Of Int32))
            _ItemList = value
        End Set
    End Property

    Public Shadows ReadOnly Property Items As List(Of Int32) Implements IBrowsableItemsInt32.Items
        Get
            Return _Items
        End Get
    End Property
End Class
