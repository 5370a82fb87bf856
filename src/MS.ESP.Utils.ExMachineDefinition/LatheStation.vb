' Binds the base station logic to a lathe turret: the turret is the LatheMachineSetup turret whose
' index is the head ID, and the station is that turret's station at the station ID. The station's
' solid model is stored as a CustomMachineSolid of the turret's custom definition and is matched
' to this station by its station ID.
Imports Esprit = ESPRIT

'''<summary>
''' A class that represent a lathe station that contains machining tools and/or workpiece.
'''</summary>
Public Class LatheStation
    Inherits IStation

    Public Sub New(ByRef Document As Esprit.Document, ByRef Machine As IMachine, Head As IHead, _
                   StationID As Integer)
        MyBase.New(Document, Machine, Head, StationID)

        ' Set after MyBase.New, because the base constructor has already done all of the reading.
        _Type = Types.LatheStation

    End Sub


    Protected Overrides Sub _ReadParameters(ByRef Document As Esprit.Document)
        Try
            Dim lathemachinesetup As Esprit.LatheMachineSetup = Document.LatheMachineSetup
            Dim Turret As Esprit.Turret = lathemachinesetup.Turrets.Item(_Head.HeadID)
            ' Looks up the turret and station by their IDs with Item, so a missing turret or
            ' station raises an error that is rethrown to the caller.
            MyBase._ReadParameters(Turret.Stations.Item(_StationID))

        Catch ex As Exception
            Throw
        End Try
    End Sub


    Protected Overrides Sub _ReadModel(ByRef Document As Esprit.Document)
        Try
            Dim lathemachinesetup As Esprit.LatheMachineSetup = Document.LatheMachineSetup
            Dim Turret As Esprit.ITurret = lathemachinesetup.Turrets.Item(_Head.HeadID)
            Dim customTurret As Esprit.ICustomTurret = Turret.CustomTurretDefinition

            ' Only the first solid assigned to this station is loaded, with its color converted
            ' from an OLE value. If no solid matches, _Model is left as it was.
            For Each customMachineSolid As Esprit.CustomMachineSolid In customTurret.CustomMachineSolids
                If Not _IsAssignedSolid(customMachineSolid) Then Continue For

                _Model = IModel.Create(customMachineSolid.StlFileName)
                With _Model
                    .Name = customMachineSolid.Name
                    .Color = System.Drawing.ColorTranslator.FromOle(CInt(customMachineSolid.Color))
                End With

                Exit For
            Next customMachineSolid

        Catch ex As Exception
            Throw
        End Try
    End Sub


    Protected Overrides Sub _WriteParameters(ByRef Document As Esprit.Document)
        Try
            Dim lathemachinesetup As Esprit.LatheMachineSetup = Document.LatheMachineSetup
            Dim Turret As Esprit.Turret = lathemachinesetup.Turrets.Item(_Head.HeadID)
            MyBase._WriteParameters(Turret.Stations.Item(_StationID))

        Catch ex As Exception
            Throw
        End Try
    End Sub


    Protected Overrides Sub _WriteModel(ByRef Document As Esprit.Document)
        Try
            Dim lathemachinesetup As Esprit.LatheMachineSetup = Document.LatheMachineSetup
            Dim Turret As Esprit.ITurret = lathemachinesetup.Turrets.Item(_Head.HeadID)
            Dim customTurret As Esprit.ICustomTurret = Turret.CustomTurretDefinition

            ' Remove existing models assigned to this station
            For Index As Integer = customTurret.CustomMachineSolids.Count To 1 Step -1
                Dim customMachineSolid As Esprit.CustomMachineSolid = customTurret.CustomMachineSolids.Item(Index)
                If Not _IsAssignedSolid(customMachineSolid) Then Continue For

                customTurret.CustomMachineSolids.Remove(Index)
            Next Index

            ' Insert back
            If _Model Is Nothing Then Return
            ' A single solid is added, embedded, on the station's default axis, with the model's
            ' name, path and color converted to an OLE value, so this station ends up with at most
            ' one solid that this method created.
            Dim newMachineSolid As Esprit.CustomMachineSolid = customTurret.CustomMachineSolids.Add()
            With newMachineSolid
                .Color = CUInt(System.Drawing.ColorTranslator.ToOle(_Model.Color))
                .DefaultAxis = True
                .EmbedFile = True
                .Name = _Model.Name
                .Station = Turret.Stations.Item(_StationID)
                .StlFileName = _Model.FilePath
                .Suppress = False
            End With

        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
