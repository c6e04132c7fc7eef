Imports GarlaRen
Imports DataSearch.Core

''' <summary>The rules of the start page filter that the list's loading, counting and saving rest on.</summary>
Public Class SpFilterTests

    ''' <summary>
    ''' Fresh Guids on each run; the tests only need two distinct modes, neither of them Guid.Empty.
    ''' </summary>
    Private Shared ReadOnly ModusA As Guid = Guid.NewGuid
    Private Shared ReadOnly ModusB As Guid = Guid.NewGuid

    ''' <summary>
    ''' A sub filter under the same display name, told apart only by its UID and the mode it serves.
    ''' </summary>
    Private Shared Function SubFilter(uid As String, modus As Guid) As spFilter
        Return New spFilter("Offene Aufträge") With {.UID = uid, .Modus = modus}
    End Function

    <Fact>
    Public Sub ModusFilterIsTheOneForTheModeElseTheOneForEveryModeElseNone()
        Dim display As New spFilter("Offene Aufträge")
        Assert.Null(display.GetModusFilter(ModusA))

        ' The every-mode filter is added first, so the next assertion shows that an exact mode
        ' match wins regardless of order.
        display.AddFilter(SubFilter("all", Guid.Empty))
        display.AddFilter(SubFilter("a", ModusA))

        Assert.Equal("a", display.GetModusFilter(ModusA).UID)
        ' ModusB has no sub filter of its own and falls back to the Guid.Empty one.
        Assert.Equal("all", display.GetModusFilter(ModusB).UID)
    End Sub

    <Fact>
    Public Sub SubFiltersAreKeyedByTheirModeAsText()
        Dim display As New spFilter("Offene Aufträge")
        display.AddFilter(SubFilter("a", ModusA))
        display.AddFilter(SubFilter("b", ModusB))

        ' The key is the Guid's text, and two modes give two entries.
        Assert.Equal("b", display.SubFilters(ModusB.ToString).UID)
        Assert.Equal(2, display.SubFilters.Count)
    End Sub

    <Fact>
    Public Sub CachedSearchIsKeptPerMode()
        Dim filter As New spFilter("Offene Aufträge")
        Dim found As New SearchResultList(New DataTable)

        filter.SetCachedSearch(ModusA.ToString, found)

        ' The same instance comes back, not a copy, while another mode's slot stays Nothing.
        Assert.Same(found, filter.GetCachedSearch(ModusA.ToString))
        Assert.Null(filter.GetCachedSearch(ModusB.ToString))
    End Sub

    <Fact>
    Public Sub ValueIsStoredUnderItsParameterName()
        Dim filter As New spFilter("Offene Aufträge", True, "")
        filter.AddValue("Status", "1", True, False)

        Dim value As FilterValue = filter.FilterValues("Status")
        ' The two flags follow AddValue's argument order: inverted first, then or-connected.
        Assert.Equal({"1", "True", "False"}, {value.Value, value.Inverted.ToString, value.IsOrConnected.ToString})
    End Sub

    <Fact>
    Public Sub CountLoadingAndChangedTickAreAnnounced()
        Dim filter As New spFilter("Offene Aufträge")
        Dim announced As New List(Of String)
        AddHandler filter.PropertyChanged, Sub(sender, e) announced.Add(e.PropertyName)

        filter.IsLoading = True
        filter.ResultCount = 3
        filter.ShowInCalender = True
        ' Setting the same value again must not announce, so ShowInCalender appears only once.
        filter.ShowInCalender = True

        Assert.Equal({"IsLoading", "ResultCount", "ShowInCalender"}, announced)
    End Sub

End Class
