Option Compare Text

Imports PhotoRT.IDCardReader
Imports System.Data
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

''' <summary>
''' Holds every loaded ID card keyed by TargetName, active and inactive together, with Active
''' telling them apart.
''' </summary>
<Serializable> Public Class IDCardsMemory
    Private IDCardFolder As String
    Public IDCardDict As Dictionary(Of String, IDCard)  ' IDCardDict is the main dictionary of valid, active ID cards
    Private mIDCardReader As IDCardReader               ' IDCardReader is the reader that will read the IDCardsMemory 
    Private Logger As New Logger                        ' Log file object
    Private SerializationFilePath As String = ""        ' location of ID Card XML file

    Public Sub New(mIDCardFolder As String, mLogger As Logger)
        IDCardFolder = mIDCardFolder
        Logger = mLogger
    End Sub

    Public Function FindMatchingIDCards(ImageCenterRAd As Double, ImageCenterDEd As Double, ImageWidth As Integer, ImageHeight As Integer,
                                        mSolver As AstrometricSolverBase,
                                        ByRef mListOfMatchingIDCards As List(Of IDCard), ActiveCards As Boolean, ByRef ErrorMessage As String) As Boolean
        Try
            ' Find all active or inactive ID cards such that target and comp stars are within the image

            If IsNothing(IDCardDict) Then InitializeIDCardsMemory()
            If IDCardDict.Count = 0 Then
                ErrorMessage = "Empty IDCardsMemory"
                Logger.Log(Logger.LogType.ErrorM, ErrorMessage)
                ' Clears the wait cursor on both failure paths. The success path leaves the cursor
                ' alone.
                WaitCursor(False)
                Return False
            End If

            For Each kvpair In IDCardDict
                ' 2 Conditions must be met for the selection of a star and disabling the ID card:
                ' 1)  The ID Card has to be active (if we are looking for standard photometry)
                'OR   the ID card has to be inactive (if we are looking to map other variable stars)
                ' 2)  Target and comp stars have to be within the photo

                If ActiveCards Then
                    If Not kvpair.Value.Active Then
                        Continue For
                    End If
                Else ' Last part of list, asking specifically for inactive cards
                    If kvpair.Value.Active Then
                        Continue For
                    End If
                End If

                ' Coarse pre-filter on the target's distance from the image centre, in the units
                ' AngularSeparation returns. Only cards within 5.0 go on to the per-star pixel
                ' projection.
                If AngularSeparation(ImageCenterRAd, ImageCenterDEd, kvpair.Value.TargetStar.RAd, kvpair.Value.TargetStar.DEd) > 5.0 Then Continue For ' this ID Card is too far away

                ' ErrorMessage gathers reasons from every rejected card, and the function still
                ' returns True when some cards were rejected.
                If TargetAndCompsInImage(kvpair.Value, ImageWidth, ImageHeight, mSolver, ErrorMessage) Then
                    mListOfMatchingIDCards.Add(kvpair.Value)
                End If
            Next
            FindMatchingIDCards = True
        Catch ex As Exception
            ErrorMessage = "IDCardsMemory - FindMatchingIDCards failed:  " & ex.Message
            Logger.Log(Logger.LogType.ErrorM, ErrorMessage)
            WaitCursor(False)
            Return False
        End Try
    End Function

    Public Function RetrieveVarStarsMissingInVSX(ByRef mListOfVSXStars As List(Of FitsFile.VSXStar), ImageCenterRAd As Double, ImageCenterDEd As Double,
                                      ImageWidth As Integer, ImageHeight As Integer,
                                      mSolver As AstrometricSolverBase) As Boolean
        Dim mListOfMatchingID_Cards As List(Of IDCard)
        Dim ErrorMess As String

        Try
            mListOfMatchingID_Cards = New List(Of IDCard)
            ErrorMess = ""
            ' Find all matching ID cards in the image
            FindMatchingIDCards(ImageCenterRAd, ImageCenterDEd, ImageWidth, ImageHeight, mSolver, mListOfMatchingID_Cards, True, ErrorMess)

            ' For every matching ID cards, check the targets against the provided list of variable stars 
            For Each foundIDcard In mListOfMatchingID_Cards
                Dim FoundVarStar = mListOfVSXStars.Find(Function(c) c.Name = foundIDcard.TargetName)
                If IsSomething(FoundVarStar) Then
                    ' The card's coordinates replace the VSX position before reprojecting, so the
                    ' pixel position follows the card.
                    FoundVarStar.RA = foundIDcard.TargetStar.RAd
                    FoundVarStar.Dec = foundIDcard.TargetStar.DEd

                    ' If target in ID card is different than the record in the VSX list, update the VSX list
                    ' Note that we don't check that compstars have changed:  if they have,
                    '  the ID Card would not have matched and triggered a new, additional Phoranso star
                    ' that new Phoranso star would be added to the VSX list, as this is what the below code does for missing comps
                    ' and the existing conflicting ID Card would be deleted in a later step
                    mSolver.RADecDegreesToPixelXY(FoundVarStar.RA, FoundVarStar.Dec, FoundVarStar.ImageX, FoundVarStar.ImageY)
                Else

                    ' The ID card has a target star that is not found in the VSX list
                    ' Add that variable star to the VSX list
                    Dim mVSXStar As New FitsFile.VSXStar
                    mVSXStar.Name = foundIDcard.TargetName
                    mVSXStar.RA = foundIDcard.TargetStar.RAd
                    mVSXStar.Dec = foundIDcard.TargetStar.DEd
                    Dim myimageX, myimageY As Double
                    mSolver.RADecDegreesToPixelXY(mVSXStar.RA, mVSXStar.Dec, myimageX, myimageY)
                    mVSXStar.ImageX = myimageX
                    mVSXStar.ImageY = myimageY
                    mVSXStar.MaxMag = CStr(0)
                    mListOfVSXStars.Add(mVSXStar)
                End If
            Next
            RetrieveVarStarsMissingInVSX = True
        Catch ex As Exception
            ' Stars added before an exception stay in mListOfVSXStars.
            RetrieveVarStarsMissingInVSX = False
        End Try
    End Function

    ''' <summary>
    ''' Only True when the target, the check star and enough enabled ref stars project inside
    ''' 0..width and 0..height.
    ''' </summary>
    Private Function TargetAndCompsInImage(mIDCard As IDCard, ImageWidth As Integer, ImageHeight As Integer, mSolver As AstrometricSolverBase,
                                           ByRef ErrorMess As String) As Boolean
        Dim X, Y As Double
        Dim UseEnsemble As Boolean
        Dim CatID, StarID As String
        Dim NbrRefStars As Integer

        ' Function only returns a boolean TRUE if – and only if – the target star, the check star and enough ref stars are within image dimensions
        ' All other conditions return FALSE for not including that ID card in the photometric solution
        Try
            NbrRefStars = 0

            ' Find pixel coords for the target star
            mSolver.RADecDegreesToPixelXY(mIDCard.TargetStar.RAd, mIDCard.TargetStar.DEd, X, Y)

            ' Check that pixel coords are within image for the target star
            If Not (InBetween(X, 0, ImageWidth) AndAlso InBetween(Y, 0, ImageHeight)) Then
                ' Messages are appended to the caller's string rather than replacing it, so one
                ' string can hold reasons for many cards.
                ErrorMess = ErrorMess & "Target star " & mIDCard.TargetName & " not in image  ||  "
                Return False  '  The obvious:  if the target star is not in the image, don't include this ID card as matching
            End If

            ' Find pixel coords for the check star
            mSolver.RADecDegreesToPixelXY(mIDCard.CheckStar.RAd, mIDCard.CheckStar.DEd, X, Y)

            ' Check that pixel coords are within image for the check star
            If Not (InBetween(X, 0, ImageWidth) AndAlso InBetween(Y, 0, ImageHeight)) Then
                ExtractPhotometricCatalogAndID(mIDCard.CheckStar, CatID, StarID)
                ErrorMess = ErrorMess & mIDCard.TargetName & ": Check star " & CatID & " " & StarID & " not in image  ||  "
                Return False  '  The check star star needs to be within the image as well to include the ID Card
            End If

            ' Set a flag if we are using ensemble solution for magnitudes
            UseEnsemble = EnsemblePhotometry(mIDCard)

            ' Check that the specified number of Refs stars (as per XML ID Card) are within image for this star.
            For n As Integer = 1 To mIDCard.ListOfRefStars.Count
                ' Disabled ref stars are neither counted nor reported as missing.
                If mIDCard.ListOfRefStars(n - 1).Disabled Then Continue For

                mSolver.RADecDegreesToPixelXY(mIDCard.ListOfRefStars(n - 1).RAd, mIDCard.ListOfRefStars(n - 1).DEd, X, Y)

                ' Check that pixel coords are within image for the ref star. If yes, count it.
                ' Note that we count ALL ref stars in frame, whether they are bright or faint (noisy).  Later, these will be checked if they are suitable or not
                If InBetween(X, 0, ImageWidth) AndAlso InBetween(Y, 0, ImageHeight) Then
                    NbrRefStars += 1
                Else
                    ExtractPhotometricCatalogAndID(mIDCard.ListOfRefStars(n - 1), CatID, StarID)
                    ErrorMess = ErrorMess & mIDCard.TargetName & ": Ref star " & CatID & " " & StarID & " not in image  ||  "
                End If
            Next

            ' If we are using ensemble photo, we need at least 2 ref stars.  If we're not using ensemble, we just pick one
            '  so this may be lowered to 1 ref star (if final refstar is borderline acceptable, as checked later)
            ' Important:  assumes that both target AND check star are in the image.  This is checked earlier
            If (UseEnsemble AndAlso NbrRefStars < 2) OrElse
                (Not UseEnsemble AndAlso NbrRefStars < 1) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorMess = ErrorMess & "IDCardsMemory: " & mIDCard.TargetName & " - TargetAndCompsInImage exception: " &
                   ex.Message & vbCrLf
            Logger.Log(Logger.LogType.ErrorM, ErrorMess)
            Return False
        End Try
    End Function

    Public Sub LoadFromSplashScreen()
        Try
            If IsSomething(PhotoRT.mSplashScreen) Then
                PhotoRT.mSplashScreen.IDCardsLoader_PB.Visible = False
                PhotoRT.mSplashScreen.IDCardsLoader_Lbl.Visible = False
            End If

            InitializeIDCardsMemory()
            Wait(1)

            If IsSomething(PhotoRT.mSplashScreen) Then PhotoRT.mSplashScreen.mClose()
        Catch ex As Exception
            ' Outside batch mode the splash screen is closed even after an exception.
            If Not PhotoRT.BatchMode Then PhotoRT.mSplashScreen.mClose()
        End Try
    End Sub


    Public Sub WriteInfoToLogger(mLogger As Logger, PM As PersistentMemory)

        ' Write the info that will be used to create the IDCardsMemory
        Dim MasterMode As Boolean
        MasterMode = PM.MainLevel.LatestVariableStarsDatabase = "" OrElse PM.MainLevel.LatestVariableStarsDatabase = "Master"

        mLogger.Log(Logger.LogType.ProgressM, "Latest variable star database: " & PM.MainLevel.LatestVariableStarsDatabase)
        mLogger.Log(Logger.LogType.ProgressM, "Master mode: " & MasterMode.ToString)
        ' Same path InitializeIDCardsMemory builds; keep both in step so the log shows the folder
        ' actually loaded.
        Dim IDCardFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards")
        mLogger.Log(Logger.LogType.ProgressM, "IDCards folder path: " & IDCardFolder)
        mLogger.Log(Logger.LogType.ProgressM, " ")
    End Sub

    ''' <summary>
    ''' Loads active cards, then inactive ones, optionally filters them by the star list, resolves
    ''' duplicates and fills the shared dictionary. On failure a dictionary that was never assigned is set empty.
    ''' </summary>
    Public Sub InitializeIDCardsMemory()
        ' Initialize the PhotoRT.mIDCardsMemory class if it hasn't been already at startup, looking in the proper folder for 
        '   ID_Cards that are specifically used as standards.
        ' TargetNames are the key used in mIDCardsMemory object. 
        Dim mMasterDBList As List(Of String)

        Try
            DebugLogger.DebugLog_Add(GMN("InitializeIDCardsMemory"), "in")

            Dim MasterMode As Boolean
            MasterMode = PhotoRT.PM.MainLevel.LatestVariableStarsDatabase = "" OrElse PhotoRT.PM.MainLevel.LatestVariableStarsDatabase = "Master"
            DebugLogger.DebugLog_Add(GMN("InitializeIDCardsMemory"), "Latest VS db = " & PhotoRT.PM.MainLevel.LatestVariableStarsDatabase)
            DebugLogger.DebugLog_Add(GMN("InitializeIDCardsMemory"), "Master mode = " & MasterMode.ToString)

            ' This will load an xml file that contains names of variable stars
            If Not MasterMode Then
                Dim serializer As New XmlSerializer(GetType(List(Of String)))
                ' In non-Master mode the setting is a path to an XML List(Of String). If the file
                ' is missing or unreadable, the exception jumps to the Catch and IDCardDict keeps
                ' its value, or is set empty if it had none.
                Using fileStream As New FileStream(PhotoRT.PM.MainLevel.LatestVariableStarsDatabase, FileMode.Open, FileAccess.Read)
                    ' Deserialize List(Of String) from the XML file
                    mMasterDBList = CType(serializer.Deserialize(fileStream), List(Of String))
                End Using
            End If

            ' This local shadows the field set in the constructor. Loading always uses this path,
            ' while Count() uses the field, so the two can point at different folders.
            Dim IDCardFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards")
            DebugLogger.DebugLog_Add(GMN("InitializeIDCardsMemory"), "Active folder path = " & IDCardFolder)
            Dim mAllIDCards_list = IDCardReaderFast.LoadAllIDCardsParallel(IDCardFolder)

            ' List.Contains uses the default comparer and is not affected by Option Compare Text,
            ' so a name in the star list must match the card's TargetName exactly, including case.
            If Not MasterMode Then mAllIDCards_list.RemoveAll(Function(card) Not mMasterDBList.Contains(card.TargetName))


            Dim InactivesIDCardFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards", "Inactives")
            DebugLogger.DebugLog_Add(GMN("InitializeIDCardsMemory"), "Inactive folder path = " & InactivesIDCardFolder)
            Dim mAllInactiveIDCards_list = IDCardReaderFast.LoadAllIDCardsParallel(InactivesIDCardFolder)

            If Not MasterMode Then mAllInactiveIDCards_list.RemoveAll(Function(card) Not mMasterDBList.Contains(card.TargetName))

            ' Set Active properties to false since those cards are not active, ensure Active=False for all ID Cards (from Inactives folder)
            mAllInactiveIDCards_list.ForEach(Sub(card) card.Active = False)

            ' Merge both lists
            Dim mMergedList As List(Of IDCard)
            mMergedList = mAllIDCards_list.Concat(mAllInactiveIDCards_list).ToList()
            DebugLogger.DebugLog_Add(GMN("InitializeIDCardsMemory"), "all active cards count = " & mMergedList.Count.ToString())
            Dim mPhoCard = mMergedList.FirstOrDefault(Function(c) c.TargetName = "T CrB")

            If MasterMode Then
                PhotoRT.CurrentDataBaseName = "Master"
            Else
                PhotoRT.CurrentDataBaseName = System.IO.Path.GetFileNameWithoutExtension(PhotoRT.PM.MainLevel.LatestVariableStarsDatabase)
            End If

            ' Now, check for and remove duplicate ID Card names, asking the user if he/she wants to:
            '  A) let Phoranso automatically remove duplicates (will keep first one), or
            '  B) let the user manually remove duplicates (program will close after displaying duplicates to user)
            Dim duplicateCards = mMergedList _
                .GroupBy(Function(card) card.TargetName) _
                .Where(Function(g) g.Count() > 1) _
                .ToList()

            ' Check if duplicates exist
            If duplicateCards.Any() Then
                ' Get duplicate names
                Dim duplicateNames As String = String.Join(", ", duplicateCards.Select(Function(g) g.Key))

                ' Ask user for action
                Dim DupCardResult = MessageBox.Show(
                    "The following duplicate ID cards have been found: " & vbCrLf & vbCrLf &
                    duplicateNames & vbCrLf & vbCrLf &
                    "Click 'Yes' to let Phoranso automatically remove duplicates (keeping the first one)." & vbCrLf &
                    "Click 'No' to exit and remove duplicates manually.",
                    "Duplicate ID Cards detected",
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Warning
                )

                If DupCardResult = DialogResult.Yes Then
                    ' Automatically remove duplicates, keeping the first occurrence
                    PhotoRT.mIDCardsMemory.IDCardDict = mMergedList _
                        .GroupBy(Function(card) card.TargetName) _
                        .ToDictionary(Function(g) g.Key, Function(g) g.First())

                    ' In addition, remove all duplicated ID Card XML and PNG files from the Inactives folder
                    Dim InActiveFolder As String
                    InActiveFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards", "Inactives")
                    ' Every occurrence after the first is listed here, so a name that appears
                    ' three times yields two entries.
                    Dim DuplicateCardsInInactives = mMergedList _
                            .GroupBy(Function(card) card.TargetName) _
                            .Where(Function(g) g.Count() > 1) _
                            .SelectMany(Function(g) g.Skip(1)) ' Skip the first occurrence
                    For Each duplicateCard In DuplicateCardsInInactives
                        ' Get the source files associated with the duplicate card
                        Dim sourceFilePath As String = Path.Combine(InActiveFolder, duplicateCard.TargetName)
                        Dim sourceXmlFileName As String = sourceFilePath & ".xml"
                        Dim sourcePngFileName As String = sourceFilePath & ".png"

                        ' Delete the source files, if they exist
                        Try
                            If File.Exists(sourceXmlFileName) Then File.Delete(sourceXmlFileName)
                            If File.Exists(sourcePngFileName) Then File.Delete(sourcePngFileName)
                        Catch
                            ' Do NOT add to logger list, since InitializeIDCardMemory runs at start of Phoranso, i.e., no logger exists yet
                        End Try
                    Next
                Else
                    ' User chose No
                    MessageBox.Show(
                    "Phoranso will now close. Please resolve the duplicate ID Cards manually before restarting.",
                    "Manual cleanup required",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information
                )
                    ' Application.Exit does not stop this method, so Exit Sub is needed to skip
                    ' the title update. IDCardDict stays as it was.
                    Application.Exit()
                    Exit Sub
                End If
            Else
                ' No duplicates found, proceed with normal initialization
                PhotoRT.mIDCardsMemory.IDCardDict = mMergedList _
                    .ToDictionary(Function(card) card.TargetName)
            End If

            ' Update Phoranso main form title and create it (initialize) if null
            PhotoRT.UpdatePhoransoTitle()

            ' Done with loading ID Cards
            DebugLogger.DebugLog_Add(GMN("InitializeIDCardsMemory"), "out")
        Catch ex As Exception
            DebugLogger.DebugLog_Add(GMN("InitializeIDCardsMemory"), "out + ex " & ex.Message)
            If IsNothing(PhotoRT.mIDCardsMemory.IDCardDict) Then PhotoRT.mIDCardsMemory.IDCardDict = New Dictionary(Of String, IDCard)
            If Not PhotoRT.BatchMode Then PhotoRT.mSplashScreen.mClose()  ' something went wrong - close the splash screen
        End Try
    End Sub

    Public Function Count() As Long
        ' Returns the number of files in the active and inactive ID card folders
        Dim DirInfo = New DirectoryInfo(IDCardFolder)
        ' GetFiles is not recursive and counts every file, so a card's .xml and .png count as two.
        ' A missing folder throws, because nothing here catches.
        Count = DirInfo.GetFiles().LongCount()  ' Count active cards here
        DirInfo = New DirectoryInfo(IDCardFolder & "\Inactives")
        Count = Count + DirInfo.GetFiles().LongCount() ' Now add the inactives here
    End Function

    Public Function IDCardExists(StarName As String, ByRef mIDcard As IDCard) As Boolean

        ' Check if the star is in the dictionary with an active ID Card
        Return IDCardDict.TryGetValue(StarName, mIDcard)
    End Function

    ''' <summary>
    ''' Trims the name, unlike the two-argument overload, which looks up the name as given.
    ''' </summary>
    Public Function IDCardExists(StarName As String) As Boolean

        ' Check if the star is in the dictionary with an active ID Card
        Return IDCardDict.ContainsKey(StarName.Trim)
    End Function

    Public Function InactiveIDCardExists(StarName As String) As Boolean
        Dim mIDCard As IDCard

        ' Check if the star is in the dictionary with an inactive ID Card
        If Not IDCardExists(StarName, mIDCard) Then Return False
        ' Uses the untrimmed lookup. A name absent from the dictionary returns False, not True.
        Return mIDCard.Active = False
    End Function

    Public Function StarNameSubStringCounter(StarNameSubString As String) As String
        ' Returns "0" if no star name begins with StarnameSubstring in the dictionary, "2" if several do, otherwise the single matching name
        ' First converts StarNameSubString and the ID Card name to Uppercase so no conflict if first letter is or is not uppercase
        Dim mCount As Integer = 0
        Dim FoundMatch As String = ""

        For Each kvp As KeyValuePair(Of String, IDCard) In
                IDCardDict
            ' An empty substring matches every key, so two or more cards give "2".
            If kvp.Key.ToUpper.StartsWith(StarNameSubString.ToUpper) Then mCount += 1
            ' Set in the same pass that raised mCount to 1, so this holds the first matching key.
            If mCount = 1 AndAlso FoundMatch.Length = 0 Then FoundMatch = kvp.Key
            ' Stops at the second match. For example, "r" against "RR Lyr" and "R Leo" returns "2"
            ' without scanning further.
            If mCount > 1 Then Return "2"  'True
        Next

        If mCount = 0 Then Return "0" ' False

        Return FoundMatch
    End Function

    Public Function AddIDCard(StarName As String) As Boolean
        ' Add the starname to the dictionary. if it exists already, this one will overwrite the existing entry.   Ypdate bsaed on new entry
        Try
            If IsNothing(mIDCardReader) Then mIDCardReader = New IDCardReader

            mIDCardReader.ReadIDCard(StarName)
            mIDCardReader.IDCardInfo.Active = True  ' we are adding the star as an active star

            Try
                ' Remove it if it already exists.  If not, do nothing
                IDCardDict.Remove(StarName)
            Catch
            End Try
            ' The key is StarName exactly as passed, with no name correction. The stored object is
            ' the reader's IDCardInfo.
            IDCardDict.Add(StarName, mIDCardReader.IDCardInfo)

            ' Finally, update the XML data file
            SaveToFile()

            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function AddIDCardFromFolder(StarNamePath As String, Optional OverWrite As Boolean = False, Optional anIDCardReader As IDCardReader = Nothing) As Boolean
        ' Add the starname to the dictionary. If OverWrite = TRUE  and entry exists, this one will overwrite the existing entry.  If false, existing entry is kept
        ' StarNamePath is the path to the ID Card
        Try
            ' A supplied reader is used only when this instance has none yet. Otherwise the
            ' existing reader is kept.
            If IsNothing(mIDCardReader) AndAlso IsSomething(anIDCardReader) Then
                mIDCardReader = anIDCardReader
            ElseIf IsNothing(mIDCardReader) Then
                mIDCardReader = New IDCardReader
            End If

            mIDCardReader.ReadIDCardFromFolder(StarNamePath)
            mIDCardReader.IDCardInfo.Active = True  ' we are adding the star as an active star

            If OverWrite Then    ' Delete it if it already exists --> Add() method below will overwrite what has been deleted from dictionary
                IDCardDict.Remove(ConvertToCorrectedStarName(RemoveFileExtension(ExtractFileNameFromPath(StarNamePath))))  ' this line works. don't ask me why I don;t need the object path
            End If

            ' ID Card path will be PathToID_Card\StarName\...   Extract part name for dictionary lookup
            Dim mStarName = ConvertToCorrectedStarName(RemoveFileExtension(ExtractFileNameFromPath(StarNamePath)))
            ' Without OverWrite, an existing key makes Add throw. The Catch then returns False and
            ' nothing is saved.
            IDCardDict.Add(mStarName, mIDCardReader.IDCardInfo)

            ' Finally, update the XML data file
            SaveToFile()

            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function UpdateIDCardState(mIDCardName As String, NewState As Boolean) As Boolean
        ' Change the Active flag of a specific ID Card.  Don't update the XMl file.
        Dim mIDCard As IDCard

        Try
            If Not IDCardExists(mIDCardName, mIDCard) Then
                Return False
            End If

            ' Edits the card object held in the dictionary in place. Any other reference to the
            ' same card sees the change.
            mIDCard.Active = NewState
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function UpdateIDCardComment(mIDCardName As String, NewComment As String) As Boolean
        ' Change the Comment property of a specific ID Card.  Don't update the XMl file.
        Dim mIDCard As IDCard

        Try
            If Not IDCardExists(mIDCardName, mIDCard) Then
                Return False
            End If

            mIDCard.Comment = NewComment
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function UpdateIDCardDesignation(mIDCardName As String, NewDesignation As String) As Boolean
        ' Change the Designation property of a specific ID Card.  Don't update the XMl file.
        Dim mIDCard As IDCard

        Try
            If Not IDCardExists(mIDCardName, mIDCard) Then
                Return False
            End If

            mIDCard.Designation = NewDesignation
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function UpdateIDCardRefStars(mIDCardName As String, NewList As List(Of APR.PhotometricStar)) As Boolean
        ' Change the List of Ref Stars property of a specific ID Card.  Don't update the XMl file.
        Dim mIDCard As IDCard

        Try
            If Not IDCardExists(mIDCardName, mIDCard) Then
                Return False
            End If

            mIDCard.ListOfRefStars = NewList
            mIDCard.NbrRefStars = NewList.Count
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function UpdateIDCardPhoransoRefStars(mIDCardName As String, NewList As List(Of FitsFile.PhoransoStar)) As Boolean
        ' Change the List of Ref Stars property of a specific ID Card.  Don't update the XMl file.
        Dim mIDCard As IDCard

        Try
            ' The Phoranso variants look up the name after ConvertToValidFileName. The other
            ' update methods use the name as given.
            If Not IDCardExists(ConvertToValidFileName(mIDCardName), mIDCard) Then
                Return False
            End If

            Dim mFinalList = ConvertListOfPhoransoStarsToListOfPhotometricStars(NewList) 'Ref 

            mIDCard.ListOfRefStars = mFinalList
            ' NbrRefStars is taken from the input list count, not from the converted list.
            mIDCard.NbrRefStars = NewList.Count
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function UpdateIDCardCompStars(mIDCardName As String, NewList As List(Of APR.PhotometricStar)) As Boolean
        ' Change the List of Comp Stars property of a specific ID Card.  Don't update the XMl file.
        Dim mIDCard As IDCard

        Try
            If Not IDCardExists(mIDCardName, mIDCard) Then
                Return False
            End If

            mIDCard.ListOfCompStars = NewList
            mIDCard.NbrCompStars = NewList.Count
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function UpdateIDCardPhoransoCompStars(mIDCardName As String, NewList As List(Of FitsFile.PhoransoStar)) As Boolean
        ' Change the List of Comp Stars property of a specific ID Card.  Don't update the XMl file.
        Dim mIDCard As IDCard

        Try
            If Not IDCardExists(ConvertToValidFileName(mIDCardName), mIDCard) Then
                Return False
            End If

            Dim mFinalList = ConvertListOfPhoransoStarsToListOfPhotometricStars(NewList)

            mIDCard.ListOfCompStars = mFinalList
            mIDCard.NbrCompStars = NewList.Count
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function UpdateIDCardPhoransoCheckStar(mIDCardName As String, NewCheckStar As FitsFile.PhoransoStar) As Boolean
        ' Change the check star property of a specific ID Card.  Don't update the XMl file.
        Dim mIDCard As IDCard

        Try
            If Not IDCardExists(ConvertToValidFileName(mIDCardName), mIDCard) Then
                Return False
            End If

            Dim mCheckStar = ConvertPhoransoStarToPhotometricStar(NewCheckStar)

            mIDCard.CheckStar = mCheckStar
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function IDCardRemoveCheckStar(mIDCardName As String) As Boolean
        ' Remove the check star of a specific ID Card.  Don't update the XMl file.
        Dim mIDCard As IDCard

        Try
            If Not IDCardExists(mIDCardName, mIDCard) Then
                Return False
            End If

            ' After this the card can no longer pass TargetAndCompsInImage, which reads CheckStar
            ' coordinates.
            mIDCard.CheckStar = Nothing
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False when no key matches. Otherwise removes the card and saves.
    ''' </summary>
    Public Function DeleteIDCard(mIDCardName As String) As Boolean
        Dim FoundStarName As String
        Try
            FoundStarName = Nothing
            For Each kvp As KeyValuePair(Of String, IDCard) In
            IDCardDict
                ' Under Option Compare Text this = ignores case, but the dictionary keys compare
                ' case-sensitively, so the loop finds the stored spelling of the key before
                ' Remove. For example, "t crb" finds "T CrB".
                If kvp.Key.ToString = mIDCardName Then
                    FoundStarName = kvp.Key
                    Exit For
                End If
            Next

            ' Returns False without saving when no key matches.
            If FoundStarName IsNot Nothing Then
                IDCardDict.Remove(FoundStarName)   ' this line works. don't ask me why I don;t need the object path
            Else
                Return False        ' Didn;t find it to delete it
            End If

            ' Finally, update the XML data file
            SaveToFile()
            Return True
        Catch
            Return False
        End Try
    End Function

    ' -------  The following code Writes the content of the current Dictionary in IDCardsMemory.xml ----------

    Private Function SerializeIDCardsMemoryToXMLString(myIDCardsMemory As Dictionary(Of String, IDCard)) As String
        ' Copy the content of the system wide idbcards memory object class to a serializable
        ' idcards memory object class and write it in XML string 
        ' The ID Card memory consists of a key-value pairs.   Each key is the name of the variable and the value is the ID Card for that star
        ' A dictionary cannot be serialized to XML directly, so we use a custom Serializable object that links the key and ID Card
        ' And, finally, a custom Serializable list of these Key-Pair objects is serialized for the entire dictoinary
        ' The final object will look like this
        'Public Dictionary of set of : Key, IDCard
        Try
            '' With this piece of code, we create a Serializable dictoinary of the entire idcardsmemory
            Dim serializableobject As New SerializableDictionary
            ' we load in one line the entire IDCardsMemory to be serialized
            serializableobject.Items.AddRange(myIDCardsMemory.Select(Function(kvp) New SerializableKeyValuePair With {
                                                  .Key = kvp.Key,
                                                  .Value = kvp.Value
                                              }).ToList())

            ' We now serialize the custom object into XML format
            Dim ls_Serializer As New XmlSerializer(GetType(SerializableDictionary)
                                                   )
            Using writer As New StringWriter()
                ls_Serializer.Serialize(writer, serializableobject)
                Return writer.ToString()
            End Using
        Catch
            ' Any serialization failure yields an empty string. SerializeContentsToFile writes
            ' that string out as is.
            Return ""
        End Try
    End Function

    Private Function DeserializeIDCardsMemoryFromXMLString(xmlString As String) As Dictionary(Of String, IDCard)
        ' This function is the reverse of SerializeIDCardsMemoryToXMLString
        ' Takes the contents of an XML string and converts it into the appropriate
        ' format of the program
        '
        ' For the reason why a Serializable Dictionary and a Serializable KeyPair are used in this progran, see the comments in
        '  the serialize part of the program
        Try
            Dim ls_deserializer As New XmlSerializer(GetType(SerializableDictionary))
            Dim DeserializedDictionary As New Dictionary(Of String, IDCard)()

            Using sr As New StringReader(xmlString)
                Dim serializableobject As SerializableDictionary = CType(ls_deserializer.Deserialize(sr), SerializableDictionary)

                ' Convert serialized Items into the original dictionary
                For Each kvp As SerializableKeyValuePair In serializableobject.Items
                    ' A repeated key makes Add throw, and the whole result becomes Nothing.
                    DeserializedDictionary.Add(kvp.Key, kvp.Value)
                Next
            End Using

            Return DeserializedDictionary
        Catch
            ' Returns Nothing rather than an empty dictionary on any failure, including an empty
            ' input string.
            Return Nothing
        End Try
    End Function

    ' Define a class that represents a serializable list of key-value pairs
    Public Class SerializableDictionary
        ''' <summary>
        ''' XmlSerializer needs this parameterless constructor. Creating Items here lets AddRange
        ''' work on a fresh instance.
        ''' </summary>
        Public Sub New()
            Items = New List(Of SerializableKeyValuePair)()
        End Sub

        ''' <summary>
        ''' XmlElement on a list emits each pair as a repeated &lt;Item&gt; element with no wrapping
        ''' element.
        ''' </summary>
        <XmlElement("Item")>
        Public Property Items As List(Of SerializableKeyValuePair)
    End Class

    ' Define a class that represents a serializable key-value pair, where IDCard is serializable
    Public Class SerializableKeyValuePair
        <XmlElement("Key")>
        Public Property Key As String

        <XmlElement("Value")>
        Public Property Value As IDCard
    End Class

    ' This function deep copies the content of a dictionary using serialisation
    Public Sub DeepCopyUsingSerializer(sourceIDCardsMemory As Dictionary(Of String, IDCard))
        Dim xmlString As String = SerializeIDCardsMemoryToXMLString(sourceIDCardsMemory)
        ' The round trip builds new IDCard objects, so later edits do not reach the source. If
        ' serialization fails, IDCardDict becomes Nothing. Only members XmlSerializer handles are
        ' carried over.
        IDCardDict = PhotoRT.mIDCardsMemory.DeserializeIDCardsMemoryFromXMLString(xmlString)
    End Sub

    ' The next 2 functions write and read th content of a dictionary into a file
    ' These functions can be used for exporting and importing optioned photometric solution in the PhotoRT environment
    Public Sub SerializeContentsToFile(XmlFilePath As String)
        Try
            Dim xmlString As String = SerializeIDCardsMemoryToXMLString(IDCardDict)
            ' Overwrites the target file. Write errors are swallowed and not reported to the
            ' caller.
            File.WriteAllText(XmlFilePath, xmlString)
        Catch
        End Try
    End Sub

    Public Function DeserializeContentsFromFile(XmlFilePath As String) As Dictionary(Of String, IDCard)
        Try
            Dim xmlString As String = File.ReadAllText(XmlFilePath)
            Dim dictionary As Dictionary(Of String, IDCard) = DeserializeIDCardsMemoryFromXMLString(xmlString)
            Return dictionary
        Catch
            Return Nothing
        End Try
    End Function

    Public Sub SaveToFile()
        ' Writes the whole dictionary to SerializationFilePath, and failures are silent. The
        ' Update methods above do not call this.
        SerializeContentsToFile(SerializationFilePath)
    End Sub

End Class
