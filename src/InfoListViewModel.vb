' Collects the results of several plug-in search providers into one sorted list, which can also be
' shown as calendar appointments. Providers come from the plug-in manager, with a
' FakeSearchProvider always placed first. Choosing a provider or mode reloads the filter
' definitions from the database. Filters with the same display name are merged into one entry, and
' a synthetic "Alle Filter" entry stands for all of them. Changing the selection through
' CurrentFilters calls Refresh, which rebuilds a DataTable and starts an async pass that searches
' filter by filter; a second async pass counts results per filter. Each pass registers a
' CancellationTokenSource under a new GUID and cancels every older one, while m_AllowChanges
' suppresses the reload cascades during bulk updates.
Imports System.ComponentModel
Imports TORTERIO.XMLStructure
Imports TORTERIO.WPF.BindingClasses
Imports TORTERIO.PlugInLib
Imports System.Collections.ObjectModel
Imports Microsoft.Practices.Prism.Commands
Imports Microsoft.Practices
Imports System.Runtime.CompilerServices
Imports DataSearch.Core
Imports DataSearch.Core.GarlaRen
Imports TORTERIO.Search
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports TORTERIO.SQLServices
Imports TORTERIO.XMLDominantObjects
Imports TORTERIO.Calendar
Imports DRARALIOSecure
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports DOX.Framework.Core
Imports TORTERIO.Wpf.Controls
Imports Threading = System.Threading

''' <summary>
''' Keeps the visible filter list, the selection (held as each filter's ShowInCalender flag), the
''' result table and the calendar in step. The user's saved view (provider, mode, selected filter
''' UIDs, calendar flag, zoom) is restored when the view model is built and applied again on each
''' later LoadFilters call.
''' </summary>
Public Class InfoListViewModel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Display name and fixed UID of the synthetic entry. LoadFilters uses the UID as its first
    ''' dictionary key, so a database row with the same UID is never added as a second filter.
    ''' </summary>
    Private Const FilterAllName As String = "Alle Filter"
    Private Const FilterAllUid As String = "8799E0BF-431F-445D-96AB-24CA53D477BF"


    ''' <summary>
    ''' Rebuilt by GenerateTable on every LoadModules call. LoadFilterData appends one row per
    ''' search hit to whatever table is current when the hit is processed.
    ''' </summary>
    Private m_DataTable As DataTable

    Private m_Zoom As String
    Public Property Zoom() As String
        Get
            Return Me.m_Zoom
        End Get
        Set(value As String)
            Me.m_Zoom = value
            Me.OnPropertyChanged("Zoom")
        End Set
    End Property

    ''' <summary>
    ''' A view over m_DataTable sorted by SortDate. It feeds the list and, through UpdateCalendar,
    ''' the calendar appointments.
    ''' </summary>
    Private m_Data As DataView
    Public Property Data() As DataView
        Get
            Return Me.m_Data
        End Get
        Set(value As DataView)
            Me.m_Data = value
            Me.OnPropertyChanged("Data")
        End Set
    End Property

    Private m_datasource As TORTERIODataSource
    Private m_Container As Practices.Unity.IUnityContainer

    Private m_CurrentProvider As ISearchProvider
    ''' <summary>
    ''' The optional argument is only used by the setter, which passes it to LoadFilters to decide
    ''' whether "Alle Filter" is ticked when nothing is selected. While m_AllowChanges is False,
    ''' setting only stores the value and raises the change.
    ''' </summary>
    Public Overloads Property CurrentProvider(Optional selectFirstFilter As Boolean = True) As ISearchProvider
        Get
            Return Me.m_CurrentProvider
        End Get
        Set(value As ISearchProvider)
            Me.m_CurrentProvider = value
            Me.OnPropertyChanged("CurrentProvider")
            If Me.m_AllowChanges Then
                LoadFilters(selectFirstFilter)
            End If
        End Set
    End Property


    Private m_PlugInManager As PlugInManager
    Private m_Providers As List(Of ISearchProvider)
    Public Property Providers() As List(Of ISearchProvider)
        Get
            Return Me.m_Providers
        End Get
        Set(value As List(Of ISearchProvider))
            Me.m_Providers = value
            Me.OnPropertyChanged("Providers")
        End Set
    End Property

    ''' <summary>
    ''' Maps the zoom labels offered to the user to scale factors. For example, "125%" maps to 1.25.
    ''' </summary>
    Private m_ZoomValues As Dictionary(Of String, Double)
    Public Property ZoomValues() As Dictionary(Of String, Double)
        Get
            Return Me.m_ZoomValues
        End Get
        Set(value As Dictionary(Of String, Double))
            Me.m_ZoomValues = value
            Me.OnPropertyChanged("ZoomValues")
        End Set
    End Property
    Private m_Filters As List(Of spFilter)
    Public Property Filters As List(Of spFilter)
        Get
            Return m_Filters
        End Get
        Set(value As List(Of spFilter))
            m_Filters = value
            OnPropertyChanged("Filters")
        End Set
    End Property
    ''' <summary>
    ''' The getter builds a new list on each call from the filters whose ShowInCalender flag is set.
    ''' When Filters is Nothing it returns an empty list, never Nothing, so callers can count it
    ''' without a null check.
    ''' </summary>
    Public Property CurrentFilters As List(Of spFilter)
        Get
            Dim Result As New List(Of spFilter)
            If Not Me.Filters Is Nothing Then
                Result = (From tFilter In Me.Filters Where tFilter.ShowInCalender = True).ToList
            End If
            Return Result
        End Get
        Set(value As List(Of spFilter))
            ' Changes are suppressed while flags are rewritten, so each flag change does not
            ' re-enter FilterPropertyChanged and cause a new refresh.
            Dim allowChanges = Me.m_AllowChanges
            Me.m_AllowChanges = False
            If Not Me.Filters Is Nothing Then
                Me.Filters.ForEach(Sub(tFilter) tFilter.ShowInCalender = False)
            End If
            If Not value Is Nothing AndAlso value.Count > 0 Then
                ' With more than one filter passed, "Alle Filter" is removed from the caller's own
                ' list. For example, {Alle Filter, A} leaves only A ticked.
                If value.Count > 1 Then
                    'Alle Filter entfernen
                    If value.Contains(Me.FilterAll) Then
                        value.Remove(Me.FilterAll)
                    End If
                End If

                For Each tFilter As spFilter In value
                    tFilter.ShowInCalender = True
                Next
            Else
                ' Covers an empty or Nothing selection when FilterAll is not in Filters, so the
                ' loop above did not clear it.
                Me.FilterAll.ShowInCalender = False
            End If

            Me.m_AllowChanges = allowChanges
            ' Runs Refresh(False) only if the caller allowed changes. That refresh uses cached
            ' searches and does not re-query.
            If Me.m_AllowChanges Then
                Me.Refresh(False)
            End If
            Me.OnPropertyChanged("CurrentFilters")
            ''Zur Sicherheit noch mal alle Checkbox updaten
            Me.m_AllowChanges = False
            If Not Me.Filters Is Nothing Then
                Me.Filters.ForEach(Sub(tFilter)
                                       tFilter.OnPropertyChanged("ShowInCalender")
                                   End Sub)
            End If
            Me.m_AllowChanges = True

        End Set
    End Property

    Private m_Hinweis As String


    ''' <summary>
    ''' A notice shown above the list. LoadModules clears it, and LoadFilterData sets it when cached
    ''' results are shown.
    ''' </summary>
    Public Property Hinweis() As String
        Get
            Return Me.m_Hinweis
        End Get
        Set(value As String)
            Me.m_Hinweis = value
            Me.OnPropertyChanged("Hinweis")
        End Set
    End Property

    Private m_RowCount As String
    Public Property RowCount() As String
        Get
            Return Me.m_RowCount
        End Get
        Set(value As String)
            Me.m_RowCount = value
            Me.OnPropertyChanged("RowCount")
        End Set
    End Property

    ''' <summary>
    ''' While False, setters store values without starting LoadFilters, Refresh or the handling in
    ''' FilterPropertyChanged.
    ''' </summary>
    Private m_AllowChanges As Boolean = True
    Public Property PlugInManager As PlugInManager
        Get
            Return Me.m_PlugInManager
        End Get
        Set(value As PlugInManager)
            Me.m_PlugInManager = value
        End Set
    End Property

    Private m_FilterAll As spFilter
    ''' <summary>
    ''' Created lazily once per instance with Intend 0, while database filters get Intend 1. Its
    ''' PropertyChanged is wired here so that ticking it reaches FilterPropertyChanged.
    ''' </summary>
    Public ReadOnly Property FilterAll As spFilter
        Get
            If m_FilterAll Is Nothing Then
                m_FilterAll = New spFilter(FilterAllName)
                m_FilterAll.UID = FilterAllUid
                m_FilterAll.Intend = 0
                m_FilterAll.Description = "Zeigt alle Filter an."

                AddHandler m_FilterAll.PropertyChanged, AddressOf FilterPropertyChanged
            End If

            Return m_FilterAll
        End Get
    End Property

    Private m_SecPolicy As DRARALIOSecurityPolicy
    ''' <summary>
    ''' Shared, so every instance reads and writes the same mode. It starts as Guid.Empty.
    ''' </summary>
    Private Shared m_SelectedModus As Guid = Guid.Empty

