' Keeps a description, an untyped item list, an item type code, a parent reference, a selected
' index and a type code for a property-grid-style item browser. Everything is exposed read-only
' through IBrowsableItems except SelectedItemIndex, which callers can set. Derived classes fill
' the protected fields directly, and the typed subclasses store their lists in _ItemList. Parent
' and SelectedItemIndex carry Browsable(False), so a property grid does not show them.
Imports System.ComponentModel

Public MustInherit Class BrowsableItems
    Implements IBrowsableItems

    Protected _Description As String
    Protected _ItemDescription As String
    ''' <summary>
    ''' Typed subclasses store their List(Of T) here and cast it back on read, so it must hold a
    ''' list of the subclass's element type or Nothing.
    ''' </summary>
    Protected _ItemList As IList
    Protected _ItemType As Int32
    Protected _Parent As Object
    ''' <summary>
    ''' Private, unlike the other fields, so subclasses can change the selection only through
    ''' SelectedItemIndex.
    ''' </summary>
    Private _SelectedItemIndex As Int32
    Protected _Type As Int32

    Protected Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property Description As String Implements IBrowsableItems.Description
        Get
            Return _Description
        End Get
    End Property

    Public ReadOnly Property ItemDescription As String Implements IBrowsableItems.ItemDescription
        Get
            Return _ItemDescription
        End Get
    End Property

    Public ReadOnly Property Items As IList Implements IBrowsableItems.Items
        Get
            Return _ItemList
        End Get
    End Property

    Public ReadOnly Property ItemType As Int32 Implements IBrowsableItems.ItemType
        Get
            Return _ItemType
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Parent As Object Implements IBrowsableItems.Parent
        Get
            Return _Parent
        End Get
    End Property

    <Browsable(False)> _
    Public Property SelectedItemIndex As Int32 Implements IBrowsableItems.SelectedItemIndex
        Get
            Return _SelectedItemIndex
        End Get
        Set(value As Int32)
            ' Nothing checks the value against the item count, so any Int32, including -1, is
            ' stored as given.
            _SelectedItemIndex = value
        End Set
    End Property

    Public ReadOnly Property Type As Int32 Implements IBrowsableItems.Type
        Get
            Return _Type
        End Get
    End Property
End Class
