' Every operation reaches the group through the CustomPropertyUtilities helpers, with
' HasZaldaNoProperties as the single lookup. SetZaldaNoProperties creates the group when it is
' absent and then updates or adds each value it was given. The TryGet overloads only read, and
' they grow stricter with each extra output: part number alone, then part number plus revision
' version, then both plus a revision number. A missing group makes every overload return False
' with Nothing in its string outputs.
Imports EspritAnnex = CallaNia.AnnexLibraries.EspritAnnex
Imports System.Runtime.InteropServices
Imports EspritProperties
Imports EspritTechnology

Namespace ZaldaNoApplications
''' <summary>
''' Keeps the part number, revision version and revision number in one custom property group, named
''' by ZaldaNoCustomPropertiesName, inside a machine setup's custom properties.
''' </summary>
<Guid("CD6CE02C-7217-468B-B93F-DF6E1E0F62E4")>
Public Class ZaldaNoProperties
  ''' <summary>
  ''' Name of the group itself; the three names below are the properties held inside it.
  ''' </summary>
  Public Const ZaldaNoCustomPropertiesName = "ZaldaNoProperties"
  Public Const PartNumberPropertyName = "ZaldaNo.PartNumber"
  Public Const RevisionVersionPropertyName = "ZaldaNo.RevisionVersion"
  Public Const RevisionNumberPropertyName = "ZaldaNo.RevisionNumber"
  
  ''' <summary>
  ''' returnZaldaNoProperties is optional and ByRef, so callers needing only the yes/no answer can
  ''' omit it, while SetZaldaNoProperties and the TryGet overloads pass a variable to receive the
  ''' found group.
  ''' </summary>
  Public Shared Function HasZaldaNoProperties(ByVal machineSetupCustomProperties As EspritProperties.CustomProperties, Optional ByRef returnZaldaNoProperties As CustomProperties = Nothing) As Boolean
    Return EspritAnnex.CustomPropertyUtilities.HasCustomProperties(machineSetupCustomProperties, ZaldaNoCustomPropertiesName, returnZaldaNoProperties)
  End Function
  
  Public Shared Sub SetZaldaNoProperties(ByVal machineSetupCustomProperties As EspritProperties.CustomProperties, ByVal partNumber As String, Optional ByVal revisionVersion As String = Nothing, Optional ByVal revisionNumber As Nullable(Of Integer) = Nothing)
    Dim zaldaNoCustomProperties As CustomProperties = Nothing
    Dim propertiesExist As Boolean = ZaldaNoProperties.HasZaldaNoProperties(machineSetupCustomProperties, zaldaNoCustomProperties)

    ' After this block zaldaNoCustomProperties refers to either the existing group or a new one,
    ' so the writes below need no further check.
    If propertiesExist = False Then
      zaldaNoCustomProperties = EspritAnnex.CustomPropertyUtilities.AddCustomProperties(machineSetupCustomProperties, ZaldaNoCustomPropertiesName, False, True, Nothing, Nothing)
    End If

    Dim customProperty As CustomProperty = Nothing
    ' partNumber is always written, even if Nothing or blank; when the property exists the lookup
    ' hands it back in customProperty and only its Value changes.
    If EspritAnnex.CustomPropertyUtilities.HasCustomString(zaldaNoCustomProperties, PartNumberPropertyName, customProperty) = False Then
      customProperty = EspritAnnex.CustomPropertyUtilities.AddCustomString(zaldaNoCustomProperties, PartNumberPropertyName, partNumber, False, True, Nothing, Nothing)
    Else
      customProperty.Value = partNumber
    End If
    
    ' A blank or Nothing revisionVersion leaves any stored revision version untouched rather than
    ' clearing it.
    If (String.IsNullOrWhiteSpace(revisionVersion) = False) Then
      If EspritAnnex.CustomPropertyUtilities.HasCustomString(zaldaNoCustomProperties, RevisionVersionPropertyName, customProperty) = False Then
        customProperty = EspritAnnex.CustomPropertyUtilities.AddCustomString(zaldaNoCustomProperties, RevisionVersionPropertyName, revisionVersion, False, True, Nothing, Nothing)
      Else
        customProperty.Value = revisionVersion
      End If
    End If
    
    ' Same update-or-add for the revision number, stored as Int32 and skipped entirely when no
    ' value is given.
    If revisionNumber.HasValue Then
      If EspritAnnex.CustomPropertyUtilities.HasCustomInt32(zaldaNoCustomProperties, RevisionNumberPropertyName, customProperty) = False Then
        customProperty = EspritAnnex.CustomPropertyUtilities.AddCustomInt32(zaldaNoCustomProperties, RevisionNumberPropertyName, revisionNumber.Value, False, True, Nothing, Nothing)
      Else
        customProperty.Value = revisionNumber.Value
      End If
    End If
  End Sub
  
  Public Shared Function TryGetZaldaNoProperties(ByVal machineSetupCustomProperties As EspritProperties.CustomProperties, ByRef returnPartNumber As String) As Boolean
    ' The output is cleared first, so a missing group leaves it Nothing and the function falls
    ' through to the Boolean default, False.
    returnPartNumber = Nothing
    Dim zaldaNoCustomProperties As CustomProperties = Nothing
    If ZaldaNoProperties.HasZaldaNoProperties(machineSetupCustomProperties, zaldaNoCustomProperties) Then
      returnPartNumber = EspritAnnex.CustomPropertyUtilities.GetCustomStringValue(zaldaNoCustomProperties, PartNumberPropertyName, Nothing)
      ' True only for a non-blank part number; a blank one is still passed back through
      ' returnPartNumber.
      Return (String.IsNullOrWhiteSpace(returnPartNumber) = False)
    End If
  End Function

  Public Shared Function TryGetZaldaNoProperties(ByVal machineSetupCustomProperties As EspritProperties.CustomProperties, ByRef returnPartNumber As String, ByRef returnRevisionVersion As String) As Boolean
    returnPartNumber = Nothing
    returnRevisionVersion = Nothing
    Dim zaldaNoCustomProperties As CustomProperties = Nothing
    If ZaldaNoProperties.HasZaldaNoProperties(machineSetupCustomProperties, zaldaNoCustomProperties) Then
      returnPartNumber = EspritAnnex.CustomPropertyUtilities.GetCustomStringValue(zaldaNoCustomProperties, PartNumberPropertyName, Nothing)
      returnRevisionVersion = EspritAnnex.CustomPropertyUtilities.GetCustomStringValue(zaldaNoCustomProperties, RevisionVersionPropertyName, Nothing)
      ' Outputs keep whatever was found even when False is returned; for example a group holding
      ' only a part number yields that part number and False.
      If String.IsNullOrWhiteSpace(returnPartNumber) OrElse String.IsNullOrWhiteSpace(returnRevisionVersion) Then
        Return False
      Else
        Return True
      End If
    End If
  End Function

  Public Shared Function TryGetZaldaNoProperties(ByVal machineSetupCustomProperties As EspritProperties.CustomProperties, ByRef returnPartNumber As String, ByRef returnRevisionVersion As String, ByRef revisionNumber As Integer) As Boolean
    returnPartNumber = Nothing
    returnRevisionVersion = Nothing
    Dim zaldaNoCustomProperties As CustomProperties = Nothing
    If ZaldaNoProperties.HasZaldaNoProperties(machineSetupCustomProperties, zaldaNoCustomProperties) Then
      returnPartNumber = EspritAnnex.CustomPropertyUtilities.GetCustomStringValue(zaldaNoCustomProperties, PartNumberPropertyName, Nothing)
      returnRevisionVersion = EspritAnnex.CustomPropertyUtilities.GetCustomStringValue(zaldaNoCustomProperties, RevisionVersionPropertyName, Nothing)
      ' AndAlso stops at the first blank string, so HasCustomInt32 runs, and can write
      ' revisionNumber, only when both strings are present; revisionNumber is not cleared up
      ' front, so on False it may still hold the caller's value.
      If (String.IsNullOrWhiteSpace(returnPartNumber) = False) AndAlso (String.IsNullOrWhiteSpace(returnRevisionVersion) = False) _
      AndAlso (EspritAnnex.CustomPropertyUtilities.HasCustomInt32(zaldaNoCustomProperties, RevisionNumberPropertyName, revisionNumber, Nothing) = True) Then
        Return True
      End If
    End If
    Return False
  End Function
End Class
End Namespace
