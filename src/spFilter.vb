Imports System.ComponentModel
Imports DataSearch.Core

''' <summary>
''' A saved search filter of the start page. Filters of the same name are shown as one display
''' filter that holds them as sub-filters, one per mode; each keeps one cached search result per
''' mode.
''' </summary>
Public Class spFilter
    Implements INotifyPropertyChanged

    Private m_ResultCount As Integer
    Private m_IsLoading As Boolean
    Private m_ShowInCalender As Boolean
    Private m_CachedSearches As New Dictionary(Of String, ISearchResultList)

    Public Property UID As String
    Public Property DisplayName As String
    Public Property Description As String
    Public Property ExactSearch As Boolean
    Public Property ProviderName As String
    Public Property Intend As Integer
    Public Property UserID As Integer
    Public Property Color As String
    Public Property Modus As Guid
    Public Property Groups As List(Of Integer)
    Public Property FilterValues As New Dictionary(Of String, FilterValue)
    ''' <summary>Keyed by the sub-filter's Modus as String.</summary>
    Public Property SubFilters As New Dictionary(Of String, spFilter)

    Public Property ResultCount As Integer
        Get
            Return m_ResultCount
        End Get
        Set(value As Integer)
            m_ResultCount = value
            OnPropertyChanged("ResultCount")
        End Set
    End Property

    Public Property IsLoading As Boolean
        Get
            Return m_IsLoading
        End Get
        Set(value As Boolean)
            m_IsLoading = value
            OnPropertyChanged("IsLoading")
        End Set
    End Property

    ''' <summary>
    ''' The check box flag. A change raises PropertyChanged, which InfoListViewModel answers;
    ''' setting the value it already has raises nothing.
    ''' </summary>
    Public Property ShowInCalender As Boolean
        Get
            Return m_ShowInCalender
        End Get
        Set(value As Boolean)
            If m_ShowInCalender <> value Then
                m_ShowInCalender = value
                OnPropertyChanged("ShowInCalender")
            End If
        End Set
    End Property

    Public Sub New(displayName As String)
        Me.DisplayName = displayName
    End Sub

    Public Sub New(displayName As String, exactSearch As Boolean, description As String)
        Me.New(displayName)
        Me.ExactSearch = exactSearch
        Me.Description = description
    End Sub

    Public Sub AddValue(name As String, value As String, inverted As Boolean, orConnected As Boolean)
        FilterValues(name) = New FilterValue With {.Value = value, .Inverted = inverted, .IsOrConnected = orConnected}
    End Sub

    Public Sub AddFilter(filter As spFilter)
        SubFilters(filter.Modus.ToString) = filter
    End Sub

    ''' <summary>
    ''' The sub-filter for the mode, else the one for Guid.Empty (every mode), else Nothing.
    ''' </summary>
    Public Function GetModusFilter(modus As Guid) As spFilter
        If SubFilters.ContainsKey(modus.ToString) Then
            Return SubFilters(modus.ToString)
        ElseIf SubFilters.ContainsKey(Guid.Empty.ToString) Then
            Return SubFilters(Guid.Empty.ToString)
        End If
        Return Nothing
    End Function

    ''' <summary>The cached result for the key (a mode), or Nothing.</summary>
    Public Function GetCachedSearch(key As String) As ISearchResultList
        Dim result As ISearchResultList = Nothing
        m_CachedSearches.TryGetValue(key, result)
        Return result
    End Function

    Public Sub SetCachedSearch(key As String, result As ISearchResultList)
        m_CachedSearches(key) = result
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub
End Class

''' <summary>One stored value of a filter for a search parameter of the same name.</summary>
Public Class FilterValue
    Public Property Value As String
    Public Property Inverted As Boolean
    Public Property IsOrConnected As Boolean
End Class