#Region "Properties "
    'Calendar
    Private m_CalendarVisibility As Visibility = Visibility.Collapsed
    ''' <summary>
    ''' Calendar and list visibility are always set as opposites, by OnShowCalendar or by the saved
    ''' view. Because these properties are read-only, the code raises their change events itself.
    ''' </summary>
    Public ReadOnly Property CalendarVisibility As Visibility
        Get
            Return m_CalendarVisibility
        End Get
    End Property

    Private m_ListVisibility As Visibility = Visibility.Visible
    Public ReadOnly Property ListVisibility As Visibility
        Get
            Return m_ListVisibility
        End Get
    End Property

    Private m_CalendarAppointments As New ObservableCollection(Of Appointment)
    Public Property CalendarAppointments As ObservableCollection(Of Appointment)
        Get
            Return m_CalendarAppointments
        End Get
        Set(value As ObservableCollection(Of Appointment))
            m_CalendarAppointments = value
            OnPropertyChanged("CalendarAppointments")
        End Set
    End Property

    Private m_SelectedZoom As Double
    Public Property SelectedZoom As Double
        Get
            Return m_SelectedZoom
        End Get
        Set(value As Double)
            m_SelectedZoom = value
            OnPropertyChanged("SelectedZoom")
        End Set
    End Property

    Private m_CalendarMinDate As DateTime
    Public Property CalendarMinDate As DateTime
        Get
            Return m_CalendarMinDate
        End Get
        Set(value As DateTime)
            m_CalendarMinDate = value
            OnPropertyChanged("CalendarMinDate")
        End Set
    End Property

    ''' <summary>
    ''' Only the max-date setter rebuilds the calendar. If the view sets the min date before the max
    ''' date, one rebuild covers the whole new range.
    ''' </summary>
    Private m_CalendarMaxDate As DateTime
    Public Property CalendarMaxDate As DateTime
        Get
            Return m_CalendarMaxDate
        End Get
        Set(value As DateTime)
            m_CalendarMaxDate = value
            OnPropertyChanged("CalendarMaxDate")
            UpdateCalendar()
        End Set
    End Property
    'end calendar

    Public Property SelectedModus As Guid
        Get
            Return m_SelectedModus
        End Get
        Set(value As Guid)
            ' The mode selects which sub-filter of each entry is searched. LoadFilters keeps only
            ' entries that have a filter for the new mode, and Refresh runs even when changes are
            ' suppressed.
            m_SelectedModus = value
            OnPropertyChanged("SelectedModus")

            If Me.m_AllowChanges Then
                LoadFilters(False)
            End If
            Me.Refresh(False)
        End Set
    End Property

    Private m_FilterModis As DataView
    ''' <summary>
    ''' The list of modes read by SelectFilterModis in LoadSearchProviders.
    ''' </summary>
    Public Property FilterModis As DataView
        Get
            Return m_FilterModis
        End Get
        Set(value As DataView)
            m_FilterModis = value
            OnPropertyChanged("FilterModis")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Maps a GUID to the token source of one data-loading pass (LoadDataAsync). Starting a pass
    ''' cancels all earlier ones, and each pass removes its own key when it ends.
    ''' </summary>
    Private m_TaskTokens As New Dictionary(Of Guid, System.Threading.CancellationTokenSource)
    ''' <summary>
    ''' The same scheme for the result-counting passes run by LoadFilterCount.
    ''' </summary>
    Private m_TaskTokensFilterCount As New Dictionary(Of Guid, System.Threading.CancellationTokenSource)
    ''' <summary>
    ''' GroupLevel from this policy is sent with the filter query and decides edit rights in
    ''' OnCanEditFilter.
    ''' </summary>
    Private Sub New()
        m_SecPolicy = DRARALIOSecurityProvider.GetInheritedSecPolicy("StartSeite")
    End Sub
    ''' <summary>
    ''' Set when a saved view exists at construction. Nothing in this class clears it, so every
    ''' later LoadFilters call re-applies the saved view.
    ''' </summary>
    Private m_LoadView As Boolean
    Public Sub New(datasource As TORTERIODataSource)
        Me.New()
        Me.m_datasource = datasource
        ' The container holds the data source and is handed to the filter dialogs opened by
        ' OnEditFilter.
        Me.m_Container = New Practices.Unity.UnityContainer()
        Me.m_Container.RegisterInstance(datasource)
    End Sub

    Public Sub New(datasource As TORTERIODataSource, plugInManager As PlugInManager)
        Me.New(datasource)

        Me.m_PlugInManager = plugInManager
        ' The saved view row is only used here to pick the provider by DisplayName; LoadFilters
        ' reads the row again for the rest of the view.
        Dim sDR As DataRow = TORTERIO.BLL.FMStartPage.GetSavedViewFromDB(Me.m_datasource, DRARALIOSecurityProvider.CurrentUser.ID)
        Me.ZoomValues = New Dictionary(Of String, Double) From {
            {"75%", 0.75},
            {"100%", 1},
            {"125%", 1.25},
            {"150%", 1.5},
            {"175%", 1.75},
            {"200%", 2}
        }
        ' A saved provider name that matches no provider leaves CurrentProvider as Nothing, and no
        ' filters load.
        If sDR IsNot Nothing Then
            Me.m_LoadView = True
            LoadSearchProviders(sDR("Provider"))
        Else
            LoadSearchProviders()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the provider list with changes suppressed, then selects a provider, which loads its
    ''' filters. Any error is shown and m_AllowChanges is restored to True in every case.
    ''' </summary>
    Public Sub LoadSearchProviders(Optional Providername As String = "")
        Try
            Dim oldProvider As ISearchProvider = Me.CurrentProvider
            Dim ProviderList As New List(Of ISearchProvider)
            Me.m_AllowChanges = False
            ' Cleared first so the view drops its bindings to the old list before the new one is
            ' set.
            Me.Providers = Nothing
            If Not Me.PlugInManager Is Nothing Then
                ProviderList = (From provider In Me.m_PlugInManager.SearchProviders.Values
                                Select provider
                                Order By provider.DisplayName).ToList
            End If
            If ProviderList Is Nothing Then
                ProviderList = New List(Of ISearchProvider)
            End If
            'fakeSearch
            If FakeSearchProvider.Instance Is Nothing Then
                FakeSearchProvider.Instance = New FakeSearchProvider(Me.m_datasource)
            End If

            ' Inserted at index 0, so on a first load without a saved name the fake provider is
            ' chosen by default.
            ProviderList.Insert(0, FakeSearchProvider.Instance)
            Me.m_AllowChanges = True
            Me.Providers = ProviderList
            ' On the first load a provider is picked by name or the first one is taken. On later
            ' loads the previous instance is kept even if the plug-in manager now returns a
            ' different object.
            If oldProvider Is Nothing Then
                If Providername <> "" Then
                    For Each provider In ProviderList
                        If provider.DisplayName = Providername Then
                            ' Passing False means LoadFilters does not tick "Alle Filter" on its
                            ' own; it keeps the earlier selection by display name.
                            Me.CurrentProvider(False) = provider
                            Exit For
                        End If
                    Next
                Else
                    Me.CurrentProvider(False) = Me.Providers(0)
                End If

            ElseIf Me.CurrentProvider IsNot oldProvider Then
                Me.CurrentProvider(False) = oldProvider
            End If

            FilterModis = TORTERIO.BLL.FMDataSearch.SelectFilterModis(Me.m_datasource)
            ' Raises the change so the mode selector binds again to the newly loaded FilterModis.
            Me.OnPropertyChanged("SelectedModus")
        Catch Ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(InfoListViewModel), "Fehler beim Laden der Suchprovider!", Ex)
        Finally
            Me.m_AllowChanges = True
        End Try
    End Sub
    ''' <summary>
    ''' Counts the hits of every filter one after another. A count is taken from the per-mode search
    ''' cache when one exists; otherwise the filter is searched and the result is cached for
    ''' LoadFilterData to reuse. The pass stops as soon as its token is cancelled or its key is
    ''' missing.
    ''' </summary>
    Private Async Function LoadFilterCount(tokenKey As Guid) As Task
        Dim cts As System.Threading.CancellationTokenSource = Nothing
        If Me.m_TaskTokensFilterCount.ContainsKey(tokenKey) Then
            cts = Me.m_TaskTokensFilterCount(tokenKey)
        End If

        Try
            ' A key already removed or a token already cancelled means a newer pass has replaced
            ' this one.
            If cts Is Nothing OrElse cts.IsCancellationRequested Then
                Exit Try
            End If
            Me.FilterAll.ResultCount = 0
            If Not Me.Filters Is Nothing AndAlso Me.Filters.Count > 0 Then
                For Each tFilter In Me.Filters
                    If cts Is Nothing OrElse cts.IsCancellationRequested Then
                        Exit For
                    End If
                    Try
                        If tFilter IsNot Nothing AndAlso tFilter IsNot Me.FilterAll Then
                            tFilter.ResultCount = 0
                            tFilter.IsLoading = True
                            ' The cache key is the mode GUID as a string, so each mode keeps its
                            ' own results per filter.
                            Dim FoundList As ISearchResultList = tFilter.GetCachedSearch(SelectedModus.ToString)
                            If FoundList Is Nothing Then
                                ' The provider is found by the Name stored on the filter for the
                                ' current mode. An unknown name gives Nothing, and SearchProvider
                                ' then returns Nothing, so the count stays 0.
                                Dim provider As ISearchProvider = Me.GetProviderByName(tFilter.GetModusFilter(Me.SelectedModus).ProviderName)
                                FoundList = Await Me.SearchProvider(provider, tFilter)
                            End If
                            If Not FoundList Is Nothing Then
                                tFilter.ResultCount = FoundList.Count
                                tFilter.SetCachedSearch(SelectedModus.ToString, FoundList)
                            End If

                        End If
                    Catch ex As Exception

                    Finally
                        tFilter.IsLoading = False
                    End Try

                    ' Checked again after the await, because LoadFilters may have started a newer
                    ' pass meanwhile.
                    If cts Is Nothing OrElse cts.IsCancellationRequested Then
                        Exit For
                    End If
                    ' The total is refreshed after each filter, so "Alle Filter" shows a running
                    ' sum while counting goes on.
                    Me.UpdateFilterAllCount()
                Next
            End If

        Catch ex As Exception

        Finally
            If Me.m_TaskTokensFilterCount.ContainsKey(tokenKey) Then
                Me.m_TaskTokensFilterCount.Remove(tokenKey)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads all filter rows for the current provider, merges them by display name and keeps the
    ''' entries valid for the selected mode. It then re-applies the saved view or the previous
    ''' selection, publishes the result and finally starts a new counting pass. The count pass
    ''' starts even when loading fails.
    ''' </summary>
    Public Sub LoadFilters(Optional selectFirstFilter As Boolean = False)
        Try
            ' Both lists capture the ticked filters of the old list. The first chooses the new
            ' selection by display name, and the second re-ticks matching new entries without
            ' going through the setter.
            Dim selectedFiltersBefore = Me.CurrentFilters

            Dim selectedFiltersAfter As List(Of spFilter)
            If Me.Filters Is Nothing Then
                selectedFiltersAfter = Nothing
            Else
                selectedFiltersAfter = (From tFilter In Me.Filters Where tFilter.ShowInCalender = True).ToList()
            End If
            Me.m_AllowChanges = False
            ' Set on the field, not the property, so no change is raised until the finished list
            ' is assigned.
            Me.m_Filters = Nothing
            If Not Me.CurrentProvider Is Nothing Then
                Dim filterDictionary = New Dictionary(Of Guid, spFilter)()
                Dim sqlEntry As String = Nothing

                filterDictionary.Add(New Guid(FilterAllUid), FilterAll)
                'Select supported filters
                If Not Me.CurrentProvider Is Nothing AndAlso TypeOf (Me.CurrentProvider) IsNot FakeSearchProvider Then
                    ' The provider names go into the query as quoted text. A real provider gives
                    ' 'X'. The fake provider gives all real ones, for example 'A','B' after the
                    ' trailing comma is trimmed, or Nothing when there are none.
                    sqlEntry = "'" + Me.CurrentProvider.Name + "'"
                Else
                    If Me.Providers IsNot Nothing Then
                        For Each provider As ISearchProvider In Me.Providers
                            If Not provider Is Nothing AndAlso Not TypeOf (provider) Is FakeSearchProvider Then
                                sqlEntry = sqlEntry + "'" + provider.Name + "',"
                            End If
                        Next
                    End If

                    If sqlEntry IsNot Nothing Then
                        sqlEntry = sqlEntry.TrimEnd(",")
                    End If
                End If

                Dim dt As DataTable = TORTERIO.BLL.FMStartPage.GetStartPageFilterWithValues(Me.m_datasource,
                                                                                TORTERIO.PlugInLib.PlugInManager.Instance.SecurityProvider.CurrentUser.ID,
                                                                                sqlEntry, Nothing, Me.m_SecPolicy.GroupLevel)

                If dt IsNot Nothing Then
                    For Each row As DataRow In dt.Rows
                        ' The query returns one row per filter value, so a UID repeats. The first
                        ' row creates the filter, and every row with a ValueName adds one value.
                        ' For example, two rows for UID X give one filter with two values.
                        If Not filterDictionary.ContainsKey(row("UID")) Then
                            Dim filterEntry As String
                            filterEntry = If(IsDBNull(row("DisplayName")), "keine Eingabe", row("DisplayName"))
                            Dim filterDescription As String = If(IsDBNull(row("Description")), "", row("Description"))
                            Dim Groups As String = If(IsDBNull(row("Groups")), "", row("Groups"))

                            Dim newFilter As New spFilter(filterEntry, CBool(row("ExactSearch")), filterDescription)
                            newFilter.UID = row("UID").ToString()
                            newFilter.ProviderName = CStr(row("Provider"))
                            newFilter.Intend = 1
                            newFilter.UserID = CInt(row("CRUID"))
                            newFilter.Color = row("Color").ToString()
                            ' A missing mode is stored as Guid.Empty, which LoadFilters and
                            ' OnSaveView use as the fallback mode key.
                            newFilter.Modus = If(IsDBNull(row("ModiUid")), Guid.Empty, New Guid(row("ModiUid").ToString))
                            newFilter.Groups = New List(Of Integer)
                            ' Groups come as comma-separated integers, for example "3,7" gives [3,
                            ' 7]. A non-numeric entry throws, and the outer Catch reports it.
                            If Groups <> String.Empty Then
                                'Gruppen hinzufügen
                                newFilter.Groups = Groups.Split(",").Select(Function(x) Integer.Parse(x)).ToList
                            End If

                            filterDictionary.Add(row("UID"), newFilter)
                        End If
                        ''verweis auf Project
                        If Not IsDBNull(row("ValueName")) Then
                            Dim value As String = ""

                            If Not IsDBNull(row("Value")) Then
                                value = row("Value")
                            End If

                            ' The dictionary key is a Guid, so the UID column must hold Guid
                            ' values for this lookup and ContainsKey to match.
                            filterDictionary(CType(row("UID"), Guid)).AddValue(CStr(row("ValueName")),
                                                       value,
                                                       CBool(row("Inverted")), CBool(row("OrConnected")))
                        End If
                    Next
                End If

                ' Filters with the same display name, typically one per mode, become one visible
                ' entry holding each of them through AddFilter. The entry copies provider, Intend,
                ' user and color from the first one met. For example, two "Offene" rows with
                ' different modes give one "Offene" entry.
                Dim filtersByDisplayName As New Dictionary(Of String, spFilter)

                For Each tFilter In filterDictionary.Values
                    If tFilter Is Me.FilterAll Then
                        filtersByDisplayName.Add(tFilter.DisplayName, tFilter)
                    Else
                        If Not filtersByDisplayName.ContainsKey(tFilter.DisplayName) Then
                            Dim displayFilter = New spFilter(tFilter.DisplayName)
                            displayFilter.ProviderName = tFilter.ProviderName
                            displayFilter.Intend = tFilter.Intend
                            displayFilter.UserID = tFilter.UserID
                            displayFilter.Color = tFilter.Color

                            AddHandler displayFilter.PropertyChanged, AddressOf FilterPropertyChanged

                            filtersByDisplayName.Add(tFilter.DisplayName, displayFilter)
                        End If
                        filtersByDisplayName(tFilter.DisplayName).AddFilter(tFilter)
                    End If
                Next

                Dim tFilters As New List(Of spFilter)
                For Each tFilter As spFilter In filtersByDisplayName.Values
                    ' An entry is kept only if GetModusFilter finds a filter for the selected
                    ' mode. "Alle Filter" is always kept.
                    If tFilter Is Me.FilterAll OrElse Not tFilter.GetModusFilter(Me.SelectedModus) Is Nothing Then
                        tFilters.Add(tFilter)
                    End If
                Next

                If m_LoadView Then
                    Dim sDR As DataRow = TORTERIO.BLL.FMStartPage.GetSavedViewFromDB(Me.m_datasource, DRARALIOSecurityProvider.CurrentUser.ID)
                    Dim modus As String = sDR("modus").ToString
                    Dim defaultGuid As String = Guid.Empty.ToString

                    If sDR IsNot Nothing Then
                        ' EyesUID holds sub-filter UIDs separated by semicolons. For example,
                        ' "u1;u2;" yields u1, u2 and an empty trailing part, which is skipped.
                        Dim EyesUids As String() = sDR("EyesUID").ToString.Split(";")
                        ' The saved selection replaces whatever was ticked before.
                        selectedFiltersBefore.Clear()
                        ' Changes are suppressed here, so the setter does not reload filters. Its
                        ' Refresh sees Filters as Nothing and only rebuilds an empty table.
                        Me.SelectedModus = Guid.Parse(sDR("Modus"))

                        For Each EyesUID As String In EyesUids
                            If EyesUID <> "" Then
                                For Each tFilter As spFilter In tFilters
                                    ' The sub-filter for the saved mode is tried first. The
                                    ' Guid.Empty sub-filter serves as the fallback, matching how
                                    ' OnSaveView wrote the UIDs.
                                    If If(tFilter.SubFilters?.Count > 0, tFilter.SubFilters.Keys.Contains(modus), False) AndAlso tFilter.SubFilters(modus).UID.ToString = EyesUID Then
                                        tFilter.ShowInCalender = True
                                        selectedFiltersBefore.Add(tFilter)
                                        ' Continue For continues the inner loop, so the fallback
                                        ' test is skipped for this entry only.
                                        Continue For
                                    ElseIf If(tFilter.SubFilters?.Count > 0, tFilter.SubFilters.Keys.Contains(defaultGuid), False) AndAlso tFilter.SubFilters(defaultGuid).UID.ToString = EyesUID Then
                                        tFilter.ShowInCalender = True
                                        selectedFiltersBefore.Add(tFilter)
                                    End If
                                Next
                            End If
                        Next

                        ' A saved calendar flag overrides the current visibility. A null flag
                        ' keeps it.
                        If Not IsDBNull(sDR("ShowCalender")) Then
                            If sDR("ShowCalender") = True Then
                                m_CalendarVisibility = Visibility.Visible
                                m_ListVisibility = Visibility.Collapsed
                            Else
                                m_CalendarVisibility = Visibility.Collapsed
                                m_ListVisibility = Visibility.Visible
                            End If
                            OnPropertyChanged("CalendarVisibility")
                            OnPropertyChanged("ListVisibility")
                            Try
                                UpdateCalendar()
                            Catch ex As Exception
                                TORTERIO.LogHandler.LogError(GetType(InfoListViewModel), "Fehler beim Anzeigen des Kalenders!", ex)
                            End Try

                        End If

                        If Not IsDBNull(sDR("Zoom")) Then
                            SelectedZoom = sDR("Zoom")
                        Else
                            SelectedZoom = 1
                        End If
                    End If

                Else
                    ' Without a saved view the zoom is reset to 100% on each load.
                    SelectedZoom = 1
                End If

                Me.Filters = tFilters

                Me.m_AllowChanges = True
                ' Ticks "Alle Filter" through the setter when asked to and nothing is ticked,
                ' which also runs a refresh.
                If selectFirstFilter AndAlso Me.Filters IsNot Nothing AndAlso Me.Filters.Count > 0 Then
                    If Me.CurrentFilters Is Nothing OrElse Me.CurrentFilters.Count = 0 Then
                        Me.CurrentFilters = New List(Of spFilter)({Me.FilterAll})
                    End If
                End If
            End If

            ' The new selection is rebuilt by display name, because the entries are new objects.
            ' For example, a previously ticked "Offene" selects the new "Offene". With no previous
            ' selection, "Alle Filter" is chosen.
            Dim after = New List(Of spFilter)
            If Not Me.Filters Is Nothing AndAlso Me.Filters.Count > 0 Then
                If selectedFiltersBefore Is Nothing OrElse selectedFiltersBefore.Count = 0 Then
                    after.Add(Me.FilterAll)
                Else
                    For Each cFilter In Me.Filters
                        For Each oFilter In selectedFiltersBefore
                            If Not cFilter Is Nothing AndAlso cFilter.DisplayName = oFilter.DisplayName Then
                                after.Add(cFilter)
                                Exit For
                            End If
                        Next
                    Next
                End If

                ' Sets the flags directly, without the setter, on new entries whose names were
                ' ticked in the old list.
                If Not selectedFiltersAfter Is Nothing AndAlso selectedFiltersAfter.Count > 0 Then
                    For Each cFilter In Me.Filters
                        For Each oFilter In selectedFiltersAfter
                            If Not cFilter Is Nothing AndAlso cFilter.DisplayName = oFilter.DisplayName Then
                                cFilter.ShowInCalender = True
                                Exit For
                            End If
                        Next
                    Next
                End If
            End If

            ' Runs the setter, which normalises the selection and refreshes the data when changes
            ' are allowed. When no provider is set, changes stay suppressed here and nothing is
            ' refreshed.
            Me.CurrentFilters = after

        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(InfoListViewModel), "Fehler beim Laden der Filter!", ex)
        Finally
            Me.m_AllowChanges = True
            If Me.m_TaskTokensFilterCount Is Nothing Then
                Me.m_TaskTokensFilterCount = New Dictionary(Of Guid, Threading.CancellationTokenSource)
            End If
            ' Cancels every running count pass before starting a new one, so only the newest pass
            ' updates the counts.
            If Me.m_TaskTokensFilterCount.Count > 0 Then
                For Each cts In Me.m_TaskTokensFilterCount.Values
                    cts.Cancel()
                Next

            End If
            Dim NewKey As Guid = Guid.NewGuid
            Me.m_TaskTokensFilterCount.Add(NewKey, New Threading.CancellationTokenSource())
            ' Not awaited, so LoadFilters returns while counting continues on later awaits.
            LoadFilterCount(NewKey)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the table before loading, so rows from earlier passes are dropped. The list is
    ''' sorted by SortDate in ascending order.
    ''' </summary>
    Public Sub LoadModules(filters As List(Of spFilter), reload As Boolean)
        Me.m_Data = Nothing
        Me.Hinweis = ""
        GenerateTable()

        Me.Data = Me.m_DataTable.DefaultView
        Me.Data.Sort = "SortDate"

        LoadData(filters, reload)
    End Sub

    ''' <summary>
    ''' Cancels all running load passes, registers a new token and starts LoadDataAsync without
    ''' waiting for it.
    ''' </summary>
    Private Sub LoadData(filters As List(Of spFilter), reload As Boolean)
        Try
            Dim newKey As Guid = Guid.NewGuid
            If Me.m_TaskTokens Is Nothing Then
                Me.m_TaskTokens = New Dictionary(Of Guid, Threading.CancellationTokenSource)
            End If
            If Me.m_TaskTokens.Count > 0 Then
                For Each cts In Me.m_TaskTokens.Values
                    cts.Cancel()
                Next

            End If
            Me.m_TaskTokens.Add(newKey, New Threading.CancellationTokenSource())
            Me.LoadDataAsync(filters, reload, newKey)
        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(InfoListViewModel), "Fehler beim Laden der Daten!", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Turns one provider result row into a row of the shared table. Provider-specific columns are
    ''' copied only when the provider names them and the result has them. Values that fail
    ''' conversion are skipped, and the cell stays DBNull.
    ''' </summary>
    Private Sub CreateDataRow(data As DataRowView, dataTable As DataTable, provider As ISearchProvider, providerImg As BitmapImage, filter As spFilter)

        Dim dataRow As DataRow = dataTable.NewRow()

        dataRow("Modul") = provider.PluginName
        dataRow("ModulName") = provider.PluginName
        dataRow("ModulIcon") = providerImg
        dataRow("ModulInfo") = provider.PluginName
        dataRow("Data") = data
        ' The Filter column holds the text of all cells of the result row joined together (see
        ' CreateFilterFromRow).
        dataRow("Filter") = CreateFilterFromRow(data.Row)
        If provider.SortDateColumn IsNot Nothing AndAlso provider.SortDateColumn <> "" Then
            If data.Row.Table.Columns.Contains(provider.SortDateColumn) Then
                ' An empty or null date leaves SortDate as DBNull. Such rows sort before dated
                ' ones and never appear in the calendar.
                If data(provider.SortDateColumn) IsNot Nothing AndAlso Not IsDBNull(data(provider.SortDateColumn)) AndAlso data(provider.SortDateColumn).ToString <> "" Then
                    Try
                        dataRow("SortDate") = data(provider.SortDateColumn)
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If
        ' The color comes from the filter, so all hits of one filter share a color in the list and
        ' the calendar.
        dataRow("ModulColor") = filter.Color

        If provider.ItemIDColumn IsNot Nothing AndAlso provider.ItemIDColumn <> "" Then
            If data.Row.Table.Columns.Contains(provider.ItemIDColumn) Then
                Try
                    dataRow("ItemID") = data(provider.ItemIDColumn)
                Catch ex As Exception

                End Try
            End If
        End If
        If provider.ItemTitleColumn IsNot Nothing AndAlso provider.ItemTitleColumn <> "" Then
            If data.Row.Table.Columns.Contains(provider.ItemTitleColumn) Then
                Try
                    dataRow("ItemTitle") = data(provider.ItemTitleColumn)
                Catch ex As Exception

                End Try
            End If
        End If
        dataTable.Rows.Add(dataRow)
    End Sub

    ''' <summary>
    ''' Sets "Alle Filter" to the sum of the other counts. For example, counts of 3 and 5 give 8.
    ''' </summary>
    Private Sub UpdateFilterAllCount()
        Me.FilterAll.ResultCount = 0
        If Not Me.Filters Is Nothing AndAlso Me.Filters.Count > 0 Then
            For Each tFilter In Me.Filters
                If Not tFilter Is Nothing AndAlso Not tFilter Is FilterAll Then
                    Me.FilterAll.ResultCount += tFilter.ResultCount
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Matches the provider's Name, not its DisplayName, ignoring case. Returns Nothing when no
    ''' provider matches.
    ''' </summary>
    Private Function GetProviderByName(providerName As String) As ISearchProvider
        Dim provider As ISearchProvider = Nothing
        If Me.Providers IsNot Nothing Then
            For Each cProvider In Me.Providers
                If Not cProvider Is Nothing Then
                    If cProvider.Name.ToLower = providerName.ToLower Then
                        provider = cProvider
                        Exit For
                    End If
                End If
            Next
        End If
        Return provider
    End Function


    ''' <summary>
    ''' Matches the PluginName ignoring case. Returns Nothing when no provider matches.
    ''' </summary>
    Private Function GetProviderByModulName(modulName As String) As ISearchProvider
        Dim provider As ISearchProvider = Nothing
        If Me.Providers IsNot Nothing Then
            For Each cProvider In Me.Providers

                If Not cProvider Is Nothing Then
                    If cProvider.PluginName?.ToLower = modulName.ToLower Then
                        provider = cProvider
                        Exit For
                    End If
                End If
            Next
        End If
        Return provider
    End Function

    ''' <summary>
    ''' With nothing ticked, "Alle Filter" is selected first. When changes are allowed, the setter
    ''' refreshes once, and LoadModules then rebuilds the table again. reload True makes each filter
    ''' search again instead of using its cache.
    ''' </summary>
    Public Sub Refresh(reload As Boolean)
        Try
            If Me.CurrentFilters Is Nothing OrElse Me.CurrentFilters.Count = 0 Then
                If Not Me.Filters Is Nothing AndAlso Me.Filters.Count > 0 Then
                    Me.CurrentFilters = New List(Of spFilter)({Me.FilterAll})
                End If
            End If
            LoadModules(CurrentFilters.ToList, reload)

        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(InfoListViewModel), "Fehler beim Laden der Daten!", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The schema every row must match. CreateDataRow and the error row in LoadFilterData fill
    ''' these columns by name; Status, StatusText and StatusColor are not filled in this class.
    ''' </summary>
    Private Sub GenerateTable()
        m_DataTable = New DataTable()
        m_DataTable.Columns.Add("Modul", GetType(String))
        m_DataTable.Columns.Add("ModulName", GetType(String))
        m_DataTable.Columns.Add("ModulIcon", GetType(BitmapImage))
        m_DataTable.Columns.Add("ModulInfo", GetType(String))
        m_DataTable.Columns.Add("Data", GetType(DataRowView))
        m_DataTable.Columns.Add("Filter", GetType(String))
        m_DataTable.Columns.Add("Status", GetType(Integer))
        m_DataTable.Columns.Add("StatusText", GetType(String))
        m_DataTable.Columns.Add("StatusColor", GetType(String))
        m_DataTable.Columns.Add("SortDate", GetType(DateTime))
        m_DataTable.Columns.Add("ModulColor", GetType(String))
        m_DataTable.Columns.Add("ItemID", GetType(String))
        m_DataTable.Columns.Add("ItemTitle", GetType(String))
    End Sub

    ''' <summary>
    ''' Joins the text of each cell with no separator. For example, "A" and 5 give "A5". A cell
    ''' whose ToString throws is skipped.
    ''' </summary>
    Private Function CreateFilterFromRow(row As DataRow) As String
        Dim resultText As String = ""
        For Each rowItem In row.ItemArray
            Try
                resultText += rowItem.ToString

            Catch ex As Exception

            End Try
        Next

        Return resultText
    End Function

    ''' <summary>
    ''' Reacts to checkbox and loading changes on "Alle Filter" and on the display entries, but only
    ''' while changes are allowed.
    ''' </summary>
    Private Sub FilterPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If Me.m_AllowChanges Then
            If e.PropertyName = "ShowInCalender" Then
                ' When "Alle Filter" is ticked, every ticked filter and FilterAll itself are
                ' unticked, each unticking re-entering this handler. Refresh then finds no
                ' selection and ticks "Alle Filter" alone.
                If sender Is Me.FilterAll Then
                    If Me.FilterAll.ShowInCalender Then
                        Me.CurrentFilters.ForEach(Sub(fil) fil.ShowInCalender = False)
                        Me.FilterAll.ShowInCalender = False
                    End If
                End If

                ' Assigning the property to itself runs the setter, which drops "Alle Filter" when
                ' other filters are ticked and refreshes the data.
                Me.CurrentFilters = Me.CurrentFilters
                UpdateCalendar()
            End If
            ' When a filter finishes loading, the calendar is redrawn if that filter or "Alle
            ' Filter" is ticked.
            If e.PropertyName = "IsLoading" Then
                If Not DirectCast(sender, spFilter).IsLoading Then
                    If DirectCast(sender, spFilter).ShowInCalender OrElse Me.FilterAll.ShowInCalender Then
                        UpdateCalendar()
                    End If

                End If
            End If
        End If
    End Sub

