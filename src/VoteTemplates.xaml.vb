' Builds a grid of editable vote templates, with a "Global" row first and then one row per vote
' file, each row holding 30 text boxes filled from the stored templates. The constructor loads the
' stored templates and then builds the table. RowVoteTextBoxObjects maps each row's key to its
' boxes, so saving can read the values back. Saving keeps only the positive numbers in each row,
' hands every row's list to the Controller, writes them once, and then closes the window.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media

Public Class VoteTemplates

	''' <summary>
	''' A Controller of this window's own, whose templates are loaded in the constructor and written
	''' back on save.
	''' </summary>
	Private Controller As New Controller
	''' <summary>
	''' Row titles in grid order: "Global" for row 0, then the vote files in list order.
	''' </summary>
	Dim RowDivisionTitles As New List (Of String)
	''' <summary>
	''' Keyed by the same titles. Add throws on a repeated key.
	''' </summary>
	Dim RowVoteTextBoxObjects As New Dictionary (Of String, List (Of TextBox))

	Public Sub New()
		Me.InitializeComponent()
		' Must run before the table is built so the boxes can be filled.
		Controller.LoadVoteTemplates()
		LoadVotesTable()
	End Sub

	Private Sub LoadVotesTable()

		Try
			Dim RowDefinitionItem As RowDefinition
			RowDefinitionItem = New RowDefinition
			RowDefinitionItem.MaxHeight = 60
			' Row 0 holds the global template. Its taller limit leaves room for the two-line
			' title.
			GridTemplateScores.RowDefinitions.Add(RowDefinitionItem) 'create a row for totals

			RowDivisionTitles.Add("Global")

			Dim TextBlockTitle As TextBlock = New TextBlock
			Dim TextBlockTitleComment As TextBlock = New TextBlock
			Dim StackPanelTitle As StackPanel = New StackPanel

			TextBlockTitle.Text = "Global"
			TextBlockTitleComment.Text = "(Will apply to all divisions without one set below)"
			TextBlockTitle.TextAlignment = TextAlignment.Center
			TextBlockTitleComment.TextAlignment = TextAlignment.Center
			StackPanelTitle.Children.Add(TextBlockTitle)
			StackPanelTitle.Children.Add(TextBlockTitleComment)
			TextBlockTitle.VerticalAlignment = VerticalAlignment.Stretch
			TextBlockTitle.HorizontalAlignment = HorizontalAlignment.Center
			TextBlockTitle.FontSize = 17
			TextBlockTitleComment.FontSize = 16
			TextBlockTitleComment.Foreground = Brushes.DarkSlateGray
			TextBlockTitle.FontWeight = FontWeights.Bold
			StackPanelTitle.Background = Brushes.LightSeaGreen
			TextBlockTitle.Padding = New Thickness (5, 5, 10, 5)

			Dim StackPanelScores As StackPanel = New StackPanel
			StackPanelScores.Orientation = Orientation.Horizontal
			StackPanelScores.Margin = New Thickness (0, 0, 5, 0)
			StackPanelScores.Background = Brushes.LightSeaGreen
			Dim rowTextBoxes As New List (Of TextBox)
			' Box Ctl shows stored value Ctl - 1 when the list has at least Ctl values. A stored
			' list of 3 fills boxes 1–3 and leaves 4–30 empty. Saving rebuilds the list from the
			' boxes, so values past the 30th are not kept.
			For Ctl As Integer = 1 To 30
				Dim TextBoxItem As New TextBox With {.Height = 40, .Width = 40, .FontSize = 22}
				rowTextBoxes.Add (TextBoxItem)
				If Controller.GetVoteTemplates.ContainsKey ("Global") Then
					If Controller.GetVoteTemplates ("Global").Count >= Ctl
						TextBoxItem.Text = Controller.GetVoteTemplates ("Global") (Ctl - 1)
					End If
				End If
				TextBoxItem.HorizontalContentAlignment = HorizontalAlignment.Center
				TextBoxItem.VerticalContentAlignment = VerticalAlignment.Center
				StackPanelScores.Children.Add (TextBoxItem) 'place into the stack panel
			Next
			RowVoteTextBoxObjects.Add ("Global", rowTextBoxes)

			Grid.SetRow (StackPanelTitle, 0)
			Grid.SetColumn (StackPanelTitle, 0)
			Grid.SetRow (StackPanelScores, 0)
			Grid.SetColumn (StackPanelScores, 1)
			GridTemplateScores.Children.Add (StackPanelTitle)
			GridTemplateScores.Children.Add (StackPanelScores)

			' Vote file number Rows goes in grid row Rows, just below the global row.
			For Rows As Integer = 1 To Controller.VoteFileList().Count
				RowDefinitionItem = New RowDefinition
				RowDefinitionItem.MaxHeight = 35
				GridTemplateScores.RowDefinitions.Add(RowDefinitionItem) 'create a row for this

				'add to our rows so we can determine the target gridrow/column when we save later
				RowDivisionTitles.Add (Controller.VoteFileList()(Rows - 1))

				Dim TextBlockTitleRow As TextBlock = New TextBlock
				TextBlockTitleRow.Text = Controller.VoteFileList()(Rows - 1)
				TextBlockTitleRow.TextAlignment = TextAlignment.Center
				TextBlockTitleRow.VerticalAlignment = VerticalAlignment.Center
				TextBlockTitleRow.FontSize = 17
				TextBlockTitleRow.FontWeight = FontWeights.Bold
				TextBlockTitleRow.Padding = New Thickness (5, 5, 10, 5)

				Dim StackPanelScoresRow As StackPanel = New StackPanel
				StackPanelScoresRow.Orientation = Orientation.Horizontal
				Dim rowTextBoxes2 As New List (Of TextBox)
				For Ctl As Integer = 1 To 30
					Dim TextBoxItem As New TextBox With {.Height = 40, .Width = 40, .FontSize = 22}
					rowTextBoxes2.Add (TextBoxItem)
					' A vote file with no stored template gets empty boxes.
					If Controller.GetVoteTemplates.ContainsKey (Controller.VoteFileList()(Rows - 1)) Then
						If Controller.GetVoteTemplates (Controller.VoteFileList()(Rows - 1)).Count >= Ctl
							TextBoxItem.Text = Controller.GetVoteTemplates (Controller.VoteFileList()(Rows - 1)) (Ctl - 1)
						End If
					End If
					TextBoxItem.HorizontalContentAlignment = HorizontalAlignment.Center
					TextBoxItem.VerticalContentAlignment = VerticalAlignment.Center
					StackPanelScoresRow.Children.Add (TextBoxItem) 'place into the stack panel
				Next
				' A vote file named "Global" repeats the key added above, so Add throws and the
				' rows after it are not built.
				RowVoteTextBoxObjects.Add (Controller.VoteFileList()(Rows - 1), rowTextBoxes2)

				Grid.SetRow (TextBlockTitleRow, Rows)
				Grid.SetColumn (TextBlockTitleRow, 0)
				Grid.SetRow (StackPanelScoresRow, Rows)
				Grid.SetColumn (StackPanelScoresRow, 1)
				GridTemplateScores.Children.Add (TextBlockTitleRow)
				GridTemplateScores.Children.Add (StackPanelScoresRow)
			Next
		Catch ex As Exception
			' The rows built before the error stay on screen.
			Controller.LogEvent ("VoteTemplates - LoadVotesTable", ex)
			MessageBox.Show ("Error: " & ex.Message)
		End Try
	End Sub

	Private Sub SaveVoteTemplates()
		Try
			For Each Item In RowVoteTextBoxObjects
				' Built from the row's boxes in left-to-right order.
				Dim RowVoteTemplates = New List (Of Double)
				For Each Ctl In Item.Value()
					Dim Text As Double = -1
					' Empty, non-numeric, zero and negative entries are skipped, so boxes "5", "",
					' "3" save as [5, 3], and later values move left.
					If Double.TryParse (Ctl.Text, Text) Then
						If Text > 0 Then
							RowVoteTemplates.Add (Text)
						End If
					End If
				Next
				' Every row is sent, so a cleared row saves an empty list.
				Controller.UpdateVoteTemplates (Item.Key, RowVoteTemplates)
			Next
			' Written once after all rows are updated. The window closes only when this succeeds,
			' so a failed save leaves the entries open for another try.
			Controller.SaveVoteTemplates()
			Me.Close
		Catch ex As Exception
			Controller.LogEvent ("VoteTemplates - SaveVoteTemplates", ex)
			MessageBox.Show ("Error: " & ex.Message)
		End Try
	End Sub

	Private Sub ButtonSave_Click (sender As Object, e As RoutedEventArgs) Handles ButtonSave.Click
		SaveVoteTemplates()
	End Sub

End Class
