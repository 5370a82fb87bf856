' Adds buttons and separators to an ESPRIT toolbar, giving each button images from the assembly's
' bitmap resources. Each button call writes those bitmaps into a folder under ESPRIT's temp
' directory, exposed by TempDir, and then points the button at its small and large files there.
' The shorter overloads forward to the eight-argument one, with -1 for appending and the button
' name as help string and screen tip.
Option Strict On
Option Explicit On
Option Infer Off

Imports CallaNia.AnnexLibraries.UtilityAnnex
Imports System.Reflection
Imports System.IO

Friend Class ToolBarHelper

  ''' <summary>
  ''' Used as the name of the subfolder under ESPRIT's temp directory.
  ''' </summary>
  Private ReadOnly AssemblyName As String = Assembly.GetExecutingAssembly.GetName.Name
  Private ReadOnly RootNamespace As String = "CallaNia.EspritAddIns.MillCutOff"

  Private app As ESPRIT.Application
  Private m_tempdir As String = Nothing

  Friend Sub New(ByVal espapp As ESPRIT.Application)
    Me.app = espapp
  End Sub

  ''' <summary>
  ''' Temp directory.
  ''' </summary>
  ''' <value>String</value>
  Friend ReadOnly Property TempDir() As String
    Get

      ' The path is built once and cached, but the folder's existence is checked on every read, so
      ' a deleted folder is recreated.
      If String.IsNullOrEmpty(m_tempdir) Then
        m_tempdir = Path.Combine(app.TempDir, AssemblyName)
      End If

      If Not Directory.Exists(m_tempdir) Then
        Try
          Directory.CreateDirectory(m_tempdir)
        Catch ex As Exception
          ' A creation failure becomes an exception whose message is the resource error text
          ' followed by the folder path.
          Throw New Exception(My.Resources.DirError + vbCrLf + vbCrLf + m_tempdir)
        End Try
      End If

      Return m_tempdir

    End Get
  End Property

  ''' <summary>
  ''' Add a new button into toolbar via ToolBarHelper.
  ''' </summary>
  ''' <param name="TB"></param>
  ''' <param name="Name"></param>
  ''' <param name="Cmd"></param>
  ''' <param name="SmallBitmapResource"></param>
  ''' <param name="LargeBitmapResource"></param>
  Friend Sub AddToolbarButton(ByRef TB As ESPRIT.ToolBar, ByVal Name As String, ByVal Cmd As Integer, ByVal SmallBitmapResource As String, ByVal LargeBitmapResource As String)
    AddToolbarButton(TB, Name, Cmd, SmallBitmapResource, LargeBitmapResource, -1, Name, Name)
  End Sub
  Friend Sub AddToolbarButton(ByRef TB As ESPRIT.ToolBar, ByVal Name As String, ByVal Cmd As Integer, ByVal SmallBitmapResource As String, ByVal LargeBitmapResource As String, ByVal Position As Integer)
    AddToolbarButton(TB, Name, Cmd, SmallBitmapResource, LargeBitmapResource, Position, Name, Name)
  End Sub
  Friend Sub AddToolbarButton(ByRef TB As ESPRIT.ToolBar, ByVal Name As String, ByVal Cmd As Integer, ByVal SmallBitmapResource As String, ByVal LargeBitmapResource As String, ByVal HelpString As String, ByVal ScreenTip As String)
    AddToolbarButton(TB, Name, Cmd, SmallBitmapResource, LargeBitmapResource, -1, HelpString, ScreenTip)
  End Sub
  Friend Sub AddToolbarButton(ByRef TB As ESPRIT.ToolBar, ByVal Name As String, ByVal Cmd As Integer, ByVal SmallBitmapResource As String, ByVal LargeBitmapResource As String, ByVal Position As Integer, ByVal HelpString As String, ByVal ScreenTip As String)

    Dim TBI As ESPRIT.ToolBarControl
    ' Zero or above inserts at that index; -1 appends at the end of the toolbar.
    If Position > -1 Then
      TBI = TB.Add(EspritConstants.espToolBarControl.espToolBarButton, Name, Cmd, Position)
    Else
      TBI = TB.Add(EspritConstants.espToolBarControl.espToolBarButton, Name, Cmd)
    End If
    TBI.HelpString = HelpString
    TBI.ScreenTip = ScreenTip

    Dim LargeBitmap, SmallBitmap As String

    ' define resource names
    SmallBitmap = System.IO.Path.Combine(TempDir, SmallBitmapResource)
    ' The resource names are used as file names, so they must match what SaveAllBitmaps writes
    ' into TempDir.
    LargeBitmap = System.IO.Path.Combine(TempDir, LargeBitmapResource)

    ' save bitmaps
    ResourcesUtilities.SaveAllBitmaps(My.Resources.ResourceManager, TempDir)

    ' define bitmaps
    Try
      ' An exception here is discarded, so the button is kept even if its images are not set.
      TBI.SetBitmap(SmallBitmap, LargeBitmap)
    Catch ex As Exception
    End Try

  End Sub

  Friend Sub AddToolbarSeparator(ByRef TB As ESPRIT.ToolBar, ByVal Position As Integer)
    If Position >= 0 Then
      TB.AddSeparator(Position)
    Else
      TB.AddSeparator()
    End If
  End Sub

End Class
