' Mirrors a working-folder tree of generated scripts into the SourceSafe project for the selected
' SQL server. Checkin_Main opens the shared oDB, resolves or creates the server project into
' oRootProject, and starts CheckIn. CheckIn walks each SourceSafe project alongside its disk
' directory: matching items are recovered if deleted and committed when changed, items with no
' disk counterpart are deleted, and AddNew then adds entries that exist only on disk.
' IncludeInCheckin and IncludeScriptDB read the dsArchUtil tables to skip folders and CreateDB_
' scripts that are not selected. Most steps poll gbCancelRequested, and the archive log itself is
' checked in last by CheckInLog.
Option Strict Off
Option Explicit On 
Imports SourceSafeTypeLib
Imports System.IO
Module Checkin
	
    ''' <summary>
    ''' Runs the whole check-in in a fixed order: SetSourcesafeProject must fill oRootProject before
    ''' CheckIn and CheckInLog, which both start from it.
    ''' </summary>
    Public Function Checkin_Main() As Boolean

        Dim sDirectory As String
        Dim sServer As String
        Dim sFolder As String

        Log.ArchiveLogEvent("Checkin Starting")

        ' open Visual SourceSafe database
        If Right(gsSourceSafeShare, 1) <> "\" Then
            sDirectory = gsSourceSafeShare & "\"
        Else
            sDirectory = gsSourceSafeShare
        End If
        ' If opening the existing oDB instance throws, including when oDB is Nothing, a fresh
        ' VSSDatabase is built and opened once more; a second failure is not caught here and
        ' propagates to the caller.
        Try
            oDB.Open(sDirectory & "SRCSAFE.INI", gsSourceSafeUserName, gsSourceSafeUserPassword)
        Catch ex As Exception
            oDB = Nothing
            oDB = New SourceSafeTypeLib.VSSDatabase
            oDB.Open(sDirectory & "SRCSAFE.INI", gsSourceSafeUserName, gsSourceSafeUserPassword)
        End Try

        ' open appropriate project
        If Right(gsSourceSafeProject, 1) <> "/" Then
            ' Project specs use forward slashes, so the project path gets a trailing "/" before
            ' the server name is appended.
            sFolder = gsSourceSafeProject & "/"
        Else
            sFolder = gsSourceSafeProject
        End If

        ' A backslash in a named-instance server name would start a new path level, so it becomes
        ' "~": "HOST\INST" under project "$/Archive" gives the spec "$/Archive/HOST~INST".
        sServer = Replace(gsSelectedSQLServer, "\", "~")
        ' A server name shorter than two characters ends the run before any project is touched,
        ' leaving the function result False.
        If Len(sServer) < 2 Then
            Exit Function
        End If
        ' Resolves or creates the server project and leaves it in oRootProject for CheckIn and
        ' CheckInLog.
        SetSourcesafeProject(sFolder & sServer)

        ' because SourceSafe recursion may be limited to 15 layers, CheckIn performs recursion itself. This call begins the recursion for each database.
        If VerifyFolder(gsWorkingFolderRoot) Then
            CheckIn(oRootProject, gsWorkingFolderRoot, 1)
        End If

        'log complete process
        If Not gbCancelRequested Then
            Log.ArchiveLogEvent("All Scripts have been processed.")
        End If
        ' Each closing step re-reads the cancel flag on its own, so a cancel raised after one step
        ' stops the remaining ones.
        If Not gbCancelRequested Then
            CheckInLog(gsWorkingFolderRoot)
        End If
        If Not gbCancelRequested Then
            Log.ArchiveLogEvent("Check in Complete")
        End If
        ' Releases the database; on the next run, Open on Nothing throws and the Catch branch
        ' builds a new VSSDatabase.
        oDB = Nothing
        Exit Function

    End Function

	
	''' <summary>
	''' Makes sHierarchy the current project and leaves its item in oRootProject. When the lookup
	''' fails with the error code handled below, the function first recurses on the parent path and
	''' then creates sHierarchy under it. The recursion relies on the shared oRootProject: each
	''' nested call leaves the parent's item there, which the outer call then uses to add the child.
	''' </summary>
	Private Function SetSourcesafeProject(ByVal sHierarchy As String) As Boolean
		Dim ErrorNumber As Integer
		
		' Lets the lookup fail without jumping, so Err.Number can choose the branch.
		On Error Resume Next

		oRootProject = oDB.VSSItem(sHierarchy, False)
		ErrorNumber = Err.Number
		
		Select Case ErrorNumber
			Case 0
				' Restores the handler so a failure to set the current project is logged.
				On Error GoTo ErrorHandler
                oDB.CurrentProject = sHierarchy
			Case -2147166577
				On Error GoTo ErrorHandler
				' InStrRev starts one character before the end, so a trailing slash is skipped:
				' "$/A/HOST~INST" yields parent "$/A/", and a recursive call on "$/A/" yields "$/"
				' in turn.
				Call SetSourcesafeProject(Mid(sHierarchy, 1, InStrRev(sHierarchy, "/", Len(sHierarchy) - 1, CompareMethod.Text)))
				' oRootProject holds the parent item at this point because the recursive call just
				' set it; the child is then looked up again so oRootProject ends on the new
				' project.
				Call oRootProject.NewSubproject(sHierarchy, "added on " & Today)
                oRootProject = oDB.VSSItem(sHierarchy, False)
			Case Else
				' Any other lookup error goes straight to the handler, which logs the spec and
				' lets the function return False.
				GoTo ErrorHandler
		End Select
		
		SetSourcesafeProject = True
		On Error GoTo 0
		Exit Function
		
ErrorHandler: 
        Log.ArchiveLogEvent("(" & Err.Number & ") " & Err.Description)
		Log.ArchiveLogEvent("(SetSourcesafeProject) Error while connecting to SourceSafe project " & sHierarchy)
		
	End Function
	
	Private Function VerifyFolder(ByVal sFolderName As String) As Boolean
		
		If System.IO.Directory.Exists(sFolderName) Then
            VerifyFolder = True
        Else
            VerifyFolder = False
        End If
		
	End Function
	
	''' <summary>
	''' Reconciles one SourceSafe project with the disk directory that mirrors it. The first pass
	''' enumerates project items including deleted ones, and bIsSourceSafe marks each item that has
	''' a disk counterpart or is excluded from the check-in. Live items left unmarked are deleted in
	''' SourceSafe, and AddNew then adds disk-only entries. iLevel grows by one per recursion and
	''' indents the log by five spaces per level.
	''' </summary>
	Private Function CheckIn(ByVal oProject As SourceSafeTypeLib.VSSItem, ByVal sDirectory As String, ByVal iLevel As Integer) As Boolean
		
		' The handler logs and resumes at the next statement, so one failing item does not stop
		' the walk.
		On Error GoTo ErrorHandler
		
		Dim oItem As SourceSafeTypeLib.VSSItem
        Dim oParentItem As SourceSafeTypeLib.VSSItem
        Dim oNewParent As SourceSafeTypeLib.VSSItem
		Dim bIsSourceSafe As Boolean
        Dim bAlreadyOnDisk As Boolean
		Dim sFile As String
		Dim sFileOrFolder As String
		Dim sFolder As String
		Dim sProject As String
		
		' iterate through each file and sub folder of oDB project and
		' if sub folder not already subproject of oProject then
		'   Add (or recover) subfolder into SourceSafe if necessary
		'	calls the AddSubProject function
		'	oProject = SourceSafeProject object
		'	sDirectory = directory corresponding to oProject that contains the latest files
		' else
		'   call CheckIn subroutine
		' end if
		' perform the same task for each file in the folder
		
		' CheckIn process
		' loops through all files and folders in Project
		For	Each oItem In oProject.Items(True)
			
			' Cancelling returns False mid-walk and leaves the remaining items and the AddNew step
			' unprocessed.
			If gbCancelRequested Then
				Exit Function
			End If
			
			Select Case oItem.Type
				Case 0
					' item is a project
					mActivityDetail.WriteActivityLevel(Right(oItem.Spec, Len(oItem.Spec) - Len(gsSourceSafeProject)))
					
					' First, check to see if this item has been configured to be Included in the checkin
					' Specifically, BackupDevices, Jobs, and DTSPackage folders are controllable
					
					If oItem.Name = "Triggers" Then
						' Renaming runs before the folder's contents are compared, so the files
						' inside Triggers are matched under their new names in the recursive call.
						RenameTriggers(oItem)
					End If
					
					' Excluded folders are marked as handled so the deletion step below leaves
					' them in place even though nothing inside them is checked in.
					If Not IncludeInCheckin(oItem) Then
						' do not include folder contents in checkin
						bIsSourceSafe = True
					Else
						' Now process for inclusion in checkin
						bIsSourceSafe = False
						For	Each sFolder In System.IO.Directory.GetDirectories(sDirectory)
							
							If gbCancelRequested Then
								Exit Function
							End If
							' Keeps the last path segment: "Tables" for "C:\work\Tables".
							sFileOrFolder = Path.GetFileName(sFolder)
							' A disk subfolder whose name equals the project item's name is its
							' counterpart; only the first match is processed because of the Exit
							' For below.
							If sFileOrFolder = oItem.Name Then
								' sub folder is already a subproject => check in contents, recursively.
								bIsSourceSafe = True
								Log.ArchiveLogEvent(Space(5 * iLevel) & oItem.Name)
								' A deleted project that exists on disk is undeleted only when no
								' live item of the same name is found among the project's current
								' items; otherwise the duplicate is just reported.
								If oItem.Deleted Then
									' Is SourceSafe project on the disk && SourceSafe Recycle Bin
									' Are there duplicate projects?  If not, then recover 
									' deleted SourceSafe project with the same name.
									
									For	Each oParentItem In oProject.Items(False)
										If gbCancelRequested Then
											Exit Function
										End If
										
										bAlreadyOnDisk = False
										If oParentItem.Name = sFileOrFolder Then
											bAlreadyOnDisk = True
											Log.ArchiveLogEvent(Space(5 * (iLevel + 1)) & "Duplicate Project " & oItem.Name & " in SourceSafe. You must manually Purge invalid duplicate from project " & oItem.Parent.Name)
											Exit For
										End If
									Next oParentItem
									
									If Not bAlreadyOnDisk Then
										Log.ArchiveLogEvent(Space(5 * iLevel) & "Recovering Project: " & oItem.Name)
										oItem.Deleted = False
										' The checkout without fetching and the check-in with
										' VSSFLAG_UPDUPDATE around the undelete record a recovery
										' comment in the project's history.
										oItem.Checkout("Checked out by Sam Sample's DDL Archive Utility", sFileOrFolder, VSSFlags.VSSFLAG_GETNO)
										oItem.Checkin("Recovered hierarchy at project " & oItem.Spec & " detected on server by Sam Sample's DDL Archive Utility", sFileOrFolder, VSSFlags.VSSFLAG_UPDUPDATE)
										Log.ArchiveLogEvent(Space(5 * iLevel) & "Previously deleted SourceSafe project " & oItem.Spec & " and all decendants have been recovered.")
										LogChangeToTable(oItem, iLevel, "Recovery (recursive)")
									End If
									
								End If
								' The child is fetched again by spec, e.g. project
								' "$/Archive/HOST~INST" and folder "Tables" give
								' "$/Archive/HOST~INST/Tables", and the recursion continues one
								' level deeper.
								sProject = oProject.Spec & "/" & sFileOrFolder
								oNewParent = oDB.VSSItem(sProject, False)
								Call CheckIn(oNewParent, sFolder, iLevel + 1)
								Exit For
							End If
						Next sFolder
					End If
				' Archive.log and any CreateDB_ script whose database IncludeScriptDB does not
				' select are marked handled, so they are neither checked in nor deleted during the
				' walk.
				Case 1
                    'item is a file
                    If ((oItem.Name = "Archive.log") Or (InStr(oItem.Name, "CreateDB_") And Not IncludeScriptDB(oItem.Name))) Then
					' do not add or check in this log file during the check in process. It is added at the end of the procedure.
                        bIsSourceSafe = True
                    Else
                        ' Scans the directory's files for one named like the SourceSafe item; the
                        ' first match is recovered if needed and then committed.
                        bIsSourceSafe = False
                        For Each sFile In System.IO.Directory.GetFiles(sDirectory)
                            sFileOrFolder = Path.GetFileName(sFile)
                            If gbCancelRequested Then
                                Exit Function
                            End If
                            If oItem.Name = sFileOrFolder Then
                                ' is file also a SourceSafe item?
                                bIsSourceSafe = True
                                ' The same duplicate check as for projects: a deleted file is
                                ' undeleted only when no live item has its name.
                                If oItem.Deleted Then
                                    ' Is SourceSafe item on the disk && SourceSafe Recycle Bin
                                    ' Are there duplicate items?  If not, then recover 
                                    ' deleted SourceSafe item with the same name.
                                    For Each oParentItem In oProject.Items(False)
                                        If gbCancelRequested Then
                                            Exit Function
                                        End If
                                        bAlreadyOnDisk = False
                                        If oParentItem.Name = sFileOrFolder Then
                                            bAlreadyOnDisk = True
                                            Log.ArchiveLogEvent(Space(5 * iLevel) & "Duplicate Item " & oItem.Name & " in SourceSafe. Purge or merge deleted item in project " & oItem.Parent.Name)
                                            Exit For
                                        End If
                                    Next oParentItem
                                    If Not bAlreadyOnDisk Then
                                        oItem.Deleted = False
                                        If System.IO.File.Exists(sFileOrFolder) Then
                                            System.IO.File.SetAttributes(sFileOrFolder, FileAttributes.Normal)
                                            System.IO.File.Delete(sFileOrFolder)
                                        End If
                                        Log.ArchiveLogEvent(Space(5 * iLevel) & "Recovering File: " & oItem.Name)
                                        ' Only an item whose IsCheckedOut reads 0 is checked out,
                                        ' and the comment-bearing check-in runs only when the
                                        ' status then reads 2; otherwise the missing comment is
                                        ' logged.
                                        If oItem.IsCheckedOut = 0 Then
                                            oItem.Checkout("Checked out by Sam Sample's DDL Archive Utility", sFile, VSSFlags.VSSFLAG_GETNO)
                                        End If
                                        If oItem.IsCheckedOut = 2 Then
                                            oItem.Checkin("Recovered item detected on server by Sam Sample's DDL Archive Utility", sFile, VSSFlags.VSSFLAG_UPDUPDATE)
                                        Else
                                            Log.ArchiveLogEvent(Space(5 * iLevel) & "Unable to add recovery comment: " & oItem.Name)
                                        End If
                                        LogChangeToTable(oItem, iLevel, "Recovery")
                                    End If
                                End If
                                ' Content changes are committed by CheckInFile whether or not the
                                ' item was just recovered.
                                CheckInFile(oItem, sFile, iLevel)
                                Exit For
                            End If
                        Next sFile
                    End If
                Case Else
			End Select
			
			' A live item not marked in the pass above has no counterpart on disk and is removed
			' from SourceSafe; already deleted items are left alone.
			If Not (bIsSourceSafe Or oItem.Deleted) Then
				If oItem.Type = 1 Then
					Log.ArchiveLogEvent(Space(5 * iLevel) & "Delete File: " & oItem.Name)
					sFile = Path.Combine(sDirectory, oItem.Name)
					If oItem.IsCheckedOut = 0 Then
						' This checkout fetches the file with VSSFLAG_GETYES, and the check-in
						' combines the update and delete flags with Or to record the deletion
						' comment.
						oItem.Checkout("Checked out by Sam Sample's DDL Archive Utility", sFile, VSSFlags.VSSFLAG_GETYES)
					End If
					If oItem.IsCheckedOut = 2 Then
						oItem.Checkin("Deleted item detected on server by Sam Sample's DDL Archive Utility", sFile, VSSFlags.VSSFLAG_UPDUPDATE Or VSSFlags.VSSFLAG_DELYES)
					Else
						Log.ArchiveLogEvent(Space(5 * iLevel) & "Unable to add delete comment: " & oItem.Name)
					End If
				Else
					' Projects are not checked out; a label with the current time records the
					' deletion instead.
					oItem.Label("Project deleted by Achive Utility", "Deleted " & Now)
					Log.ArchiveLogEvent(Space(5 * iLevel) & "Delete Project: " & oItem.Name)
				End If
				' The item is marked deleted only after its comment or label is written, and
				' LogChangeToTable then records the change.
				oItem.Deleted = True
				LogChangeToTable(oItem, iLevel, "Delete")
			End If
		Next oItem
		
		' Next Step:  Add any directories and files on disk to the SourceSafe Project
        Call AddNew(oProject, sDirectory, iLevel)
		
		' True is returned even when statements failed, because the handler resumes; only
		' cancellation leaves it False.
		CheckIn = True
		On Error GoTo 0
		Exit Function
		
ErrorHandler: 
        Log.ArchiveLogEvent("(" & Err.Number & ") " & Err.Description)
		Log.ArchiveLogEvent("(Checkin) error during checkin of project " & oProject.Name & " from " & sDirectory)
		Resume Next
		
    End Function
	
    ''' <summary>
    ''' Adds each subfolder and file of sDirectory that has no live item in oProject. The expected
    ''' spec of each entry is looked up: success means it already exists, while either of the two
    ''' error codes listed leads to AddSubProject or AddFile. Any other code is raised again into
    ''' the handler, which logs the spec and continues with the next entry.
    ''' </summary>
    Public Function AddNew(ByVal oProject As SourceSafeTypeLib.VSSItem, ByVal sDirectory As String, ByVal iLevel As Integer) As Boolean
		
		On Error GoTo ErrorHandler
		'	PURPOSE: Adds any file or folder in directory to the SourceSafe project.
		'	INPUT VARIABLES: oProject = SourceSafe Project object
		'					 sDirectory = directory in file system
		'	============================================================
		
		Dim oItem As SourceSafeTypeLib.VSSItem
        Dim ErrorNumber As Integer
		Dim sFileOrFolder As String
		Dim sFolder As String
		Dim sFile As String
		Dim sProject As String
		
		If gbCancelRequested Then
			Exit Function
		End If
		
		For	Each sFolder In System.IO.Directory.GetDirectories(sDirectory)
			' Builds the expected spec from the folder's last path segment, e.g. "C:\work\Tables"
			' under "$/Archive/HOST~INST" gives "$/Archive/HOST~INST/Tables".
			sProject = oProject.Spec & "/" & Path.GetFileName(sFolder)
			
			' Resume Next covers only the lookup; every branch below restores the handler before
			' doing more work.
			On Error Resume Next
            oItem = oDB.VSSItem(sProject, False)
			ErrorNumber = Err.Number
			
			Select Case ErrorNumber
				Case 0
					On Error GoTo ErrorHandler
				Case -2147166572
					On Error GoTo ErrorHandler
					Call AddSubProject(oProject, sFolder, iLevel)
				Case -2147166577
					On Error GoTo ErrorHandler
					Call AddSubProject(oProject, sFolder, iLevel)
				Case Else
					On Error GoTo ErrorHandler
					' Re-raising moves the error into the handler, which logs sProject and resumes
					' with the next folder.
					Err.Raise(ErrorNumber)
			End Select
			
		Next sFolder
		
        For Each sFile In System.IO.Directory.GetFiles(sDirectory)
            sFileOrFolder = Path.GetFileName(sFile)
            ' vssver.scc is SourceSafe's own working-folder file, so it is not added as a project
            ' item.
            If sFileOrFolder <> "vssver.scc" Then
                sProject = oProject.Spec & "/" & sFileOrFolder
                On Error Resume Next
                oItem = oDB.VSSItem(sProject, False)
                ErrorNumber = Err.Number
                Select Case ErrorNumber
                    Case 0
                        On Error GoTo ErrorHandler
                    Case -2147166572
                        On Error GoTo ErrorHandler
                        Call AddFile(oProject, sFile, iLevel)
                    Case -2147166577
                        On Error GoTo ErrorHandler
                        Call AddFile(oProject, sFile, iLevel)
                    Case Else
                        On Error GoTo ErrorHandler
                        Err.Raise(ErrorNumber)
                End Select
			End If
		Next sFile
		
		On Error GoTo 0
		Exit Function
		
ErrorHandler: 
        Log.ArchiveLogEvent("(" & Err.Number & ") " & Err.Description)
		Log.ArchiveLogEvent("(AddNew) error while adding " & sProject & " to project " & oProject.Name)
		Resume Next
		
    End Function
	
	''' <summary>
	''' Creates a subproject for sDirectory and fills it from disk: every nested folder becomes a
	''' subproject by recursion and every file is added with AddFile. Children are not looked up
	''' first, because the project has just been created. The same iLevel is passed down, so nested
	''' additions are logged at the folder's indent.
	''' </summary>
	Public Function AddSubProject(ByVal oProject As SourceSafeTypeLib.VSSItem, ByVal sDirectory As String, ByVal iLevel As Integer) As Boolean
		
		' adds sub directory to SourceSafe project
		
		On Error GoTo ErrorHandler
		
		Dim oItem As SourceSafeTypeLib.VSSItem
		Dim sTemp As String
		Dim sFolder As String
		Dim sProject As String
        Dim sFile As String
		
		sTemp = Path.GetFileName(sDirectory)
		If gbCancelRequested Then
			Exit Function
		End If
		' The new project's spec is the parent spec plus the folder's last segment, e.g.
		' "$/Archive/HOST~INST" and "C:\work\Views" give "$/Archive/HOST~INST/Views".
		sProject = oProject.Spec & "/" & sTemp
		Log.ArchiveLogEvent(Space(5 * iLevel) & "Add Project: " & sTemp)
		Call oProject.NewSubproject(sProject, "added on " & Today)
		' The new project is fetched by spec so its children are added under it and its creation
		' can be recorded.
		oItem = oDB.VSSItem(sProject, False)
		LogChangeToTable(oItem, iLevel, "Add")
		
		For	Each sFolder In System.IO.Directory.GetDirectories(sDirectory)
            AddSubProject(oItem, sFolder, iLevel)
		Next sFolder
		
        For Each sFile In System.IO.Directory.GetFiles(sDirectory)
            AddFile(oItem, sFile, iLevel)
		Next sFile
		
		AddSubProject = True
		
		On Error GoTo 0
		Exit Function
		
ErrorHandler: 
        Log.ArchiveLogEvent("(" & Err.Number & ") " & Err.Description)
		Log.ArchiveLogEvent("(AddSubProject) error while adding " & sDirectory & " to project " & oProject.Name)
		Resume Next
		
    End Function
	
	''' <summary>
	''' Adds one disk file to oProject with flags 0, then, on success, fetches the new item to
	''' report it and record the addition. The failure codes are only logged, so the function still
	''' returns True unless cancelled.
	''' </summary>
	Public Function AddFile(ByVal oProject As SourceSafeTypeLib.VSSItem, ByVal sFile As String, ByVal iLevel As Integer) As Boolean
		
		On Error GoTo ErrorHandler
		
		Dim oItem As SourceSafeTypeLib.VSSItem
		Dim sFileName As String
		
		sFileName = Path.GetFileName(sFile)
		If gbCancelRequested Then
			Exit Function
		End If
		
		On Error Resume Next
		' Resume Next lets the Select below inspect the Add failure instead of jumping to the
		' handler.
		Call oProject.Add(sFile, "added " & Today, 0)
		
		Select Case Err.Number
			Case 0
				On Error GoTo ErrorHandler
                oItem = oDB.VSSItem(oProject.Spec & "/" & sFileName, False)
				mActivityDetail.WriteActivityDetail(oItem.Name)
				Log.ArchiveLogEvent(Space(5 * iLevel) & "Add File: " & oItem.Name)
				LogChangeToTable(oItem, iLevel, "Add")
			' Both listed codes produce the same purge advice in the log; no retry is attempted.
			Case -2147166572
				On Error GoTo ErrorHandler
				Log.ArchiveLogEvent(Space(5 * iLevel) & "CheckIn.AddFile Error: " & sFileName & vbNewLine & " purge deleted copy from SourceSafe ASAP!" & vbNewLine & Err.Number & vbNewLine & Err.Description)
				
			Case -2147166577
				On Error GoTo ErrorHandler
				Log.ArchiveLogEvent(Space(5 * iLevel) & "CheckIn.AddFile Error: " & sFileName & vbNewLine & " purge deleted copy from SourceSafe ASAP!" & vbNewLine & Err.Number & vbNewLine & Err.Description)
			Case Else
				On Error GoTo ErrorHandler
				Log.ArchiveLogEvent(Space(5 * iLevel) & "CheckIn.AddFile Error" & sFileName & vbNewLine & Err.Number & vbNewLine & Err.Description)
		End Select
		
		AddFile = True
		On Error GoTo 0
		Exit Function
		
ErrorHandler: 
		Log.ArchiveLogEvent("(" & Err.Number & ") " & Err.Description)
		Log.ArchiveLogEvent("(AddFile) error while adding " & sFile & " to project " & oProject.Name)
		Resume Next
		
    End Function
	
	''' <summary>
	''' Commits a local file only when IsDifferent reports that it differs from the SourceSafe item.
	''' The item is checked out with VSSFLAG_GETNO so the newer local content is not overwritten,
	''' then checked in from sFile. An item whose status is not 2 after that is reported as checked
	''' out by another user and left unchanged.
	''' </summary>
	Public Function CheckInFile(ByVal oItem As SourceSafeTypeLib.VSSItem, ByVal sFile As String, ByVal iLevel As Integer) As Boolean
		
		Dim sFileorFolder As String
		
		sFileorFolder = Path.GetFileName(sFile)
		On Error GoTo ErrorHandler
		If gbCancelRequested Then
			Exit Function
		End If
		mActivityDetail.WriteActivityDetail(sFileorFolder)
		If oItem.IsDifferent(sFile) Then
			If oItem.IsCheckedOut = 0 Then
				oItem.Checkout("Checked out by Sam Sample's DDL Archive Utility", sFile, VSSFlags.VSSFLAG_GETNO)
			End If
			If oItem.IsCheckedOut = 2 Then
				oItem.Checkin("Changed item detected on server by Sam Sample's DDL Archive Utility", sFile, 0)
				Log.ArchiveLogEvent(Space(5 * iLevel) & "Change File: " & sFileorFolder)
				LogChangeToTable(oItem, iLevel, "Change")
			Else
				Log.ArchiveLogEvent(Space(5 * iLevel) & "Checked out by another user: " & sFileorFolder)
			End If
		End If
		
		CheckInFile = True
		On Error GoTo 0
		Exit Function
		
ErrorHandler: 
		Log.ArchiveLogEvent("(" & Err.Number & ") " & Err.Description)
		Log.ArchiveLogEvent("(AddSubProject) error while checking in " & sFile & " as " & oItem.Spec)
		Resume Next
		
	End Function
	
	''' <summary>
	''' Handles Archive.log separately because CheckIn skips it, so the log is committed after all
	''' other changes have been written into it. An existing item is passed to CheckInFile; on the
	''' listed lookup error the file is added to the root project; other errors go to the handler.
	''' Level 0 means no log indent.
	''' </summary>
	Public Function CheckInLog(ByVal sDirectory As String) As Boolean
		
		Dim oItem As SourceSafeTypeLib.VSSItem
        Dim ErrorNumber As Integer
		
		On Error GoTo ErrorHandler
		If gbCancelRequested Then
			Log.ArchiveLogEvent("Check In canceled while in progress.")
			Exit Function
		End If
		' get log record

		On Error Resume Next
		' The log item is looked up directly under the server project in oRootProject.
		oItem = oDB.VSSItem(oRootProject.Spec & "/Archive.log", False)
		ErrorNumber = Err.Number
		Select Case ErrorNumber
			Case 0
				On Error GoTo ErrorHandler
				Call CheckInFile(oItem, gsArchiveLog, 0)
			Case -2147166577
				On Error GoTo ErrorHandler
				Call AddFile(oRootProject, gsArchiveLog, 0)
			Case Else
				GoTo ErrorHandler
		End Select
		
		CheckInLog = True
		On Error GoTo 0
		Exit Function
		
ErrorHandler: 
		Log.ArchiveLogEvent("Error: (" & Err.Number & ") " & Err.Description)
		Log.ArchiveLogEvent("(CheckInLog) error checking in '" & gsArchiveLog & "'")
		Resume Next
		
	End Function
	
	''' <summary>
	''' Decides whether a project folder's contents take part in the check-in, using rows for the
	''' selected server compared case-insensitively. Srv rows hold the flags for server-level
	''' folders and DB rows the flags for database-level folders; a DB row whose DatabaseName equals
	''' the folder name includes it outright. The first matching row answers, and a folder name
	''' found in neither table gives False, so CheckIn leaves that folder unprocessed but not
	''' deleted.
	''' </summary>
	Public Function IncludeInCheckin(ByVal oProject As SourceSafeTypeLib.VSSItem) As Boolean
		
		Dim drsrv As System.Data.DataRow
		Dim dtab As System.Data.DataTable
		Dim bFlag As Boolean
        Dim drDB As System.Data.DataRow
		
		bFlag = False
		For	Each dtab In dsArchUtil.Tables
			If dtab.TableName = "Srv" Then
				For	Each drsrv In dtab.Rows
					
					If UCase(drsrv("SQLServerName")) = UCase(gsSelectedSQLServer) Then
						If oProject.Name = "AgentAlerts" Then
							bFlag = drsrv("IncludeAlerts")
							Return bFlag
						ElseIf oProject.Name = "BackupDevices" Then 
							bFlag = drsrv("IncludeBackupDevices")
							Return bFlag
						ElseIf oProject.Name = "Jobs" Then 
							bFlag = drsrv("IncludeJobs")
							Return bFlag
						ElseIf oProject.Name = "DTSPackagesLocal" Then 
							bFlag = drsrv("IncludeLocalDTSPackages")
							Return bFlag
						ElseIf oProject.Name = "DTSPackagesRepository" Then 
							bFlag = drsrv("IncludeRepositoryDTSPackages")
							Return bFlag
						ElseIf oProject.Name = "LinkedServers" Then 
							bFlag = drsrv("IncludeLinkedServers")
							Return bFlag
						ElseIf oProject.Name = "Logins" Then 
							bFlag = drsrv("IncludeLogins")
							Return bFlag
						ElseIf oProject.Name = "AgentOperators" Then 
							bFlag = drsrv("IncludeOperators")
							Return bFlag
						ElseIf oProject.Name = "ServerConfiguration" Then 
							bFlag = drsrv("IncludeServerConfiguration")
							Return bFlag
						ElseIf oProject.Name = "ServerRoleMembers" Then 
							bFlag = drsrv("IncludeServerRoles")
							Return bFlag
						End If
					End If
				Next drsrv
			ElseIf dtab.TableName = "DB" Then 
				' For a folder named "Tables", the first DB row for the selected server that is
				' not a database match returns its IncludeTables value.
				For	Each drDB In dtab.Rows
					' Reading a row deleted from the DataTable throws
					' DeletedRowInaccessibleException; such rows are skipped.
					Try
						If UCase(drDB("SQLServerName")) = UCase(gsSelectedSQLServer) Then
							If drDB("DatabaseName") = oProject.Name Then
								bFlag = True
								Return bFlag
							End If
							If oProject.Name = "DataTypes" Then
								bFlag = drDB("IncludeDataTypes")
								Return bFlag
							ElseIf oProject.Name = "Defaults" Then 
								bFlag = drDB("IncludeDefaults")
								Return bFlag
							ElseIf oProject.Name = "Functions" Then 
								bFlag = drDB("IncludeFunctions")
								Return bFlag
							ElseIf oProject.Name = "Procedures" Then 
								bFlag = drDB("IncludeProcedures")
								Return bFlag
							ElseIf oProject.Name = "Roles" Then 
								bFlag = drDB("IncludeRoles")
								Return bFlag
							ElseIf oProject.Name = "Rules" Then 
								bFlag = drDB("IncludeRules")
								Return bFlag
							ElseIf oProject.Name = "Tables" Then 
								bFlag = drDB("IncludeTables")
								Return bFlag
							ElseIf oProject.Name = "Triggers" Then 
								bFlag = drDB("IncludeTriggers")
								Return bFlag
							ElseIf oProject.Name = "Users" Then 
								bFlag = drDB("IncludeUsers")
								Return bFlag
							ElseIf oProject.Name = "Views" Then 
								bFlag = drDB("IncludeViews")
								Return bFlag
							End If
						End If
					Catch ex As System.Data.DeletedRowInaccessibleException
					End Try
				Next drDB
			End If
		Next dtab
		Return bFlag
	End Function
	
	''' <summary>
	''' Strips a leading "dbo." from every file in a Triggers project, e.g. "dbo.trgAudit" becomes
	''' "trgAudit", logging each rename. Errors are logged and the loop resumes with the next item.
	''' </summary>
	Public Function RenameTriggers(ByVal oProject As SourceSafeTypeLib.VSSItem) As Boolean
		Dim oItem As SourceSafeTypeLib.VSSItem
		
		On Error GoTo ErrorHandler
		If oProject.Name = "Triggers" Then
			For	Each oItem In oProject.Items(False)
				' Type 1 limits the rename to files; Mid from position 5 drops the four-character
				' prefix.
				If oItem.Type = 1 And Mid(oItem.Name, 1, 4) = "dbo." Then
					Log.ArchiveLogEvent("(RenameTriggers) SourceSafe file " & oItem.Name & " renamed to " & Mid(oItem.Name, 5))
					oItem.Name = Mid(oItem.Name, 5)
				End If
			Next oItem
		End If
		RenameTriggers = True
		On Error GoTo 0
		Exit Function
		
ErrorHandler: 
		Log.ArchiveLogEvent("Error: (" & Err.Number & ") " & Err.Description)
		Log.ArchiveLogEvent("(RenameTriggers) error occurred during one time rename of triggers operation.")
		Resume Next
		
	End Function
	
	''' <summary>
	''' Decides whether a CreateDB_ script is checked in by finding its database among the DB rows
	''' for the selected server and returning that row's IncludeDBScript flag. Names shorter than 13
	''' characters are included without a lookup; a name with no matching row returns False.
	''' </summary>
	Public Function IncludeScriptDB(ByVal ScriptName As String) As Boolean
		Dim drDB As System.Data.DataRow
		Dim dtab As DataTable
		Dim bFlag As Boolean
        Dim dbname As Object
		
		bFlag = False
		If Len(ScriptName) < 13 Then
			bFlag = True
		Else
			' Skips the first nine characters and the last three: for a 17-character name
			' "CreateDB_Sales" plus three more characters, the length is 17 − 12 = 5 starting at
			' position 10, which gives "Sales".
			dbname = Mid(ScriptName, 10, Len(ScriptName) - 12)
			For	Each dtab In dsArchUtil.Tables
				If dtab.TableName = "DB" Then
					For	Each drDB In dtab.Rows
                        Try
                            ' The comparison with the Object dbname is resolved late because
                            ' Option Strict is off; deleted rows are skipped by the Catch below.
                            If UCase(drDB("SQLServerName")) = UCase(gsSelectedSQLServer) And drDB("DatabaseName") = dbname Then
                                bFlag = drDB("IncludeDBScript")
                                Return bFlag
                            End If
                        Catch ex As System.Data.DeletedRowInaccessibleException
                        End Try
                    Next drDB
				End If
			Next dtab
		End If
		Return bFlag
	End Function
End Module
