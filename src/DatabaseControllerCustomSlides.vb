' Stores custom slides, their text, image and video elements, slide groups and a schema version in
' a SQLite file named "Custom Slides.db" in the project config folder, and copies image and video
' files into the project's custom-slides media folder. Every public read or write goes through one
' of three private helpers (DBQuerySelect, DBQueryInsert, DBQueryNonReturn). Each helper first
' calls ValidateAndSetupDB, so the file is created on first use and upgraded from older schema
' versions before any query runs. ValidateAndSetupDB itself queries the database, so the
' SkipValidation flag is raised while it and UpdateDBVersion work, which stops the helpers from
' re-entering validation. Rows come back as lists of string dictionaries keyed by column name,
' parameters are bound by position as @input1, @input2 and so on, and ValidateCustomSlide
' normalises slide fields before callers see them.
Imports System.Data.SQLite
Imports System.IO
Imports MessageBox = System.Windows.MessageBox

Public Class DatabaseControllerCustomSlides
	''' <summary>
	''' Each instance builds its own Controller, which supplies the folder paths through Preferences
	''' and the LogEvent logging used in every catch block.
	''' </summary>
	Private Controller As New Controller
	''' <summary>
	''' Re-entrancy guard. While True, ValidateAndSetupDB returns without doing anything, so the
	''' queries it issues itself (GetDBVersion, the upgrade scripts, UpdateDBVersion) don't call
	''' validation again and recurse without end.
	''' </summary>
	Private SkipValidation As Boolean = False

	''' <summary>
	''' New slides default to RoundPosition 0 and OrderNumber -1, and ImageFillType is stored as an
	''' empty string unless set; ValidateCustomSlide later maps that empty value to "Fit".
	''' </summary>
	Dim QueryCreateTableCustomSlides As String = "CREATE TABLE CustomSlides (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, SlideTitle VARCHAR(100), HideTitle BOOLEAN NOT NULL DEFAULT(0), Hidden BOOLEAN NOT NULL DEFAULT(0), FullScreen BOOLEAN NOT NULL DEFAULT(0), ImageFillType VARCHAR(50) NOT NULL DEFAULT(''), VoteFileName VARCHAR(100), SlideGroupID INTEGER, Round VARCHAR(20), RoundPosition INTEGER DEFAULT(0), OrderNumber INTEGER(5) NOT NULL  DEFAULT(-1));"
	Dim QueryCreateTableCustomSlideText As String = "CREATE TABLE CustomSlideText (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, SlideID Integer NOT NULL, SlideText TEXT(200));"
	Dim QueryCreateTableCustomSlideImage As String = "CREATE TABLE CustomSlideImage (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, SlideID Integer NOT NULL, ImageName VARCHAR(100));"
	Dim QueryCreateTableCustomSlideVideo As String = "CREATE TABLE CustomSlideVideo (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, SlideID Integer NOT NULL, VideoName VARCHAR(100));"
	Dim QueryCreateTableCustomSlideGroups As String = "CREATE TABLE CustomSlideGroups (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, Name VARCHAR(50) UNIQUE);"
	''' <summary>
	''' DBSettings is append-only in practice: each version change inserts a new row, and the
	''' current version is the row with the highest ID.
	''' </summary>
	Dim QueryCreateTableDBSettings As String = "CREATE TABLE DBSettings (ID	INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, DBVersion VARCHAR NOT NULL, Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP);"

	Dim QueryAlterTable11p1 As String = "ALTER table CustomSlides ADD COLUMN ImageFillType VARCHAR(50) NOT NULL DEFAULT('');"
	Dim QueryAlterTable11p2 As String = "DROP table DBSettings;"
	Dim QueryAlterTable11p3 As String = "CREATE TABLE DBSettings (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, DBVersion VARCHAR NOT NULL, Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP);"
	Dim QueryAlterTable11p4 As String = "INSERT INTO DBSettings (DBVersion) VALUES ('1.0.0.0');"
	''' <summary>
	''' The parts are joined into one command text, and the statements run in sequence on one
	''' ExecuteNonQuery call; the result passed back is a row count, or -1 from the helper's catch
	''' block.
	''' </summary>
	Dim QueryUpdateDatabase11 As String = QueryAlterTable11p1 + QueryAlterTable11p2 + QueryAlterTable11p3 + QueryAlterTable11p4
	''' <summary>
	''' Upgrading from any 1.1 version only needs the video table, which 1.0 databases also lack, so
	''' both upgrade paths append this script.
	''' </summary>
	Dim QueryUpdateDatabase12 As String = QueryCreateTableCustomSlideVideo

	''' <summary>
	''' CAST(Round AS INT) sorts rounds numerically, not as text. Rounds "2" and "10" come out as 2
	''' then 10; as plain strings "10" would sort first. Within a round, slides sort by
	''' RoundPosition, then by OrderNumber.
	''' </summary>
	Dim QuerySelectAllCustomSlides As String = "SELECT ID, SlideTitle, HideTitle, Hidden, FullScreen, ImageFillType, VoteFileName, SlideGroupID, Round, RoundPosition, OrderNumber FROM CustomSlides ORDER BY CAST(Round AS INT), RoundPosition, CustomSlides.OrderNumber;"
	Dim QuerySelectCustomSlideBySlideID As String = "SELECT ID, SlideTitle, HideTitle, Hidden, FullScreen, ImageFillType, VoteFileName, SlideGroupID, Round, RoundPosition, OrderNumber FROM CustomSlides WHERE ID = @input1;"
	Dim QuerySelectCustomSlidesByVoteFile As String = "SELECT ID, SlideTitle, HideTitle, Hidden, FullScreen, ImageFillType, VoteFileName, SlideGroupID, Round, RoundPosition, OrderNumber FROM CustomSlides WHERE VoteFileName = @input1 ORDER BY CAST(CustomSlides.Round AS INT), CustomSlides.RoundPosition, CustomSlides.OrderNumber;"
	Dim QuerySelectCustomSlidesByVoteFileAndRoundPosition As String = "SELECT ID, SlideTitle, HideTitle, Hidden, FullScreen, ImageFillType, VoteFileName, SlideGroupID, Round, RoundPosition, OrderNumber FROM CustomSlides WHERE VoteFileName = @input1 AND Round = @input2 AND RoundPosition = @input3 ORDER BY CAST(CustomSlides.Round AS INT), CustomSlides.RoundPosition, CustomSlides.OrderNumber;"
	''' <summary>
	''' The join matches on the group's name rather than its ID, so callers pass the group name.
	''' Slides whose SlideGroupID matches no group are never returned here.
	''' </summary>
	Dim QuerySelectCustomSlidesBySlideGroup As String = "SELECT CustomSlides.ID, CustomSlides.SlideTitle,CustomSlides.HideTitle, CustomSlides.Hidden, CustomSlides.FullScreen, CustomSlides.ImageFillType,  CustomSlides.VoteFileName, CustomSlides.SlideGroupID, CustomSlides.Round, CustomSlides.RoundPosition, CustomSlides.OrderNumber FROM CustomSlides, CustomSlideGroups WHERE CustomSlides.SlideGroupID = CustomSlideGroups.ID AND CustomSlideGroups.Name = @input1 ORDER BY CustomSlides.OrderNumber;"
	Dim QuerySelectCustomSlideText As String = "SELECT CustomSlideText.ID, CustomSlideText.SlideID, CustomSlideText.SlideText FROM CustomSlideText WHERE CustomSlideText.SlideID = @input1;"
	Dim QuerySelectCustomSlideImages As String = "SELECT CustomSlideImage.ID, CustomSlideImage.SlideID, CustomSlideImage.ImageName FROM CustomSlideImage WHERE CustomSlideImage.SlideID = @input1;"
	Dim QuerySelectCustomSlideVideos As String = "SELECT CustomSlideVideo.ID, CustomSlideVideo.SlideID, CustomSlideVideo.VideoName FROM CustomSlideVideo WHERE CustomSlideVideo.SlideID = @input1;"
	Dim QuerySelectCustomSlideImageByImageID As String = "SELECT CustomSlideImage.ID, CustomSlideImage.SlideID, CustomSlideImage.ImageName FROM CustomSlideImage WHERE CustomSlideImage.ID = @input1;"
	Dim QuerySelectCustomSlideVideoByVideoID As String = "SELECT CustomSlideVideo.ID, CustomSlideVideo.SlideID, CustomSlideVideo.VideoName FROM CustomSlideVideo WHERE CustomSlideVideo.ID = @input1;"
	Dim QuerySelectAllCustomSlidesContent As String = "SELECT CustomSlideText.ID, CustomSlideText.SlideID, CustomSlideText.SlideText FROM CustomSlideText;"
	''' <summary>
	''' GROUP BY yields each distinct Round once for the vote file; a NULL round comes back as an
	''' empty string through DBQuerySelect.
	''' </summary>
	Dim QuerySelectCustomSlideRounds As String = "SELECT Round FROM CustomSlides WHERE VoteFileName = @input1 GROUP BY Round;"
	Dim QuerySelectCustomSlideGroups As String = "SELECT Name FROM CustomSlideGroups ORDER BY Name;"
	''' <summary>
	''' Slides with an empty VoteFileName are excluded here, and GetVoteFileNamesWithCustomSlides
	''' also drops the "Global" entry in code.
	''' </summary>
	Dim QueryVoteFileNamesWithCustomSlides As String = "SELECT VoteFileName FROM CustomSlides WHERE VoteFileName != '' GROUP BY VoteFileName;"
	Dim QuerySelectCustomSlideGroupIDByGroupName As String = "SELECT ID FROM CustomSlideGroups WHERE Name = @input1;"
	Dim QuerySelectCustomSlideGroupNameByGroupID As String = "SELECT Name FROM CustomSlideGroups WHERE ID = @input1;"
	''' <summary>
	''' IDs are autoincrement, so the highest ID is the most recently inserted version row.
	''' </summary>
	Dim QuerySelectDBVersion As String = "SELECT DBVersion FROM DBSettings ORDER BY ID DESC LIMIT 1;"
	''' <summary>
	''' MAX over no matching rows gives a single row with NULL, which DBQuerySelect turns into an
	''' empty string under the key "MAX(OrderNumber)".
	''' </summary>
	Dim QuerySelectLastOrderNumberVoteFile As String = "SELECT MAX(OrderNumber) FROM CustomSlides WHERE VoteFileName = @input1 AND Round = @input2 AND RoundPosition = @input3;"
	Dim QuerySelectLastOrderNumberSlideGroup As String = "SELECT MAX(OrderNumber) FROM CustomSlides WHERE SlideGroupID = (SELECT ID FROM CustomSlideGroups WHERE Name = @input1);"

	Dim QueryInsertCustomSlideText As String = "INSERT INTO CustomSlideText (SlideID, SlideText) VALUES (@input1, @input2);"
	Dim QueryInsertCustomSlideImage As String = "INSERT INTO CustomSlideImage (SlideID, ImageName) VALUES (@input1, @input2);"
	Dim QueryInsertCustomSlideVideo As String = "INSERT INTO CustomSlideVideo (SlideID, VideoName) VALUES (@input1, @input2);"
	''' <summary>
	''' The group is given by name and resolved to its ID inside the insert; if no group has that
	''' name, the subquery gives NULL and the slide has no group. Parameter numbers follow the order
	''' AddSlide adds its inputs.
	''' </summary>
	Dim QueryInsertCustomSlide As String = "INSERT INTO CustomSlides (SlideTitle, HideTitle, Hidden, FullScreen, ImageFillType, VoteFileName, SlideGroupID, Round, RoundPosition, OrderNumber) VALUES (@input1,@input2,@input3,@input4,@input5,@input6,(SELECT ID FROM CustomSlideGroups WHERE Name = @input7),@input8,@input9,@input10);"
	Dim QueryInsertCustomSlideGroup As String = "INSERT INTO CustomSlideGroups (Name) VALUES (@input1);"
	Dim QueryInsertDBVersion As String = "INSERT INTO DBSettings (DBVersion) VALUES (@input1);"

	Dim QueryDeleteCustomSlide As String = "DELETE FROM CustomSlides WHERE ID = @input1;"
	Dim QueryDeleteCustomSlideGroup As String = "DELETE FROM CustomSlideGroups WHERE Name = @input1;"
	Dim QueryDeleteCustomSlidesBySlideGroup As String = "DELETE FROM CustomSlides WHERE SlideGroupID = (SELECT ID FROM CustomSlideGroups WHERE Name = @input1) AND SlideGroupID > 0;"
	Dim QueryDeleteCustomSlideTextBySlideID As String = "DELETE FROM CustomSlideText WHERE SlideID = @input1;"
	Dim QueryDeleteCustomSlideImagesBySlideID As String = "DELETE FROM CustomSlideImage WHERE SlideID = @input1;"
	Dim QueryDeleteCustomSlideImageByImageID As String = "DELETE FROM CustomSlideImage WHERE ID = @input1;"
	Dim QueryDeleteCustomSlideVideoByVideoID As String = "DELETE FROM CustomSlideVideo WHERE ID = @input1;"
	Dim QueryDeleteCustomSlideVideosBySlideID As String = "DELETE FROM CustomSlideVideo WHERE SlideID = @input1;"
	Dim QueryDeleteCustomSlideVideosByVideoID As String = "DELETE FROM CustomSlideVideo WHERE ID = @input1;"

	Dim QueryUpdateCustomSlide As String = "UPDATE CustomSlides SET SlideTitle = @input1, HideTitle = @input2, Hidden = @input3, FullScreen = @input4, ImageFillType = @input5, VoteFileName = @input6, SlideGroupID = (SELECT ID FROM CustomSlideGroups WHERE Name = @input7), Round = @input8, RoundPosition = @input9 WHERE ID = @input10;"
	Dim QueryUpdateCustomSlideOrderNumber As String = "UPDATE CustomSlides SET OrderNumber = @input1 WHERE ID = @input2;"
	''' <summary>
	''' Group names are UNIQUE, so renaming to a name already in use fails in the helper, which
	''' logs, shows the error and returns -1. Slides keep pointing at the same group ID and follow
	''' the rename.
	''' </summary>
	Dim QueryUpdateCustomSlideGroupName As String = "UPDATE CustomSlideGroups SET Name = @input1 WHERE Name = @input2;"
	Dim QueryUpdateVoteFileName As String = "UPDATE CustomSlides SET VoteFileName = @input1 WHERE VoteFileName = @input2;"
	Dim QueryUpdateDBVersion As String = "UPDATE DBSettings SET DBVersion = @input1;"

	Public Sub New()
		' Constructing the controller creates or upgrades the database at once, if a project
		' folder is set and exists.
		ValidateAndSetupDB()
	End Sub

	Public Sub ValidateAndSetupDB()
		Try
			' Nothing happens without an existing project folder, so all later queries run against
			' a file path that may not exist yet.
			If Not String.IsNullOrWhiteSpace(Controller.Preferences.ProjectFolder) And Directory.Exists(Controller.Preferences.ProjectFolder) Then
				If Not SkipValidation Then
					'Create the database
					If Not File.Exists(Controller.Preferences.ProjectFolderConfig + "Custom Slides.db") Then
						Controller.LogEvent("DatabaseControllerCustomSlides - ValidateAndSetupDB", "Creating Custom Slides.db")
						CreateCustomSlidesDB()
					ElseIf FileLen(Controller.Preferences.ProjectFolderConfig + "Custom Slides.db") = 0 Then
						Controller.LogEvent("DatabaseControllerCustomSlides - ValidateAndSetupDB", "Custom Slides.db is 0 bytes. Re-creating.")
						File.Delete(Controller.Preferences.ProjectFolderConfig + "Custom Slides.db")
						CreateCustomSlidesDB()
					End If

					' Raised before GetDBVersion because GetDBVersion goes through DBQuerySelect,
					' which calls this method again; the flag makes that nested call return at
					' once.
					SkipValidation = True
					If GetDBVersion() = "1.0.0.0" Then
						Controller.LogEvent("DatabaseControllerCustomSlides - ValidateAndSetupDB", "Updating Custom Slides.db from 1.0.0.0 to 1.2.0.0")
						Dim QueryResult11 As Integer = DBQueryNonReturn(QueryUpdateDatabase11 + QueryUpdateDatabase12, New List(Of String))
						' The version row is only appended when the script didn't fail; a failure
						' returns -1, and the old version stays, so the upgrade is tried again on
						' the next query.
						If QueryResult11 >= 0 Then
							UpdateDBVersion()
						End If
					ElseIf GetDBVersion().IndexOf("1.1") = 0 Then
						Controller.LogEvent("DatabaseControllerCustomSlides - ValidateAndSetupDB", "Updating Custom Slides.db from " + GetDBVersion() + " to 1.2.0.0")
						Dim QueryResult12 As Integer = DBQueryNonReturn(QueryUpdateDatabase12, New List(Of String))
						If QueryResult12 >= 0 Then
							UpdateDBVersion()
						End If

					End If
					' UpdateDBVersion has already cleared the flag when an upgrade ran; this line
					' clears it on the paths where no upgrade happened.
					SkipValidation = False
				End If
			End If
		Catch ex As Exception
			' Any failure while checking or creating the file is logged and shown, and the query
			' that triggered validation still goes ahead.
			Controller.LogEvent("DatabaseControllerCustomSlides - ValidateAndSetupDB", ex.Message)
			MessageBox.Show(ex.Message, "Error")
		End Try
	End Sub


	''' <summary>
	''' With ValidateSlides False the raw rows are returned as read, so booleans, fill type and
	''' round position come through unnormalised.
	''' </summary>
	Public Function GetAllCustomSlides(ValidateSlides As Boolean) As List(Of Dictionary(Of String, String))
		Dim AllCustomSlides As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectAllCustomSlides)

		Dim ValidatedCustomSlides As New List(Of Dictionary(Of String, String))
		If ValidateSlides = True Then
			Dim ValidatedCustomSlide As New Dictionary(Of String, String)
			For Each Slide In AllCustomSlides
				ValidatedCustomSlide = ValidateCustomSlide(Slide)
				' Only non-empty results are kept, so a slide that validates to an empty
				' dictionary is dropped from the list.
				If ValidatedCustomSlide.Count > 0 Then
					ValidatedCustomSlides.Add(ValidatedCustomSlide)
				End If
			Next
		Else
			ValidatedCustomSlides = AllCustomSlides
		End If

		Return ValidatedCustomSlides
	End Function


	''' <summary>
	''' Indexes the first row directly, so with no slide of that ID the empty list throws to the
	''' caller; nothing here catches it.
	''' </summary>
	Public Function GetCustomSlideBySlideID(SlideID As Integer, ValidateSlides As Boolean) As Dictionary(Of String, String)
		Dim CustomSlide As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideBySlideID, SlideID)
		Dim ValidatedCustomSlide As New Dictionary(Of String, String)
		If ValidateSlides = True Then
			ValidatedCustomSlide = ValidateCustomSlide(CustomSlide(0))
		Else
			ValidatedCustomSlide = CustomSlide(0)
		End If
		Return ValidatedCustomSlide
	End Function


	Public Function GetCustomSlidesByVoteFile(VoteFileName As String, ValidateSlides As Boolean) As List(Of Dictionary(Of String, String))
		Dim AllCustomSlides As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlidesByVoteFile, VoteFileName)

		Dim ValidatedCustomSlides As New List(Of Dictionary(Of String, String))
		If ValidateSlides = True Then
			Dim ValidatedCustomSlide As New Dictionary(Of String, String)
			For Each Slide In AllCustomSlides
				ValidatedCustomSlide = ValidateCustomSlide(Slide)
				If ValidatedCustomSlide.Count > 0 Then
					ValidatedCustomSlides.Add(ValidatedCustomSlide)
				End If
			Next
		Else
			ValidatedCustomSlides = AllCustomSlides
		End If

		Return ValidatedCustomSlides
	End Function


	''' <summary>
	''' Round and RoundPosition are compared as text parameters. An empty string for any argument
	''' adds no parameter for that slot in DBQuerySelect.
	''' </summary>
	Public Function GetCustomSlidesByVoteFileAndRoundPosition(VoteFileName As String, Round As String, RoundPosition As String, ValidateSlides As Boolean) As List(Of Dictionary(Of String, String))
		Dim AllCustomSlides As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlidesByVoteFileAndRoundPosition, VoteFileName, Round, RoundPosition)

		Dim ValidatedCustomSlides As New List(Of Dictionary(Of String, String))
		If ValidateSlides = True Then
			Dim ValidatedCustomSlide As New Dictionary(Of String, String)
			For Each Slide In AllCustomSlides
				ValidatedCustomSlide = ValidateCustomSlide(Slide)
				If ValidatedCustomSlide.Count > 0 Then
					ValidatedCustomSlides.Add(ValidatedCustomSlide)
				End If
			Next
		Else
			ValidatedCustomSlides = AllCustomSlides
		End If

		Return ValidatedCustomSlides
	End Function


	Public Function GetCustomSlidesBySlideGroup(SlideGroup As String, ValidateSlides As Boolean) As List(Of Dictionary(Of String, String))
		Dim AllCustomSlides As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlidesBySlideGroup, SlideGroup)

		Dim ValidatedCustomSlides As New List(Of Dictionary(Of String, String))
		If ValidateSlides = True Then
			Dim ValidatedCustomSlide As New Dictionary(Of String, String)
			For Each Slide In AllCustomSlides
				ValidatedCustomSlide = ValidateCustomSlide(Slide)
				If ValidatedCustomSlide.Count > 0 Then
					ValidatedCustomSlides.Add(ValidatedCustomSlide)
				End If
			Next
		Else
			ValidatedCustomSlides = AllCustomSlides
		End If

		Return ValidatedCustomSlides
	End Function


	''' <summary>
	''' Returns every text element of the slide, each with ID, SlideID and SlideText; the result is
	''' empty when the slide has none or the query fails.
	''' </summary>
	Public Function GetSlideTextElements(SlideID As Integer) As List(Of Dictionary(Of String, String))
		Dim SlideTextList As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideText, SlideID)

		Return SlideTextList
	End Function


	Public Function GetSlideImageElements(SlideID As Integer) As List(Of Dictionary(Of String, String))
		Dim SlideImageList As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideImages, SlideID)

		Return SlideImageList
	End Function

	Public Function GetSlideVideoElements(SlideID As Integer) As List(Of Dictionary(Of String, String))
		Dim SlideVideoList As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideVideos, SlideID)

		Return SlideVideoList
	End Function


	''' <summary>
	''' Returns an empty dictionary when no image has that ID, so callers that index "ImageName" on
	''' the result will throw.
	''' </summary>
	Public Function GetSlideImageElementByImageID(ImageID As Integer) As Dictionary(Of String, String)
		Dim SlideImageResults As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideImageByImageID, ImageID)
		Dim SlideImage As New Dictionary(Of String, String)
		If SlideImageResults.Count > 0 Then
			SlideImage = SlideImageResults(0)
		End If


		Return SlideImage
	End Function


	''' <summary>
	''' Same behaviour as the image lookup: an empty dictionary when no video row has that ID.
	''' </summary>
	Public Function GetSlideVideoElementByVideoID(VideoID As Integer) As Dictionary(Of String, String)
		Dim SlideVideoResults As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideVideoByVideoID, VideoID)
		Dim SlideVideo As New Dictionary(Of String, String)
		If SlideVideoResults.Count > 0 Then
			SlideVideo = SlideVideoResults(0)
		End If


		Return SlideVideo
	End Function


	''' <summary>
	''' Returns -1 when no slide matches, because MAX then yields an empty string that isn't
	''' numeric, and 0 if anything throws. A caller that adds 1 therefore gets 0 for the first slide
	''' in a round position and max + 1 after that.
	''' </summary>
	Public Function GetLastOrderNumberVoteFile(VoteFileName As String, Round As String, RoundPosition As Integer) As Integer 'Get the last used order number for a vote file, round and round position.
		Dim LastOrderNumber As Integer = 0
		Try
			Dim Results As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectLastOrderNumberVoteFile, VoteFileName, Round, RoundPosition)
			' The aggregate query always returns one row on success. On a failed query
			' DBQuerySelect returns an empty list, so Results(0) throws and the catch returns 0.
			If IsNumeric(Results(0)("MAX(OrderNumber)")) = True Then
				LastOrderNumber = Results(0)("MAX(OrderNumber)")
			Else
				LastOrderNumber = -1
			End If
			Return LastOrderNumber
		Catch ex As Exception
			Controller.LogEvent("DatabaseController - GetLastOrderNumberVoteFile", ex.Message)
			MessageBox.Show("Error: " & ex.Message)
			Return LastOrderNumber
		End Try
	End Function


	''' <summary>
	''' The argument is matched against a slide group name, not a vote file. Unlike the vote-file
	''' version, an empty group gives 0 rather than -1; a failure also gives 0.
	''' </summary>
	Public Function GetLastOrderNumberSlideGroup(VoteFileName As String) As Integer 'Get the last used order number for a slide group.
		Dim LastOrderNumber As Integer = 0
		Try
			Dim Results As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectLastOrderNumberSlideGroup, VoteFileName)
			If IsNumeric(Results(0)("MAX(OrderNumber)")) = True Then
				LastOrderNumber = Results(0)("MAX(OrderNumber)")
			Else
				LastOrderNumber = 0
			End If
			Return LastOrderNumber
		Catch ex As Exception
			Controller.LogEvent("DatabaseController - GetLastOrderNumberSlideGroup", ex.Message)
			MessageBox.Show("Error: " & ex.Message)
			Return LastOrderNumber
		End Try
	End Function


	Public Function GetCustomSlideRounds(VoteFileName As String) As List(Of String)
		Dim Rounds As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideRounds, VoteFileName)
		Dim RoundList As New List(Of String)
		For Each Round In Rounds
			RoundList.Add(Round("Round"))
		Next
		Return RoundList
	End Function

	''' <summary>
	''' The query already orders the names alphabetically, and this loop keeps that order.
	''' </summary>
	Public Function GetCustomSlideGroups() As List(Of String)
		Dim SlideGroups As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideGroups)
		Dim SlideGroupList As New List(Of String)
		For Each Group In SlideGroups
			SlideGroupList.Add(Group("Name"))
		Next
		Return SlideGroupList
	End Function

	Public Function GetVoteFileNamesWithCustomSlides() As List(Of String) 'Gets all the vote file names that are used in custom slides
		Dim VoteFileNames As List(Of Dictionary(Of String, String)) = DBQuerySelect(QueryVoteFileNamesWithCustomSlides)
		Dim SlideList As New List(Of String)
		For Each VoteFileName In VoteFileNames
			If Not VoteFileName("VoteFileName") = "Global" Then SlideList.Add(VoteFileName("VoteFileName"))
		Next
		Return SlideList
	End Function


	''' <summary>
	''' Names are UNIQUE, so the query returns at most one row; -1 signals that no group has this
	''' name.
	''' </summary>
	Public Function GetCustomSlideGroupIDByGroupName(CustomSlideGroupName As String) As Integer
		Dim SlideGroups As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideGroupIDByGroupName, CustomSlideGroupName)
		Dim SlideGroupID As Integer = -1
		If SlideGroups.Count = 1 Then
			SlideGroupID = SlideGroups(0)("ID")
		End If
		Return SlideGroupID
	End Function


	''' <summary>
	''' Returns an empty string when no group has this ID, e.g. for a slide whose group was deleted.
	''' </summary>
	Public Function GetCustomSlideGroupNameByGroupID(CustomSlideGroupID As Integer) As String
		Dim SlideGroups As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideGroupNameByGroupID, CustomSlideGroupID)
		Dim SlideGroupName As String = ""
		If SlideGroups.Count = 1 Then
			SlideGroupName = SlideGroups(0)("Name")
		End If
		Return SlideGroupName
	End Function

	''' <summary>
	''' Returns "" when DBSettings has no rows or the query failed, and "0" when the latest row
	''' holds only whitespace; both fall through ValidateAndSetupDB without any upgrade.
	''' </summary>
	Public Function GetDBVersion() As String 'Gets the most recent db version (which is the last db version in the list as they are an autoincrement)
		Dim DBVersions As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectDBVersion)
		Dim DBVersion As String = ""
		If DBVersions.Count > 0 Then
			If Not String.IsNullOrWhiteSpace(DBVersions(0)("DBVersion")) Then
				DBVersion = DBVersions(0)("DBVersion")
			Else
				DBVersion = 0
			End If
		End If
		Return DBVersion
	End Function


	''' <summary>
	''' Builds a new dictionary instead of editing the input, so the raw row passed in stays
	''' unchanged. All values end up as strings, booleans included ("True" or "False").
	''' </summary>
	Public Function ValidateCustomSlide(Slide As Dictionary(Of String, String)) As Dictionary(Of String, String)
		Dim ValidatedCustomSlide As New Dictionary(Of String, String)
		Dim HideTitle As Boolean = False
		Dim Hidden As Boolean = False
		Dim FullScreen As Boolean = False
		ValidatedCustomSlide.Add("ID", Slide("ID"))
		ValidatedCustomSlide.Add("SlideTitle", Slide("SlideTitle"))
		' Any value that doesn't parse as True or False, including an empty string from a NULL
		' column, becomes False.
		If Boolean.TryParse(Slide("HideTitle"), HideTitle) Then
			ValidatedCustomSlide.Add("HideTitle", HideTitle)
		Else
			ValidatedCustomSlide.Add("HideTitle", False)
		End If
		If Boolean.TryParse(Slide("Hidden"), Hidden) Then
			ValidatedCustomSlide.Add("Hidden", Hidden)
		Else
			ValidatedCustomSlide.Add("Hidden", False)
		End If
		If Boolean.TryParse(Slide("FullScreen"), FullScreen) Then
			ValidatedCustomSlide.Add("FullScreen", FullScreen)
		Else
			ValidatedCustomSlide.Add("FullScreen", False)
		End If
		' Only the exact strings "UniformToFill" and "Fill" are kept; everything else, including
		' the empty column default, becomes "Fit".
		If Slide("ImageFillType") = "UniformToFill" Then
			ValidatedCustomSlide.Add("ImageFillType", "UniformToFill")
		ElseIf Slide("ImageFillType") = "Fill" Then
			ValidatedCustomSlide.Add("ImageFillType", "Fill")
		Else
			ValidatedCustomSlide.Add("ImageFillType", "Fit")
		End If
		ValidatedCustomSlide.Add("VoteFileName", Slide("VoteFileName"))
		ValidatedCustomSlide.Add("SlideGroupID", Slide("SlideGroupID"))
		ValidatedCustomSlide.Add("Round", Slide("Round"))
		' RoundPosition is compared numerically, so "-1", "0" and "1" are recognised. Any other
		' numeric value leaves the key out of the result, and callers indexing "RoundPosition"
		' then throw.
		If Slide("RoundPosition") = -1 Then
			ValidatedCustomSlide.Add("RoundPosition", -1)
		ElseIf Slide("RoundPosition") = 0 Then
			ValidatedCustomSlide.Add("RoundPosition", 0)
		ElseIf Slide("RoundPosition") = 1 Then
			ValidatedCustomSlide.Add("RoundPosition", 1)
		End If
		ValidatedCustomSlide.Add("OrderNumber", Slide("OrderNumber"))
		Return ValidatedCustomSlide
	End Function

	''' <summary>
	''' Returns the new group's row ID. A duplicate name breaks the UNIQUE constraint, and the
	''' helper's failure value -1 comes back instead.
	''' </summary>
	Public Function AddCustomSlideGroup(GroupName As String) As Integer
		Dim Inputs As New List(Of String)
		Inputs.Add(GroupName)
		Dim InsertID As Integer = DBQueryInsert(QueryInsertCustomSlideGroup, Inputs)
		Return InsertID
	End Function

	Public Sub AddSlideContentText(SlideID As Integer, SlideText As String)
		Dim Inputs As New List(Of String)
		' The integer ID is converted to a string because every parameter passes through a list of
		' strings.
		Inputs.Add(SlideID)
		Inputs.Add(SlideText)
		Dim InsertID As Integer = DBQueryInsert(QueryInsertCustomSlideText, Inputs)
	End Sub

	Public Sub AddSlideContentImage(SlideID As Integer, SlideImageLocation As String)
		Try
			' A source path that doesn't exist is skipped silently, so no row is added and the
			' caller isn't told.
			If File.Exists(SlideImageLocation) Then

				'Test to see if this file already exists in folder
				If Not Directory.Exists(Controller.Preferences().ProjectFolderConfig) Then
					Directory.CreateDirectory(Controller.Preferences().ProjectFolderConfig)
				End If
				If Not Directory.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides()) Then
					Directory.CreateDirectory(Controller.Preferences().ProjectFolderMediaCustomSlides())
				End If

				Dim FileName As String = Path.GetFileName(SlideImageLocation)
				' On a name clash a number is inserted before the extension, starting at 2. If
				' "logo.png" and "logo 2.png" are already in the folder, the loop stops at 3 and
				' the copy is saved as "logo 3.png".
				If File.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides() + FileName) Then
					Dim Iterations As Integer = 2
					Do While (File.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides & Path.GetFileNameWithoutExtension(SlideImageLocation) & " " & Iterations & Path.GetExtension(SlideImageLocation)))
						Iterations += 1
					Loop
					FileName = Path.GetFileNameWithoutExtension(SlideImageLocation) & " " & Iterations & Path.GetExtension(SlideImageLocation)
				End If

				' The copy happens before the insert, so if the insert fails the file stays in the
				' media folder with no row referring to it.
				File.Copy(SlideImageLocation, Controller.Preferences().ProjectFolderMediaCustomSlides() + FileName)

				Dim Inputs As New List(Of String)
				Inputs.Add(SlideID)
				' Only the bare file name is stored; every delete method rebuilds the full path
				' from the media folder plus this name.
				Inputs.Add(FileName)
				Dim InsertID As Integer = DBQueryInsert(QueryInsertCustomSlideImage, Inputs)

			End If
		Catch ex As Exception
			Controller.LogEvent("DatabaseController - AddSlideContentImage", ex)
			MessageBox.Show(ex.Message, "Error")
		End Try
	End Sub

	Public Sub AddSlideContentVideo(SlideID As Integer, SlideVideoLocation As String)
		Try
			' Same copy-then-insert flow as AddSlideContentImage, but writing to the video table.
			If File.Exists(SlideVideoLocation) Then

				'Test to see if this file already exists in folder
				If Not Directory.Exists(Controller.Preferences().ProjectFolderConfig) Then
					Directory.CreateDirectory(Controller.Preferences().ProjectFolderConfig)
				End If
				If Not Directory.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides()) Then
					Directory.CreateDirectory(Controller.Preferences().ProjectFolderMediaCustomSlides())
				End If

				Dim FileName As String = Path.GetFileName(SlideVideoLocation)
				' Uses the same numbering as images: "clip.mp4" becomes "clip 2.mp4", then "clip
				' 3.mp4", until a free name is found.
				If File.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides() + FileName) Then
					Dim Iterations As Integer = 2
					Do While (File.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides & Path.GetFileNameWithoutExtension(SlideVideoLocation) & " " & Iterations & Path.GetExtension(SlideVideoLocation)))
						Iterations += 1
					Loop
					FileName = Path.GetFileNameWithoutExtension(SlideVideoLocation) & " " & Iterations & Path.GetExtension(SlideVideoLocation)
				End If

				File.Copy(SlideVideoLocation, Controller.Preferences().ProjectFolderMediaCustomSlides() + FileName)

				Dim Inputs As New List(Of String)
				Inputs.Add(SlideID)
				Inputs.Add(FileName)
				Dim InsertID As Integer = DBQueryInsert(QueryInsertCustomSlideVideo, Inputs)

			End If
		Catch ex As Exception
			Controller.LogEvent("DatabaseController - AddSlideContentVideo", ex)
			MessageBox.Show(ex.Message, "Error")
		End Try
	End Sub


	Public Function AddSlide(SlideTitle As String, HideTitle As Boolean, Hidden As Boolean, FullScreen As Boolean, ImageFillType As String, VoteFileName As String, SlideGroupName As String, Round As String, RoundPosition As String, OrderNumber As Integer) As Integer
		Dim Inputs As New List(Of String)
		Inputs.Add(SlideTitle)
		Inputs.Add(HideTitle)
		Inputs.Add(Hidden)
		Inputs.Add(FullScreen)
		Inputs.Add(ImageFillType)
		Inputs.Add(VoteFileName)
		Inputs.Add(SlideGroupName)
		Inputs.Add(Round)
		Inputs.Add(RoundPosition)
		Inputs.Add(OrderNumber)
		Dim InsertID As Integer = DBQueryInsert(QueryInsertCustomSlide, Inputs)
		Return InsertID
	End Function


	''' <summary>
	''' The slide row goes first, then its text rows, then images and videos. Each child delete
	''' works by SlideID alone, so the missing slide row doesn't block them, and the image and video
	''' helpers also remove the copied files from disk.
	''' </summary>
	Public Sub DeleteSlide(SlideID As Integer)
		Dim Inputs As New List(Of String)
		Inputs.Add(SlideID)
		Dim QueryResult As Integer = DBQueryNonReturn(QueryDeleteCustomSlide, Inputs)
		DeleteSlideTextBySlideID(SlideID)
		DeleteSlideImagesBySlideID(SlideID)
		DeleteSlideVideosBySlideID(SlideID)
	End Sub


	''' <summary>
	''' Removes only the group row. Slides that pointed at it keep the old SlideGroupID, so call
	''' DeleteSlidesBySlideGroup first, while the name still resolves, if the slides should go too.
	''' </summary>
	Public Sub DeleteSlideGroup(GroupName As String)
		Dim Inputs As New List(Of String)
		Inputs.Add(GroupName)
		Dim QueryResult As Integer = DBQueryNonReturn(QueryDeleteCustomSlideGroup, Inputs)
	End Sub


	''' <summary>
	''' Goes through DeleteSlide for each slide so image and video files are removed from disk as well.
	''' </summary>
	Public Sub DeleteSlidesBySlideGroup(GroupName As String)
		'Get all of the custom slides by slide group and delete them
		Dim Inputs As New List(Of String)
		Inputs.Add(GroupName)
		' Unvalidated rows are enough here, since only each slide's ID is read.
		For Each CustomSlide In GetCustomSlidesBySlideGroup(GroupName, False)
			DeleteSlide(CustomSlide("ID"))
		Next

	End Sub


	Public Sub DeleteSlidesByVoteFile(VoteFileName As String)
		'Get all of the custom slides by vote file name and delete them
		Dim Inputs As New List(Of String)
		Inputs.Add(VoteFileName)
		' Deletes every slide whose VoteFileName matches, together with their text, images, videos
		' and media files.
		For Each CustomSlide In GetCustomSlidesByVoteFile(VoteFileName, False)
			DeleteSlide(CustomSlide("ID"))
		Next

	End Sub


	Public Sub DeleteSlideTextBySlideID(SlideID As Integer)
		Dim Inputs As New List(Of String)
		Inputs.Add(SlideID)
		Dim QueryResult As Integer = DBQueryNonReturn(QueryDeleteCustomSlideTextBySlideID, Inputs)
	End Sub


	Public Sub DeleteSlideImagesBySlideID(SlideID As Integer)
		Try
			'Delete them from the folder
			For Each Image In GetSlideImageElements(SlideID)
				' Missing files are skipped, so a row whose file was already removed still gets
				' its database entry deleted.
				If File.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides() + Image("ImageName")) Then
					File.Delete(Controller.Preferences().ProjectFolderMediaCustomSlides() + Image("ImageName"))
				End If
			Next
			'Delete them from the database
			Dim Inputs As New List(Of String)
			Inputs.Add(SlideID)
			' Runs after the file loop, because the loop reads the image names from these rows;
			' deleting rows first would leave the files on disk.
			Dim QueryResult As Integer = DBQueryNonReturn(QueryDeleteCustomSlideImagesBySlideID, Inputs)
		Catch ex As Exception
			Controller.LogEvent("DatabaseController - DeleteSlideImageBySlideID", ex.Message)
			MessageBox.Show("Error: " & ex.Message)
		End Try
	End Sub


	Public Sub DeleteSlideVideosBySlideID(SlideID As Integer)
		Try
			For Each Video In GetSlideVideoElements(SlideID)
				If File.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides() + Video("VideoName")) Then
					File.Delete(Controller.Preferences().ProjectFolderMediaCustomSlides() + Video("VideoName"))
				End If
			Next
			Dim Inputs As New List(Of String)
			Inputs.Add(SlideID)
			' The video rows are removed only after their files, because the file names come from
			' these rows.
			Dim QueryResult As Integer = DBQueryNonReturn(QueryDeleteCustomSlideVideosBySlideID, Inputs)
		Catch ex As Exception
			Controller.LogEvent("DatabaseController - DeleteSlideVideosBySlideID", ex.Message)
			MessageBox.Show("Error: " & ex.Message)
		End Try
	End Sub


	Public Sub DeleteSlideImageByImageID(ImageID As Integer)
		Try
			'Delete it from the folder
			Dim SlideImage As Dictionary(Of String, String) = GetSlideImageElementByImageID(ImageID)
			If File.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides() + SlideImage("ImageName")) Then
				File.Delete(Controller.Preferences().ProjectFolderMediaCustomSlides() + SlideImage("ImageName"))
			End If
			'Delete it from the database
			Dim Inputs As New List(Of String)
			Inputs.Add(ImageID)
			Dim QueryResult As Integer = DBQueryNonReturn(QueryDeleteCustomSlideImageByImageID, Inputs)
		Catch ex As Exception
			Controller.LogEvent("DatabaseController - DeleteSlideImageBySlideID", ex.Message)
			MessageBox.Show("Error: " & ex.Message)
		End Try
	End Sub


	Public Sub DeleteSlideVideoByVideoID(VideoID As Integer)
		Try
			'Delete it from the folder
			Dim SlideVideo As Dictionary(Of String, String) = GetSlideVideoElementByVideoID(VideoID)
			If File.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides() + SlideVideo("VideoName")) Then
				File.Delete(Controller.Preferences().ProjectFolderMediaCustomSlides() + SlideVideo("VideoName"))
			End If
			'Delete it from the database
			Dim Inputs As New List(Of String)
			Inputs.Add(VideoID)
			Dim QueryResult As Integer = DBQueryNonReturn(QueryDeleteCustomSlideVideoByVideoID, Inputs)
		Catch ex As Exception
			Controller.LogEvent("DatabaseController - DeleteSlideVideoByVideoID", ex.Message)
			MessageBox.Show("Error: " & ex.Message)
		End Try
	End Sub


	Public Sub EditSlide(SlideID As Integer, SlideTitle As String, HideTitle As Boolean, Hidden As Boolean, FullScreen As Boolean, ImageFillType As String, VoteFileName As String, SlideGroupName As String, Round As String, RoundPosition As String)
		' IDs of -1 or below are ignored, so callers can pass -1 for a slide that hasn't been
		' saved without any update running.
		If SlideID > -1 Then
			Dim Inputs As New List(Of String)
			Inputs.Add(SlideTitle)
			Inputs.Add(HideTitle)
			Inputs.Add(Hidden)
			Inputs.Add(FullScreen)
			Inputs.Add(ImageFillType)
			Inputs.Add(VoteFileName)
			Inputs.Add(SlideGroupName)
			Inputs.Add(Round)
			Inputs.Add(RoundPosition)
			Inputs.Add(SlideID)
			Dim QueryResult As Integer = DBQueryNonReturn(QueryUpdateCustomSlide, Inputs)
		End If
	End Sub


	Public Sub EditCustomSlideOrderNumber(SlideID As Integer, OrderNumber As Integer)
		Dim Inputs As New List(Of String)
		Inputs.Add(OrderNumber)
		Inputs.Add(SlideID)
		Dim QueryResult As Integer = DBQueryNonReturn(QueryUpdateCustomSlideOrderNumber, Inputs)
	End Sub


	Public Sub EditVoteFileName(OldVoteFileName As String, NewVoteFileName As String)

		Dim Inputs As New List(Of String)
		Inputs.Add(NewVoteFileName)
		Inputs.Add(OldVoteFileName)
		Dim QueryResult As Integer = DBQueryNonReturn(QueryUpdateVoteFileName, Inputs)

	End Sub


	Public Sub EditCustomSlideGroupName(OldSlideGroupName As String, NewSlideGroupName As String)

		Dim Inputs As New List(Of String)
		Inputs.Add(NewSlideGroupName)
		Inputs.Add(OldSlideGroupName)
		Dim QueryResult As Integer = DBQueryNonReturn(QueryUpdateCustomSlideGroupName, Inputs)

	End Sub


	Public Sub UpdateDBVersion()
		SkipValidation = True
		Dim VersionNumber As String = "1.2.0.0"
		If Not String.IsNullOrWhiteSpace(VersionNumber) Then
			Dim Inputs As New List(Of String)
			Inputs.Add(VersionNumber)
			Dim QueryResult As Integer = DBQueryInsert(QueryInsertDBVersion, Inputs)
		End If
		SkipValidation = False
	End Sub


	''' <summary>
	''' Accepts up to three parameters. An empty-string input adds no parameter for that slot, so a
	''' query must not rely on binding an empty string. On any error the rows read so far (usually
	''' none) are returned after the error is logged and shown.
	''' </summary>
	Private Function DBQuerySelect(Query As String, Optional Input1 As String = "", Optional Input2 As String = "", Optional Input3 As String = "") As List(Of Dictionary(Of String, String))
		ValidateAndSetupDB()
		Dim ReturnItems As New List(Of Dictionary(Of String, String))
		Dim DBCon As New SQLiteConnection
		Try
			DBCon.ParseViaFramework = True
			' Each call opens and closes its own connection, so no connection state carries over
			' between queries.
			DBCon.ConnectionString = "Data Source=" + Controller.Preferences.ProjectFolderConfig() + "Custom Slides.db;"
			Dim DBCmd As New SQLiteCommand(DBCon)
			DBCon.Open()
			DBCmd.CommandText = Query
			If Not Input1 = "" Then DBCmd.Parameters.Add(New SQLiteParameter("@input1", Input1))
			If Not Input2 = "" Then DBCmd.Parameters.Add(New SQLiteParameter("@input2", Input2))
			If Not Input3 = "" Then DBCmd.Parameters.Add(New SQLiteParameter("@input3", Input3))
			Dim RecordSet As SQLiteDataReader = DBCmd.ExecuteReader()
			Do While RecordSet.Read
				Dim Item As New Dictionary(Of String, String)
				For i As Integer = 0 To RecordSet.FieldCount() - 1
					' NULL columns become empty strings, so callers can't tell NULL from a stored
					' empty value. Other values are converted to strings as they are added.
					If Not IsDBNull(RecordSet(i)) Then
						Item.Add(RecordSet.GetName(i), RecordSet(i))
					Else
						Item.Add(RecordSet.GetName(i), "")
					End If
				Next
				ReturnItems.Add(Item)
			Loop
			RecordSet.Close()
			DBCmd.Dispose()
			DBCon.Close()
			Return ReturnItems
		Catch ex As Exception
			DBCon.Close()
			Controller.LogEvent("DatabaseControllerCustomSlides - DBQuerySelect", ex)
			MessageBox.Show(ex.Message, "Error")
			Return ReturnItems
		End Try
	End Function


	Private Function DBQueryInsert(Query As String, InputList As List(Of String)) As Integer
		ValidateAndSetupDB()
		Dim QueryResult As Integer = -1
		Dim DBCon As New SQLiteConnection
		Try
			DBCon.ParseViaFramework = True
			DBCon.ConnectionString = "Data Source=" + Controller.Preferences.ProjectFolderConfig() + "Custom Slides.db;"
			Dim DBCmd As New SQLiteCommand(DBCon)
			DBCon.Open()
			DBCmd.CommandText = Query
			Dim Iterator As Integer = 1
			For Each InputItem In InputList
				DBCmd.Parameters.Add(New SQLiteParameter("@input" & Iterator, InputItem))
				Iterator += 1
			Next
			QueryResult = DBCmd.ExecuteNonQuery()
			If QueryResult > 0 Then
				' LastInsertRowId is read on the same connection that ran the insert, which is the
				' only connection where it gives this row's ID.
				QueryResult = DBCon.LastInsertRowId
			End If
			DBCmd.Dispose()
			DBCon.Close()
			Return QueryResult
		Catch ex As Exception
			Controller.LogEvent("DatabaseControllerCustomSlides - DBQueryInsert", ex)
			MessageBox.Show(ex.Message, "Error")
			DBCon.Close()
			Return QueryResult
		End Try
	End Function


	''' <summary>
	''' Returns the affected-row count from ExecuteNonQuery, or -1 when the command throws; callers
	''' that check for success test for a value of 0 or more.
	''' </summary>
	Private Function DBQueryNonReturn(Query As String, InputList As List(Of String)) As Integer
		ValidateAndSetupDB()
		Dim QueryResult As Integer = -1
		Dim DBCon As New SQLiteConnection
		Try
			DBCon.ParseViaFramework = True
			DBCon.ConnectionString = "Data Source=" + Controller.Preferences.ProjectFolderConfig() + "Custom Slides.db;"
			Dim DBCmd As New SQLiteCommand(DBCon)
			DBCon.Open()
			DBCmd.CommandText = Query
			Dim Iterator As Integer = 1
			For Each InputItem In InputList
				DBCmd.Parameters.Add(New SQLiteParameter("@input" & Iterator, InputItem))
				Iterator += 1
			Next
			QueryResult = DBCmd.ExecuteNonQuery()
			DBCmd.Dispose()
			DBCon.Close()
			Return QueryResult
		Catch ex As Exception
			Controller.LogEvent("DatabaseControllerCustomSlides - DBQueryNonReturn", ex)
			MessageBox.Show(ex.Message, "Error")
			DBCon.Close()
			Return QueryResult
		End Try
	End Function


	Private Sub CreateCustomSlidesDB()
		Dim DBCon As New SQLiteConnection
		Try
			' Does nothing if the file already exists, so ValidateAndSetupDB deletes a zero-byte
			' file before calling here.
			If Not File.Exists(Controller.Preferences.ProjectFolderConfig + "Custom Slides.db") And Directory.Exists(Controller.Preferences.ProjectFolder) Then
				'Create the config folder if it doesn't exist
				If Not Directory.Exists(Controller.Preferences.ProjectFolderConfig()) Then Directory.CreateDirectory(Controller.Preferences.ProjectFolderConfig)

				' CreateFile leaves an empty zero-byte file. If table creation then fails, the
				' next validation sees zero bytes and rebuilds it.
				SQLiteConnection.CreateFile(Controller.Preferences.ProjectFolderConfig + "Custom Slides.db")
				DBCon.ParseViaFramework = True
				DBCon.ConnectionString = "Data Source=" + Controller.Preferences.ProjectFolderConfig() + "Custom Slides.db;"

				Dim QueryResult As Integer
				Dim DBCmd As New SQLiteCommand(DBCon)
				DBCon.Open()

				DBCmd.CommandText = QueryCreateTableCustomSlides
				QueryResult = DBCmd.ExecuteNonQuery()

				DBCmd.CommandText = QueryCreateTableCustomSlideText
				QueryResult = DBCmd.ExecuteNonQuery()

				DBCmd.CommandText = QueryCreateTableCustomSlideImage
				QueryResult = DBCmd.ExecuteNonQuery()

				DBCmd.CommandText = QueryCreateTableCustomSlideVideo
				QueryResult = DBCmd.ExecuteNonQuery()

				DBCmd.CommandText = QueryCreateTableCustomSlideGroups
				QueryResult = DBCmd.ExecuteNonQuery()

				DBCmd.CommandText = QueryCreateTableDBSettings
				QueryResult = DBCmd.ExecuteNonQuery()

				' The connection is closed before UpdateDBVersion, which opens its own through
				' DBQueryInsert to add the first version row.
				DBCon.Close()

				UpdateDBVersion()

			End If
		Catch ex As Exception
			Controller.LogEvent("DatabaseControllerCustomSlides - CreateCustomSlidesDB", ex)
			MessageBox.Show(ex.Message, "Error")
			DBCon.Close()
		End Try
	End Sub


End Class
