Imports EspritSimulation

Namespace EspritAnnex

    ''' <summary>Finds and removes fixtures of the simulated machine by key.</summary>
    Public NotInheritable Class SimulationCustomUtilities

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns False only when Remove throws ArgumentException; any other exception reaches the
        ''' caller.
        ''' </summary>
        Public Shared Function RemoveFixture(ByVal fixtures As SimuFixtures, ByVal key As String) As Boolean
            Try
                fixtures.Remove(key)
                Return True
            Catch ex As ArgumentException
                Return False
            End Try
        End Function

        Public Shared Function FixtureExistsInAssemblies(ByVal name As String, ByVal assemblies As IEnumerable(Of ISimuAssembly), ByRef fixture As SimuFixture) As Boolean
            ' Takes the first match in assembly order; fixture is Nothing when no assembly has
            ' one.
            fixture = GetFixturesByName(name, assemblies).FirstOrDefault()
            Return fixture IsNot Nothing
        End Function

        Public Shared Function GetFixturesByName(ByVal name As String, ByVal assemblies As IEnumerable(Of ISimuAssembly)) As SimuFixture()
            ' Flattens the fixtures of all assemblies and keeps those whose Key equals the name.
            ' Matches from several assemblies are all returned, and the result is an empty array
            ' when none match.
            Return assemblies.SelectMany(Function(a) a.Fixtures).Where(Function(f) f.Key = name).ToArray()
        End Function

    End Class

End Namespace
