''' <summary>
''' Pins down rules the cast and crew code relies on. clsName splits a name into first, middle and
''' last joined by "|", keeping empty parts, folding inner words into the middle and ignoring
''' doubled spaces. clsCrew numbers Writing 1 and the unknown Lighting 9. Each line of JobMap.dat,
''' read as key;section;role, names a known section and one of its roles, with a key unique
''' regardless of case.
''' </summary>
Public Class StructuresTests

    <Fact>
    Public Sub NameSplitsIntoFirstMiddleLast()
        Assert.Equal("Cher||", New clsName("Cher").ParsedName)
        Assert.Equal("Tom||Hanks", New clsName("Tom Hanks").ParsedName)
        Assert.Equal("Mary|Ann Lee|Smith", New clsName("Mary Ann Lee Smith").ParsedName)
        Assert.Equal("Tom||Hanks", New clsName("Tom  Hanks").ParsedName)
    End Sub

    <Fact>
    Public Sub CrewSortsBySectionAndUnknownDepartmentsLast()
        Assert.Equal(1, New clsCrew("Jane Doe", "Writing", "Writer").DepartmentNumber)
        Assert.Equal(9, New clsCrew("Jane Doe", "Lighting", "Gaffer").DepartmentNumber)
    End Sub

    <Fact>
    Public Sub JobMapNamesKnownSectionsAndRolesOnce()
        Dim keys As New HashSet(Of String)
        For Each line In IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JobMap.dat"))
            If line.Trim = String.Empty Then Continue For
            Dim words As String() = line.Trim.Split(";"c)
            Assert.Contains(words(1), clsCommon.CrewSectionList)
            Assert.Contains(words(2), clsCommon.CrewRoleList(words(1)))
            Assert.True(keys.Add(words(0).ToLower), "JobMap.dat repeats " & words(0))
        Next
    End Sub

End Class
