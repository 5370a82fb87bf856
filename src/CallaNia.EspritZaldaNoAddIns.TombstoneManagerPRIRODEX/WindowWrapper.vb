' Wraps a raw window handle so it can be passed wherever Windows Forms expects an IWin32Window.
Imports System.Windows.Forms

Friend Class WindowWrapper
    Implements IWin32Window
    Public Sub New(ByVal handle As IntPtr)
        _Handle = handle
    End Sub

    Public ReadOnly Property Handle() As IntPtr Implements IWin32Window.Handle
        Get
            Return _Handle
        End Get
    End Property

    ''' <summary>
    ''' Set only by the constructor, and never released by this class.
    ''' </summary>
    Private _Handle As IntPtr
End Class
