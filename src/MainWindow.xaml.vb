' Loads an exported collection XML in the background through ProData, checks every profile that is
' not a box set parent with a series of IsMissing tests, and adds one row to m_Table for each
' profile with at least one gap. The checkboxes in wrpChecks, joined by m_Logic, become a DataView
' row filter on that table. The order of calls is fixed: MainWindow_Loaded creates the table, then
' mnuOpen_Click starts the load, and the completion handler calls Run, which calls ExamineProfile
' and then SetFilter. Editing or selecting a row goes to clsJolie or clsProfiler depending on
' clsSettings.UseHttpJolie, and is refused while a window of class TfrmDVDEdit exists.
Imports System.ComponentModel
Imports System.IO
Imports AutoIt
Imports ProfilerData
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Controls

Public Class MainWindow

#Region "Global Variables"

    ''' <summary>
    ''' Taken from the loader when loading completes; Run walks its values and the status line shows
    ''' its count.
    ''' </summary>
    Private m_Dict As Dictionary(Of String, clsProfile)
    Private m_List() As ProData.TitleID
    ''' <summary>
    ''' Word placed between the filter clauses in SetFilter; only "AND" and "OR" are ever assigned.
    ''' </summary>
    Private m_Logic As String = "OR"
    ''' <summary>
    ''' Kept as a field so the completion handler can read the dictionary from the same loader that
    ''' raised the event.
    ''' </summary>
    Private m_objData As ProData
    ''' <summary>
    ''' Holds the summary window opened by OpenSummary; MainWindow_Activated closes it and clears
    ''' this field once the external edit window has gone.
    ''' </summary>
    Private m_Summary As winSummary
    ''' <summary>
    ''' Built by InitiateDataTable with the columns ID, CollNr, Title and Missing in that order;
    ''' SetFilter, GetSelectedRowID, cmnuImdb_Click and OpenSummary rely on these positions.
    ''' </summary>
    Private m_Table As DataTable

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Every click rebuilds the whole filter from the current state of all boxes, so no handler has
    ''' to track what changed.
    ''' </summary>
    Private Sub CheckBoxes_Click(sender As Object, e As Windows.RoutedEventArgs) Handles ChkRating.Click,
        ChkAspect.Click, ChkAudio.Click, ChkCaseType.Click, ChkCast.Click, ChkCollNr.Click, ChkColorFormat.Click, ChkCoO.Click,
        ChkCrew.Click, ChkDisc.Click, ChkGenres.Click, ChkMediaCompanies.Click, ChkOverview.Click, ChkProdYear.Click, ChkSubtitles.Click,
        ChkRelease.Click, ChkRunTime.Click, ChkStudios.Click, ChkVideoDimensions.Click

        SetFilter()
    End Sub

    Private Sub rboAND_Click(sender As Object, e As RoutedEventArgs) Handles rboAND.Click
        ' The logic is set before SetFilter so the rebuild uses the new joining word.
        m_Logic = "AND"
        SetFilter()
    End Sub

    Private Sub rboOR_Click(sender As Object, e As RoutedEventArgs) Handles rboOR.Click
        m_Logic = "OR"
        SetFilter()
    End Sub

    ''' <summary>
    ''' A checked box adds a LIKE clause, an indeterminate box (IsChecked is Nothing, possible only
    ''' in three-state mode) adds a NOT LIKE clause, and an unchecked box adds nothing. For example,
    ''' Cast checked, Crew indeterminate and AND selected give "Missing LIKE ('*Cast*') AND Missing
    ''' NOT LIKE ('*Crew*')".
    ''' </summary>
    Private Sub SetFilter()

        Try
            Dim Filter As New List(Of String)

            ' Every child of wrpChecks is cast to CheckBox; any other control type would throw and
            ' end up in the Catch.
            For Each Chk As CheckBox In wrpChecks.Children
                If Chk.IsChecked Then
                    ' In DataColumn expressions * is a wildcard, so the clause matches when the
                    ' box's Content appears anywhere in the comma-separated Missing text.
                    Filter.Add($"Missing LIKE ('*{Chk.Content}*')")
                ElseIf Not Chk.IsChecked.HasValue Then
                    Filter.Add($"Missing NOT LIKE ('*{Chk.Content}*')")
                End If
            Next

            Dim FilterString As String = String.Empty
            If Filter.Count > 0 Then
                FilterString = String.Join($" {m_Logic} ", Filter.ToArray)
                Dim dv As New DataView(m_Table, FilterString, Nothing, DataViewRowState.CurrentRows)
                grdMissing.ItemsSource = dv
            Else
                grdMissing.ItemsSource = m_Table.DefaultView
            End If
            ' Read after ItemsSource has been replaced so the count reflects the filtered view.
            txtShowProcessing.Text = $"{grdMissing.Items.Count} profiles listed."

            ' Columns are addressed by position: the ID column is hidden and the next three are
            ' made read-only.
            grdMissing.Columns(0).Visibility = Windows.Visibility.Collapsed

            grdMissing.Columns(1).IsReadOnly = True
            grdMissing.Columns(2).IsReadOnly = True
            grdMissing.Columns(3).IsReadOnly = True

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

#End Region

#Region "Public Methods"

    Private Sub mnuOpen_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpen.Click

        Try
            Dim dlg As New OpenFileDialog
            With dlg
                .InitialDirectory = clsSettings.ExportFolder
                .Filter = "Profiler exports (*.xml)|*.xml"
                .FilterIndex = 0
                .Title = "Select exported collection"

                ' Nothing is loaded, and the title and folder stay unchanged, if the dialog is
                ' cancelled.
                If dlg.ShowDialog Then

                    ' The menu stays disabled while the data loads and is enabled again in
                    ' objData_RunWorkerCompleted.
                    mnuMain.IsEnabled = False
                    ' A new loader is created for each open, and the handlers are attached before
                    ' Load so that no event from this run is missed.
                    m_objData = New ProData
                    AddHandler m_objData.ProgressChanged, AddressOf objData_ProgressChanged
                    AddHandler m_objData.RunWorkerCompleted, AddressOf objData_RunWorkerCompleted

                    txtShowProcessing.Text = "Loading the xml file"
                    pbarLoad.Value = 0


                    ' Load only starts the work, so the title and export folder below are updated
                    ' before the data arrives.
                    m_objData.Load(.FileName, String.Empty)


                    SetTitle(Path.GetFileName(.FileName))
                    clsSettings.ExportFolder = Path.GetDirectoryName(.FileName)

                End If
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub objData_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)

        Try
            ' The same percentage drives both the status text and the progress bar.
            txtShowProcessing.Text = String.Format("Processing {0}%", e.ProgressPercentage)
            pbarLoad.Value = e.ProgressPercentage
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub objData_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

        Try

            ' The dictionary is taken even when the run was cancelled, and Run then examines
            ' whatever it holds.
            m_Dict = m_objData.ProfilerDictionary
            m_List = m_objData.TitleList

            If e.Cancelled Then
                txtShowProcessing.Text = "Aborted!"
            Else
                txtShowProcessing.Text = $"{m_Dict.Count} profiles loaded."
                pbarLoad.Value = 100
            End If
            ' Re-enables the menu disabled in mnuOpen_Click and the two flagset items that need
            ' loaded rows.
            mnuMain.IsEnabled = True
            mnuSaveFlags.IsEnabled = True
            mnuFilterByFlagset.IsEnabled = True

            Run()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub MainWindow_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated

        Try
            ' WinExists returns a nonzero value when a matching window exists; the same test
            ' guards EditProfile and the double-click handler.
            Dim Win As Boolean = 0 <> AutoItX.WinExists("[CLASS:TfrmDVDEdit]", "")
            ' The check runs each time this window regains focus, which is when the user comes
            ' back from the external program.
            If Not m_Summary Is Nothing AndAlso Not Win Then
                m_Summary.Close()
                m_Summary = Nothing
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing

        Try
            ' Settings are saved before the summary closes, so a failure in Close cannot prevent
            ' the save.
            clsSettings.Save()
            If Not m_Summary Is Nothing Then
                m_Summary.Close()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            SetTitle(String.Empty)
            ' Settings must be loaded before CheckJolie and ShowJolieStatus read UseHttpJolie.
            clsSettings.Load()
            ' Creates m_Table before any handler can touch it.
            InitiateDataTable()
            CheckJolie()
            ShowJolieStatus()
            ' The window starts in two-state mode, so no NOT LIKE clauses are possible until
            ' three-state mode is turned on.
            SetThreeState(False)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub cmnuCheckAll_Click(sender As Object, e As RoutedEventArgs) Handles cmnuCheckAll.Click

        Try
            For Each Chk As CheckBox In wrpChecks.Children
                Chk.IsChecked = True
            Next
            SetFilter()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub cmnuEdit_Click(sender As Object, e As RoutedEventArgs) Handles cmnuEdit.Click
        EditProfile()
    End Sub

    Private Sub cmnuImdb_Click(sender As Object, e As RoutedEventArgs) Handles cmnuImdb.Click

        Try
            If grdMissing.SelectedIndex >= 0 Then
                ' Index 2 is the Title column; a null title becomes an empty string before
                ' escaping so the search URL is always built.
                Dim Title As String = CType(DirectCast(grdMissing.SelectedItem, DataRowView).Row.ItemArray(2), String)
                Process.Start($"https://www.imdb.com/find?s=tt&q={Uri.EscapeDataString(If(Title, String.Empty))}&ref_=nv_sr_sm")
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub cmnuUncheckAll_Click(sender As Object, e As RoutedEventArgs) Handles cmnuUncheckAll.Click

        Try
            For Each Chk As CheckBox In wrpChecks.Children
                Chk.IsChecked = False
            Next
            SetFilter()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Dim win As New winAbout
        win.ShowDialog()
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        Close()
    End Sub

    Private Sub mnuFilter_Click(sender As Object, e As RoutedEventArgs) Handles mnuFilterInclude.Click,
        mnuFilterExclude.Click

        Try
            ' The same handler serves both items and tells them apart by the sender.
            Dim DoInclude As Boolean = sender Is mnuFilterInclude
            Dim arrFlagset As String() = clsFlagset.LoadFlagset

            ' Walks the rows backwards so that removing a row does not shift the indexes not yet
            ' visited. With IDs A, B, C and flagset {B}, Include leaves B and Exclude leaves A and
            ' C. Removed rows stay gone until Run rebuilds the table.
            For n As Integer = m_Table.Rows.Count - 1 To 0 Step -1
                Dim dr As DataRow = m_Table.Rows(n)
                Dim id As String = CStr(dr("ID"))

                If arrFlagset.Contains(id) Then
                    If Not DoInclude Then
                        m_Table.Rows.Remove(dr)
                    End If
                Else
                    If DoInclude Then
                        m_Table.Rows.Remove(dr)
                    End If
                End If
            Next

            SetFilter()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click

        Try
            Dim SourceFile As String = Path.Combine(My.Application.Info.DirectoryPath, "ProfilerMissing2.chm")
            ' The help file is looked for next to the executable; if it is absent the click does
            ' nothing.
            If File.Exists(SourceFile) Then
                Process.Start(SourceFile)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuSaveFlags_Click(sender As Object, e As RoutedEventArgs) Handles mnuSaveFlags.Click
        clsFlagset.SaveFlagset(grdMissing)
    End Sub

    Private Sub mnuSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuSettings.Click

        Try

            Dim win As New winJolieSettings
            win.ShowDialog()
            ' Refreshed after the dialog closes because the dialog may have changed UseHttpJolie.
            ShowJolieStatus()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuThreeState_Click(sender As Object, e As RoutedEventArgs) Handles mnuThreeState.Click
        SetThreeState(mnuThreeState.IsChecked)
    End Sub

    Private Sub mnuTopmost_Click(sender As Object, e As RoutedEventArgs) Handles mnuTopmost.Click
        Topmost = mnuTopmost.IsChecked
    End Sub

    ''' <summary>
    ''' Refuses to start while the external edit window is open, sends the selected ID through
    ''' clsJolie or clsProfiler, and, if UseSummary is set, opens a summary of the row's missing
    ''' fields.
    ''' </summary>
    Private Sub EditProfile()

        Try
            Dim Win As Boolean = 0 <> AutoItX.WinExists("[CLASS:TfrmDVDEdit]", "")
            If Win Then
                MessageBox.Show($"The edit window in DVD Profiler is open!{vbCrLf}Please close it first!", My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If

            If grdMissing.SelectedIndex >= 0 Then
                Dim SelectedID As String = GetSelectedRowID()

                If clsSettings.UseHttpJolie Then
                    clsJolie.EditProfile(SelectedID)
                Else
                    clsProfiler.EditProfile(SelectedID)
                End If

                If clsSettings.UseSummary Then
                    OpenSummary()
                End If
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False only when an exception occurs, which makes Run stop and close the window. A
    ''' row is added only when at least one check fails; for example, missing Cast and Genres gives
    ''' the Missing text "Cast, Genres".
    ''' </summary>
    Private Function ExamineProfile(Profile As clsProfile) As Boolean

        Dim MyReturn As Boolean = True

        Try

            Dim Missing As New List(Of String)

            If clsAspect.IsMissing(Profile) Then Missing.Add("Aspect Ratio")
            If clsAudio.IsMissing(Profile) Then Missing.Add("Audio")
            If clsCaseType.IsMissing(Profile) Then Missing.Add("Case Type")
            If clsCast.IsMissing(Profile) Then Missing.Add("Cast")
            If clsCollNum.IsMissing(Profile) Then Missing.Add("Collection Number")
            If clsColorFormat.IsMissing(Profile) Then Missing.Add("Color Format")
            If clsCoO.IsMissing(Profile) Then Missing.Add("Country of Origin")
            If clsCrew.IsMissing(Profile) Then Missing.Add("Crew")
            If clsDiscs.IsMissing(Profile) Then Missing.Add("Discs")
            If clsGenres.IsMissing(Profile) Then Missing.Add("Genres")
            If clsMediaCompanies.IsMissing(Profile) Then Missing.Add("Media Companies")
            If clsOverview.IsMissing(Profile) Then Missing.Add("Overview")
            If clsProdYear.IsMissing(Profile) Then Missing.Add("Production Year")
            If clsRating.IsMissing(Profile) Then Missing.Add("Rating")
            If clsRelease.IsMissing(Profile) Then Missing.Add("Release Date")
            If clsRunTime.IsMissing(Profile) Then Missing.Add("Running Time")
            If clsStudios.IsMissing(Profile) Then Missing.Add("Studios")
            If clsSubtitles.IsMissing(Profile) Then Missing.Add("Subtitles")
            If clsVideoDimensions.IsMissing(Profile) Then Missing.Add("Video Dimensions")

            If Missing.Count > 0 Then
                Dim strMissing As String = String.Join(", ", Missing.ToArray)
                Dim dr As DataRow = m_Table.NewRow

                dr("ID") = Profile.ID
                ' CollNr is an Int32 column, so this value has to be convertible to an integer or
                ' the assignment throws.
                dr("CollNr") = Profile.CollectionNumber
                dr("Title") = Profile.Title
                dr("Missing") = strMissing

                m_Table.Rows.Add(dr)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
            MyReturn = False
        End Try

        Return MyReturn

    End Function

    ''' <summary>
    ''' Reads column 0 (ID) of the selected row; returns an empty string if there is no row or the
    ''' cast fails.
    ''' </summary>
    Private Function GetSelectedRowID() As String

        Dim MyReturn As String = String.Empty

        Try
            MyReturn = CType(DirectCast(grdMissing.SelectedItem, DataRowView).Row.ItemArray(0), String)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return MyReturn

    End Function

#End Region

#Region "Private Methods"

    Private Sub grdMissing_KeyUp(sender As Object, e As KeyEventArgs) Handles grdMissing.KeyUp
        ' Ctrl+E in the grid edits the selected profile, the same as the context menu.
        If My.Computer.Keyboard.CtrlKeyDown Then
            If e.Key = Key.E Then
                EditProfile()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A double-click only selects the profile in the external program; editing needs the menu or
    ''' Ctrl+E. It is refused under the same open-window condition.
    ''' </summary>
    Private Sub grdMissing_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles grdMissing.MouseDoubleClick

        Try
            Dim Win As Boolean = 0 <> AutoItX.WinExists("[CLASS:TfrmDVDEdit]", "")
            If Win Then
                MessageBox.Show($"The edit window in DVD Profiler is open!{vbCrLf}Please close it first!", My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If

            If grdMissing.SelectedIndex >= 0 Then
                Dim SelectedID As String = GetSelectedRowID()
                If clsSettings.UseHttpJolie Then
                    clsJolie.SelectProfile(SelectedID)
                Else
                    clsProfiler.SelectProfile(SelectedID)
                End If

            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub InitiateDataTable()

        Try
            m_Table = New DataTable("MissingData")

            Dim colID = New DataColumn("ID")
            ' CollNr is typed Int32 so the grid sorts it numerically; the other columns default to
            ' String.
            Dim colCollNr = New DataColumn("CollNr", Type.GetType("System.Int32"))
            Dim colTitle = New DataColumn("Title")
            Dim colMissing = New DataColumn("Missing")

            m_Table.Columns.Add(colID)
            m_Table.Columns.Add(colCollNr)
            m_Table.Columns.Add(colTitle)
            m_Table.Columns.Add(colMissing)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Splits the selected row's Missing text on commas and trims each part, giving one checkbox
    ''' per missing field. The saved position is applied only when wsLeft is above -1. Each call
    ''' creates a new window and replaces the reference in m_Summary.
    ''' </summary>
    Private Sub OpenSummary()

        Try
            m_Summary = New winSummary

            If clsSettings.wsLeft > -1 Then
                m_Summary.Left = clsSettings.wsLeft
                m_Summary.Top = clsSettings.wsTop
            End If

            Dim collMissing As String() = CType(DirectCast(grdMissing.SelectedItem, DataRowView).Row.ItemArray(3), String).Split(","c)

            For Each s As String In collMissing
                Dim chk As New CheckBox With {.Content = s.Trim}
                m_Summary.Add(chk)
            Next

            m_Summary.Show()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub Run()

        Try

            ' Cleared first so that loading another file does not add rows on top of the previous
            ' results.
            m_Table.Clear()
            Dim MustClose As Boolean = False
            For Each Profile As clsProfile In m_Dict.Values
                ' Box set parents are skipped and never get a row.
                If Not Profile.IsBoxSetParent Then
                    If Not ExamineProfile(Profile) Then
                        MustClose = True
                        Exit For
                    End If
                End If
            Next

            ' The first failed examination stops the loop and closes the window, but SetFilter
            ' still runs on the rows added so far.
            If MustClose Then Close()

            SetFilter()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' When three-state mode is turned off, any indeterminate box is first set to unchecked, so the
    ''' boxes are left with only the states that two-state mode allows.
    ''' </summary>
    Private Sub SetThreeState(Enable As Boolean)

        Try
            For Each Chk As CheckBox In wrpChecks.Children
                If Not Enable Then
                    If Not Chk.IsChecked.HasValue Then
                        Chk.IsChecked = False
                    End If
                End If
                Chk.IsThreeState = Enable
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub SetTitle(LoadedFile As String)

        Try
            Dim MyVersion As Version = My.Application.Info.Version

            If LoadedFile = String.Empty Then
                ' The version shows only major, minor and build; the loaded file name is appended
                ' when one is given.
                Title = $"ProfilerMissing version {MyVersion.Major}.{MyVersion.Minor}.{MyVersion.Build}"
            Else
                Title = $"ProfilerMissing version {MyVersion.Major}.{MyVersion.Minor}.{MyVersion.Build} - {LoadedFile}"
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub ShowJolieStatus()

        Try
            ' Green means the clsJolie route is used and dark red means clsProfiler is used,
            ' matching the branches in EditProfile.
            If clsSettings.UseHttpJolie Then
                txtJolie.Text = "HTTPJolie enabled."
                txtJolie.Foreground = Brushes.Green
            Else
                txtJolie.Text = "HTTPJolie disabled."
                txtJolie.Foreground = Brushes.DarkRed
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub CheckJolie()

        Try
            ' A Nothing reply to the ping switches the setting off; any other reply leaves the
            ' loaded value as it is, so this check can disable the clsJolie route but never enable
            ' it.
            Dim Result As String = clsJolie.GetResult("?cmd=ping")
            If Result Is Nothing Then
                clsSettings.UseHttpJolie = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

#End Region

End Class
