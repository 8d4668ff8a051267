' Runs the delete-folder, rename, alter and file-open steps of a file task request, one action
' path at a time, sending each path either to an FTP/SFTP helper or to the agent that the path's
' AgentIdx selects in m_AgentSet. ProcessRename and ProcessAlter walk m_TaskRequest.ActionPaths
' and set m_CurActionPath before each path. RemoveDirectory, FolderExists, RenameFile and OpenFile
' read that shared field, so it must already point at the intended path when they are called.
' Outcomes go back through each path's ActionResult and ResultEx and through events raised by
' CreatePathEvent. Each routine pushes its name with SPI_RoutinePush and pops it in a Finally
' block, so the pop also runs on early returns and exceptions.
Imports SPIAgentSetLib

Imports SPICommonLib.SPICommon
Imports SPICommonLib.WindowsAPIs
Imports SyncCommonLib
Imports SPICommonLib
Imports SPIAgentSetLib.SPIAgentItem
Imports Rebex.Net
Imports SyncAsyncMsgsLib

Imports System.Security.AccessControl.FileSystemRights
Imports System.IO
Imports System.Text
Imports Rebex.Net.ProxySocket


Partial Public Class FileTask
    Implements IDisposable
#Region "Member Variables"


    '====================================================================================================================================
    '** FTP Variables

    ' FTP: Variables for holding connections to FTP Sites
    Dim m_ftpClients() As Ftp
    ''' <summary>
    ''' SFTP clients indexed by an action path's IdxPath. When the slot for the current path is set,
    ''' OpenFile takes its streams from here and not from m_ftpClients.
    ''' </summary>
    Dim m_sFtpClients() As Sftp
    ''' <summary>
    ''' Holds one open upload or download stream per action path, indexed by IdxPath. OpenFile
    ''' reallocates the array whenever its length no longer matches the number of action paths.
    ''' </summary>
    Dim m_ftpIOStreams() As Stream

    ' Holds the index of the current file set.
    Dim m_FileSetIdx As Integer

    '====================================================================================================================================


    '===============================================================================================================================================================================
    '** Objects that hold or are a pointer to internal data. Only one instance exists for these objects for this filetask.
    '===============================================================================================================================================================================

    ' Holds a request sent to the File Task Processing.
    Dim m_TaskRequest As FileTaskRequest
    ' Current action path being processed.  This is an element of the m_TaskRequest.ActionPaths() array.
    Dim m_CurActionPath As FileTaskRequest.ActionPath

    ' Holds the agents created and used by the filetask.  We hold each agent for each server used.
    Dim WithEvents m_AgentSet As SPIAgentSet


#End Region

