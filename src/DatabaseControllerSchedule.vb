' Stores presentation schedules and their ordered items in a SQLite file, Schedule.db, inside the
' project's config folder, and creates or upgrades that file on demand. Public methods build
' parameter lists and pass fixed SQL strings to three private helpers: DBQuerySelect returns rows
' as string dictionaries, DBQueryInsert returns the new row ID, and DBQueryNonReturn returns rows
' affected. Each helper first calls ValidateAndSetupDB, which rebuilds a missing or empty file and
' upgrades older schemas to 1.2.0.0. The SkipValidation flag stops that check from re-entering
' itself through its own queries. Read methods can pass rows through ValidateScheduleItem, which
' loads vote data or looks up custom slide groups and drops items that fail. Errors are logged
' through Controller and shown in a message box instead of being thrown.
Imports System.IO
Imports System.Windows
Imports System.Data.SQLite

''' <summary>
''' Holds no open connection between calls; each query helper opens and closes its own connection.
''' </summary>
Public Class DatabaseControllerSchedule

#Region "Private Objects"

#Region "Core"

    ''' <summary>
    ''' Supplies folder paths, logging, the vote file list, the demo flag and custom slide group
    ''' lookups. Each instance of this class creates its own.
    ''' </summary>
    Private Controller As New Controller
    ''' <summary>
    ''' Each VoteFile item checked by ValidateScheduleItem goes through this one shared instance.
    ''' </summary>
    Public Votes As New VoteClass
    ''' <summary>
    ''' Set while ValidateAndSetupDB or UpdateDBVersion run their own queries. The
    ''' ValidateAndSetupDB call at the top of each query helper then does nothing instead of
    ''' recursing.
    ''' </summary>
    Private SkipValidation As Boolean = False

#End Region

#Region "Version 2.0.0.0"

    ''' <summary>
    ''' Current item schema. OrderNumber defaults to -1 when not supplied. ScheduleID refers to
    ''' Schedules.ID but declares no foreign key, so deleting a schedule leaves its items in place
    ''' unless they are deleted as well.
    ''' </summary>
    Private QueryCreateTableScheduleItems As String = "CREATE TABLE ScheduleItems (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, PresentationType VARCHAR(50) NOT NULL, PresentationTitle VARCHAR(100), VoteFileName VARCHAR(100), CustomSlideGroupID INTEGER, ImageGroupBackground VARCHAR(100), ImageGroupSponsor VARCHAR(100), ImageGroupPlayer VARCHAR(100), ImageGroupClubLogo VARCHAR(100), StartRound INTEGER, ScheduleID INTEGER, OrderNumber INTEGER(5) NOT NULL DEFAULT(-1));"
    ''' <summary>
    ''' Name is UNIQUE, so adding a schedule under an existing name fails inside DBQueryInsert and
    ''' returns -1.
    ''' </summary>
    Private QueryCreateTableSchedules As String = "CREATE TABLE Schedules (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, Name VARCHAR(50) UNIQUE);"
    ''' <summary>
    ''' Each version change appends a row here; GetDBVersion reads only the row with the highest ID.
    ''' </summary>
    Private QueryCreateTableDBSettings As String = "CREATE TABLE DBSettings (ID	INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, DBVersion VARCHAR NOT NULL, Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP);"

    Private QueryAlterTable11p1 As String = "DROP table DBSettings;"
    Private QueryAlterTable11p2 As String = "CREATE TABLE DBSettings (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, DBVersion VARCHAR NOT NULL, Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP);"
    Private QueryAlterTable11p3 As String = "INSERT INTO DBSettings (DBVersion) VALUES ('1.0.0.0');"
    ''' <summary>
    ''' Joined into one string so it runs as a single multi-statement command, followed by
    ''' QueryUpdateDatabase12.
    ''' </summary>
    Private QueryUpdateDatabase11 As String = QueryAlterTable11p1 + QueryAlterTable11p2 + QueryAlterTable11p3

    Private QueryUpdateDatabase12 As String = "ALTER table ScheduleItems ADD COLUMN ImageGroupClubLogo VARCHAR(100);"

    Private QuerySelectAllSchedules As String = "SELECT Name FROM Schedules;"
    ''' <summary>
    ''' Finds the schedule by name through a subquery and sorts its items by OrderNumber. An unknown
    ''' name yields no rows.
    ''' </summary>
    Private QuerySelectScheduleItemsByScheduleName As String = "SELECT ScheduleItems.ID, ScheduleItems.PresentationType, ScheduleItems.PresentationTitle, ScheduleItems.VoteFileName, ScheduleItems.CustomSlideGroupID, ScheduleItems.ImageGroupBackground, ScheduleItems.ImageGroupSponsor, ScheduleItems.ImageGroupPlayer, ScheduleItems.ImageGroupClubLogo, ScheduleItems.StartRound, ScheduleItems.OrderNumber FROM ScheduleItems, Schedules WHERE ScheduleItems.ScheduleID = Schedules.ID AND ScheduleItems.ScheduleID = (SELECT ID FROM Schedules WHERE Name = @input1) ORDER BY ScheduleItems.OrderNumber;"
    Private QuerySelectScheduleItemsByScheduleID As String = "SELECT ScheduleItems.ID, ScheduleItems.PresentationType, ScheduleItems.PresentationTitle, ScheduleItems.VoteFileName, ScheduleItems.CustomSlideGroupID, ScheduleItems.ImageGroupBackground, ScheduleItems.ImageGroupSponsor, ScheduleItems.ImageGroupPlayer, ScheduleItems.ImageGroupClubLogo, ScheduleItems.StartRound, ScheduleItems.OrderNumber FROM ScheduleItems, Schedules WHERE ScheduleItems.ScheduleID = Schedules.ID AND ScheduleItems.ScheduleID = @input1 ORDER BY ScheduleItems.OrderNumber;"
    ''' <summary>
    ''' Has no join with Schedules, so an item is found even if its schedule row has been deleted.
    ''' </summary>
    Private QuerySelectScheduleItemByScheduleItemID As String = "SELECT ScheduleItems.ID, ScheduleItems.PresentationType, ScheduleItems.PresentationTitle, ScheduleItems.VoteFileName, ScheduleItems.CustomSlideGroupID, ScheduleItems.ImageGroupBackground, ScheduleItems.ImageGroupSponsor, ScheduleItems.ImageGroupPlayer, ScheduleItems.ImageGroupClubLogo, ScheduleItems.StartRound, ScheduleItems.OrderNumber FROM ScheduleItems WHERE ScheduleItems.ID = @input1;"
    Private QuerySelectDBVersion As String = "SELECT DBVersion FROM DBSettings ORDER BY ID DESC LIMIT 1;"
    ''' <summary>
    ''' MAX over no matching rows still returns one row, holding NULL. DBQuerySelect turns that NULL
    ''' into an empty string under the key MAX(OrderNumber).
    ''' </summary>
    Private QuerySelectLastOrderNumberScheduleItem As String = "SELECT MAX(OrderNumber) FROM ScheduleItems WHERE ScheduleID = (SELECT ID FROM Schedules WHERE Name = @input1)"

    Private QueryInsertSchedule As String = "INSERT INTO Schedules (Name) VALUES (@input1);"
    ''' <summary>
    ''' Parameter numbers follow the order of the InputList built in AddScheduleItem. An unknown
    ''' schedule name makes the subquery NULL, so the row is stored with a NULL ScheduleID.
    ''' </summary>
    Private QueryInsertScheduleItem As String = "INSERT INTO ScheduleItems (PresentationType, PresentationTitle, VoteFileName, CustomSlideGroupID, ImageGroupBackground, ImageGroupSponsor, ImageGroupPlayer, ImageGroupClubLogo, StartRound, ScheduleID, OrderNumber) VALUES (@input1, @input2, @input3, @input4, @input5, @input6, @input7, @input8, @input9, (SELECT ID FROM Schedules WHERE Name = @input10), @input11);"
    Private QueryInsertDBVersion As String = "INSERT INTO DBSettings (DBVersion) VALUES (@input1);"

    Private QueryDeleteSchedule As String = "DELETE FROM Schedules WHERE Name = @input1;"
    Private QueryDeleteScheduleItem As String = "DELETE FROM ScheduleItems WHERE ID = @input1;"
    ''' <summary>
    ''' Resolves the ID through the schedule name, so it only works while the Schedules row still
    ''' exists.
    ''' </summary>
    Private QueryDeleteScheduleItemsByScheduleName As String = "DELETE FROM ScheduleItems WHERE ScheduleID = (SELECT ID FROM Schedules WHERE Name = @input1) AND ScheduleID > 0;"
    ''' <summary>
    ''' Leaves OrderNumber unchanged; EditScheduleItemOrderNumber changes it separately. Parameter
    ''' numbers follow the order of the InputList built in EditScheduleItem.
    ''' </summary>
    Private QueryUpdateScheduleItem As String = "UPDATE ScheduleItems SET PresentationType = @input1, PresentationTitle = @input2, VoteFileName = @input3, CustomSlideGroupID = @input4, ImageGroupBackground = @input5, ImageGroupSponsor = @input6, ImageGroupPlayer = @input7, ImageGroupClubLogo = @input8, StartRound = @input9, ScheduleID = (SELECT ID FROM Schedules WHERE Name = @input10) WHERE ID = @input11;"
    Private QueryUpdateScheduleItemOrderNumber As String = "UPDATE ScheduleItems SET OrderNumber = @input1 WHERE ID = @input2;"
    ''' <summary>
    ''' Renames every item that refers to the old vote file, in all schedules.
    ''' </summary>
    Private QueryUpdateVoteFileName As String = "UPDATE ScheduleItems SET VoteFileName = @input1 WHERE VoteFileName = @input2;"

    Private QueryUpdateDBVersion As String = "UPDATE DBSettings SET DBVersion = @input1;"

#End Region

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Constructing the controller already creates or upgrades the database file when the project
    ''' folder exists.
    ''' </summary>
    Public Sub New()

        ValidateAndSetupDB()

    End Sub

#End Region

#Region "Public Functions & Subs"

#Region "Database"

    Public Sub ValidateAndSetupDB() 'Creates the project database if it does not exist. If it was previously created, it is checked for updates and applys updates.

        'Major.Minor.Build.Review
        Dim TempScheduleResult As Integer
        Dim TempScheduleResult2 As Integer

        Try
            ' If no project folder is set, or the folder is missing, the method returns without
            ' touching any file.
            If Not String.IsNullOrWhiteSpace(Controller.Preferences.ProjectFolder) And Directory.Exists(Controller.Preferences.ProjectFolder) Then
                If Not SkipValidation Then
                    'Check for Schedule.db - create if needed
                    If Not File.Exists(Controller.Preferences.ProjectFolderConfig + "Schedule.db") Then
                        Controller.LogEvent("DatabaseControllerSchedule - ValidateAndSetupDB", "Creating Schedule.db")
                        CreateScheduleDB()
                    Else
                        ' A zero-byte file has no tables, so it is deleted and rebuilt rather than
                        ' upgraded.
                        If FileLen(Controller.Preferences.ProjectFolderConfig + "Schedule.db") = 0 Then
                            Controller.LogEvent("DatabaseControllerSchedule - ValidateAndSetupDB", "Schedule.db is 0 bytes. Re-creating.")
                            File.Delete(Controller.Preferences.ProjectFolderConfig + "Schedule.db")
                            CreateScheduleDB()
                        End If
                    End If

                    ' Must be set before GetDBVersion. That call goes through DBQuerySelect, which
                    ' calls this method again, and without the flag each call would start another.
                    SkipValidation = True

                    'UPDATES FOR SCHEDULE.DB

                    'Update from 1.0.0.0 to 1.2.0.0 if needed
                    If GetDBVersion() = "1.0.0.0" Then
                        Controller.LogEvent("DatabaseControllerSchedule - ValidateAndSetupDB", "Updating Schedule.db from 1.0.0.0 to 1.2.0.0")
                        ' The empty list binds no parameters, because neither script uses any.
                        TempScheduleResult = DBQueryNonReturn(QueryUpdateDatabase11 + QueryUpdateDatabase12, New List(Of String))
                        ' A result of zero or more counts as success. DBQueryNonReturn returns -1
                        ' only on error, and schema statements report zero rows.
                        If TempScheduleResult >= 0 Then
                            UpdateDBVersion()
                        End If
                    ElseIf GetDBVersion().IndexOf("1.1") = 0 Then 'Update from 1.1.0.0 to 1.2.0.0 if needed
                        Controller.LogEvent("DatabaseControllerSchedule - ValidateAndSetupDB", "Updating Schedule.db from " + GetDBVersion() + " to 1.2.0.0")
                        TempScheduleResult2 = DBQueryNonReturn(QueryUpdateDatabase12, New List(Of String))
                        If TempScheduleResult2 >= 0 Then
                            UpdateDBVersion()
                        End If
                    End If

                    SkipValidation = False

                End If
            End If
        Catch w As Exception
            ' Errors from file checks or upgrades are reported here and are not thrown to the
            ' caller.
            Controller.LogEvent("DatabaseControllerSchedule - ValidateAndSetupDB", w.Message)
            MessageBox.Show(w.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' With ValidateItems, each row goes through ValidateScheduleItem, and rows it rejects
    ''' (returned as an empty dictionary) are dropped, each with its own warning box. Without it,
    ''' rows come back exactly as stored, in OrderNumber order.
    ''' </summary>
    Public Function GetScheduleItemsByScheduleName(ScheduleName As String, ValidateItems As Boolean) As List(Of Dictionary(Of String, String))

        Dim ScheduleItemsList As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectScheduleItemsByScheduleName, ScheduleName)
        Dim TempScheduleItems As New List(Of Dictionary(Of String, String))

        If ValidateItems = True Then
            Dim TempScheduleItem As New Dictionary(Of String, String)
            For Each ScheduleItem As Dictionary(Of String, String) In ScheduleItemsList
                TempScheduleItem = ValidateScheduleItem(ScheduleItem)
                If TempScheduleItem.Count > 0 Then
                    TempScheduleItems.Add(TempScheduleItem)
                End If
            Next
        Else
            TempScheduleItems = ScheduleItemsList
        End If

        Return TempScheduleItems

    End Function

    ''' <summary>
    ''' Same filtering as GetScheduleItemsByScheduleName, but selects the schedule by its numeric
    ''' ID.
    ''' </summary>
    Public Function GetScheduleItemsByScheduleID(ScheduleID As Integer, ValidateItems As Boolean) As List(Of Dictionary(Of String, String))

        Dim ScheduleItemsList As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectScheduleItemsByScheduleID, ScheduleID)
        Dim TempScheduleItems As New List(Of Dictionary(Of String, String))

        If ValidateItems = True Then
            Dim TempScheduleItem As New Dictionary(Of String, String)
            For Each ScheduleItem As Dictionary(Of String, String) In ScheduleItemsList
                TempScheduleItem = ValidateScheduleItem(ScheduleItem)
                If TempScheduleItem.Count > 0 Then
                    TempScheduleItems.Add(TempScheduleItem)
                End If
            Next
        Else
            TempScheduleItems = ScheduleItemsList
        End If

        Return TempScheduleItems

    End Function

    ''' <summary>
    ''' Returns an empty dictionary when no row has this ID, or, with ValidateItem, when validation
    ''' rejects the row.
    ''' </summary>
    Public Function GetScheduleItemByScheduleItemID(ScheduleItemID As Integer, ValidateItem As Boolean) As Dictionary(Of String, String)

        Dim ScheduleItemList As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectScheduleItemByScheduleItemID, ScheduleItemID)
        Dim TempScheduleItem As New Dictionary(Of String, String)
        Dim TempScheduleItemValidate As New Dictionary(Of String, String)

        If ValidateItem = True Then
            If ScheduleItemList.Count > 0 Then
                TempScheduleItemValidate = ValidateScheduleItem(ScheduleItemList(0))
                If TempScheduleItemValidate.Count > 0 Then
                    TempScheduleItem = TempScheduleItemValidate
                End If
            Else
                Return New Dictionary(Of String, String)
            End If
        Else
            If ScheduleItemList.Count > 0 Then
                TempScheduleItem = ScheduleItemList(0)
            End If
        End If

        Return TempScheduleItem

    End Function

    ''' <summary>
    ''' Reads the Name column of every schedule, in the order SQLite returns them, since the query
    ''' has no ORDER BY.
    ''' </summary>
    Public Function GetScheduleNames() As List(Of String)

        Dim ScheduleItemsList As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectAllSchedules)
        Dim ScheduleNames As New List(Of String)

        For Each Schedule As Dictionary(Of String, String) In ScheduleItemsList
            ScheduleNames.Add(Schedule("Name"))
        Next

        Return ScheduleNames

    End Function

    ''' <summary>
    ''' Returns an empty string when DBSettings has no rows, and 0, converted to the string "0",
    ''' when the latest row's version is blank.
    ''' </summary>
    Public Function GetDBVersion() As String

        Dim DBVersion As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectDBVersion)
        Dim TempVersion As String = ""

        If DBVersion.Count > 0 Then
            If Not String.IsNullOrWhiteSpace(DBVersion(0)("DBVersion")) Then
                TempVersion = DBVersion(0)("DBVersion")
            Else
                TempVersion = 0
            End If
        End If

        Return TempVersion

    End Function

    ''' <summary>
    ''' Turns a stored row into a ready item, or returns an empty dictionary to reject it. Vote
    ''' items carry the raw file text under VoteFileData and PlayerTeamsRaw. Custom slide items
    ''' carry CustomSlideGroupName. Blank image groups become Default.
    ''' </summary>
    Public Function ValidateScheduleItem(ScheduleItem As Dictionary(Of String, String)) As Dictionary(Of String, String)

        Dim TempValidatedScheduleItem As New Dictionary(Of String, String)
        Dim TempVoteFileData As String
        Dim TempPlayerTeamsFileData As String
        Dim TempCustomSlideGroupName As String

        Try

            ' An item with an unknown or absent PresentationType falls through both branches and
            ' comes back empty, which the Get methods treat as rejected.
            If ScheduleItem.ContainsKey("PresentationType") Then
                If ScheduleItem("PresentationType") = "VoteFile" Then
                    ' The name must be non-blank and listed in Controller.VoteFileList. It is kept
                    ' without the .csv extension, which is added when the file is read.
                    If Not String.IsNullOrWhiteSpace(ScheduleItem("VoteFileName")) And Controller.VoteFileList.Contains(ScheduleItem("VoteFileName")) Then

                        TempVoteFileData = ""
                        TempPlayerTeamsFileData = ""

                        ' In demo mode, data comes from embedded resources matched by exact name,
                        ' and only the league sample has a player teams resource. Any other name
                        ' leaves both strings empty for ValidateAndGetVotes to judge.
                        If Controller.IsDemoMode = True Then
                            Select Case ScheduleItem("VoteFileName")
                                Case "Sample Club with Multiple Vote Cards"
                                    TempVoteFileData = My.Resources.VoteSampleClubMultipleVoteCards
                                Case "Sample Club"
                                    TempVoteFileData = My.Resources.VoteSampleClub
                                Case "Sample League"
                                    TempVoteFileData = My.Resources.VoteSampleLeague
                                    TempPlayerTeamsFileData = My.Resources.VoteSampleLeaguePlayers
                            End Select
                        Else
                            ' A missing vote file makes ReadAllText throw, which the catch below
                            ' turns into a rejection. The player teams file is optional: its name
                            ' is the vote file name with any .csv removed plus
                            ' PlayerTeamsFileAddition. When that file is absent, an empty string
                            ' is passed on.
                            TempVoteFileData = File.ReadAllText(Controller.Preferences.ProjectFolderVotes + ScheduleItem("VoteFileName") + ".csv")
                            If File.Exists(Controller.Preferences.ProjectFolderVotes + ScheduleItem("VoteFileName").Replace(".csv", "") + Controller.Preferences.PlayerTeamsFileAddition + ".csv") Then
                                TempPlayerTeamsFileData = File.ReadAllText(Controller.Preferences.ProjectFolderVotes + ScheduleItem("VoteFileName").Replace(".csv", "") + Controller.Preferences.PlayerTeamsFileAddition + ".csv")
                            End If
                        End If

                        ' Only data that passes ValidateAndGetVotes produces an entry, so the
                        ' returned item carries contents already read and checked.
                        If Votes.ValidateAndGetVotes(TempVoteFileData, TempPlayerTeamsFileData) = True Then

                            TempValidatedScheduleItem.Add("ID", ScheduleItem("ID"))
                            TempValidatedScheduleItem.Add("PresentationType", "VoteFile")
                            TempValidatedScheduleItem.Add("PresentationTitle", ScheduleItem("PresentationTitle"))
                            TempValidatedScheduleItem.Add("VoteFileName", ScheduleItem("VoteFileName"))
                            TempValidatedScheduleItem.Add("VoteFileData", TempVoteFileData)
                            TempValidatedScheduleItem.Add("PlayerTeamsRaw", TempPlayerTeamsFileData)
                            ' -1 marks that no custom slide group applies. Numbers added to this
                            ' string dictionary are stored as their text, here "-1".
                            TempValidatedScheduleItem.Add("CustomSlideGroupID", -1)

                            ' A NULL column arrives from DBQuerySelect as an empty string and so
                            ' becomes the literal name Default. The same rule applies to the three
                            ' image groups below.
                            If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupBackground")) Then
                                TempValidatedScheduleItem.Add("ImageGroupBackground", ScheduleItem("ImageGroupBackground"))
                            Else
                                TempValidatedScheduleItem.Add("ImageGroupBackground", "Default")
                            End If

                            If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupSponsor")) Then
                                TempValidatedScheduleItem.Add("ImageGroupSponsor", ScheduleItem("ImageGroupSponsor"))
                            Else
                                TempValidatedScheduleItem.Add("ImageGroupSponsor", "Default")
                            End If

                            If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupPlayer")) Then
                                TempValidatedScheduleItem.Add("ImageGroupPlayer", ScheduleItem("ImageGroupPlayer"))
                            Else
                                TempValidatedScheduleItem.Add("ImageGroupPlayer", "Default")
                            End If

                            If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupClubLogo")) Then
                                TempValidatedScheduleItem.Add("ImageGroupClubLogo", ScheduleItem("ImageGroupClubLogo"))
                            Else
                                TempValidatedScheduleItem.Add("ImageGroupClubLogo", "Default")
                            End If

                            ' A NULL StartRound arrives as an empty string, which is not numeric,
                            ' so the item starts at round 1.
                            If IsNumeric(ScheduleItem("StartRound")) Then
                                TempValidatedScheduleItem.Add("StartRound", ScheduleItem("StartRound"))
                            Else
                                TempValidatedScheduleItem.Add("StartRound", 1)
                            End If

                            ' OrderNumber is copied unchecked and keeps the stored order.
                            TempValidatedScheduleItem.Add("OrderNumber", ScheduleItem("OrderNumber"))

                        Else
                            Controller.LogEvent("DatabaseContollerSchedule - ValidateItem", "Vote File '" + ScheduleItem("VoteFileName") + "' exists but has invalid vote data")
                            MessageBox.Show("Vote File '" + ScheduleItem("VoteFileName") + "' is invalid and will be skipped.", "Warning")
                        End If
                    Else
                        Controller.LogEvent("DatabaseContollerSchedule - ValidateItem", "Vote File '" + ScheduleItem("VoteFileName") + "' could not be found")
                        MessageBox.Show("Vote File '" + ScheduleItem("VoteFileName") + "' cannot be found and will be skipped.", "Warning")
                    End If
                ElseIf ScheduleItem("PresentationType") = "CustomSlideGroup" Then
                    ' CInt throws on a blank or non-numeric ID. The catch below then logs it and
                    ' returns an empty dictionary.
                    TempCustomSlideGroupName = Controller.DatabaseCustomSlides.GetCustomSlideGroupNameByGroupID(CInt(ScheduleItem("CustomSlideGroupID")))
                    ' A blank name means no group matches the ID, so the item is rejected with a
                    ' warning.
                    If Not String.IsNullOrWhiteSpace(TempCustomSlideGroupName) Then

                        TempValidatedScheduleItem.Add("ID", ScheduleItem("ID"))
                        TempValidatedScheduleItem.Add("PresentationType", "CustomSlideGroup")
                        TempValidatedScheduleItem.Add("PresentationTitle", ScheduleItem("PresentationTitle"))
                        TempValidatedScheduleItem.Add("VoteFileName", "")
                        TempValidatedScheduleItem.Add("CustomSlideGroupID", ScheduleItem("CustomSlideGroupID"))
                        TempValidatedScheduleItem.Add("CustomSlideGroupName", TempCustomSlideGroupName)

                        If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupBackground")) Then
                            TempValidatedScheduleItem.Add("ImageGroupBackground", ScheduleItem("ImageGroupBackground"))
                        Else
                            TempValidatedScheduleItem.Add("ImageGroupBackground", "Default")
                        End If

                        If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupSponsor")) Then
                            TempValidatedScheduleItem.Add("ImageGroupSponsor", ScheduleItem("ImageGroupSponsor"))
                        Else
                            TempValidatedScheduleItem.Add("ImageGroupSponsor", "Default")
                        End If

                        If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupPlayer")) Then
                            TempValidatedScheduleItem.Add("ImageGroupPlayer", ScheduleItem("ImageGroupPlayer"))
                        Else
                            TempValidatedScheduleItem.Add("ImageGroupPlayer", "Default")
                        End If

                        If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupClubLogo")) Then
                            TempValidatedScheduleItem.Add("ImageGroupClubLogo", ScheduleItem("ImageGroupClubLogo"))
                        Else
                            TempValidatedScheduleItem.Add("ImageGroupClubLogo", "Default")
                        End If

                        ' Custom slide groups start at round 1 whatever value is stored.
                        TempValidatedScheduleItem.Add("StartRound", 1)

                        TempValidatedScheduleItem.Add("OrderNumber", ScheduleItem("OrderNumber"))

                    Else
                        Controller.LogEvent("DatabaseContollerSchedule - ValidateItem", "Custom Slide Group could not be found")
                        MessageBox.Show("Custom Slide Group cannot be found and will be skipped.", "Warning")
                    End If

                End If
            End If

            ' Reached on every non-throwing path, so a rejected item returns the still-empty
            ' dictionary.
            Return TempValidatedScheduleItem

        Catch w As Exception
            ' Any exception, such as a missing key or an unreadable vote file, rejects the item
            ' with an empty dictionary.
            Controller.LogEvent("DatabaseControllerSchedule - ValidateScheduleItem", w.Message)
            MessageBox.Show(w.Message, "Error")
            Return New Dictionary(Of String, String)
        End Try

    End Function

    ''' <summary>
    ''' Returns the highest OrderNumber in the named schedule, -1 when it has no items, and 0 if the
    ''' lookup throws. Example: items ordered 0, 1 and 2 give 2.
    ''' </summary>
    Public Function GetLastOrderNumberScheduleItem(ScheduleName As String) As Integer

        'https://msdn.microsoft.com/en-us/library/ms131056.aspx

        Dim LastOrderNumber As Integer = 0

        Try
            Dim TempLastOrderNumber As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectLastOrderNumberScheduleItem, ScheduleName)

            ' The key is the expression text itself, because DBQuerySelect names each value after
            ' its result column. An empty schedule gives an empty string here, which fails
            ' IsNumeric.
            If IsNumeric(TempLastOrderNumber(0)("MAX(OrderNumber)")) Then
                LastOrderNumber = TempLastOrderNumber(0)("MAX(OrderNumber)")
            Else
                LastOrderNumber = -1
            End If

            Return LastOrderNumber

        Catch w As Exception
            Controller.LogEvent("DatabaseController - GetLastOrderNumberScheduleItem", w.Message)
            MessageBox.Show("Error: " + w.Message)
            Return LastOrderNumber
        End Try

    End Function

    ''' <summary>
    ''' Does nothing for a negative ID. A blank CustomSlideGroupName stores -1 as the group ID.
    ''' </summary>
    Public Sub EditScheduleItem(ScheduleItemID As Integer, PresentationType As String, PresentationTitle As String, VoteFileName As String, CustomSlideGroupName As String, ImageGroupBackground As String, ImageGroupSponsor As String, ImageGroupPlayer As String, ImageGroupClubLogo As String, StartRound As Integer, ScheduleName As String)

        If ScheduleItemID > -1 Then
            Dim CustomSlideGroupID As Integer = -1
            If Not String.IsNullOrWhiteSpace(CustomSlideGroupName) Then
                CustomSlideGroupID = Controller.DatabaseCustomSlides.GetCustomSlideGroupIDByGroupName(CustomSlideGroupName)
            End If

            ' The add order must match @input1 to @input11 in QueryUpdateScheduleItem. Numbers
            ' such as StartRound and the item ID are stored as their text.
            Dim InputList As New List(Of String)
            InputList.Add(PresentationType)
            InputList.Add(PresentationTitle)
            InputList.Add(VoteFileName)
            InputList.Add(CustomSlideGroupID)
            InputList.Add(ImageGroupBackground)
            InputList.Add(ImageGroupSponsor)
            InputList.Add(ImageGroupPlayer)
            InputList.Add(ImageGroupClubLogo)
            InputList.Add(StartRound)
            InputList.Add(ScheduleName)
            InputList.Add(ScheduleItemID)
            Dim ScheduleItemResult As Integer = DBQueryNonReturn(QueryUpdateScheduleItem, InputList)

        End If

    End Sub

    Public Sub EditVoteFileName(OldVoteFileName As String, NewVoteFileName As String)

        Dim InputList As New List(Of String)
        InputList.Add(NewVoteFileName)
        InputList.Add(OldVoteFileName)
        Dim VoteFileResult As Integer = DBQueryNonReturn(QueryUpdateVoteFileName, InputList)

    End Sub

    Public Sub UpdateDBVersion()

        ' Stops the DBQueryInsert below from re-entering ValidateAndSetupDB. The flag is cleared
        ' afterward, and ValidateAndSetupDB sets it again itself where it needs it.
        SkipValidation = True
        Dim NewVersion As String = "1.2.0.0"

        If Not String.IsNullOrWhiteSpace(NewVersion) Then
            Dim InputList As New List(Of String)
            InputList.Add(NewVersion)
            Dim TempResult As Integer = DBQueryInsert(QueryInsertDBVersion, InputList)
        End If

        SkipValidation = False

    End Sub

    Public Function AddScheduleItem(PresentationType As String, PresentationTitle As String, VoteFileName As String, CustomSlideGroupName As String, ImageGroupBackground As String, ImageGroupSponsor As String, ImageGroupPlayer As String, ImageGroupClubLogo As String, StartRound As Integer, ScheduleName As String, OrderNumber As Integer) As Integer

        Dim CustomSlideGroupID As Integer = -1
        If Not String.IsNullOrWhiteSpace(CustomSlideGroupName) Then
            CustomSlideGroupID = Controller.DatabaseCustomSlides.GetCustomSlideGroupIDByGroupName(CustomSlideGroupName)
        End If

        Dim InputList As New List(Of String)
        InputList.Add(PresentationType)
        InputList.Add(PresentationTitle)
        InputList.Add(VoteFileName)
        InputList.Add(CustomSlideGroupID)
        InputList.Add(ImageGroupBackground)
        InputList.Add(ImageGroupSponsor)
        InputList.Add(ImageGroupPlayer)
        InputList.Add(ImageGroupClubLogo)
        InputList.Add(StartRound)
        InputList.Add(ScheduleName)
        InputList.Add(OrderNumber)
        Dim ScheduleItemID As Integer = DBQueryInsert(QueryInsertScheduleItem, InputList)

        Return ScheduleItemID

    End Function

    ''' <summary>
    ''' Returns the new schedule's ID. A duplicate name violates UNIQUE, shows an error box and
    ''' returns -1.
    ''' </summary>
    Public Function AddSchedule(Name As String) As Integer

        Dim InputList As New List(Of String)
        InputList.Add(Name)
        Dim ScheduleAddResult As Integer = DBQueryInsert(QueryInsertSchedule, InputList)

        Return ScheduleAddResult

    End Function

    ''' <summary>
    ''' Removes one item by its row ID, wherever its schedule is.
    ''' </summary>
    Public Sub DeleteScheduleItem(ScheduleItemID As Integer)
        Dim InputList As New List(Of String)
        InputList.Add(ScheduleItemID)
        Dim ScheduleItemResult As Integer = DBQueryNonReturn(QueryDeleteScheduleItem, InputList)
    End Sub

    ''' <summary>
    ''' Removes only the Schedules row. Any items must be deleted first with
    ''' DeleteScheduleItemsByScheduleName, whose subquery needs the name to still resolve.
    ''' </summary>
    Public Sub DeleteSchedule(ScheduleName As String)
        Dim InputList As New List(Of String)
        InputList.Add(ScheduleName)
        Dim ScheduleResult As Integer = DBQueryNonReturn(QueryDeleteSchedule, InputList)
    End Sub

    ''' <summary>
    ''' Deletes every item of the named schedule; an unknown name matches nothing.
    ''' </summary>
    Public Sub DeleteScheduleItemsByScheduleName(ScheduleName As String)
        Dim InputList As New List(Of String)
        InputList.Add(ScheduleName)
        Dim ScheduleItemResult As Integer = DBQueryNonReturn(QueryDeleteScheduleItemsByScheduleName, InputList)
    End Sub

    ''' <summary>
    ''' Builds one in-memory item shaped like a database row, with ID -1, and returns it in a
    ''' one-element list. With ValidateItem, the element is the validator's output, which may be an
    ''' empty dictionary, and unlike the Get methods this list is not filtered. The schedule name is
    ''' stored under the key ScheduleID.
    ''' </summary>
    Public Function ManuallyCreateScheduleItemDict(PresentationType As String, PresentationTitle As String, VoteFile As String, CustomSlideGroupName As String, ImageGroupBackground As String, ImageGroupSponsor As String, ImageGroupPlayer As String, ImageGroupClubLogo As String, StartRound As Integer, ScheduleName As String, OrderNumber As Integer, ValidateItem As Boolean) As List(Of Dictionary(Of String, String))

        'Create dictionary
        'Try to validate
        'Return list

        Dim TempList As New List(Of Dictionary(Of String, String))
        Dim TempScheduleItem As New Dictionary(Of String, String)
        Dim TempScheduleItems As New List(Of Dictionary(Of String, String))
        Dim CustomSlideGroupID As Integer = -1

        ' Same group lookup as AddScheduleItem, so a blank name leaves -1, which
        ' ValidateScheduleItem then rejects for a CustomSlideGroup item.
        If Not String.IsNullOrWhiteSpace(CustomSlideGroupName) Then
            CustomSlideGroupID = Controller.DatabaseCustomSlides.GetCustomSlideGroupIDByGroupName(CustomSlideGroupName)
        End If

        TempScheduleItem.Add("ID", -1)
        TempScheduleItem.Add("PresentationType", PresentationType)
        TempScheduleItem.Add("PresentationTitle", PresentationTitle)
        TempScheduleItem.Add("VoteFileName", VoteFile)
        TempScheduleItem.Add("CustomSlideGroupID", CustomSlideGroupID)
        TempScheduleItem.Add("ImageGroupBackground", ImageGroupBackground)
        TempScheduleItem.Add("ImageGroupSponsor", ImageGroupSponsor)
        TempScheduleItem.Add("ImageGroupPlayer", ImageGroupPlayer)
        TempScheduleItem.Add("ImageGroupClubLogo", ImageGroupClubLogo)
        TempScheduleItem.Add("StartRound", StartRound)
        TempScheduleItem.Add("ScheduleID", ScheduleName)
        TempScheduleItem.Add("OrderNumber", OrderNumber)

        If ValidateItem = True Then
            TempScheduleItems.Add(ValidateScheduleItem(TempScheduleItem))
        Else
            TempScheduleItems.Add(TempScheduleItem)
        End If

        Return TempScheduleItems

    End Function

    ''' <summary>
    ''' Changes only OrderNumber, binding the new number first and the item ID second to match the
    ''' query.
    ''' </summary>
    Public Sub EditScheduleItemOrderNumber(ScheduleItemID As Integer, OrderNumber As Integer)

        Dim InputList As New List(Of String)
        InputList.Add(OrderNumber)
        InputList.Add(ScheduleItemID)
        Dim ScheduleItemResult As Integer = DBQueryNonReturn(QueryUpdateScheduleItemOrderNumber, InputList)

    End Sub

