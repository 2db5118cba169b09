''' <summary>
''' Checks clsSettings against the real current-user registry, so running these tests rewrites the
''' program's own stored settings. The first test saves non-default values, overwrites the fields
''' with zeros and expects LoadFromRegistry to restore the saved values. The second deletes the key,
''' with False so that an absent key does not throw, and expects every default. Values such as 0.75
''' and 0.25 are exact in binary, so they survive the text round trip unchanged.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SavedSettingsLoadBack()
        clsSettings.ShowNonContributable = True
        clsSettings.NarrowSearch = True
        clsSettings.IncludeAdult = True
        clsSettings.OpacitySelected = 0.75
        clsSettings.OpacityUnselected = 0.25
        clsSettings.DblClickTab = 3
        clsSettings.SaveToRegistry()

        clsSettings.ShowNonContributable = False
        clsSettings.NarrowSearch = False
        clsSettings.IncludeAdult = False
        clsSettings.OpacitySelected = 0
        clsSettings.OpacityUnselected = 0
        clsSettings.DblClickTab = 0
        clsSettings.LoadFromRegistry()

        Assert.True(clsSettings.ShowNonContributable And clsSettings.NarrowSearch And clsSettings.IncludeAdult)
        Assert.Equal(0.75F, clsSettings.OpacitySelected)
        Assert.Equal(0.25F, clsSettings.OpacityUnselected)
        Assert.Equal(3, clsSettings.DblClickTab)
    End Sub

    <Fact>
    Public Sub MissingKeyLoadsDefaults()
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\TmdbCheck", False)
        clsSettings.ShowNonContributable = True
        clsSettings.NarrowSearch = True
        clsSettings.IncludeAdult = True
        clsSettings.LoadFromRegistry()

        Assert.False(clsSettings.ShowNonContributable Or clsSettings.NarrowSearch Or clsSettings.IncludeAdult)
        Assert.Equal(1.0F, clsSettings.OpacitySelected)
        Assert.Equal(0.5F, clsSettings.OpacityUnselected)
        Assert.Equal(1, clsSettings.DblClickTab)
    End Sub

End Class