#Region "Deletion Processing"

    ''' <summary>
    ''' Deletes the given folder, or the current action path's full path when none is given, and
    ''' sets ActionResult to Success, Failure or NeedsRetry. A folder that is already missing counts
    ''' as success with a warning. If an exception is thrown, the function returns its default False
    ''' and leaves ActionResult unchanged.
    ''' </summary>
    Private Function RemoveDirectory(Optional ByVal FileName As String = Nothing) As Boolean
        Dim rtn As Integer
        Dim lErr As Integer
        Const cstrProcName As String = "FileTask.RemoveDirectory"

        Try
            rtn = SPIMsgManager.cSPI.SPI_RoutinePush(cstrProcName, -2)

            ' An empty or Nothing name falls back to the current path, so callers can delete the
            ' path's own folder without building the name themselves.
            If String.IsNullOrEmpty(FileName) Then
                FileName = FullPath(m_CurActionPath, False)
            End If
            ' FTP
            If m_CurActionPath.IsFTP Then
                ' FTP paths skip all the agent error mapping below and return whatever the FTP
                ' helper reports.
                RemoveDirectory = RemoveDirectoryViaFtp(FileName)
            Else
                With m_AgentSet(m_CurActionPath.AgentIdx)
                    ' The DeleteContents flag becomes a Boolean that asks the agent to remove the
                    ' folder's contents as well. lErr receives the agent's error code when the
                    ' delete fails.
                    RemoveDirectory = .SPIAgent_DeleteDir(FileName, ((m_CurActionPath.Flags And FileTaskRequest.ActionPathFlags.DeleteContents) <> 0), lErr)
                    If RemoveDirectory = False Then
                        ' Not-found and path-not-found mean the goal is already met. The error is
                        ' attached at level 0 only so the warning event can carry it.
                        If lErr = ERROR_FILE_NOT_FOUND OrElse lErr = ERROR_PATH_NOT_FOUND Then
                            ' Not an error, folder not there...
                            SPIMsgManager.cSPI.SPI_ErrAttach(0, "", , , lErr)

                            CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.Warning, SPICommonLib.SPICommon.EventCategory.DeleteCategory, SPIMsgManager.SPI_Msg(4312), SPIMsgManager.cSPI.SPIErr_LastException)
                            ' The result is forced to True and Success, so a folder deleted
                            ' earlier on another pass does not fail the path.
                            RemoveDirectory = True
                            m_CurActionPath.ActionResult = FileTaskRequest.ActionResults.Success
                        Else
                            ' Only the message text depends on this test; severity and result are
                            ' decided separately below.
                            If lErr = ERROR_DIR_NOT_EMPTY Then

                                SPIMsgManager.cSPI.SPI_ErrAttach(0, "Unable to delete the folder because it is not empty. ", True, False, lErr)


                            Else

                                SPIMsgManager.cSPI.SPI_ErrAttach(0, "Unable to delete the folder because the folder may contain files which were open or locked, or the job has insufficient permissions to delete the folder or its contents. ", True, False, lErr)

                            End If
                            Dim enmSev As SPICommonLib.SPICommon.EventSeverity = SPICommonLib.SPICommon.EventSeverity.Warning
                            ' Severity is raised only for access denied or when contents deletion
                            ' was requested. For example, a non-empty folder without
                            ' DeleteContents gives a Warning event and a Failure result.
                            If lErr = ERROR_ACCESS_DENIED OrElse (m_CurActionPath.Flags And FileTaskRequest.ActionPathFlags.DeleteContents) <> 0 Then
                                enmSev = SPICommonLib.SPICommon.EventSeverity.ErrorsOccurred
                            End If
                            CreatePathEvent(m_CurActionPath, enmSev, SPICommonLib.SPICommon.EventCategory.DirectoryCategory, "", SPIMsgManager.cSPI.SPIErr_LastException)
                            RemoveDirectory = False
                            m_CurActionPath.ActionResult = FileTaskRequest.ActionResults.Failure
                            ' NeedsRetry replaces Failure only when contents were being deleted
                            ' and the error was not-empty or access-denied. Any other error code
                            ' stays Failure.
                            If (m_CurActionPath.Flags And FileTaskRequest.ActionPathFlags.DeleteContents) <> 0 Then
                                If lErr = ERROR_DIR_NOT_EMPTY OrElse lErr = ERROR_ACCESS_DENIED Then
                                    m_CurActionPath.ActionResult = FileTaskRequest.ActionResults.NeedsRetry
                                End If
                            End If
                        End If
                    End If
                End With
            End If

        Catch ex As Exception
            ' Unexpected exceptions become a SeriousError event on the current path.
            CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.SeriousError, SPICommonLib.SPICommon.EventCategory.UnexpectedException, "", ex)

        Finally
            ' Pops with the token returned by the push, so the routine stack stays balanced on
            ' every exit.
            SPIMsgManager.cSPI.SPI_RoutinePop(rtn)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Reports whether a folder exists for the current action path. Trivial cases return early, FTP
    ''' paths use the FTP helper, and other paths ask the agent. An exception logs an event and
    ''' returns False.
    ''' </summary>
    Private Function FolderExists(ByVal FolderPath As String) As Boolean
        Dim rtn As Integer
        Dim lTest As Integer
        Dim astrFolders() As String
        Dim strNewFolderPath As String  ' Modified folder path
        Const cstrProcName As String = "FileTask.FolderExists"

        Try
            rtn = SPIMsgManager.cSPI.SPI_RoutinePush(cstrProcName, -2)

            ' A two-character path such as "C:" is taken to exist without asking the agent. Len
            ' returns 0 for Nothing, so a null path falls through to the checks below.
            If Len(FolderPath) = 2 Then
                ' Only the drive is left.  No need to check.  Just assume that is should exist.
                Return True
            End If

            If FolderPath.StartsWith("\\") Then
                strNewFolderPath = SPIMsgManager.cSPI.SPI_NoBackslashAtEnd(FolderPath)
                ' The trailing backslash is stripped first so it adds no empty last element. The
                ' leading "\\" still yields two empty elements at the start of the split.
                astrFolders = strNewFolderPath.Split(New Char() {Convert.ToChar("\")})
                ' Since the share name of a UNC path has been checked at the start of the job,
                ' we need not bother checking its existence.
                If astrFolders.Length <= 2 Then
                    Return True
                End If
            End If

            ' FTP paths return straight from the helper and skip the agent error handling below.
            If m_CurActionPath.IsFTP Then
                ' FTP
                Return FolderExistsViaFtp(FolderPath)
            Else
                ' Not FTP
                FolderExists = m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_DirExists(FolderPath,
                        m_CurActionPath.SuperOpenParams.NetType,
                        m_CurActionPath.ServerName, lTest,
                        (m_CurActionPath.Flags And FileTaskRequest.ActionPathFlags.UseGetFindData) <> 0)
                ' lTest is the agent's error code, and the function's result is whatever the agent
                ' returned. Not-found and 123 add no event. Any other code attaches the error and
                ' raises an ErrorsOccurred event without changing the returned value.
                If lTest <> 0 Then
                    Select Case lTest
                        Case ERROR_FILE_NOT_FOUND, ERROR_PATH_NOT_FOUND
                        ' Not an error, folder not there...
                        Case 123
                        ' No problem
                        Case Else
                            SPIMsgManager.cSPI.SPI_ErrAttach(0, "", , , lTest)
                            CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.ErrorsOccurred, SPICommonLib.SPICommon.EventCategory.UnableToAccessCategory, "Error trying to find folder.", Nothing)
                    End Select
                End If
            End If

        Catch ex As Exception
            ' On an exception the function returns False after the event, so callers cannot tell
            ' it apart from a missing folder.
            CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.SeriousError, SPICommonLib.SPICommon.EventCategory.UnexpectedException, "", ex)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(rtn)
        End Try

    End Function

#Region "Rename Processing"

    ''' <summary>
    ''' Renames each busy destination path to RootPath plus NewFileName. A read-only attribute is
    ''' cleared first and restored afterwards on the new name. Paths that fail a check are skipped
    ''' with Continue For, usually keeping their Busy result.
    ''' </summary>
    Private Sub ProcessRename()
        Dim lRtn As Integer
        Dim strExisting As String
        Dim strNew As String
        Dim lPath As Integer
        Dim bNewFileExists As Boolean = False

        Const cstrProcName As String = "FileTask.ProcessRename"

        Try
            lRtn = SPIMsgManager.cSPI.SPI_RoutinePush(cstrProcName, -2)

            ' Call function to process each destination path.
            For lPath = 0 To m_TaskRequest.ActionPaths.Length - 1
                ' Helpers called below read m_CurActionPath, so it must be assigned before the
                ' With block uses them.
                m_CurActionPath = m_TaskRequest.ActionPaths(lPath)
                With m_CurActionPath
                    If .ActionResult = FileTaskRequest.ActionResults.Busy Then
                        If .IsSourcePath = True Then
                            Continue For
                        End If
                        strExisting = FullPath(m_CurActionPath, False)
                        ' NewFileName is appended to RootPath as is, so it has to be relative to
                        ' the root.
                        strNew = .RootPath & .NewFileName
                        bNewFileExists = False
                        ' The comparison ignores case. When the names match, the flag skips the
                        ' existence probe below and the rename is still attempted.
                        If String.Compare(strExisting, strNew, True) = 0 Then
                            ' It looks like the new file already exists.
                            bNewFileExists = True
                        End If
                        ' Without an existing name there is nothing to rename, so the path gets a
                        ' SeriousError event and the loop moves on.
                        If String.IsNullOrEmpty(strExisting) Then
                            CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.SeriousError, SPICommonLib.SPICommon.EventCategory.InvalidRequestCategory, SPIMsgManager.SPI_Msg(4313), Nothing)
                            Continue For
                        End If
                        If .IsFTP Then
                            ' FTP renames must stay in the same folder: the text before the last
                            ' backslash of each name is compared, ignoring case. For example,
                            ' "\a\b\x.txt" to "\a\c\y.txt" is rejected, while "\a\b\x.txt" to
                            ' "\A\B\y.txt" is allowed.
                            If String.Compare(strExisting.Substring(0, strExisting.LastIndexOf("\")),
                                    strNew.Substring(0, strNew.LastIndexOf("\")), True) <> 0 Then
                                ' The two numbered messages are joined into one event text, and
                                ' the rename for this path is skipped.
                                CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.SeriousError, SPICommonLib.SPICommon.EventCategory.InvalidRequestCategory, SPIMsgManager.SPI_Msg(4314) & SPIMsgManager.SPI_Msg(4315), Nothing)
                                Continue For
                            End If
                        Else
                            ' Not an FTP operation
                            If Not bNewFileExists Then
                                ' The destination file does not appear to exist.
                                ' Check with other servers.
                                If DateTime.Compare(m_TaskRequest.TaskQueueTime.AddSeconds(10),
                                        DateTime.UtcNow) < 0 Then
                                    ' Check to see if it exists.
                                    If m_TaskRequest.IsFolder Then
                                        ' This probe runs only when the task was queued more than
                                        ' 10 seconds ago; for example, a task queued 15 seconds
                                        ' ago is probed. If the new folder is already there, the
                                        ' path is skipped with no event and no result change.
                                        If m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_DirExists(strNew, , , , (m_CurActionPath.Flags And FileTaskRequest.ActionPathFlags.UseGetFindData) <> 0) Then
                                            ' The destination appears to exists on some server.
                                            ' No need to rename.
                                            Continue For
                                        End If
                                    Else
                                        ' Same probe for files. An existing target skips the
                                        ' rename, leaving the path Busy.
                                        If m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_FileExists(strNew) Then
                                            ' Can't rename.  The new name exists.
                                            Continue For
                                        End If
                                    End If
                                End If
                            End If
                            ' The read-only bit is cleared before the rename because the rename
                            ' would otherwise fail. If clearing fails, a prefix naming the new
                            ' file is added and the path is skipped.
                            If CBool(m_CurActionPath.SuperOpenParams.CurAttributes And WindowsAPIs.FileAttributes.ReadOnly) Then
                                ' If file is readonly we must clear it otherwise RENAME will fail
                                If Not AlterFileAttributes(strExisting, m_CurActionPath.SuperOpenParams.CurAttributes And Not WindowsAPIs.FileAttributes.ReadOnly,
                                                           m_CurActionPath.SuperOpenParams.NewExtAttributes, False) Then
                                    ' Set the error from the alter attributes
                                    m_CurActionPath.ResultEx.AddMessagePrefix(SPIMsgManager.SPI_Msg(450, strNew))
                                    ' AlterFileAttributes has already recorded its own error, so
                                    ' only the prefix is added here.
                                    Continue For
                                End If
                            End If
                        End If
                        ' RenameFile raises its own failure event, so this code only handles
                        ' success.
                        If RenameFile(strExisting, strNew) = True Then
                            If m_TaskRequest.IsFolder Then
                                CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.None, SPICommonLib.SPICommon.EventCategory.AlterCategory, String.Format("Renamed folder to {0}", strNew), Nothing)
                            Else
                                CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.None, SPICommonLib.SPICommon.EventCategory.AlterCategory, String.Format("Renamed file to {0}", strNew), Nothing)
                            End If
                            ' If file is readonly we must alter the attributes after the rename because
                            ' we cleared the attributes above to do the rename
                            If CBool(.SuperOpenParams.CurAttributes And WindowsAPIs.FileAttributes.ReadOnly) Then
                                ' The original attributes, read-only included, are put back on the
                                ' new name. A failure here adds a message prefix but does not undo
                                ' the rename or its success event.
                                If Not AlterFileAttributes(strNew, .SuperOpenParams.CurAttributes, .SuperOpenParams.NewExtAttributes, False) Then
                                    ' Set extra error message
                                    .ResultEx.AddMessagePrefix(String.Format(SPIMsgManager.SPI_Msg(4317), strNew))
                                End If
                            End If
                        End If
                    End If
                End With
            Next

        Catch ex As Exception
            ' One unexpected exception ends the whole loop, and the event lands on whichever path
            ' was current at the time.
            CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.SeriousError, SPICommonLib.SPICommon.EventCategory.UnexpectedException, "", ex)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(lRtn)
        End Try

    End Sub

    ''' <summary>
    ''' Renames through FTP or the current path's agent. On an agent error of -3 it checks whether
    ''' the rename has in fact already happened. It returns True when the source is gone and the
    ''' target exists, and otherwise raises a SeriousError event and returns False.
    ''' </summary>
    Private Function RenameFile(ByVal ExistingName As String, ByVal NewName As String) As Boolean
        Dim lRtn As Integer
        Const cstrProcName As String = "FileTask.RenameFile"

        Try
            lRtn = SPIMsgManager.cSPI.SPI_RoutinePush(cstrProcName, -2)

            If m_CurActionPath.IsFTP Then
                ' FTP renames also go through the -3 recovery check below, but that check always
                ' probes with the agent.
                RenameFile = RenameFileViaFtp(ExistingName, NewName)
            Else
                ' The third argument 1 is passed to the agent as is.
                RenameFile = m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_RenameFile(ExistingName, NewName, 1)
            End If
            If Not RenameFile Then
                ' The exception is saved before the probes because the existence calls below may
                ' replace the last error.
                If SPIMsgManager.cSPI.SPIErr_Number = -3 Then
                    ' We've tried to rename a folder into a folder that already exists,
                    ' but the new folder appears to exist after the move.
                    Dim ex As SPIException = SPIMsgManager.cSPI.SPIErr_LastException
                    ' Determine whether the error is suppressible
                    If m_TaskRequest.IsFolder Then
                        ' If the source still exists or the target is missing, the rename really
                        ' failed. The saved exception is re-attached so the event below reports
                        ' it, and not a probe's error.
                        If m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_DirExists(ExistingName, , , , True) OrElse
                            Not m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_DirExists(NewName, , , , True) Then

                            SPIMsgManager.cSPI.SPI_ErrAttach(0, "", , , -1, , , , ex)
                        Else
                            ' The source is gone and the destination exists.
                            SPIMsgManager.cSPI.cSPILog.InsertMsg("Ignoring error on rename because the folder appears to already have been renamed. ", True, True)
                            ' Returning inside Try still runs the Finally pop. This case raises no
                            ' event, only a log line.
                            Return True
                        End If
                    Else
                        ' Same test for files using FileExists. The log text still says "folder".
                        If m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_FileExists(ExistingName) OrElse
                            Not m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_FileExists(NewName) Then

                            ' Restores the rename error as the last exception before the event is
                            ' raised.
                            SPIMsgManager.cSPI.SPI_ErrAttach(0, "", , , -1, , , , ex)
                        Else
                            ' The source is gone and the destination exists.
                            SPIMsgManager.cSPI.cSPILog.InsertMsg("Ignoring error on rename because the folder appears to already have been renamed. ", True, True)
                            Return True
                        End If
                    End If
                End If
                ' Reached on any failure not recognised as already renamed, including every error
                ' other than -3.
                CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.SeriousError, SPICommonLib.SPICommon.EventCategory.RenameFileCategory, "", SPIMsgManager.cSPI.SPIErr_LastException)
            End If

        Catch ex As Exception
            ' An exception leaves the return value at its default False.
            CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.SeriousError, SPICommonLib.SPICommon.EventCategory.UnexpectedException, "", ex)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(lRtn)
        End Try

    End Function

    ''' <summary>
    ''' Applies requested changes to each busy destination path. FTP paths can only be renamed.
    ''' Other paths can be renamed, have security copied from the source path, and have their
    ''' attributes and extended attributes changed, and each completed step adds text to a single
    ''' AlterCategory event.
    ''' </summary>
    Private Sub ProcessAlter()
        Dim lRtn As Integer
        Dim strFullFileName As String
        Dim SrcActionPath As FileTaskRequest.ActionPath
        Dim DestActionPath As FileTaskRequest.ActionPath
        Dim lPath As Integer
        Dim strMsg As StringBuilder
        Dim lOldExtAttr As Integer
        Dim strOldAttrib As String
        Dim strNewAttrib As String

        Const cstrProcName As String = "FileTask.ProcessAlter"

        Dim SrcFlags As SPI_SecurityDescriptor_Flags

        Try
            lRtn = SPIMsgManager.cSPI.SPI_RoutinePush(cstrProcName, -2)

            ' Get the source side for copying.
            If m_TaskRequest.SourcePathIdx < 0 Then
                ' Should not happen
                For Each DestActionPath In m_TaskRequest.ActionPaths
                    ' Without a source index no security can be copied, so every busy path gets a
                    ' BadSource event and the routine returns.
                    If DestActionPath.ActionResult = FileTaskRequest.ActionResults.Busy Then
                        CreatePathEvent(DestActionPath, SPICommonLib.SPICommon.EventSeverity.SeriousError, SPICommonLib.SPICommon.EventCategory.BadSourceCategory, SPIMsgManager.SPI_Msg(4295) & SPIMsgManager.SPI_Msg(4318), Nothing)
                    End If
                Next
                ' Exit Sub still runs the Finally pop.
                Exit Sub
            End If

            ' The source path supplies the path name, descriptor and network type for the security
            ' copy below.
            SrcActionPath = m_TaskRequest.ActionPaths(m_TaskRequest.SourcePathIdx)

            For lPath = 0 To m_TaskRequest.ActionPaths.Length - 1
                m_CurActionPath = m_TaskRequest.ActionPaths(lPath)
                With m_CurActionPath
                    ' The source is never altered. Paths already finished or failed are left as
                    ' they are.
                    If .IsSourcePath = True Then Continue For
                    If .ActionResult <> FileTaskRequest.ActionResults.Busy Then
                        Continue For
                    End If

                    ' Call a routine to perform the alter of each destination file.
                    strFullFileName = FullPath(m_CurActionPath, False)

                    ' For FTP only the rename is supported. Attribute and security requests are
                    ' ignored on this branch.
                    If m_CurActionPath.IsFTP Then
                        ' FTP
                        If Not String.IsNullOrEmpty(m_CurActionPath.NewFileName) Then
                            ' On failure RenameFile has already raised an event, and ActionResult
                            ' is left unchanged here.
                            If RenameFile(FullPath(m_CurActionPath, False), .RootPath & .NewFileName) Then
                                If m_TaskRequest.IsFolder Then
                                    CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.None, SPICommonLib.SPICommon.EventCategory.AlterCategory, String.Format("Renamed folder to '{0}'. ", SPIMsgManager.cSPI.SPI_GetFileFromPath(.NewFileName)), Nothing)
                                Else
                                    CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.None, SPICommonLib.SPICommon.EventCategory.AlterCategory, String.Format("Renamed file to '{0}'. ", SPIMsgManager.cSPI.SPI_GetFileFromPath(.NewFileName)), Nothing)
                                End If
                            End If
                        Else
                            ' There is nothing to do for this action paths.  Such as a dry run.
                            .ActionResult = FileTaskRequest.ActionResults.Success
                        End If
                    Else
                        ' Collects a sentence for each change that succeeds, so one event can
                        ' describe the whole path.
                        strMsg = New StringBuilder(256)
                        ' Captured before any change so the final message can compare old and new
                        ' attribute text.
                        strOldAttrib = SPIMsgManager.cSPI.SPI_FormatFileAttr(CInt(.SuperOpenParams.CurAttributes))
                        If Not String.IsNullOrEmpty(m_CurActionPath.NewFileName) Then
                            ' In order to rename a file which has to be readonly.
                            '   We will have to move the Readonly-modification to before the Rename,
                            '   otherwise we obtain access denied!
                            If CBool(.SuperOpenParams.CurAttributes And WindowsAPIs.FileAttributes.ReadOnly) Then
                                ' The read-only bit must be cleared before renaming, or the rename
                                ' gets access denied.
                                If Not AlterFileAttributes(strFullFileName, m_CurActionPath.SuperOpenParams.CurAttributes And Not WindowsAPIs.FileAttributes.ReadOnly,
                                                           m_CurActionPath.SuperOpenParams.NewExtAttributes, False) Then
                                    ' Set the error from the alter attributes
                                    m_CurActionPath.ResultEx.AddMessagePrefix(SPIMsgManager.SPI_Msg(450, m_CurActionPath.NewFileName))
                                    Continue For
                                Else
                                    ' CurAttributes is updated so the WriteSecurity step below
                                    ' does not clear read-only again. The comparison at the end
                                    ' then sees a difference and puts read-only back if
                                    ' NewAttributes includes it.
                                    m_CurActionPath.SuperOpenParams.CurAttributes = m_CurActionPath.SuperOpenParams.CurAttributes And Not WindowsAPIs.FileAttributes.ReadOnly
                                End If
                            End If
                            ' Do the rename.
                            If Not RenameFile(FullPath(m_CurActionPath, False), .RootPath & .NewFileName) Then
                                ' The prefix uses numbered message 2893 formatted with the new
                                ' name, placed ahead of RenameFile's own error.
                                m_CurActionPath.ResultEx.AddMessagePrefix(String.Format(SPIMsgManager.SPI_Msg(2893), m_CurActionPath.NewFileName))
                                Continue For
                            End If
                            ' Later steps (security, attributes) must work on the renamed path,
                            ' not the old one.
                            strFullFileName = .RootPath & .NewFileName
                            ' Also add the information to the event
                            If m_TaskRequest.IsFolder Then
                                strMsg.Append(String.Format("Renamed folder to '{0}'. ", SPIMsgManager.cSPI.SPI_GetFileFromPath(.NewFileName)))
                            Else
                                strMsg.Append(String.Format("Renamed file to '{0}'. ", SPIMsgManager.cSPI.SPI_GetFileFromPath(.NewFileName)))
                            End If
                        End If
                        ' Security is copied only when the path asks for WriteSecurity. A
                        ' read-only destination is cleared first, as it is for the rename.
                        If (.Flags And FileTaskRequest.ActionPathFlags.WriteSecurity) <> 0 Then
                            ' Add the check for existing attributes and in this case alter these attributes
                            If CBool(.SuperOpenParams.CurAttributes And WindowsAPIs.FileAttributes.ReadOnly) Then
                                ' Clearing read-only here lets the security write succeed. It is
                                ' skipped when the rename step already cleared the bit.
                                If Not AlterFileAttributes(strFullFileName, .SuperOpenParams.CurAttributes And Not WindowsAPIs.FileAttributes.ReadOnly,
                                                           .SuperOpenParams.NewExtAttributes, False) Then
                                    m_CurActionPath.ResultEx.AddMessagePrefix(String.Format(SPIMsgManager.SPI_Msg(4320), strFullFileName))
                                    Continue For
                                Else
                                    m_CurActionPath.SuperOpenParams.CurAttributes = m_CurActionPath.SuperOpenParams.CurAttributes And Not WindowsAPIs.FileAttributes.ReadOnly
                                End If
                            End If
                            ' Reset on every path so a flag set for one path never carries over to
                            ' the next.
                            SrcFlags = Nothing
                            ' Applies when the destination has no descriptor of its own and the
                            ' high 16 bits of its network type match Windows_NT. The source must
                            ' then be Windows NT as well, or there is no descriptor to copy.
                            If .SecurityDescriptor = IntPtr.Zero AndAlso
                                    (.SuperOpenParams.NetType And &HFFFF0000) = SPICommonLib.SPICommon.NetworkTypes.Windows_NT Then
                                ' Be sure that both the SOURCE and DESTINATION are NT if we want ACLs.
                                If (SrcActionPath.SuperOpenParams.NetType And &HFFFF0000) <> SPICommonLib.SPICommon.NetworkTypes.Windows_NT Then
                                    ' The source is not Windows NT...
                                    ' Therefore, there won't be any expanded information on the source...
                                    CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.SeriousError, SPICommonLib.SPICommon.EventCategory.InvalidRequestCategory, SPIMsgManager.SPI_Msg(456), Nothing)
                                    ' A non-NT source raises a SeriousError event with message 456
                                    ' and skips this path.
                                    Continue For
                                End If
                                ' IgnoreDestinationServerType is added only in this case and
                                ' passed as both flag arguments.
                                SrcFlags = SrcFlags Or SPI_SecurityDescriptor_Flags.IgnoreDestinationServerType
                            End If
                            ' The copy reads from the source path's full name and descriptor. On
                            ' failure no prefix is added here, and the path is skipped.
                            If Not CopyFileSecurity(FullPath(SrcActionPath, False), strFullFileName, .CopySecurityFlags,
                                    SrcFlags, SrcFlags, SrcActionPath.SecurityDescriptor, SrcActionPath.SuperOpenParams.LenSecurity, SrcActionPath, False) Then
                                Continue For
                            End If
                            strMsg.Append("Security values copied. ")
                        End If
                        ' Attributes are written only when standard or extended values differ.
                        ' Compression is allowed only when the path carries CanSetCompression.
                        If .SuperOpenParams.CurAttributes <> .SuperOpenParams.NewAttributes OrElse .SuperOpenParams.CurExtAttributes <> .SuperOpenParams.NewExtAttributes Then
                            ' The message prints this saved value next to CurExtAttributes read
                            ' after the call.
                            lOldExtAttr = .SuperOpenParams.CurExtAttributes
                            If Not AlterFileAttributes(strFullFileName, .SuperOpenParams.NewAttributes, .SuperOpenParams.NewExtAttributes,
                                                       (.Flags And FileTaskRequest.ActionPathFlags.CanSetCompression) <> 0) Then
                                ' The failure prefix includes the changes already made, such as
                                ' the rename, so the error shows what was done first.
                                m_CurActionPath.ResultEx.AddMessagePrefix(SPIMsgManager.SPI_Msg(4321) & " " & strMsg.ToString)
                                Continue For
                            End If
                            strNewAttrib = SPIMsgManager.cSPI.SPI_FormatFileAttr(CInt(.SuperOpenParams.NewAttributes))
                            ' Compares the formatted text, so a change that formats the same way
                            ' adds nothing to the message.
                            If strNewAttrib <> strOldAttrib Then
                                strMsg.Append(String.Format("Attributes altered from '{0}' to '{1}'. ", strOldAttrib, strNewAttrib))
                            End If
                            If .SuperOpenParams.CurExtAttributes <> .SuperOpenParams.NewExtAttributes Then
                                ' Values are printed in hexadecimal; for example 32 and 2080
                                ' appear as x20 and x820.
                                strMsg.Append(String.Format("Extended Attributes altered from x{0:x} to x{1:x}. ", lOldExtAttr, .SuperOpenParams.CurExtAttributes))
                            End If
                        End If
                        ' Raised even when strMsg is empty, for example when nothing differed. No
                        ' ActionResult is set here.
                        CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.None, SPICommonLib.SPICommon.EventCategory.AlterCategory, strMsg.ToString, Nothing)
                    End If
                End With
            Next

        Catch ex As Exception

            ' Unlike the other routines, an exception here is reported against the task as a
            ' whole, not the current path.
            CreateTaskException(ex)

        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(lRtn)
        End Try
    End Sub
#End Region

#Region "File Copying Processing"

    ''' <summary>
    ''' Opens a file for the current action path. For FTP it connects and, when FetchOutputBuffer is
    ''' set, stores an upload or download stream for the path. Otherwise the agent opens the file
    ''' and returns the handle, sizes, stream details and write time through the ByRef arguments.
    ''' Returns True on success, and raises a SeriousError event and returns False on failure.
    ''' </summary>
    Private Function OpenFile(ByRef fileHandle As IntPtr, ByRef FetchOutputBuffer As Boolean, ByRef DestFilePath As String, ByRef dwDesiredAccess As AccessFlags, ByVal hTemplate As IntPtr, ByVal ptrSecurityDesc As IntPtr, Optional ByRef dwShareMode As ShareFlags = Nothing, Optional ByRef dwCreationDisposition As CreationFlags = Nothing, Optional ByRef dwFlagsAndAttributes As FileFlags = Nothing, Optional ByRef Flags As SPI_File_Request_Flags = Nothing, Optional ByRef FileSetIdx As Integer = 0, Optional ByRef DeltaFileName As String = "", Optional ByRef FileRecoverSize As Long = 0, Optional ByRef NumStreams As Integer = Nothing, Optional ByRef HasNonDataStreams As Boolean = Nothing, Optional ByRef EAStreams As Boolean = Nothing, Optional ByRef TotalDataBytes As Long = Nothing, Optional ByRef FileLastWriteTime As System.DateTime = #1/1/1900#, Optional ByVal UseSuperOpen As Boolean = True) As Boolean
        Dim lRtn As Integer
        Dim lNetResult As Integer
        Dim strTempFile As String
        Const cstrProcName As String = "FileTask.OpenFile"

        Try
            ' Open the specified file and get the info we'll need...
            lRtn = SPIMsgManager.cSPI.SPI_RoutinePush(cstrProcName, -2)

            ' Fill in with the file set in case this isn't one for the job.
            If FileSetIdx = 0 Then
                ' Zero means "use the task's current file set", so set 0 cannot be asked for
                ' explicitly. The ByRef argument is overwritten for the caller.
                FileSetIdx = m_FileSetIdx
            End If

            ' FTP needs no handle. fileHandle is left untouched and the stream in m_ftpIOStreams
            ' is what the transfer uses.
            If m_CurActionPath.IsFTP Then

                ' This is the FTP part
                If Not ConnectToFtpSite(False) Then
                    ' Without a connection nothing can be opened, so the path gets an event and
                    ' the call fails at once.
                    CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.SeriousError, SPICommonLib.SPICommon.EventCategory.DirectoryCategory, SPIMsgManager.SPI_Msg(389), Nothing)
                    Return False
                End If

                ' Without FetchOutputBuffer the FTP branch only confirms the connection and opens
                ' no stream.
                If FetchOutputBuffer Then
                    ' One stream slot per action path, sized on the first FTP open of the request.
                    If m_ftpIOStreams Is Nothing OrElse m_ftpIOStreams.Length <> m_TaskRequest.ActionPaths.Length Then
                        ' ReDim without Preserve drops any streams already held when the path
                        ' count changes.
                        ReDim m_ftpIOStreams(m_TaskRequest.ActionPaths.Length() - 1)
                    End If
                    'SFtp: Download/Upload Streams
                    If m_sFtpClients IsNot Nothing AndAlso m_sFtpClients(m_CurActionPath.IdxPath) IsNot Nothing Then
                        ' The WriteOnly bit selects upload; any other access is treated as a
                        ' download.
                        If (dwDesiredAccess And AccessFlags.WriteOnly) <> 0 Then
                            ' SFTP is used when a client exists for this path's slot; otherwise
                            ' the plain Ftp client for the same slot is used.
                            m_ftpIOStreams(m_CurActionPath.IdxPath) = m_sFtpClients(m_CurActionPath.IdxPath).GetUploadStream(DestFilePath)
                        Else
                            m_ftpIOStreams(m_CurActionPath.IdxPath) = m_sFtpClients(m_CurActionPath.IdxPath).GetDownloadStream(DestFilePath)
                        End If
                    Else
                        'Ftp: Download/ Upload Streams
                        If (dwDesiredAccess And AccessFlags.WriteOnly) <> 0 Then
                            ' The Ftp client at this slot is expected to exist once
                            ' ConnectToFtpSite has succeeded.
                            m_ftpIOStreams(m_CurActionPath.IdxPath) = m_ftpClients(m_CurActionPath.IdxPath).GetUploadStream(DestFilePath)
                        Else
                            m_ftpIOStreams(m_CurActionPath.IdxPath) = m_ftpClients(m_CurActionPath.IdxPath).GetDownloadStream(DestFilePath)
                        End If
                    End If

                End If

                ' FetchOutputBuffer is not reset on the FTP branch, unlike the agent branch below.
                OpenFile = True

            Else
                ' Not an FTP operation
                ' Use normal file open for a full file.
                ' We don't need to use SuperOpenFileEx because we really just want to open the
                ' file and get sharing violation info returned.
                If DateTime.Compare(m_TaskRequest.WhenCreated.AddSeconds(5),
                        DateTime.UtcNow) > 0 Then
                    ' This job was just posted within the last 5 seconds.  Combine the
                    ' GETFileInfo with opening the file rather than doing them separately.
                    m_CurActionPath.SuperOpenParams.Flags = m_CurActionPath.SuperOpenParams.Flags Or SPI_File_Request_Flags2.UseFindNext
                End If
                ' If the job was created less than 5 seconds ago, UseFindNext has been added to
                ' the path's SuperOpenParams.Flags. The flag stays set there for later calls.
                strTempFile = ""
                ' The agent fills TotalDataBytes, NumStreams, HasNonDataStreams, EAStreams,
                ' FileRecoverSize, FileLastWriteTime and lNetResult through ByRef arguments.
                ' UseSuperOpen chooses which open path the agent takes.
                fileHandle = m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_OpenFile(m_CurActionPath.IdxPath, m_CurActionPath.ServerName, DestFilePath, strTempFile, dwDesiredAccess, dwShareMode, dwCreationDisposition, dwFlagsAndAttributes, hTemplate, Flags, m_CurActionPath.SuperOpenParams, ptrSecurityDesc, TotalDataBytes, NumStreams, HasNonDataStreams, EAStreams, lNetResult, DeltaFileName, FileSetIdx, UseSuperOpen, FileRecoverSize, FileLastWriteTime)
                ' An invalid handle means the open failed. lNetResult is attached as the error so
                ' the event carries the agent's code.
                If Not SPIMsgManager.cSPI.SPI_ValidHandle(fileHandle) Then
                    SPIMsgManager.cSPI.SPI_ErrAttach(0, "", , , lNetResult)
                    CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.SeriousError, SPICommonLib.SPICommon.EventCategory.OpenFileErrorCategory, "", SPIMsgManager.cSPI.SPIErr_LastException)
                Else
                    If FetchOutputBuffer Then
                        ' Be sure to fetch the output buffer before calling the transfer routine.
                        ' It needs to operate on the internal buffer for output.
                        m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_OpenMessageOutput(FileSetIdx)
                        ' The output buffer has to be opened before the transfer routine runs.
                        ' Resetting the flag tells the caller it has been fetched, so later opens
                        ' in the same transfer do not fetch it again.
                        FetchOutputBuffer = False
                    End If
                    ' Only a valid handle gets here, so True always comes with a usable
                    ' fileHandle.
                    OpenFile = True
                End If
            End If


        Catch ex As Exception
            ' The exception is asserted and attached before the event, and the function returns
            ' its default False.
            SPIMsgManager.SPI_AssertErrAttach(ex)
            CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.SeriousError, SPICommonLib.SPICommon.EventCategory.OpenFileErrorCategory, "", ex)
        Finally
            ' Runs on every exit, including the early Return after a failed FTP connect.
            SPIMsgManager.cSPI.SPI_RoutinePop(lRtn)
        End Try

    End Function
#End Region

End Class