#End Region

#End Region

#Region "Private Functions & Sub"

#Region "Database"

    ''' <summary>
    ''' Runs a query with up to three parameters and returns each row as a dictionary keyed by
    ''' column name. Values are converted to strings, and NULL is read as an empty string. Returns
    ''' an empty list on error.
    ''' </summary>
    Private Function DBQuerySelect(Query As String, Optional Input1 As String = "", Optional Input2 As String = "", Optional Input3 As String = "") As List(Of Dictionary(Of String, String))

        ' Runs the setup check first. When SkipValidation is set the check does nothing, which is
        ' how setup's own queries avoid recursion.
        ValidateAndSetupDB()

        'Setup
        'https://msdn.microsoft.com/en-us/library/ms131056.aspx
        Dim DBResult As New List(Of Dictionary(Of String, String))

        Dim SCon As New SQLiteConnection
        Dim SCmd As SQLiteCommand = Nothing
        Dim SRead As SQLiteDataReader = Nothing
        Dim STempRow As Dictionary(Of String, String)

        Try

            'Open Connection
            SCon.ParseViaFramework = True
            ' Opens a new connection to the same file path that ValidateAndSetupDB checks.
            SCon.ConnectionString = "Data Source=" + Controller.Preferences.ProjectFolderConfig + "Schedule.db;"
            SCmd = New SQLiteCommand(SCon)
            SCon.Open()

            'Manage Input
            SCmd.CommandText = Query
            ' An empty string is never bound, so an empty value cannot be passed through these
            ' parameters. Non-string arguments such as IDs arrive here already converted to text.
            If Input1 <> "" Then
                SCmd.Parameters.Add(New SQLiteParameter("@input1", Input1))
            End If
            If Input2 <> "" Then
                SCmd.Parameters.Add(New SQLiteParameter("@input2", Input2))
            End If
            If Input3 <> "" Then
                SCmd.Parameters.Add(New SQLiteParameter("@input3", Input3))
            End If

            'do query
            SRead = SCmd.ExecuteReader()

            'Parse
            While SRead.Read()
                STempRow = New Dictionary(Of String, String)
                For i As Integer = 0 To SRead.FieldCount - 1
                    If Not IsDBNull(SRead.Item(i)) Then
                        ' Column names become the keys, so an expression column keeps its SQL text
                        ' as its key, for example MAX(OrderNumber).
                        STempRow.Add(SRead.GetName(i), SRead.Item(i))
                    Else
                        STempRow.Add(SRead.GetName(i), "")
                    End If
                Next
                DBResult.Add(STempRow)
            End While

            'Close connection
            SRead.Close()
            SCmd.Dispose()
            SCon.Close()

            'return list
            Return DBResult

        Catch w As Exception
            ' Releases whatever was created before the failure, then reports the error and returns
            ' any rows read so far.
            If SRead IsNot Nothing Then SRead.Close()
            If SCmd IsNot Nothing Then SCmd.Dispose()
            SCon.Close()
            Controller.LogEvent("DatabaseControllerSchedule - DBQuerySelect", w)
            MessageBox.Show(w.Message, "Error")
            Return DBResult
        End Try

    End Function

    Private Function DBQueryInsert(Query As String, InputList As List(Of String)) As Integer

        ValidateAndSetupDB()

        'Execute insert sql command - returns the ID of the row inserted. Returns -1 on error.

        'https://msdn.microsoft.com/en-us/library/ms131056.aspx

        Dim RowID As Integer = -1
        Dim SCon As New SQLiteConnection
        Dim ParID As Integer
        Dim SCmd As SQLiteCommand = Nothing
        Dim ParInput As String

        Try

            'Setup the query
            SCon.ParseViaFramework = True
            SCon.ConnectionString = "Data Source=" + Controller.Preferences.ProjectFolderConfig + "Schedule.db;"
            SCmd = New SQLiteCommand(SCon)
            SCon.Open()
            SCmd.CommandText = Query
            ParID = 1

            'Add imputs via parameters
            For Each ParInput In InputList
                SCmd.Parameters.Add(New SQLiteParameter("@input" & ParID, ParInput))
                ParID = ParID + 1
            Next

            'Return Value
            RowID = SCmd.ExecuteNonQuery()
            ' ExecuteNonQuery gives the number of rows affected, and only when a row was written
            ' is that replaced by LastInsertRowId. Example: inserting one row gives 1, which is
            ' then replaced by the new ID, such as 12.
            If RowID > 0 Then
                RowID = CInt(SCon.LastInsertRowId)
            End If

            'Close and return row id
            SCmd.Dispose()
            SCon.Close()
            Return RowID

        Catch w As Exception
            Controller.LogEvent("DatabaseControllerSchedule - DBQueryInsert", w)
            MessageBox.Show(w.Message, "Error")
            If SCmd IsNot Nothing Then SCmd.Dispose()
            SCon.Close()
            Return RowID
        End Try


    End Function

    ''' <summary>
    ''' Binds parameters the same way as DBQueryInsert but returns rows affected. 0 is a valid
    ''' result for a schema change or an update that matched nothing; -1 means an error.
    ''' </summary>
    Private Function DBQueryNonReturn(Query As String, InputList As List(Of String)) As Integer

        ValidateAndSetupDB()

        'Execute delete, update, or alter table sql command - returns the number of rows effected. Returns -1 on error.

        'https://msdn.microsoft.com/en-us/library/ms131056.aspx

        Dim RowsAffected As Integer = -1
        Dim SCon As New SQLiteConnection
        Dim ParID As Integer
        Dim SCmd As SQLiteCommand = Nothing
        Dim ParInput As String

        Try

            'Setup the query
            SCon.ParseViaFramework = True
            SCon.ConnectionString = "Data Source=" + Controller.Preferences.ProjectFolderConfig + "Schedule.db;"
            SCmd = New SQLiteCommand(SCon)
            SCon.Open()
            SCmd.CommandText = Query
            ParID = 1

            'Add imputs via parameters
            For Each ParInput In InputList
                SCmd.Parameters.Add(New SQLiteParameter("@input" & ParID, ParInput))
                ParID = ParID + 1
            Next

            'Return Value
            RowsAffected = SCmd.ExecuteNonQuery()

            'Close and return
            SCmd.Dispose()
            SCon.Close()
            Return RowsAffected

        Catch w As Exception
            Controller.LogEvent("DatabaseControllerSchedule - DBQueryNonReturn", w)
            MessageBox.Show(w.Message, "Error")
            If SCmd IsNot Nothing Then SCmd.Dispose()
            SCon.Close()
            Return RowsAffected
        End Try

    End Function

    Private Sub CreateScheduleDB()

        Dim dbCon As New SQLiteConnection

        Try
            ' Checked again so that CreateFile never replaces an existing file.
            If Not File.Exists(Controller.Preferences.ProjectFolderConfig + "Schedule.db") And Directory.Exists(Controller.Preferences.ProjectFolder) Then

                ' Creates the config folder if needed, because CreateFile cannot make the file
                ' inside a missing directory.
                If Not Directory.Exists(Controller.Preferences.ProjectFolderConfig) Then
                    Directory.CreateDirectory(Controller.Preferences.ProjectFolderConfig)
                End If

                ' Leaves an empty file until the tables are written. If an error stops this before
                ' anything is written, the zero-length check in ValidateAndSetupDB rebuilds the
                ' file on the next call.
                SQLiteConnection.CreateFile(Controller.Preferences.ProjectFolderConfig + "Schedule.db")

                dbCon.ParseViaFramework = True
                dbCon.ConnectionString = "Data Source=" + Controller.Preferences.ProjectFolderConfig + "Schedule.db;"
                Dim dbCmd As New SQLiteCommand(dbCon)
                Dim rows As Integer
                dbCon.Open()

                ' Create Table
                dbCmd.CommandText = QueryCreateTableSchedules
                ' Each table is created with its own command text. A failure skips the remaining
                ' statements and goes to the catch.
                rows = dbCmd.ExecuteNonQuery
                dbCmd.CommandText = QueryCreateTableScheduleItems
                rows = dbCmd.ExecuteNonQuery
                dbCmd.CommandText = QueryCreateTableDBSettings
                rows = dbCmd.ExecuteNonQuery

                'Close Connection
                dbCon.Close()

                'Update Version Data
                UpdateDBVersion()

            End If

        Catch w As Exception
            ' Logs and reports the error; the caller is not told that creation failed.
            Controller.LogEvent("DatabaseControllerSchedule - CreateScheduleDB", w)
            MessageBox.Show(w.Message, "Error")
            dbCon.Close()
        End Try

    End Sub

#End Region

#End Region

End Class
