''' <summary>
''' Holds one assembly-wide DisplayOptions instance, created with default settings, which the
''' wrappers here use to round their displayed values.
''' </summary>
<HideModuleName()> _
Friend Module DefaultDisplayOptionsProvider
    Private _DefaultDisplayOptions As New DisplayOptions

    Public ReadOnly Property DefaultDisplayOptions As DisplayOptions
        Get
            Return _DefaultDisplayOptions
        End Get
    End Property
End Module
