''' <summary>
''' Pairs a form control with an order string in public fields.
''' </summary>
Public Structure CtrlAndOrder
    Public Ctrl As Windows.Forms.Control
    Public strOrder As String
End Structure
