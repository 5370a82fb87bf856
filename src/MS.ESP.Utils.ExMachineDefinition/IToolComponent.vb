Imports System.IO
Imports System.IO.Path
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Utils.PathUtilities
Imports MS.VB.Utils.XMLUtilities.XMLReadUtilities
Imports MS.VB.Utils.XMLUtilities.XMLWriteUtilities

''' <summary>
''' Base for tool parts kept as a folder holding one ToolComponent.xml. Create reads the file's
''' Type attribute to pick the subclass, and Write stores the same layout that ReadTemplate reads
''' back.
''' </summary>
Public MustInherit Class IToolComponent
  '====================================================================================================
  Public Enum Types
    ''' <summary>
    ''' Unknown is the value _Type holds until ReadTemplate sets it. Both _GetType overloads fall
    ''' back to it, or to its name, for anything they do not match.
    ''' </summary>
    Unknown = 0
    ToolHolder
    ToolOffset
  End Enum

  '====================================================================================================
#Region "Member Variable declarations"
  '** Properties
  Protected _Type As Types
  Protected _Name As String
  Protected _Machine As IMachine
  Protected _Tool As ITool
  ''' <summary>
  ''' No code in this class assigns _Position. The Position property hands out this same instance,
  ''' so any change a caller makes goes through its coordinates.
  ''' </summary>
  Protected _Position As New XYZ

  ''' <summary>
  ''' ReadTemplate fills the coordinates of whatever instance this field holds. _WriteTemplate saves
  ''' them, so the setter decides which object's values are persisted.
  ''' </summary>
  Protected _NextAttachPosition As New XYZ  '** The "next" position at which an object should be attached to the tool components

#End Region
  '====================================================================================================
#Region "Constructors"

  ''' <summary>
  ''' Only stores the references. Name, Type and NextAttachPosition keep their defaults until
  ''' ReadTemplate runs, so Type stays Unknown.
  ''' </summary>
  Public Sub New(ByRef Machine As IMachine, Tool As ITool)
    Try
      _Machine = Machine
      _Tool = Tool
    Catch ex As Exception
      Throw
    End Try
  End Sub
  '========================================================================================
  Public Shared Function Create(ByRef Machine As IMachine, ByRef Tool As ITool, FolderPath As String) As IToolComponent
    ' Create returns Nothing in each of these cases: the file is missing, the root node comes back
    ' as Nothing, the Type string matches neither case, or any step throws (the empty Catch
    ' swallows it). Callers must check the result before using it.
    Dim xDoc As New System.Xml.XmlDocument
    Dim TC As System.Xml.XmlNode = Nothing
    Dim TypeStr As String = Nothing
    Dim ToolComponent As IToolComponent = Nothing
    Try
      ' The file name is fixed: a folder "Holder1" gives "Holder1\ToolComponent.xml". So there is
      ' one component per folder.
      Dim XMLFileName As String = _GetTemplateXMLFilePath(FolderPath)
      If System.IO.File.Exists(XMLFileName) = False Then Exit Try
      xDoc.Load(XMLFileName)

      GetSingleNode(xDoc, "/ToolComponent", TC, True)
      If TC Is Nothing Then Exit Try
      GetAttribute(TC, "Type", TypeStr, True)

      ' The match is exact and case-sensitive. It must use the same strings that _GetType(Types)
      ' writes, so a saved "Unknown" never loads.
      Select Case TypeStr
        Case "ToolHolder"
          ' The subclass is built first, so an override of ReadTemplate in the subclass runs here.
          ' That call loads the same file again, through its own validity check.
          ToolComponent = New ToolHolder(Machine, Tool)

          ' ReadTemplate swallows its own errors, so a component can come back with only some of
          ' its fields read.
          ToolComponent.ReadTemplate(FolderPath)
        Case "ToolOffset"
          ToolComponent = New ToolOffset(Machine, Tool)

          ToolComponent.ReadTemplate(FolderPath)
      End Select
    Catch ex As Exception

    End Try
    Return ToolComponent
  End Function
#End Region
  '====================================================================================================
#Region "Public Function"
  '************************************************************************************************************
  Public Overridable Sub ReadTemplate(FolderPath As String)
    Dim xDoc As New System.Xml.XmlDocument
    Try
      ' An invalid template leaves every field untouched.
      If _IsValidTemplate(FolderPath) = False Then Exit Try

      Dim XMLFileName As String = _GetTemplateXMLFilePath(FolderPath)
      ' The file has already been loaded once by _IsValidTemplate. It is parsed again here because
      ' that method returns only a Boolean.
      xDoc.Load(XMLFileName)

      Dim TC As System.Xml.XmlNode = Nothing
      Dim TCP As System.Xml.XmlNode = Nothing
      GetSingleNode(xDoc, "/ToolComponent", TC, True)
      ' Fields are set in this order: Name, Type, X, Y, Z. An exception at, say, Y leaves the new
      ' Name, Type and X in place and the old Y and Z.
      GetAttribute(TC, "Name", _Name, True)

      Dim TypeName As String = Nothing
      GetAttribute(TC, "Type", TypeName, True)
      ' A Type attribute such as "toolholder" or a missing one maps to Types.Unknown. It does not
      ' raise an error.
      _Type = _GetType(TypeName)

      ' Only NextAttachPosition is persisted. Position is neither read nor written by this
      ' class.
      GetSingleNode(TC, "NextAttachPosition", TCP, True)
      Dim Pos As XYZ = _NextAttachPosition
      GetAttribute(TCP, "X", Pos.X, True)
      GetAttribute(TCP, "Y", Pos.Y, True)
      GetAttribute(TCP, "Z", Pos.Z, True)
    Catch ex As Exception

    End Try
  End Sub
  '========================================================================================
  Public Overridable Sub Write(ByRef FolderPath As String)
    ' Unlike Create and ReadTemplate, a save failure is rethrown here and reaches the caller.
    Try
      _WriteTemplate(FolderPath)
    Catch ex As Exception
      Throw
    End Try
  End Sub
  '========================================================================================
  Protected Overridable Sub _WriteTemplate(FolderPath As String)
    ' A fresh document is built on each call, so the saved file holds only what this method writes
    ' and nothing from an earlier file.
    Dim xDoc As New System.Xml.XmlDocument
    Try
      ' The XML declaration has to be the document's first child, so it is appended before the
      ' root element.
      xDoc.AppendChild(xDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing))

      Dim TC As System.Xml.XmlNode = xDoc.CreateElement("ToolComponent")
      SetAttribute(xDoc, TC, "Name", _Name, True)
      ' Written with _GetType(Types), so it round-trips through Create only for ToolHolder and
      ' ToolOffset.
      SetAttribute(xDoc, TC, "Type", _GetType(_Type), True)

      Dim TCP As System.Xml.XmlNode = xDoc.CreateElement("NextAttachPosition")
      SetAttribute(xDoc, TCP, "X", _NextAttachPosition.X, True)
      SetAttribute(xDoc, TCP, "Y", _NextAttachPosition.Y, True)
      SetAttribute(xDoc, TCP, "Z", _NextAttachPosition.Z, True)
      ' NextAttachPosition becomes a child of the root. ReadTemplate finds it with a lookup
      ' relative to the ToolComponent node, so the nesting must match.
      TC.AppendChild(TCP)

      xDoc.AppendChild(TC)

      '=== Write Template file
      Dim XMLFileName As String = _GetTemplateXMLFilePath(FolderPath)
      ' XmlDocument.Save replaces an existing file. It throws when the folder does not exist, so
      ' the folder has to be created before Write is called.
      xDoc.Save(XMLFileName)

    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region
  '====================================================================================================
#Region "Private Function"
  '****************************************************************************************************
  Protected Function _GetType(ByRef TypeName As String) As Types
    ' Only the two exact names give a known type. Nothing or any other text, compared as a string,
    ' matches no case and yields Unknown.
    Dim ComponentType As Types = Types.Unknown
    Try
      Select Case TypeName
        Case "ToolHolder"
          ComponentType = Types.ToolHolder
          Exit Try
        Case "ToolOffset"
          ComponentType = Types.ToolOffset
          Exit Try
      End Select
    Catch ex As Exception

    End Try
    Return ComponentType
  End Function
  '========================================================================================
  Protected Function _GetType(ByRef type As Types) As String
    ' Unknown and any undefined enum value both produce "Unknown". Create has no case for that
    ' string, so such a component saves but never loads back.
    Dim ComponentType As String = "Unknown"
    Try
      Select Case type
        Case Types.ToolHolder
          ComponentType = "ToolHolder"
          Exit Try
        Case Types.ToolOffset
          ComponentType = "ToolOffset"
          Exit Try
      End Select
    Catch ex As Exception

    End Try
    Return ComponentType
  End Function
  '========================================================================================
  Protected Shared Function _GetTemplateXMLFilePath(FolderPath As String) As String
    ' A null or unusable folder path makes Path.Combine throw. The error is swallowed and Nothing
    ' is returned. File.Exists(Nothing) then reports False in Create and _IsValidTemplate, while
    ' xDoc.Save fails in _WriteTemplate.
    Dim FilePath As String = Nothing
    Try
      FilePath = Combine(FolderPath, "ToolComponent.xml")
    Catch ex As Exception

    End Try
    Return FilePath
  End Function
  '========================================================================================
  Protected Function _IsValidTemplate(FolderPath As String) As Boolean
    ' The check covers three things: the file exists, it parses as XML, and it has a
    ' /ToolComponent root. Name, Type and NextAttachPosition are not checked, so a valid template
    ' can still load as Unknown.
    Dim IsValidTemplate As Boolean = False
    Dim xDoc As New System.Xml.XmlDocument
    Dim TC As System.Xml.XmlNode = Nothing
    Try
      Dim XMLFilePath As String = _GetTemplateXMLFilePath(FolderPath)
      If System.IO.File.Exists(XMLFilePath) = False Then Exit Try
      xDoc.Load(XMLFilePath)

      GetSingleNode(xDoc, "/ToolComponent", TC, True)
      If TC Is Nothing Then Exit Try

      IsValidTemplate = True
    Catch ex As Exception

    End Try
    Return IsValidTemplate
  End Function
#End Region
  '====================================================================================================
#Region "Properties"
  ''' <summary>
  ''' There is no setter. Type changes only through ReadTemplate, so a component built directly with
  ''' New stays Unknown even when it is a ToolHolder or ToolOffset.
  ''' </summary>
  Public ReadOnly Property Type() As Types
    Get
      Return _Type
    End Get
  End Property
  '========================================================================================
  Public Property Name() As String
    Get
      Return _Name
    End Get
    Set(value As String)
      _Name = value
    End Set
  End Property
  '========================================================================================
  Public ReadOnly Property Machine() As IMachine
    Get
      Return _Machine
    End Get
  End Property
  '========================================================================================
  Public ReadOnly Property Tool() As ITool
    Get
      Return _Tool
    End Get
  End Property
  '========================================================================================
  Public ReadOnly Property Position() As XYZ
    Get
      Return _Position
    End Get
  End Property
  '========================================================================================
  Public Property NextAttachPosition() As XYZ
    Get
      Return _NextAttachPosition
    End Get

    Set(value As XYZ)
      _NextAttachPosition = value
    End Set
  End Property
#End Region
  '====================================================================================================
#Region "Download, Simulation"
  ''' <summary>
  ''' The base does nothing. Subclasses that pass data to the simulation tool override this.
  ''' </summary>
  Public Overridable Sub SetSimuToolComponent(ByRef SimuTool As EspritSimulation.ISimuTool)

  End Sub
  '========================================================================================
  Public Overridable Sub Clear()

  End Sub
#End Region
  '====================================================================================================
End Class
