' Shows a list of profiles in a data grid and acts on the row the user picks. Add wraps each
' profile in a clsData row and appends it to collData, which Loaded binds to the grid. A
' double-click either starts an IMDb search or selects the profile through clsJolie or
' clsProfiler, and then may copy its title to the clipboard. The owner sets mainTabIndex, which
' chooses the shortcut command for that selection.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Web

Public Class ucTabContent
	''' <summary>
	''' Loaded binds this same collection as the grid's ItemsSource, so rows added by Add before or
	''' after loading both appear.
	''' </summary>
	Public collData As New ObservableCollection(Of clsData)
    ''' <summary>
    ''' Cast to clsSettings.eExclusions to look up the shortcut command used when a row is
    ''' double-clicked.
    ''' </summary>
    Public mainTabIndex As Integer
    Public Sub Add(Profile As ProfilerData.clsProfile)
        Try
            Dim data As New clsData
            data.ID = Profile.ID
            data.SearchTitle = Profile.Title
            ' A non-empty original title replaces Title in SearchTitle, so the IMDb search uses
            ' the original name.
            If Profile.OriginalTitle <> String.Empty Then
                data.SearchTitle = Profile.OriginalTitle
            End If
            data.Title = Profile.Title
            data.CollectionNumber = Profile.CollectionNumber
            data.Produced = Profile.ProductionYear
            data.Profile = Profile
            collData.Add(data)
            ' The count label is recomputed from the collection after every successful add.
            txtNumTitles.Text = $"{collData.Count} titles"
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub ucTabContent_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            dgData.ItemsSource = collData
            ' The first three grid columns are hidden by index, so this depends on the column
            ' order defined in XAML.
            dgData.Columns(0).Visibility = Visibility.Collapsed
            dgData.Columns(1).Visibility = Visibility.Collapsed
            dgData.Columns(2).Visibility = Visibility.Collapsed
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub dgData_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles dgData.MouseDoubleClick
        Try
            If dgData.SelectedIndex >= 0 Then
                Dim data As clsData = CType(dgData.SelectedItem, clsData)
                ' This checks the last opened profile, not the selected one, so an open editor
                ' blocks every double-click action.
                If clsEditWindow.IsOpen(clsProfiler.LastOpenedProfile) = False Then
                    ' The IMDb setting takes precedence: no selection or clipboard copy happens in
                    ' that case.
                    If clsSettings.SearchImdb = True Then
                        OpenIMdb()
                    Else
                        If clsSettings.UseHttpJolie = True Then
                            clsJolie.SelectProfile(data.Profile.ID)
                            If clsSettings.EditProfile = True Then
                                ' LastOpenedProfile is updated only on this path, and the IsOpen
                                ' check above reads it on the next double-click.
                                clsProfiler.LastOpenedProfile = data.Profile
                                clsJolie.EditProfile()
                            End If
                        Else
                            Dim command As String = clsSettings.GetShortCut(CType(Me.mainTabIndex, clsSettings.eExclusions))
                            clsProfiler.SelectProfile(data.Profile, command)
                        End If
                        ' The title is copied first. With the OriginalTitle option and a non-empty
                        ' original title, a second copy overwrites it.
                        If clsSettings.CopyTitle > 0 Then
                            Clipboard.SetDataObject(data.Title)
                            If clsSettings.CopyTitle = clsSettings.eCopyTitle.OriginalTitle AndAlso data.Profile.OriginalTitle <> String.Empty Then
                                Clipboard.SetDataObject(data.Profile.OriginalTitle)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub cmnuImdb_Click(sender As Object, e As RoutedEventArgs) Handles cmnuImdb.Click
        OpenIMdb()
    End Sub
    Private Sub OpenIMdb()
        Try
            If dgData.SelectedIndex >= 0 Then
                Dim Title As String = CType(dgData.SelectedItem, clsData).SearchTitle
                ' Episodic titles are cut at the first colon, so "Show: Season 2" searches for
                ' "Show". The match is case-sensitive.
                If Title.Contains("Season") OrElse Title.Contains("Series") Then
                    If Title.Contains(":") Then
                        Title = Title.Split(":"c)(0)
                    End If
                End If
                ' UrlEncode turns spaces into '+' and escapes other reserved characters before the
                ' query is appended.
                Process.Start($"http://www.imdb.com/find?q={HttpUtility.UrlEncode(Title)}")
                ' This blocks the calling thread for one second after the browser is launched.
                System.Threading.Thread.Sleep(1000)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub imgImdb_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles imgImdb.MouseUp
        OpenIMdb()
    End Sub
    Private Sub dgData_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dgData.SelectionChanged
        ' The cover text block is visible only while no row is selected.
        If dgData.SelectedIndex >= 0 Then
            tbCover.Visibility = Visibility.Collapsed
        Else
            tbCover.Visibility = Visibility.Visible
        End If
    End Sub
End Class
