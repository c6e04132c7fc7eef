' Plain stand-in for the search library DataSearch.Core: the search providers that the modules
' register, their parameters and results, the search run, and the saved-search editor (whose
' dialog opens here; the editor itself is not rebuilt).
Imports System.Threading
Imports System.Windows.Controls
Imports Microsoft.Practices.Unity
Imports TORTERIO.Wpf.Controls
Imports TORTERIO.XMLStructure

Namespace DataSearch.Core

    ''' <summary>A module's search: its parameters, the columns of its results and the search itself.</summary>
    Public Interface ISearchProvider
        ReadOnly Property Name As String
        ReadOnly Property DisplayName As String
        ReadOnly Property PluginName As String
        ReadOnly Property PluginIcon As Drawing.Icon
        ReadOnly Property Parameters As List(Of ISearchParameter)
        ReadOnly Property SortDateColumn As String
        ReadOnly Property ItemIDColumn As String
        ReadOnly Property ItemTitleColumn As String
        Function Search(parameters As List(Of ISearchParameter), exactSearch As Boolean) As ISearchResultList
    End Interface

    Public Interface ISearchParameter
        ReadOnly Property Name As String
        ReadOnly Property DataType As Type
        Property Value As Object
        Property IsInverted As Boolean
        Property IsOrConnected As Boolean
        Function Copy() As ISearchParameter
    End Interface

    Public Interface ISearchResultList
        ReadOnly Property Count As Integer
        Function GetBindableView() As DataView
    End Interface

    Public Class SearchParameter
        Implements ISearchParameter

        Public Sub New(name As String, dataType As Type)
            Me.Name = name
            Me.DataType = dataType
        End Sub

        Public ReadOnly Property Name As String Implements ISearchParameter.Name
        Public ReadOnly Property DataType As Type Implements ISearchParameter.DataType
        Public Property Value As Object Implements ISearchParameter.Value
        Public Property IsInverted As Boolean Implements ISearchParameter.IsInverted
        Public Property IsOrConnected As Boolean Implements ISearchParameter.IsOrConnected

        Public Function Copy() As ISearchParameter Implements ISearchParameter.Copy
            Return DirectCast(MemberwiseClone(), ISearchParameter)
        End Function
    End Class

    ''' <summary>The rows that a search found.</summary>
    Public Class SearchResultList
        Implements ISearchResultList

        Private ReadOnly m_Rows As DataTable

        Public Sub New(rows As DataTable)
            m_Rows = rows
        End Sub

        Public ReadOnly Property Count As Integer Implements ISearchResultList.Count
            Get
                Return m_Rows.Rows.Count
            End Get
        End Property

        Public Function GetBindableView() As DataView Implements ISearchResultList.GetBindableView
            Return m_Rows.DefaultView
        End Function
    End Class

    Public Class ProviderSearch
        ''' <summary>Runs the provider's own search on the parameters, off the calling thread.</summary>
        Public Shared Function SearchAsync(provider As ISearchProvider, parameters As List(Of ISearchParameter), exactSearch As Boolean, ct As CancellationToken) As Task(Of ISearchResultList)
            Return Task.Run(Function() provider.Search(parameters, exactSearch), ct)
        End Function
    End Class

    Public Class ViewSavedSearchViewModel
        Public Sub New(ds As TORTERIODataSource)
        End Sub

        ''' <summary>Opens the editor's dialog for the saved filter.</summary>
        Public Shared Sub EditFilter(uid As String, ds As TORTERIODataSource, container As IUnityContainer)
            Dim dialog As FDialog = FDialog.CreateDialog(Of ViewSavedSearch)("Filter...", container)
            dialog.UIPart.ViewModel = New ViewSavedSearchViewModel(ds)
            dialog.ShowDialog()
        End Sub
    End Class

    ''' <summary>The editor's view.</summary>
    Public Class ViewSavedSearch
        Inherits UserControl

        Public Property ViewModel As ViewSavedSearchViewModel
            Get
                Return TryCast(DataContext, ViewSavedSearchViewModel)
            End Get
            Set(value As ViewSavedSearchViewModel)
                DataContext = value
            End Set
        End Property
    End Class

    Public Class GenericSearchSurfaceViewModel
    End Class

End Namespace
