Imports System.Drawing
Imports DataSearch.Core
Imports TORTERIO.XMLStructure

''' <summary>
''' The "all providers" entry at the head of the provider list: with it selected, the start page
''' shows the filters of every loaded provider. It has no parameters and finds nothing itself;
''' each filter is searched by its own provider.
''' </summary>
Public Class FakeSearchProvider
    Implements ISearchProvider

    Public Shared Property Instance As FakeSearchProvider

    Public Sub New(datasource As TORTERIODataSource)
    End Sub

    Public ReadOnly Property Name As String = "FakeSearchProvider" Implements ISearchProvider.Name
    Public ReadOnly Property DisplayName As String = "Alle Module" Implements ISearchProvider.DisplayName
    Public ReadOnly Property PluginName As String Implements ISearchProvider.PluginName
    Public ReadOnly Property PluginIcon As Icon Implements ISearchProvider.PluginIcon
    Public ReadOnly Property Parameters As New List(Of ISearchParameter) Implements ISearchProvider.Parameters
    Public ReadOnly Property SortDateColumn As String Implements ISearchProvider.SortDateColumn
    Public ReadOnly Property ItemIDColumn As String Implements ISearchProvider.ItemIDColumn
    Public ReadOnly Property ItemTitleColumn As String Implements ISearchProvider.ItemTitleColumn

    Public Function Search(parameters As List(Of ISearchParameter), exactSearch As Boolean) As ISearchResultList Implements ISearchProvider.Search
        Return New SearchResultList(New DataTable)
    End Function
End Class
