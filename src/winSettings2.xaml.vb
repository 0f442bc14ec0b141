' Edits program settings in a modal dialog. Loaded copies each clsSettings value into the
' controls, and OK writes them back and sets DialogResult. The exclusion checkboxes and shortcut
' text boxes are reached by position in grdFields.Children, and the child index is converted to an
' eExclusions value. The copy-title choice is kept in a field that the radio handler updates and
' OK saves.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class winSettings2
    ''' <summary>
    ''' rb_Checked keeps this in step with the copy-title radio buttons. It reaches clsSettings only
    ''' when OK is clicked.
    ''' </summary>
    Private CopyTitle As clsSettings.eCopyTitle
    Private Sub winSettings2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Dim ctrl As System.Windows.Controls.CheckBox
            ' The loop is inclusive, so there are MaxExclusion + 1 checkboxes at child indexes 0
            ' to MaxExclusion. Each index equals its eExclusions value.
            For ucount As Integer = 0 To clsSettings.MaxExclusion
                ctrl = CType(grdFields.Children(ucount), CheckBox)
                ctrl.IsChecked = clsSettings.GetExclusion(CType(ucount, clsSettings.eExclusions))
            Next
            chkTag.IsChecked = clsSettings.UseExclusionTag
            txtTag.Text = clsSettings.ExclusionTag
            txtExtra.Text = clsSettings.EditCommands
            If clsSettings.EditProfile = True Then
                rbEdit.IsChecked = True
                ' The handler is called directly so the commands group box is enabled and focused,
                ' unless UseHttpJolie is set.
                rbEdit_Checked(rbEdit, Nothing)
            Else
                If clsSettings.SearchImdb = True Then
                    rbImdb.IsChecked = True
                Else
                    rbSelect.IsChecked = True
                End If
            End If
            ' The shortcut boxes start two children after the last checkbox. With MaxExclusion =
            ' 3, the checkboxes are at 0–3, child 4 is skipped, and the text boxes are at 5–8,
            ' which ucount - start maps back to 0–3.
            Dim start As Integer = clsSettings.MaxExclusion + 2
            Dim last As Integer = start + clsSettings.MaxExclusion
            For ucount As Integer = start To last
                CType(grdFields.Children(ucount), TextBox).Text = clsSettings.GetShortCut(CType(ucount - start, clsSettings.eExclusions))
            Next
            chkCheckList.IsChecked = clsSettings.UseSummary
            chkDefaultSummary.IsChecked = clsSettings.DefaultShowSummary
            ' Checking a radio here raises rb_Checked, which fills the CopyTitle field. If no case
            ' matches, the field keeps its default value.
            Select Case clsSettings.CopyTitle
				Case clsSettings.eCopyTitle.None
					rbNever.IsChecked = True
				Case clsSettings.eCopyTitle.Title
					rbTitle.IsChecked = True
				Case clsSettings.eCopyTitle.OriginalTitle
					rbOriginalTitle.IsChecked = True
			End Select
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            Dim ctrl As System.Windows.Controls.CheckBox
            For ucount As Integer = 0 To clsSettings.MaxExclusion
                ctrl = CType(grdFields.Children(ucount), CheckBox)
                clsSettings.SetExclusion(CType(ucount, clsSettings.eExclusions), ctrl.IsChecked.Value)
            Next
            clsSettings.UseExclusionTag = chkTag.IsChecked.Value
            clsSettings.ExclusionTag = txtTag.Text
            ' Edit and IMDb are separate radios, and choosing Select leaves both settings False.
            clsSettings.EditProfile = rbEdit.IsChecked.Value
            clsSettings.EditCommands = txtExtra.Text
            clsSettings.UseSummary = chkCheckList.IsChecked.Value
            clsSettings.DefaultShowSummary = chkDefaultSummary.IsChecked.Value
			' Saved from the field that rb_Checked maintains, not by reading the radio buttons
			' again.
			clsSettings.CopyTitle = Me.CopyTitle
			clsSettings.SearchImdb = rbImdb.IsChecked.Value
			Dim start As Integer = clsSettings.MaxExclusion + 2
            Dim last As Integer = start + clsSettings.MaxExclusion
            For ucount As Integer = start To last
                Dim txt As TextBox = CType(grdFields.Children(ucount), TextBox)
                clsSettings.SetShortCut(CType(ucount - start, clsSettings.eExclusions), txt.Text)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        ' This runs after the Try block, so the dialog closes with True even when an exception was
        ' shown.
        Me.DialogResult = True
    End Sub
    Private Sub rbEdit_Checked(sender As Object, e As RoutedEventArgs) Handles rbEdit.Checked
		Try
			' When UseHttpJolie is set, the commands group box keeps whatever state it had.
			If clsSettings.UseHttpJolie = False Then
				gbCommands.Foreground = Brushes.Black
				gbCommands.IsEnabled = True
				txtExtra.Focus()
				txtExtra.SelectAll()
			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub
	Private Sub rbEdit_Unchecked(sender As Object, e As RoutedEventArgs) Handles rbEdit.Unchecked
		Try
			' Unchecking Edit greys out and disables the extra-commands box, reversing
			' rbEdit_Checked.
			gbCommands.Foreground = Brushes.Gray
			gbCommands.IsEnabled = False
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub
	Private Sub rb_Checked(sender As Object, e As RoutedEventArgs) Handles rbNever.Checked, rbOriginalTitle.Checked, rbTitle.Checked
		Dim rb As RadioButton = CType(sender, RadioButton)
		' Each copy-title radio's Tag must hold the integer value of its eCopyTitle member. CInt
		' converts the Tag to that number.
		Dim value As Integer = CInt(rb.Tag)
		Me.CopyTitle = CType(value, clsSettings.eCopyTitle)
	End Sub
End Class
