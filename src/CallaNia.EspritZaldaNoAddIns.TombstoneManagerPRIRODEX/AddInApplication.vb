Imports CallaNia.AnnexLibraries

Class AddInApplication
    Implements IDisposable

#Region "Data Members"
    ''' <summary>Add-In functionality for EspritCommands objects.</summary>
    Private m_EspritCommands As AddinCommands

    ''' <summary>Private reference to the application.</summary>
    Private m_App As Esprit.Application

    'Temporary Directory
    Private _TempDir As String

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The application reference and its temp directory are captured once here. TempDir keeps
    ''' returning this value even after Dispose clears m_App.
    ''' </summary>
    Friend Sub New(ByRef espApp As Esprit.Application)
        m_App = espApp
        _TempDir = espApp.TempDir
    End Sub

    ''' <summary>
    ''' Connect calls this only after storing this instance in AddInApp, so the commands object is
    ''' built once that shared reference is set.
    ''' </summary>
    Friend Sub Initialize()
        m_EspritCommands = New AddinCommands()
    End Sub
#End Region

#Region "Properties"
    Friend ReadOnly Property espApplication() As Esprit.Application
        Get
            Return m_App
        End Get
    End Property

    Friend ReadOnly Property TempDir() As String
        Get
            Return _TempDir
        End Get
    End Property
#End Region

#Region "IDisposable methods"

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Later calls do nothing, so the commands object is disposed only once before its
        ' reference is dropped.
        If Not Me.disposedValue Then
            If Me.m_EspritCommands IsNot Nothing Then
                Me.m_EspritCommands.Dispose()
                Me.m_EspritCommands = Nothing
            End If

            If Not Me.m_App Is Nothing Then
                Me.m_App = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
