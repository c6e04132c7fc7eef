Imports GarlaRen
Imports TORTERIO

''' <summary>
''' Each tile's view model as ucInfoItem creates it from the found row: its status, and its open
''' command run as the tile's button runs it, with the session values that the host reads.
''' </summary>
Public Class ItemViewModelTests

    ''' <summary>
    ''' Builds a one-row table from name/value pairs and returns that row's view, the form in which
    ''' a tile's view model receives its found row. Each column takes the runtime type of its value,
    ''' so Row("ID", 7, "StatusNum", 2) gives two Integer columns and the single row (7, 2).
    ''' </summary>
    Private Shared Function Row(ParamArray columnsAndValues As Object()) As DataRowView
        Dim table As New DataTable
        For i = 0 To columnsAndValues.Length - 1 Step 2
            table.Columns.Add(CStr(columnsAndValues(i)), columnsAndValues(i + 1).GetType)
        Next
        ' Picks the values at the odd positions: for four arguments, Range(0, 2) yields 0 and 1,
        ' which map to positions 1 and 3.
        table.Rows.Add(Enumerable.Range(0, columnsAndValues.Length \ 2).Select(Function(i) columnsAndValues(2 * i + 1)).ToArray)
        Return table.DefaultView(0)
    End Function

    ''' <summary>
    ''' Runs the open command only when CanExecute allows it, so a test sees the same outcome as
    ''' clicking the tile's button.
    ''' </summary>
    Private Shared Sub ClickOpen(item As BaseItemViewModel)
        If item.CommandOpenItem.CanExecute(Nothing) Then item.CommandOpenItem.Execute(Nothing)
    End Sub

    ''' <summary>
    ''' Each case holds the view model and its expected Status, StatusText and StatusColor. It then
    ''' gives the module that must come to the front, the session key that module reads, and the
    ''' record id it must find there. Ids of several parts are joined with semicolons, so rkv_id 3
    ''' and jahr 2025 give "3;2025".
    ''' </summary>
    Public Shared ReadOnly Property Tiles As IEnumerable(Of Object())
        Get
            Return {
                New Object() {New SpAuftragItemViewModel(Row("ID", 7, "StatusNum", 2)), 2, "Erledigt", "#008000", "Auftragsverwaltung", "Auftrag_SetAuftragEdit", "7"},
                New Object() {New SpAbfallItemViewModel(Row("rkv_id", 3, "jahr", 2025, "Quittiert", False)), 0, "nicht Quittiert", "#FF0000", "Abfallmanagement", "Abfall_ShowSummenEingabe", "3;2025"},
                New Object() {New SpEnergiegItemViewModel(Row("EBB_ID", 4, "jahr", 2024, "BezAbgeschlossen", True, "abgeschlossen", 1)), 0, "Abeschlossen", "#008000", "EnergiemangementExterneEingabe", "EnergieEx_ShowZaehler", "4;2024"},
                New Object() {New SpLigItemViewModel(Row("LIEGID", 5, "JAHR", 2023, "QUARTAL", 2, "ABSCHLUSS", False)), 0, "Offen", "#FF0000", "Immobilienberichte", "LIGInv_ShowQuartal", "5;2023;2"},
                New Object() {New SpRechteItemViewModel(Row("id", 6, "Quittiert", -1)), -1, "Quittiert", "#008000", "Umweltmanagement", "Umw_ShowRechtsregister", "6"},
                New Object() {New SpBrandschutzItemViewModel(Row("ID", 8, "Erledigt", False)), 0, "Offen", "#FF0000", "Brandschutz", "Brandschutz_ShowMassnahme", "8"},
                New Object() {New SpDocItemViewModel(Row("ID", 9, "Freigegeben", True)), 1, "Freigegeben", "#008000", "Dokumentenmanagement", "Doc_ShowDokument", "9"},
                New Object() {New SpProjektItemViewModel(Row("ID", 10, "Abgeschlossen", False)), 0, "Offen", "#FF0000", "Projektmanagement", "Projekt_ShowProjekt", "10"},
                New Object() {New SpAlarmItemViewModel(Row("ID", 11, "Quittiert", True)), 1, "Quittiert", "#008000", "Alarmierungsmanagement", "Alarm_ShowAlarm", "11"},
                New Object() {New SpWartungItemViewModel(Row("ID", 12, "Erledigt", False)), 0, "Fällig", "#FF0000", "Wartungen", "Wartung_ShowWartung", "12"}
            }
        End Get
    End Property

    <Theory, MemberData(NameOf(Tiles))>
    Public Sub TileShowsItsStatusAndOpensItsRecordInItsModule(item As BaseItemViewModel, status As Integer, text As String, color As String, modul As String, key As String, id As String)
        ' Compared as text arrays, so one assertion checks all three status values together.
        Assert.Equal({status.ToString, text, color}, {item.Status.ToString, item.StatusText, item.StatusColor})

        ClickOpen(item)

        ' The session values are shared by every test, but each case names a different module and
        ' key, so a value left behind by another case cannot match.
        Assert.Equal(modul, SessionService.Get("RKVView_Plugin_Foreground"))
        Assert.Equal(id, SessionService.Get(key))
    End Sub

    <Fact>
    Public Sub ItemWithoutRowOpensNothing()
        ' Seeds the foreground key first, so an unchanged value afterwards shows that the click
        ' opened nothing.
        SessionService.Set("RKVView_Plugin_Foreground", "Startseite")
        Dim item As New SpAuftragItemViewModel(Nothing)

        ClickOpen(item)

        Assert.Equal("Startseite", SessionService.Get("RKVView_Plugin_Foreground"))
    End Sub

    <Fact>
    Public Sub ErrorTileTellsOfTheErrorInRedAndCannotOpen()
        Dim item As New SpErrorItemViewModel(Nothing)

        Assert.Equal("#FF0000", item.StatusColor)
        Assert.StartsWith("Fehler", item.StatusText)
        Assert.False(item.CommandOpenItem.CanExecute(Nothing))
    End Sub

    <Fact>
    Public Sub AcknowledgedLawCountsOnlyAsMinusOne()
        ' Only -1 in Quittiert reads as acknowledged; 1 gives "nicht Quittiert".
        Assert.Equal("nicht Quittiert", New SpRechteItemViewModel(Row("id", 1, "Quittiert", 1)).StatusText)
    End Sub

    <Fact>
    Public Sub UnreadableStatusLeavesTheStatusEmpty()
        ' A status that is not a number leaves StatusText empty but still lets the tile open.
        Dim item As New SpAuftragItemViewModel(Row("ID", 7, "StatusNum", "unbekannt"))

        Assert.Null(item.StatusText)
        Assert.True(item.CommandOpenItem.CanExecute(Nothing))
        ' A row without the ABSCHLUSS column also leaves the text empty.
        Assert.Null(New SpLigItemViewModel(Row("LIEGID", 5, "JAHR", 2023, "QUARTAL", 2)).StatusText)
    End Sub

End Class
