Imports System.ComponentModel

''' <summary>One side of the tombstone, as OptionsDialog shows it in a PropertyGrid.</summary>
Public Class SidePropertyGrid

    Public Sub New(ByVal sideNumber As Integer)
        Side = sideNumber
    End Sub

    <Category("Tombstone"), Description("The number of the side.")>
    Public ReadOnly Property Side As Integer

End Class
