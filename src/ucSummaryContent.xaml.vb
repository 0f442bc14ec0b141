' Code-behind for a summary view that lists profiles in a data grid bound to collSummary; Add
' appends a row and refreshes the title count. Double-clicking a row first checks whether an edit
' window is open. Depending on settings, it then searches IMDb, selects (and optionally edits) the
' profile through clsJolie, or selects it through clsProfiler. Afterwards it may copy a title to
' the clipboard and show the row's missing entries in a winTags dialog. The IMDb search can also
' be started from an image and a context menu.
Imports System.Collections.ObjectModel
Imports System.Web

Partial Public Class ucSummaryContent

#Region "Declarations"
    ''' <summary>
    ''' Observable, so rows added after binding appear in the grid without rebinding.
    ''' </summary>
    Public collSummary As New ObservableCollection(Of clsSummary)

#End Region

    Public Sub Add(Profile As ProfilerData.clsProfile, Missing As String)

        Try
            Dim Summary As New clsSummary
            With Summary
                .Profile = Profile
                .ID = Profile.ID
                .Title = Profile.Title
                .CollectionNumber = Profile.CollectionNumber
                .Missing = Missing
            End With
            collSummary.Add(Summary)

            txtNumTitles.Text = String.Format("{0} titles", collSummary.Count)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub
    Private Sub ucSummaryContent_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            dgData.ItemsSource = collSummary

            ' Hides the grid's first two columns; this assumes the columns already exist when
            ' Loaded fires.
            dgData.Columns(0).Visibility = Windows.Visibility.Collapsed
            dgData.Columns(1).Visibility = Windows.Visibility.Collapsed

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub
    Private Sub dgData_MouseDoubleClick(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles dgData.MouseDoubleClick
        Try
            If dgData.SelectedIndex < 0 Then Return
            Dim clicked = DirectCast(dgData.SelectedItem, clsSummary)
            ' Checks the last opened profile, not the clicked one, and stops before any selection
            ' if its edit window is still open.
            If clsEditWindow.IsOpen(clsProfiler.LastOpenedProfile) Then Return

            If clsSettings.SearchImdb Then
                OpenIMdb()
            ElseIf clsSettings.UseHttpJolie Then
                clsJolie.SelectProfile(clicked.Profile.ID)
                If clsSettings.EditProfile = True Then
                    ' Remembered before editing so the next double-click can check for this
                    ' profile's edit window.
                    clsProfiler.LastOpenedProfile = clicked.Profile
                    clsJolie.EditProfile()
                End If
            Else
                clsProfiler.SelectProfile(clicked.Profile)
            End If

            'Copy Title
            If clsSettings.CopyTitle > 0 Then
                ' The title is copied first. When OriginalTitle is chosen and non-empty it
                ' overwrites the clipboard, so an empty original title falls back to the title.
                System.Windows.Clipboard.SetDataObject(clicked.Title)
                If clsSettings.CopyTitle = clsSettings.eCopyTitle.OriginalTitle Then
                    If Not clicked.Profile.OriginalTitle = String.Empty Then
                        System.Windows.Clipboard.SetDataObject(clicked.Profile.OriginalTitle)
                    End If
                End If
            End If

            'Show checklist if that option is selected
            If clsSettings.UseSummary = True Then
                Dim Win As New winTags
                ' Splitting an empty Missing string gives one empty tag.
                Win.Tags = clicked.Missing.Split(","c)
                Win.ShowDialog()
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' For titles containing "Season" or "Series", only the text before the first colon is
    ''' searched, e.g. "Lost: Season 1" becomes "Lost". The query is URL-encoded and opened through
    ''' the shell, and the thread then sleeps for one second.
    ''' </summary>
    Private Sub OpenIMdb()
        Try
            If dgData.SelectedIndex < 0 Then Return
            Dim clicked As String = DirectCast(dgData.SelectedItem, clsSummary).Title
            If clicked.Contains("Season") OrElse
               clicked.Contains("Series") Then
                If clicked.Contains(":") Then
                    clicked = clicked.Split(":"c)(0)
                End If
            End If
            System.Diagnostics.Process.Start("http://www.imdb.com/find?q=" & HttpUtility.UrlEncode(clicked))
            System.Threading.Thread.Sleep(1000)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub
    Private Sub imgImdb_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgImdb.MouseUp
        OpenIMdb()
    End Sub
    Private Sub dgData_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles dgData.SelectionChanged
        ' The cover is shown whenever no row is selected.
        If dgData.SelectedIndex < 0 Then
            tbCover.Visibility = Windows.Visibility.Visible
        Else
            tbCover.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub
    Private Sub cmnuImdb_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmnuImdb.Click
        OpenIMdb()
    End Sub
End Class