#Region "Commands"
    ''' <summary>
    ''' Refresh(True) searches every selected filter again, bypassing the per-mode cache.
    ''' </summary>
    Private m_CommandRefresh As New Prism.Commands.DelegateCommand(Of Object)(AddressOf OnRefresh, AddressOf OnCanRefresh)
    Public ReadOnly Property CommandRefresh As Prism.Commands.DelegateCommand(Of Object)
        Get
            Return Me.m_CommandRefresh
        End Get
    End Property

    Private Sub OnRefresh(param As Object)
        Me.Refresh(True)
    End Sub
    Private Function OnCanRefresh(param As Object) As Boolean
        Return True
    End Function

    Private m_CommandOpenGraphic As New Prism.Commands.DelegateCommand(Of Object)(AddressOf OnOpenGraphic, AddressOf OnCanOpenGraphic)
    Public ReadOnly Property CommandOpenGraphic As Prism.Commands.DelegateCommand(Of Object)
        Get
            Return Me.m_CommandOpenGraphic
        End Get
    End Property

    Private Sub OnOpenGraphic(param As Object)
        Try
            ' Writes a session flag that other parts of the application read; failures are shown
            ' in a message box.
            TORTERIO.SessionService.Set("RKVView_ViewerDoc_Foreground", 1)
        Catch Ex As Exception
            MsgBox("Fehler beim Wechseln zur Grafik!" + vbNewLine + Ex.ToString, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Grafik anzeigen...")
        End Try
    End Sub

    Private Function OnCanOpenGraphic(param As Object) As Boolean
        Return True
    End Function

    Private m_CommandShowCalendar As New Prism.Commands.DelegateCommand(Of Object)(AddressOf OnShowCalendar, AddressOf OnCanShowCalendar)
    Public ReadOnly Property CommandShowCalendar As Prism.Commands.DelegateCommand(Of Object)
        Get
            Return Me.m_CommandShowCalendar
        End Get
    End Property

    ''' <summary>
    ''' Toggles between calendar and list, then rebuilds the appointments. Appointments are built
    ''' only while the calendar is visible.
    ''' </summary>
    Private Sub OnShowCalendar(param As Object)
        If m_CalendarVisibility = Visibility.Visible Then
            m_CalendarVisibility = Visibility.Collapsed
            m_ListVisibility = Visibility.Visible
        ElseIf m_CalendarVisibility = Visibility.Collapsed Then
            m_CalendarVisibility = Visibility.Visible
            m_ListVisibility = Visibility.Collapsed
        End If
        OnPropertyChanged("CalendarVisibility")
        OnPropertyChanged("ListVisibility")
        Try
            UpdateCalendar()
        Catch ex As Exception
            TORTERIO.LogHandler.LogError(GetType(InfoListViewModel), "Fehler beim Anzeigen des Kalenders!", ex)
        End Try
    End Sub

    Private Function OnCanShowCalendar(param As Object) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Runs LoadFilters. Without a can-execute delegate, Prism's DelegateCommand is always enabled.
    ''' </summary>
    Private m_CommandReloadView As New Prism.Commands.DelegateCommand(Of Object)(AddressOf LoadFilters)
    Public ReadOnly Property CommandReloadView As Prism.Commands.DelegateCommand(Of Object)
        Get
            Return Me.m_CommandReloadView
        End Get
    End Property

    Private m_CommandSaveView As New Prism.Commands.DelegateCommand(Of Object)(AddressOf OnSaveView)
    Public ReadOnly Property CommandSaveView As Prism.Commands.DelegateCommand(Of Object)
        Get
            Return Me.m_CommandSaveView
        End Get
    End Property

    ''' <summary>
    ''' After the user confirms, stores provider, mode, ticked filter UIDs, zoom and calendar flag
    ''' for the current user. An existing row is updated and otherwise a new one is inserted.
    ''' </summary>
    Private Sub OnSaveView(param As Object)
        If MsgBox("Wollen Sie diese Ansicht speichern?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information) = MsgBoxResult.Yes Then
            Dim EyesUids As String = ""
            Dim sDR As DataRow = TORTERIO.BLL.FMStartPage.GetSavedViewFromDB(Me.m_datasource, DRARALIOSecurityProvider.CurrentUser.ID)
            Dim provider As String = Me.CurrentProvider(True).DisplayName
            Dim modus As String = Me.SelectedModus.ToString
            Dim defaultGuid As String = Guid.Empty.ToString
            Dim bm As New TORTERIO.BLL.InsertUpateManager(Me.m_datasource, "T_FM_Startseite_Filter")
            'Selected filters
            For Each filter As spFilter In m_Filters
                ' For each ticked entry, the UID of its sub-filter for the current mode is stored,
                ' or of its Guid.Empty sub-filter otherwise. For example, two ticked entries give
                ' "u1;u2;".
                If filter.ShowInCalender AndAlso filter.SubFilters.Count > 0 Then
                    If filter.SubFilters.Keys.Contains(modus) Then
                        EyesUids += filter.SubFilters(modus).UID & ";"
                    ElseIf filter.SubFilters.Keys.Contains(defaultGuid) Then
                        EyesUids += filter.SubFilters(defaultGuid).UID & ";"
                    End If
                End If
            Next

            bm.AddDataParameter("Provider", provider)
            bm.AddDataParameter("Modus", modus)
            bm.AddDataParameter("EyesUID", EyesUids)
            bm.AddDataParameter("Zoom", SelectedZoom)
            'Calender
            If Me.CalendarVisibility = Visibility.Visible Then
                bm.AddDataParameter("ShowCalender", True)
            Else
                bm.AddDataParameter("ShowCalender", False)
            End If
            If sDR IsNot Nothing Then
                bm.AddWhereParameter("UserID", DRARALIOSecurityProvider.CurrentUser.ID)
                bm.PerformUpdate()
            Else
                bm.AddDataParameter("UserID", DRARALIOSecurityProvider.CurrentUser.ID)
                bm.PerformInsert()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces the appointment collection instead of editing it, so the view binds anew. While the
    ''' calendar is hidden, the property stays Nothing.
    ''' </summary>
    Public Sub UpdateCalendar()
        If Not CalendarAppointments Is Nothing Then
            CalendarAppointments.Clear()
            CalendarAppointments = Nothing
        End If
        If m_CalendarVisibility = Visibility.Visible Then

            Dim newCalendarAppointments As New ObservableCollection(Of Appointment)
            If Me.Data.Count > 0 Then
                For Each dv In Me.Data
                    ' Only rows with a date inside the range are shown, including both limits.
                    ' Each appointment starts and ends on that date.
                    If Not IsDBNull(dv("SortDate")) AndAlso CalendarMinDate <= dv("SortDate") AndAlso CalendarMaxDate >= dv("SortDate") Then
                        Dim MColor As String = ""
                        If Not dv("ModulColor").ToString = String.Empty Then
                            MColor = dv("ModulColor").ToString()
                        Else
                            ' Rows without a filter color are drawn in opaque white.
                            MColor = "#FFFFFFFF"
                        End If
                        newCalendarAppointments.Add(New Appointment(dv("ItemTitle").ToString(), CDate(dv("SortDate")), CDate(dv("SortDate")), dv("Modul"), New SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString(MColor), System.Windows.Media.Color)), dv("ItemID").ToString, Nothing, dv))
                    End If
                Next
            End If
            CalendarAppointments = newCalendarAppointments
        End If
    End Sub

    Private m_CommandRefreshProviders As New Prism.Commands.DelegateCommand(Of Object)(AddressOf OnRefreshProviders, AddressOf OnCanRefreshProviders)
    Public ReadOnly Property CommandRefreshProviders As Prism.Commands.DelegateCommand(Of Object)
        Get
            Return Me.m_CommandRefreshProviders
        End Get
    End Property

    Private Sub OnRefreshProviders(param As Object)
        ' Reloads the providers while keeping the current provider instance, and reloads the
        ' modes.
        LoadSearchProviders()
    End Sub
    Private Function OnCanRefreshProviders(param As Object) As Boolean
        Return True
    End Function

    Private m_CommandEditFilter As New Prism.Commands.DelegateCommand(Of Object)(AddressOf OnEditFilter, AddressOf OnCanEditFilter)
    Public ReadOnly Property CommandEditFilter As Prism.Commands.DelegateCommand(Of Object)
        Get
            Return Me.m_CommandEditFilter
        End Get
    End Property

    ''' <summary>
    ''' A real filter entry opens the editor for its sub-filter in the current mode, by UID. Any
    ''' other parameter, including "Alle Filter", opens an empty filter dialog.
    ''' </summary>
    Private Sub OnEditFilter(param As Object)
        Try
            If param IsNot Nothing AndAlso TypeOf param Is spFilter AndAlso Not param Is FilterAll Then
                Dim filToEdit As spFilter = CType(param, spFilter)
                ViewSavedSearchViewModel.EditFilter(filToEdit.GetModusFilter(Me.SelectedModus).UID.ToString, m_datasource, m_Container)
            Else
                Dim customFilterViewModel As New ViewSavedSearchViewModel(m_datasource)
                Dim viewSavedSearchWindow As FDialog = FDialog.CreateDialog(Of ViewSavedSearch)("Filter...", m_Container)
                viewSavedSearchWindow.UIPart.ViewModel = customFilterViewModel
                viewSavedSearchWindow.SizeToContent = SizeToContent.Height
                viewSavedSearchWindow.WindowStartupLocation = WindowStartupLocation.CenterScreen
                viewSavedSearchWindow.ShowDialog()
            End If
        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(GenericSearchSurfaceViewModel), "Fehler beim Laden der Filter.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' GroupLevel up to 100 may edit any filter. Up to 500 only one's own filters or "Alle Filter";
    ''' above 500 none. For example, level 300 with another user's filter gives False. A non-filter
    ''' parameter whose text is "true" in any case enables the command.
    ''' </summary>
    Private Function OnCanEditFilter(param As Object) As Boolean
        If Not param Is Nothing Then
            If TypeOf (param) Is spFilter Then
                Select Case Me.m_SecPolicy.GroupLevel
                    Case Is <= 100
                        Return True
                    Case Is <= 500
                        Dim selfilter As spFilter = CType(param, spFilter)
                        If (Not selfilter Is Nothing) AndAlso (selfilter.UserID = TORTERIO.PlugInLib.PlugInManager.Instance.SecurityProvider.CurrentUser.ID OrElse selfilter Is FilterAll) Then
                            Return True
                        End If
                End Select
            ElseIf param.ToString.ToLower = "true" Then
                Return True
            End If
        End If
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Searches a copy of the current view, in sort order, for the first row with the given ItemID
    ''' and module. It returns an item bound to that row and its source result row, or Nothing.
    ''' </summary>
    Friend Function GetInfoItem(itemID As String, modulName As String) As ucInfoItem
        Dim row = (From drv As DataRowView In Me.Data.ToTable.DefaultView Where drv("ItemID").ToString = itemID And drv("Modul").ToString = modulName).FirstOrDefault()
        If row IsNot Nothing Then
            Dim Result As New ucInfoItem() With {.ModulContentDataContext = row("Data"), .DataContext = row}
            Return Result
        End If
        Return Nothing
    End Function
#Region "INotifyPropertyChanged"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Exceptions thrown by handlers are swallowed, so a failing binding does not stop the setter
    ''' that raised the event.
    ''' </summary>
    Public Sub OnPropertyChanged(Name As String)
        Try
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Name))
        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Async"
    ''' <summary>
    ''' Loads the filters one after another, each awaited, so rows are appended filter by filter. A
    ''' list containing "Alle Filter" expands to every loaded filter. As an Async Sub, its errors
    ''' are reported here, not to the caller.
    ''' </summary>
    Private Async Sub LoadDataAsync(filters As List(Of spFilter), reload As Boolean, tokenKey As Guid)
        Dim cts As System.Threading.CancellationTokenSource = Nothing
        If Me.m_TaskTokens.ContainsKey(tokenKey) Then
            cts = Me.m_TaskTokens(tokenKey)
        End If

        Try
            ' The token may already be cancelled if LoadData was called again before this pass
            ' started running.
            If cts Is Nothing OrElse cts.IsCancellationRequested Then
                Exit Try
            End If
            If Not filters Is Nothing AndAlso filters.Count > 0 Then
                Dim Filterlist As List(Of spFilter) = filters
                If filters.Contains(Me.FilterAll) Then
                    Filterlist = Me.Filters
                End If
                For Each tFilter As spFilter In Filterlist
                    If tFilter Is Me.FilterAll Then
                        Continue For
                    End If
                    If cts Is Nothing OrElse cts.IsCancellationRequested Then
                        Exit For
                    End If

                    Await LoadFilterData(tFilter, reload, cts.Token)
                Next
            End If
        Catch ex As OperationCanceledException

        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(InfoListViewModel), "Fehler beim Laden der Daten!", ex)
        Finally
            ' Removes only its own key, so the token of a newer pass stays registered.
            If Me.m_TaskTokens.ContainsKey(tokenKey) Then
                Me.m_TaskTokens.Remove(tokenKey)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a parameter list from the provider's parameters through Copy. It sets each value from
    ''' the mode filter's stored values by parameter name. Parameters with no stored value stay
    ''' Nothing. Returns Nothing when the provider, the filter or its mode filter is missing.
    ''' </summary>
    Private Async Function SearchProvider(provider As ISearchProvider, filter As spFilter, Optional ct As Threading.CancellationToken = Nothing) As Task(Of ISearchResultList)
        Dim foundList As ISearchResultList = Nothing
        If Not provider Is Nothing AndAlso Not filter Is Nothing Then
            Dim tFilter As spFilter = filter.GetModusFilter(Me.SelectedModus)
            If Not tFilter Is Nothing Then
                Dim tParams = New List(Of ISearchParameter)
                For Each tItem In provider.Parameters
                    tParams.Add(tItem.Copy())
                Next

                If Not tParams Is Nothing Then
                    For Each tEntry In tParams
                        tEntry.Value = Nothing
                        If tFilter.FilterValues?.ContainsKey(tEntry.Name) Then
                            Dim fvalue As FilterValue = tFilter.FilterValues(tEntry.Name)
                            If tEntry.DataType Is GetType(Boolean) Then
                                ' Boolean parameters are converted from the stored value, for
                                ' example "True" becomes True; other types take the value as
                                ' stored.
                                tEntry.Value = CBool(fvalue.Value)
                            Else
                                tEntry.Value = fvalue.Value
                            End If
                            tEntry.IsInverted = fvalue.Inverted
                            tEntry.IsOrConnected = fvalue.IsOrConnected
                        End If
                    Next

                End If
                ' ExactSearch comes from the mode filter, and the token lets a newer pass stop
                ' this search.
                foundList = Await ProviderSearch.SearchAsync(provider, tParams, tFilter.ExactSearch, ct)
            End If
        End If
        Return foundList
    End Function

    ''' <summary>
    ''' Loads one filter into the table. A cached result for the current mode is reused unless
    ''' reload is set, and a fresh result is cached and counted. Each hit becomes a table row. When
    ''' the filter's provider cannot be found, an error row is added instead.
    ''' </summary>
    Private Async Function LoadFilterData(filter As spFilter, reload As Boolean, Optional ct As Threading.CancellationToken = Nothing) As Task
        Try
            If Not filter Is Nothing Then
                filter.IsLoading = True

                Dim foundList As ISearchResultList = filter.GetCachedSearch(Me.SelectedModus.ToString)

                Dim providerIcon As BitmapImage
                Dim provider As ISearchProvider = Me.GetProviderByName(filter.GetModusFilter(Me.SelectedModus).ProviderName)
                If provider IsNot Nothing Then
                    providerIcon = InfoItemViewModel.ToBitmapImage(provider.PluginIcon)

                    ' A default token can never be cancelled, so comparing with Nothing lets the
                    ' method run without a token.
                    If (foundList Is Nothing OrElse reload = True) AndAlso (ct = Nothing OrElse Not ct.IsCancellationRequested) Then
                        foundList = Await Me.SearchProvider(provider, filter, ct)
                    Else
                        ' Reached both when cached results are used and when the token is already
                        ' cancelled.
                        Me.Hinweis = "Diese Anzeige ist möglicherweise nicht mehr Aktuell!"
                    End If

                    If Not foundList Is Nothing AndAlso (ct = Nothing OrElse Not ct.IsCancellationRequested) Then
                        Dim dataView As DataView = foundList.GetBindableView()

                        filter.ResultCount = foundList.Count
                        filter.SetCachedSearch(Me.SelectedModus.ToString, foundList)

                        If dataView IsNot Nothing Then
                            Dim dataRow As DataRowView
                            For Each dataRow In dataView
                                If ct = Nothing OrElse Not ct.IsCancellationRequested Then

                                    Me.CreateDataRow(dataRow, Me.m_DataTable, provider, providerIcon, filter)
                                Else
                                    ' Stops adding rows for a cancelled pass; Finally still clears
                                    ' the loading flag and updates the total.
                                    Exit Try
                                End If
                            Next
                        End If
                    End If
                Else
                    ' The error row fills only the text and icon columns; SortDate stays DBNull,
                    ' so the row never reaches the calendar.
                    Dim errorRow As DataRow = Me.m_DataTable.NewRow()
                    errorRow("Modul") = "ErrorModul"
                    errorRow("ModulName") = "Fehler"
                    errorRow("ModulIcon") = InfoItemViewModel.ToBitmapImage(My.Resources.ProgressError)
                    errorRow("ModulInfo") = "Fehler"
                    errorRow("Filter") = "Es konnten keine Daten gefunden werden!" + vbNewLine + "Stellen Sie sicher das das entsprechende Modul geöffnet ist und laden Sie die Anzeige neu."
                    Me.m_DataTable.Rows.Add(errorRow)
                End If
            End If
        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(InfoListViewModel), "Fehler beim Laden der Daten!", ex)
        Finally
            ' Runs after every filter, even on error or when cancelled midway, on the UI thread
            ' that the awaits return to, where LoadFilterCount also counts.
            If Not filter Is Nothing Then
                filter.IsLoading = False
            End If
            Me.UpdateFilterAllCount()
        End Try

    End Function
#End Region


End Class
